Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports MySql.Data.Types

''' <summary>
''' Maps one row of the Artikel table onto public properties and moves it to and from either a MySQL
''' or an OleDb (Access) database, choosing the backend on every call from dbMaterial.IsMySQL.
''' ReadByFilter, Insert, Update and DeleteByFilter are public dispatchers, and each hands off to a
''' MySQL or Access twin that gets its own connection, runs one statement and reports any exception
''' through msgError instead of throwing. Reads copy the first matching row into the properties and
''' set NoMatch, while Insert and Update write every property back. The class is MustInherit, so
''' callers work through a derived class, which can reassign DBGrp or TableName.
''' </summary>
Public MustInherit Class Tab_Artikel_Base
    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors. Because the base constructor runs before any
    ''' derived-class code, that call always receives MATERIAL, whatever a derived class assigns
    ''' later.
    ''' </summary>
    Public Property DBGrp As String = "MATERIAL"
    ''' <summary>
    ''' Spliced unquoted into every SELECT, INSERT, UPDATE and DELETE statement, so a derived class
    ''' that changes it redirects all of them; the value has to be a table name that is valid SQL
    ''' without brackets or backticks.
    ''' </summary>
    Public Property TableName As String = "Artikel"

    '***** fields *********************************************
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False
    ''' <summary>
    ''' Row key. Read and the key constructor look rows up by it, Update targets the row whose
    ''' IdentNr equals it and never changes it, and Insert passes it through c_left with limit 20.
    ''' </summary>
    Public Property IdentNr As String = ""
    Public Property Matchcode As String = ""
    Public Property EAN As String = ""
    Public Property WerksNr As String = ""
    Public Property LfKennz As String = ""
    Public Property ArtikelNr As String = ""
    Public Property Grp As String = ""
    Public Property Kurztext1 As String = ""
    Public Property Kurztext2 As String = ""
    Public Property Bemerkungen As String = ""
    Public Property LangtextRtf As String = ""
    Public Property kzLangtext As Boolean = False
    Public Property Langtext As String = ""
    Public Property DimText As String = ""
    Public Property PE As Integer = 0
    Public Property VPE As Double = 0
    Public Property pME As String = ""
    Public Property CuRel As Integer = 0
    Public Property CuGewicht As Double = 0
    Public Property BruttoPreis As Double = 0
    Public Property Rabatt As Double = 0
    Public Property NettoPreis As Double = 0
    ''' <summary>
    ''' Has no initializer, so until a read or a caller sets it, it holds Date.MinValue, which
    ''' Insert and Update then hand to cmdPars_AddDate.
    ''' </summary>
    Public Property Stand As Date
    Public Property AutoUpdate As Boolean = False
    Public Property HWG As String = ""
    Public Property WG As String = ""
    Public Property RG As String = ""
    Public Property Kostenart As Integer = 0
    Public Property VK1 As Double = 0
    Public Property VK2 As Double = 0
    Public Property KzFestpreis As Boolean = False
    Public Property AufschlagDM As Double = 0
    Public Property Aufschlag As Double = 0
    Public Property KzCuAufschlag As Boolean = False
    Public Property TextKennz As Integer = 0
    Public Property FormelID As Integer = 0
    Public Property BildID As Integer = 0
    Public Property BildSize As Double = 0
    Public Property PosArt As String = ""
    Public Property ZusKostensatz As Double = 0
    Public Property ZusKostenDM As Double = 0
    Public Property ZusKostenText As String = ""
    Public Property EK As Double = 0
    Public Property Zeitansatz As String = ""
    Public Property VKInclMwSt As Double = 0
    Public Property MaschinenGrpNr As String = ""
    Public Property KzKasse As Boolean = False
    Public Property VK3 As Double = 0
    Public Property CuBasis As Double = 0
    Public Property KzMitarbeiterUmsatz As Boolean = False
    Public Property LohnMin As Double = 0
    Public Property KzKostenintensiv As Boolean = False
    Public Property EKFremd As Double = 0
    Public Property EKMasch As Double = 0
    Public Property Hersteller As String = ""
    Public Property MaschNr As String = ""
    Public Property MaschMin As Double = 0
    Public Property EKMaschProStd As Double = 0
    Public Property WerkzeugNr As String = ""
    Public Property BemerkungenIntern As String = ""
    ''' <summary>
    ''' Backed by the column ErlösGrp. The property and both parameter names use the spelling
    ''' without the umlaut, so the column name must stay spelled with it in the reads and in all
    ''' four write statements.
    ''' </summary>
    Public Property ErloesGrp As Integer = 0
    Public Property LohnGrp As Integer = 0
    Public Property VKFremd As Double = 0
    Public Property VKMasch As Double = 0
    Public Property AufschlagFremd As Double = 0
    Public Property AufschlagMasch As Double = 0
    Public Property Kz35a As Boolean = False
    Public Property EK2 As Double = 0
    Public Property RabattVK3 As Double = 0
    Public Property RabattEK2 As Double = 0
    Public Property UnterGrp As String = ""
    Public Property LegrVPEDruckinfo As Double = 0
    Public Property LangtextNr As String = ""

    ''' <summary>
    ''' Creates a record holding only the property defaults; nothing is loaded until Read or
    ''' ReadByFilter is called.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Builds the object and loads the row whose IdentNr equals _IdentNr. A constructor cannot
    ''' return a value, so callers test NoMatch afterwards to learn whether the row exists.
    ''' </summary>
    Public Sub New(ByVal _IdentNr As String)
        Dim sMeth As String = "Sub Tab_Artikel_Base.new "

        Try
            DB_Check_Init(DBGrp)
            ' Set before the read so that the object still carries the requested key when no row
            ' matches.
            IdentNr = _IdentNr
            ' Doubles each single quote so the key stays inside one SQL string literal: the key
            ' AB'12 becomes the filter IdentNr = 'AB''12'.
            Dim sFilter As String = "IdentNr = '" & Replace(IdentNr, "'", "''") & "'"
            ' With the flag set, a key such as A*7 is looked up as written rather than as IdentNr
            ' = 'A%7', which with = would look for a literal percent sign instead.
            bExactKey = True
            ReadByFilter(sFilter)
            ' Cleared again so that later ReadByFilter calls from outside turn * into % as usual.
            bExactKey = False
        Catch ex As Exception
            ' Reports the exception instead of rethrowing it, so a failed constructor still
            ' returns an object; callers must check NoMatch rather than rely on an exception.
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the row with exactly this IdentNr into the properties and returns True when one was
    ''' found. On a miss IdentNr holds the requested key, while the other properties keep whatever
    ''' values the object held before the call.
    ''' </summary>
    Public Function Read(ByVal _IdentNr As String) As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.Read "

        Try
            IdentNr = _IdentNr
            ' Same quoting and exact-key handling as the constructor. Unlike the constructor, this
            ' path does not call DB_Check_Init.
            Dim sFilter As String = "IdentNr = '" & Replace(IdentNr, "'", "''") & "'"
            bExactKey = True
            ' Its return value is not used here; the result is read from NoMatch below.
            ReadByFilter(sFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex)
        End Try

        ' If an exception skipped the read, NoMatch still holds its value from the previous read,
        ' so the result then reflects that earlier lookup.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Public read. sFilter is a SQL condition placed after WHERE and sOrderBy an expression placed
    ''' after ORDER BY, both inserted verbatim, so callers must quote any values themselves. With
    ''' several matching rows only the first is loaded: filter Grp = 'A' with sOrderBy IdentNr loads
    ''' the row with the lowest IdentNr in group A.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.ReadByFilter " & sFilter

        Try
            ' The backend is chosen afresh on every call, so a change of dbMaterial.IsMySQL takes
            ' effect on the next read.
            If dbMaterial.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        ' The helpers' return values are ignored; NoMatch, which both of them set, carries the
        ' result.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Access path of ReadByFilter. It builds the SELECT from TableName, sFilter and sOrderBy, runs
    ''' it through OleDb and copies the first row into the properties.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.ReadByFilterAccess " & sFilter

        Try
            ' Assumes no match up front, so a missing connection, a failing query or an empty
            ' result all leave NoMatch True and make the method return False.
            NoMatch = True
            ' The check below treats Nothing as no connection available and skips the query
            ' entirely.
            Dim oConn As OleDbConnection = dbMaterial.getConnOleDB()

            If Not IsNothing(oConn) Then
                ' This method takes ownership of the connection: the Using block disposes it on
                ' exit, even when the query throws.
                Using oConn
                    Dim sSql As String = "SELECT * FROM " & TableName
                    ' Len returns 0 for an empty filter, which converts to False. The statement
                    ' then has no WHERE clause, and the first row the database returns is loaded.
                    If Len(sFilter) Then
                        ' Outside exact-key lookups, every * in the whole filter becomes %,
                        ' literal values included, so Matchcode LIKE 'SCH*' is sent as Matchcode
                        ' LIKE 'SCH%'. CompareMethod.Text has no effect here, since * has no case.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text)
                        sSql = sSql & " WHERE " & sFilter
                    End If
                    ' sOrderBy is appended unchanged. An empty string adds no ORDER BY, so the row
                    ' picked among several matches is whichever one the database returns first.
                    If Len(sOrderBy) Then sSql = sSql & " ORDER BY " & sOrderBy

                    Using oCmd As New OleDbCommand(sSql, oConn)
                        Try
                            ' Opened inside the inner Try, so an open failure is reported by
                            ' msgError and the method returns with NoMatch still True.
                            oConn.Open()
                            Dim myReader As OleDbDataReader = oCmd.ExecuteReader()
                            ' Do While with Exit Do acts as a single-row read: at most the first
                            ' row is copied, and any further matching rows are ignored.
                            Do While myReader.Read()
                                ' Every column is looked up by name, so the column order of SELECT
                                ' * does not matter, but each named column must exist in the
                                ' table.
                                IdentNr = col_Str(myReader, "IdentNr")
                                Matchcode = col_Str(myReader, "Matchcode")
                                EAN = col_Str(myReader, "EAN")
                                WerksNr = col_Str(myReader, "WerksNr")
                                LfKennz = col_Str(myReader, "LfKennz")
                                ArtikelNr = col_Str(myReader, "ArtikelNr")
                                Grp = col_Str(myReader, "Grp")
                                Kurztext1 = col_Str(myReader, "Kurztext1")
                                Kurztext2 = col_Str(myReader, "Kurztext2")
                                Bemerkungen = col_Str(myReader, "Bemerkungen")
                                LangtextRtf = col_Str(myReader, "LangtextRtf")
                                kzLangtext = col_bool(myReader, "kzLangtext")
                                Langtext = col_Str(myReader, "Langtext")
                                DimText = col_Str(myReader, "DimText")
                                PE = col_int(myReader, "PE")
                                VPE = col_dbl(myReader, "VPE")
                                ' The database column is ME; it fills the property pME.
                                pME = col_Str(myReader, "ME")
                                CuRel = col_int(myReader, "CuRel")
                                CuGewicht = col_dbl(myReader, "CuGewicht")
                                BruttoPreis = col_dbl(myReader, "BruttoPreis")
                                Rabatt = col_dbl(myReader, "Rabatt")
                                NettoPreis = col_dbl(myReader, "NettoPreis")
                                Stand = col_date(myReader, "Stand")
                                AutoUpdate = col_bool(myReader, "AutoUpdate")
                                HWG = col_Str(myReader, "HWG")
                                WG = col_Str(myReader, "WG")
                                RG = col_Str(myReader, "RG")
                                Kostenart = col_int(myReader, "Kostenart")
                                VK1 = col_dbl(myReader, "VK1")
                                VK2 = col_dbl(myReader, "VK2")
                                KzFestpreis = col_bool(myReader, "KzFestpreis")
                                AufschlagDM = col_dbl(myReader, "AufschlagDM")
                                Aufschlag = col_dbl(myReader, "Aufschlag")
                                KzCuAufschlag = col_bool(myReader, "KzCuAufschlag")
                                TextKennz = col_int(myReader, "TextKennz")
                                FormelID = col_int(myReader, "FormelID")
                                BildID = col_int(myReader, "BildID")
                                BildSize = col_dbl(myReader, "BildSize")
                                PosArt = col_Str(myReader, "PosArt")
                                ZusKostensatz = col_dbl(myReader, "ZusKostensatz")
                                ZusKostenDM = col_dbl(myReader, "ZusKostenDM")
                                ZusKostenText = col_Str(myReader, "ZusKostenText")
                                EK = col_dbl(myReader, "EK")
                                Zeitansatz = col_Str(myReader, "Zeitansatz")
                                VKInclMwSt = col_dbl(myReader, "VKInclMwSt")
                                MaschinenGrpNr = col_Str(myReader, "MaschinenGrpNr")
                                KzKasse = col_bool(myReader, "KzKasse")
                                VK3 = col_dbl(myReader, "VK3")
                                CuBasis = col_dbl(myReader, "CuBasis")
                                KzMitarbeiterUmsatz = col_bool(myReader, "KzMitarbeiterUmsatz")
                                LohnMin = col_dbl(myReader, "LohnMin")
                                KzKostenintensiv = col_bool(myReader, "KzKostenintensiv")
                                EKFremd = col_dbl(myReader, "EKFremd")
                                EKMasch = col_dbl(myReader, "EKMasch")
                                Hersteller = col_Str(myReader, "Hersteller")
                                MaschNr = col_Str(myReader, "MaschNr")
                                MaschMin = col_dbl(myReader, "MaschMin")
                                EKMaschProStd = col_dbl(myReader, "EKMaschProStd")
                                WerkzeugNr = col_Str(myReader, "WerkzeugNr")
                                BemerkungenIntern = col_Str(myReader, "BemerkungenIntern")
                                ' The column name carries the umlaut while the property name does
                                ' not.
                                ErloesGrp = col_int(myReader, "ErlösGrp")
                                LohnGrp = col_int(myReader, "LohnGrp")
                                VKFremd = col_dbl(myReader, "VKFremd")
                                VKMasch = col_dbl(myReader, "VKMasch")
                                AufschlagFremd = col_dbl(myReader, "AufschlagFremd")
                                AufschlagMasch = col_dbl(myReader, "AufschlagMasch")
                                Kz35a = col_bool(myReader, "Kz35a")
                                EK2 = col_dbl(myReader, "EK2")
                                RabattVK3 = col_dbl(myReader, "RabattVK3")
                                RabattEK2 = col_dbl(myReader, "RabattEK2")
                                UnterGrp = col_Str(myReader, "UnterGrp")
                                LegrVPEDruckinfo = col_dbl(myReader, "LegrVPEDruckinfo")
                                LangtextNr = col_Str(myReader, "LangtextNr")

                                ' Reached only after every column has been copied, so NoMatch
                                ' turns False only when the properties hold values from the
                                ' database row.
                                NoMatch = False
                                Exit Do
                            Loop

                            ' Closed here only on success. On failure the catch below reports the
                            ' error, and Using still disposes the connection.
                            oConn.Close()
                        Catch ex As Exception
                            ' An error while reading stops the copy midway. Some properties may
                            ' then already hold the new row's values while NoMatch stays True.
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            ' Catches failures outside the query itself, such as those raised while getting the
            ' connection.
            msgError(ex)
        End Try

        ' False when no row matched or any step failed.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' MySQL twin of ReadByFilterAccess, with the same SQL building, wildcard rule, column mapping
    ''' and single-row copy; only the connection, command and reader types differ.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.Read "

        Try
            ' Same up-front no-match default as the Access path, so every failure returns False.
            NoMatch = True
            ' As on the Access side, Nothing means no connection and the query is skipped.
            Dim oConn As MySqlConnection = dbMaterial.getConnMySQL()

            If Not IsNothing(oConn) Then
                ' Disposes the MySQL connection on exit, as in the Access path.
                Using oConn
                    Dim sSql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' The % produced here is also the MySQL LIKE wildcard, so one filter
                        ' string with * works against both backends.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text)
                        sSql = sSql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sSql = sSql & " ORDER BY " & sOrderBy

                    Using oCmd As New MySqlCommand(sSql, oConn)
                        Try
                            oConn.Open()
                            Dim myReader As MySqlDataReader = oCmd.ExecuteReader()
                            ' The column names and conversions in this loop must stay identical to
                            ' the Access loop, since callers see the same properties whichever
                            ' backend is active.
                            Do While myReader.Read()
                                IdentNr = col_Str(myReader, "IdentNr")
                                Matchcode = col_Str(myReader, "Matchcode")
                                EAN = col_Str(myReader, "EAN")
                                WerksNr = col_Str(myReader, "WerksNr")
                                LfKennz = col_Str(myReader, "LfKennz")
                                ArtikelNr = col_Str(myReader, "ArtikelNr")
                                Grp = col_Str(myReader, "Grp")
                                Kurztext1 = col_Str(myReader, "Kurztext1")
                                Kurztext2 = col_Str(myReader, "Kurztext2")
                                Bemerkungen = col_Str(myReader, "Bemerkungen")
                                LangtextRtf = col_Str(myReader, "LangtextRtf")
                                kzLangtext = col_bool(myReader, "kzLangtext")
                                Langtext = col_Str(myReader, "Langtext")
                                DimText = col_Str(myReader, "DimText")
                                PE = col_int(myReader, "PE")
                                VPE = col_dbl(myReader, "VPE")
                                ' As on the Access side, the ME column fills pME.
                                pME = col_Str(myReader, "ME")
                                CuRel = col_int(myReader, "CuRel")
                                CuGewicht = col_dbl(myReader, "CuGewicht")
                                BruttoPreis = col_dbl(myReader, "BruttoPreis")
                                Rabatt = col_dbl(myReader, "Rabatt")
                                NettoPreis = col_dbl(myReader, "NettoPreis")
                                Stand = col_date(myReader, "Stand")
                                AutoUpdate = col_bool(myReader, "AutoUpdate")
                                HWG = col_Str(myReader, "HWG")
                                WG = col_Str(myReader, "WG")
                                RG = col_Str(myReader, "RG")
                                Kostenart = col_int(myReader, "Kostenart")
                                VK1 = col_dbl(myReader, "VK1")
                                VK2 = col_dbl(myReader, "VK2")
                                KzFestpreis = col_bool(myReader, "KzFestpreis")
                                AufschlagDM = col_dbl(myReader, "AufschlagDM")
                                Aufschlag = col_dbl(myReader, "Aufschlag")
                                KzCuAufschlag = col_bool(myReader, "KzCuAufschlag")
                                TextKennz = col_int(myReader, "TextKennz")
                                FormelID = col_int(myReader, "FormelID")
                                BildID = col_int(myReader, "BildID")
                                BildSize = col_dbl(myReader, "BildSize")
                                PosArt = col_Str(myReader, "PosArt")
                                ZusKostensatz = col_dbl(myReader, "ZusKostensatz")
                                ZusKostenDM = col_dbl(myReader, "ZusKostenDM")
                                ZusKostenText = col_Str(myReader, "ZusKostenText")
                                EK = col_dbl(myReader, "EK")
                                Zeitansatz = col_Str(myReader, "Zeitansatz")
                                VKInclMwSt = col_dbl(myReader, "VKInclMwSt")
                                MaschinenGrpNr = col_Str(myReader, "MaschinenGrpNr")
                                KzKasse = col_bool(myReader, "KzKasse")
                                VK3 = col_dbl(myReader, "VK3")
                                CuBasis = col_dbl(myReader, "CuBasis")
                                KzMitarbeiterUmsatz = col_bool(myReader, "KzMitarbeiterUmsatz")
                                LohnMin = col_dbl(myReader, "LohnMin")
                                KzKostenintensiv = col_bool(myReader, "KzKostenintensiv")
                                EKFremd = col_dbl(myReader, "EKFremd")
                                EKMasch = col_dbl(myReader, "EKMasch")
                                Hersteller = col_Str(myReader, "Hersteller")
                                MaschNr = col_Str(myReader, "MaschNr")
                                MaschMin = col_dbl(myReader, "MaschMin")
                                EKMaschProStd = col_dbl(myReader, "EKMaschProStd")
                                WerkzeugNr = col_Str(myReader, "WerkzeugNr")
                                BemerkungenIntern = col_Str(myReader, "BemerkungenIntern")
                                ' Umlaut column name, as in the Access loop.
                                ErloesGrp = col_int(myReader, "ErlösGrp")
                                LohnGrp = col_int(myReader, "LohnGrp")
                                VKFremd = col_dbl(myReader, "VKFremd")
                                VKMasch = col_dbl(myReader, "VKMasch")
                                AufschlagFremd = col_dbl(myReader, "AufschlagFremd")
                                AufschlagMasch = col_dbl(myReader, "AufschlagMasch")
                                Kz35a = col_bool(myReader, "Kz35a")
                                EK2 = col_dbl(myReader, "EK2")
                                RabattVK3 = col_dbl(myReader, "RabattVK3")
                                RabattEK2 = col_dbl(myReader, "RabattEK2")
                                UnterGrp = col_Str(myReader, "UnterGrp")
                                LegrVPEDruckinfo = col_dbl(myReader, "LegrVPEDruckinfo")
                                LangtextNr = col_Str(myReader, "LangtextNr")

                                ' Set only after all columns were copied.
                                NoMatch = False
                                Exit Do
                            Loop

                            oConn.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            ' Catches failures outside the query, such as those raised while getting the
            ' connection.
            msgError(ex)
        End Try

        ' False when no row matched or anything failed.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Writes all properties as a new row on the active backend and returns True when the statement
    ''' ran without an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.Insert "
        Dim bRet As Boolean = False

        Try
            ' Chosen per call from dbMaterial.IsMySQL, as in ReadByFilter.
            If dbMaterial.IsMySQL Then
                bRet = InsertMySQL()
            Else
                bRet = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        ' Stays False if the backend helper reported a failure or the dispatch itself threw.
        Return bRet
    End Function

    ''' <summary>
    ''' Access insert: one INSERT statement with positional ? placeholders, bound in property order.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.InsertAccess "
        Dim bRet As Boolean = False

        Try
            ' A Nothing result skips the insert, and the method returns False.
            Dim oConn As OleDbConnection = dbMaterial.getConnOleDB()

            If Not IsNothing(oConn) Then
                ' The Using block disposes the connection on every exit path.
                Using oConn
                    ' Lists all 73 columns in square brackets, which quote names such as ErlösGrp.
                    ' The VALUES list holds 73 placeholders (seven groups of ten plus three), one
                    ' per column.
                    Dim sSql As String = "INSERT INTO " & TableName & " ([IdentNr], [Matchcode], [EAN], [WerksNr], [LfKennz], [ArtikelNr], [Grp], [Kurztext1], [Kurztext2], [Bemerkungen], [LangtextRtf], [kzLangtext], [Langtext], [DimText], [PE], [VPE], [ME], [CuRel], [CuGewicht], [BruttoPreis], [Rabatt], [NettoPreis], " &
                        "[Stand], [AutoUpdate], [HWG], [WG], [RG], [Kostenart], [VK1], [VK2], [KzFestpreis], [AufschlagDM], [Aufschlag], [KzCuAufschlag], [TextKennz], [FormelID], [BildID], [BildSize], [PosArt], [ZusKostensatz], [ZusKostenDM], [ZusKostenText], [EK], [Zeitansatz], [VKInclMwSt], " &
                        "[MaschinenGrpNr], [KzKasse], [VK3], [CuBasis], [KzMitarbeiterUmsatz], [LohnMin], [KzKostenintensiv], [EKFremd], [EKMasch], [Hersteller], [MaschNr], [MaschMin], [EKMaschProStd], [WerkzeugNr], [BemerkungenIntern], [ErlösGrp], [LohnGrp], [VKFremd], [VKMasch], [AufschlagFremd], " &
                        "[AufschlagMasch], [Kz35a], [EK2], [RabattVK3], [RabattEK2], [UnterGrp], [LegrVPEDruckinfo], [LangtextNr]) " &
                        "VALUES (" &
                        "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, " &
                        "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, " &
                        "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, " &
                        "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, " &
                        "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, " &
                        "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, " &
                        "?, ?, ?, ?, ?, ?, ?, ?, ?, ?, " &
                        "?, ?, ?)"

                    ' OleDb binds ? placeholders by position and ignores the @ names given below,
                    ' so the Add calls must follow the column list exactly. Swapping two lines
                    ' silently swaps the stored values of columns with the same type.
                    Using oCmd As New OleDbCommand(sSql, oConn)
                        ' String fields with a limit go through c_left with that number, for
                        ' example 20 for IdentNr, 13 for EAN, 4 for LfKennz and ME, and 3 for HWG.
                        oCmd.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = c_left(IdentNr, 20)
                        oCmd.Parameters.Add("@Matchcode", OleDbType.VarChar).Value = c_left(Matchcode, 20)
                        oCmd.Parameters.Add("@EAN", OleDbType.VarChar).Value = c_left(EAN, 13)
                        oCmd.Parameters.Add("@WerksNr", OleDbType.VarChar).Value = c_left(WerksNr, 50)
                        oCmd.Parameters.Add("@LfKennz", OleDbType.VarChar).Value = c_left(LfKennz, 4)
                        oCmd.Parameters.Add("@ArtikelNr", OleDbType.VarChar).Value = c_left(ArtikelNr, 18)
                        oCmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = c_left(Grp, 20)
                        oCmd.Parameters.Add("@Kurztext1", OleDbType.VarChar).Value = c_left(Kurztext1, 40)
                        oCmd.Parameters.Add("@Kurztext2", OleDbType.VarChar).Value = c_left(Kurztext2, 40)
                        ' The free-text fields Bemerkungen, LangtextRtf, Langtext, DimText,
                        ' ZusKostenText and BemerkungenIntern are bound without c_left.
                        oCmd.Parameters.Add("@Bemerkungen", OleDbType.VarChar).Value = Bemerkungen
                        oCmd.Parameters.Add("@LangtextRtf", OleDbType.VarChar).Value = LangtextRtf
                        ' Flags bind as OleDbType.Boolean, counts as Integer and amounts as
                        ' Double, matching each property's type.
                        oCmd.Parameters.Add("@kzLangtext", OleDbType.Boolean).Value = kzLangtext
                        oCmd.Parameters.Add("@Langtext", OleDbType.VarChar).Value = Langtext
                        oCmd.Parameters.Add("@DimText", OleDbType.VarChar).Value = DimText
                        oCmd.Parameters.Add("@PE", OleDbType.Integer).Value = PE
                        oCmd.Parameters.Add("@VPE", OleDbType.Double).Value = VPE
                        ' Binds pME into the 17th column, ME; the name @pME plays no part in
                        ' OleDb.
                        oCmd.Parameters.Add("@pME", OleDbType.VarChar).Value = c_left(pME, 4)
                        oCmd.Parameters.Add("@CuRel", OleDbType.Integer).Value = CuRel
                        oCmd.Parameters.Add("@CuGewicht", OleDbType.Double).Value = CuGewicht
                        oCmd.Parameters.Add("@BruttoPreis", OleDbType.Double).Value = BruttoPreis
                        oCmd.Parameters.Add("@Rabatt", OleDbType.Double).Value = Rabatt
                        oCmd.Parameters.Add("@NettoPreis", OleDbType.Double).Value = NettoPreis
                        ' cmdPars_AddDate must add exactly one parameter here, in 23rd position
                        ' for the Stand column; otherwise every later value shifts by one column.
                        cmdPars_AddDate(oCmd, "Stand", Stand)
                        oCmd.Parameters.Add("@AutoUpdate", OleDbType.Boolean).Value = AutoUpdate
                        oCmd.Parameters.Add("@HWG", OleDbType.VarChar).Value = c_left(HWG, 3)
                        oCmd.Parameters.Add("@WG", OleDbType.VarChar).Value = c_left(WG, 10)
                        oCmd.Parameters.Add("@RG", OleDbType.VarChar).Value = c_left(RG, 4)
                        oCmd.Parameters.Add("@Kostenart", OleDbType.Integer).Value = Kostenart
                        oCmd.Parameters.Add("@VK1", OleDbType.Double).Value = VK1
                        oCmd.Parameters.Add("@VK2", OleDbType.Double).Value = VK2
                        oCmd.Parameters.Add("@KzFestpreis", OleDbType.Boolean).Value = KzFestpreis
                        oCmd.Parameters.Add("@AufschlagDM", OleDbType.Double).Value = AufschlagDM
                        oCmd.Parameters.Add("@Aufschlag", OleDbType.Double).Value = Aufschlag
                        oCmd.Parameters.Add("@KzCuAufschlag", OleDbType.Boolean).Value = KzCuAufschlag
                        oCmd.Parameters.Add("@TextKennz", OleDbType.Integer).Value = TextKennz
                        oCmd.Parameters.Add("@FormelID", OleDbType.Integer).Value = FormelID
                        oCmd.Parameters.Add("@BildID", OleDbType.Integer).Value = BildID
                        oCmd.Parameters.Add("@BildSize", OleDbType.Double).Value = BildSize
                        oCmd.Parameters.Add("@PosArt", OleDbType.VarChar).Value = c_left(PosArt, 10)
                        oCmd.Parameters.Add("@ZusKostensatz", OleDbType.Double).Value = ZusKostensatz
                        oCmd.Parameters.Add("@ZusKostenDM", OleDbType.Double).Value = ZusKostenDM
                        oCmd.Parameters.Add("@ZusKostenText", OleDbType.VarChar).Value = ZusKostenText
                        oCmd.Parameters.Add("@EK", OleDbType.Double).Value = EK
                        oCmd.Parameters.Add("@Zeitansatz", OleDbType.VarChar).Value = c_left(Zeitansatz, 20)
                        oCmd.Parameters.Add("@VKInclMwSt", OleDbType.Double).Value = VKInclMwSt
                        oCmd.Parameters.Add("@MaschinenGrpNr", OleDbType.VarChar).Value = c_left(MaschinenGrpNr, 20)
                        oCmd.Parameters.Add("@KzKasse", OleDbType.Boolean).Value = KzKasse
                        oCmd.Parameters.Add("@VK3", OleDbType.Double).Value = VK3
                        oCmd.Parameters.Add("@CuBasis", OleDbType.Double).Value = CuBasis
                        oCmd.Parameters.Add("@KzMitarbeiterUmsatz", OleDbType.Boolean).Value = KzMitarbeiterUmsatz
                        oCmd.Parameters.Add("@LohnMin", OleDbType.Double).Value = LohnMin
                        oCmd.Parameters.Add("@KzKostenintensiv", OleDbType.Boolean).Value = KzKostenintensiv
                        oCmd.Parameters.Add("@EKFremd", OleDbType.Double).Value = EKFremd
                        oCmd.Parameters.Add("@EKMasch", OleDbType.Double).Value = EKMasch
                        oCmd.Parameters.Add("@Hersteller", OleDbType.VarChar).Value = c_left(Hersteller, 20)
                        oCmd.Parameters.Add("@MaschNr", OleDbType.VarChar).Value = c_left(MaschNr, 20)
                        oCmd.Parameters.Add("@MaschMin", OleDbType.Double).Value = MaschMin
                        oCmd.Parameters.Add("@EKMaschProStd", OleDbType.Double).Value = EKMaschProStd
                        oCmd.Parameters.Add("@WerkzeugNr", OleDbType.VarChar).Value = c_left(WerkzeugNr, 20)
                        oCmd.Parameters.Add("@BemerkungenIntern", OleDbType.VarChar).Value = BemerkungenIntern
                        ' Fills the ErlösGrp column.
                        oCmd.Parameters.Add("@ErloesGrp", OleDbType.Integer).Value = ErloesGrp
                        oCmd.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = LohnGrp
                        oCmd.Parameters.Add("@VKFremd", OleDbType.Double).Value = VKFremd
                        oCmd.Parameters.Add("@VKMasch", OleDbType.Double).Value = VKMasch
                        oCmd.Parameters.Add("@AufschlagFremd", OleDbType.Double).Value = AufschlagFremd
                        oCmd.Parameters.Add("@AufschlagMasch", OleDbType.Double).Value = AufschlagMasch
                        oCmd.Parameters.Add("@Kz35a", OleDbType.Boolean).Value = Kz35a
                        oCmd.Parameters.Add("@EK2", OleDbType.Double).Value = EK2
                        oCmd.Parameters.Add("@RabattVK3", OleDbType.Double).Value = RabattVK3
                        oCmd.Parameters.Add("@RabattEK2", OleDbType.Double).Value = RabattEK2
                        oCmd.Parameters.Add("@UnterGrp", OleDbType.VarChar).Value = c_left(UnterGrp, 20)
                        oCmd.Parameters.Add("@LegrVPEDruckinfo", OleDbType.Double).Value = LegrVPEDruckinfo
                        ' The 73rd and last parameter. The number of parameters must equal the
                        ' number of placeholders in sSql.
                        oCmd.Parameters.Add("@LangtextNr", OleDbType.VarChar).Value = c_left(LangtextNr, 20)

                        Try
                            ' Opened only after all parameters are bound, so the connection is
                            ' held just for the execute.
                            oConn.Open()
                            ' An INSERT returns no rows, so the scalar result is discarded;
                            ' success is judged only by the absence of an exception.
                            oCmd.ExecuteScalar()
                            oConn.Close()
                            ' Reached only when open, execute and close all succeeded.
                            bRet = True
                        Catch ex As Exception
                            ' Closes a connection that is still open before msgError runs; Using
                            ' disposes it afterwards in any case.
                            If oConn.State <> ConnectionState.Closed Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            ' Catches failures raised while getting the connection or building the command.
            msgError(ex)
        End Try

        ' False when no connection was available or any step threw, for example when the database
        ' rejects a value or a key that already exists.
        Return bRet
    End Function

    ''' <summary>
    ''' MySQL insert with the same 73 columns and named @ placeholders. Binding order therefore does
    ''' not matter, but every name must match one in sSql.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.InsertMySQL "
        Dim bRet As Boolean = False

        Try
            Dim oConn As MySqlConnection = dbMaterial.getConnMySQL()

            If Not IsNothing(oConn) Then
                Using oConn
                    ' Backticks quote MySQL identifiers, including ErlösGrp. The ME column takes
                    ' @pME and ErlösGrp takes @ErloesGrp.
                    Dim sSql As String = "INSERT INTO " & TableName & " (`IdentNr`, `Matchcode`, `EAN`, `WerksNr`, `LfKennz`, `ArtikelNr`, `Grp`, `Kurztext1`, `Kurztext2`, `Bemerkungen`, `LangtextRtf`, `kzLangtext`, `Langtext`, `DimText`, `PE`, `VPE`, `ME`, `CuRel`, `CuGewicht`, `BruttoPreis`, `Rabatt`, `NettoPreis`, " &
                        "`Stand`, `AutoUpdate`, `HWG`, `WG`, `RG`, `Kostenart`, `VK1`, `VK2`, `KzFestpreis`, `AufschlagDM`, `Aufschlag`, `KzCuAufschlag`, `TextKennz`, `FormelID`, `BildID`, `BildSize`, `PosArt`, `ZusKostensatz`, `ZusKostenDM`, `ZusKostenText`, `EK`, `Zeitansatz`, `VKInclMwSt`, " &
                        "`MaschinenGrpNr`, `KzKasse`, `VK3`, `CuBasis`, `KzMitarbeiterUmsatz`, `LohnMin`, `KzKostenintensiv`, `EKFremd`, `EKMasch`, `Hersteller`, `MaschNr`, `MaschMin`, `EKMaschProStd`, `WerkzeugNr`, `BemerkungenIntern`, `ErlösGrp`, `LohnGrp`, `VKFremd`, `VKMasch`, `AufschlagFremd`, " &
                        "`AufschlagMasch`, `Kz35a`, `EK2`, `RabattVK3`, `RabattEK2`, `UnterGrp`, `LegrVPEDruckinfo`, `LangtextNr`) " &
                        "VALUES (@IdentNr, @Matchcode, @EAN, @WerksNr, @LfKennz, @ArtikelNr, @Grp, @Kurztext1, @Kurztext2, @Bemerkungen, @LangtextRtf, @kzLangtext, @Langtext, @DimText, @PE, @VPE, @pME, @CuRel, @CuGewicht, @BruttoPreis, @Rabatt, @NettoPreis, " &
                        "@Stand, @AutoUpdate, @HWG, @WG, @RG, @Kostenart, @VK1, @VK2, @KzFestpreis, @AufschlagDM, @Aufschlag, @KzCuAufschlag, @TextKennz, @FormelID, @BildID, @BildSize, @PosArt, @ZusKostensatz, @ZusKostenDM, @ZusKostenText, @EK, @Zeitansatz, @VKInclMwSt, " &
                        "@MaschinenGrpNr, @KzKasse, @VK3, @CuBasis, @KzMitarbeiterUmsatz, @LohnMin, @KzKostenintensiv, @EKFremd, @EKMasch, @Hersteller, @MaschNr, @MaschMin, @EKMaschProStd, @WerkzeugNr, @BemerkungenIntern, @ErloesGrp, @LohnGrp, @VKFremd, @VKMasch, @AufschlagFremd, " &
                        "@AufschlagMasch, @Kz35a, @EK2, @RabattVK3, @RabattEK2, @UnterGrp, @LegrVPEDruckinfo, @LangtextNr)"

                    ' The command is disposed when the Using block ends, before the connection.
                    Using oCmd As New MySqlCommand(sSql, oConn)
                        ' AddWithValue infers the MySQL type from the .NET value, so each
                        ' property's type (String, Boolean, Integer or Double) decides how it is
                        ' sent.
                        oCmd.Parameters.AddWithValue("@IdentNr", c_left(IdentNr, 20))
                        oCmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 20))
                        oCmd.Parameters.AddWithValue("@EAN", c_left(EAN, 13))
                        oCmd.Parameters.AddWithValue("@WerksNr", c_left(WerksNr, 50))
                        oCmd.Parameters.AddWithValue("@LfKennz", c_left(LfKennz, 4))
                        oCmd.Parameters.AddWithValue("@ArtikelNr", c_left(ArtikelNr, 18))
                        oCmd.Parameters.AddWithValue("@Grp", c_left(Grp, 20))
                        oCmd.Parameters.AddWithValue("@Kurztext1", c_left(Kurztext1, 40))
                        oCmd.Parameters.AddWithValue("@Kurztext2", c_left(Kurztext2, 40))
                        ' Free-text fields are bound whole, as in the Access path.
                        oCmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        oCmd.Parameters.AddWithValue("@LangtextRtf", LangtextRtf)
                        oCmd.Parameters.AddWithValue("@kzLangtext", kzLangtext)
                        oCmd.Parameters.AddWithValue("@Langtext", Langtext)
                        oCmd.Parameters.AddWithValue("@DimText", DimText)
                        oCmd.Parameters.AddWithValue("@PE", PE)
                        oCmd.Parameters.AddWithValue("@VPE", VPE)
                        oCmd.Parameters.AddWithValue("@pME", c_left(pME, 4))
                        oCmd.Parameters.AddWithValue("@CuRel", CuRel)
                        oCmd.Parameters.AddWithValue("@CuGewicht", CuGewicht)
                        oCmd.Parameters.AddWithValue("@BruttoPreis", BruttoPreis)
                        oCmd.Parameters.AddWithValue("@Rabatt", Rabatt)
                        oCmd.Parameters.AddWithValue("@NettoPreis", NettoPreis)
                        ' The same helper as in the Access path; here it must supply the @Stand
                        ' name used in VALUES.
                        cmdPars_AddDate(oCmd, "Stand", Stand)
                        oCmd.Parameters.AddWithValue("@AutoUpdate", AutoUpdate)
                        oCmd.Parameters.AddWithValue("@HWG", c_left(HWG, 3))
                        oCmd.Parameters.AddWithValue("@WG", c_left(WG, 10))
                        oCmd.Parameters.AddWithValue("@RG", c_left(RG, 4))
                        oCmd.Parameters.AddWithValue("@Kostenart", Kostenart)
                        oCmd.Parameters.AddWithValue("@VK1", VK1)
                        oCmd.Parameters.AddWithValue("@VK2", VK2)
                        oCmd.Parameters.AddWithValue("@KzFestpreis", KzFestpreis)
                        oCmd.Parameters.AddWithValue("@AufschlagDM", AufschlagDM)
                        oCmd.Parameters.AddWithValue("@Aufschlag", Aufschlag)
                        oCmd.Parameters.AddWithValue("@KzCuAufschlag", KzCuAufschlag)
                        oCmd.Parameters.AddWithValue("@TextKennz", TextKennz)
                        oCmd.Parameters.AddWithValue("@FormelID", FormelID)
                        oCmd.Parameters.AddWithValue("@BildID", BildID)
                        oCmd.Parameters.AddWithValue("@BildSize", BildSize)
                        oCmd.Parameters.AddWithValue("@PosArt", c_left(PosArt, 10))
                        oCmd.Parameters.AddWithValue("@ZusKostensatz", ZusKostensatz)
                        oCmd.Parameters.AddWithValue("@ZusKostenDM", ZusKostenDM)
                        oCmd.Parameters.AddWithValue("@ZusKostenText", ZusKostenText)
                        oCmd.Parameters.AddWithValue("@EK", EK)
                        oCmd.Parameters.AddWithValue("@Zeitansatz", c_left(Zeitansatz, 20))
                        oCmd.Parameters.AddWithValue("@VKInclMwSt", VKInclMwSt)
                        oCmd.Parameters.AddWithValue("@MaschinenGrpNr", c_left(MaschinenGrpNr, 20))
                        oCmd.Parameters.AddWithValue("@KzKasse", KzKasse)
                        oCmd.Parameters.AddWithValue("@VK3", VK3)
                        oCmd.Parameters.AddWithValue("@CuBasis", CuBasis)
                        oCmd.Parameters.AddWithValue("@KzMitarbeiterUmsatz", KzMitarbeiterUmsatz)
                        oCmd.Parameters.AddWithValue("@LohnMin", LohnMin)
                        oCmd.Parameters.AddWithValue("@KzKostenintensiv", KzKostenintensiv)
                        oCmd.Parameters.AddWithValue("@EKFremd", EKFremd)
                        oCmd.Parameters.AddWithValue("@EKMasch", EKMasch)
                        oCmd.Parameters.AddWithValue("@Hersteller", c_left(Hersteller, 20))
                        oCmd.Parameters.AddWithValue("@MaschNr", c_left(MaschNr, 20))
                        oCmd.Parameters.AddWithValue("@MaschMin", MaschMin)
                        oCmd.Parameters.AddWithValue("@EKMaschProStd", EKMaschProStd)
                        oCmd.Parameters.AddWithValue("@WerkzeugNr", c_left(WerkzeugNr, 20))
                        oCmd.Parameters.AddWithValue("@BemerkungenIntern", BemerkungenIntern)
                        ' Bound under the name without the umlaut, matching the VALUES
                        ' placeholder.
                        oCmd.Parameters.AddWithValue("@ErloesGrp", ErloesGrp)
                        oCmd.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        oCmd.Parameters.AddWithValue("@VKFremd", VKFremd)
                        oCmd.Parameters.AddWithValue("@VKMasch", VKMasch)
                        oCmd.Parameters.AddWithValue("@AufschlagFremd", AufschlagFremd)
                        oCmd.Parameters.AddWithValue("@AufschlagMasch", AufschlagMasch)
                        oCmd.Parameters.AddWithValue("@Kz35a", Kz35a)
                        oCmd.Parameters.AddWithValue("@EK2", EK2)
                        oCmd.Parameters.AddWithValue("@RabattVK3", RabattVK3)
                        oCmd.Parameters.AddWithValue("@RabattEK2", RabattEK2)
                        oCmd.Parameters.AddWithValue("@UnterGrp", c_left(UnterGrp, 20))
                        oCmd.Parameters.AddWithValue("@LegrVPEDruckinfo", LegrVPEDruckinfo)
                        oCmd.Parameters.AddWithValue("@LangtextNr", c_left(LangtextNr, 20))

                        Try
                            oConn.Open()
                            ' Same success rule as the Access path: the scalar is ignored and only
                            ' an exception makes the result False.
                            oCmd.ExecuteScalar()
                            oConn.Close()
                            bRet = True
                        Catch ex As Exception
                            ' Closes an open connection before msgError runs; Using disposes it in
                            ' any case.
                            If oConn.State <> ConnectionState.Closed Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        ' False when no connection was available or any step threw.
        Return bRet
    End Function

    ''' <summary>
    ''' Writes every property except IdentNr back to the row whose IdentNr equals the IdentNr
    ''' property. It returns True when the statement ran, even if no row had that key, because the
    ''' affected-row count is not checked.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.Update "
        Dim bRet As Boolean = False

        Try
            If dbMaterial.IsMySQL Then
                bRet = UpdateMySQL()
            Else
                bRet = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        ' Stays False if the backend helper reported a failure or the dispatch threw.
        Return bRet
    End Function

    ''' <summary>
    ''' Access update. The SET list holds 72 columns with positional ? placeholders, and the final ?
    ''' belongs to the WHERE clause.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.Update "
        Dim bRet As Boolean = False

        Try
            Dim oConn As OleDbConnection = dbMaterial.getConnOleDB()

            If Not IsNothing(oConn) Then
                Using oConn
                    ' IdentNr appears only in WHERE, so Update never changes a row's key.
                    Dim sSql As String = "UPDATE " & TableName & " SET  [Matchcode] = ?, [EAN] = ?, [WerksNr] = ?, [LfKennz] = ?, [ArtikelNr] = ?, [Grp] = ?, [Kurztext1] = ?, [Kurztext2] = ?, [Bemerkungen] = ?, [LangtextRtf] = ?, [kzLangtext] = ?, [Langtext] = ?, [DimText] = ?, [PE] = ?, " &
                        "[VPE] = ?, [ME] = ?, [CuRel] = ?, [CuGewicht] = ?, [BruttoPreis] = ?, [Rabatt] = ?, [NettoPreis] = ?, [Stand] = ?, [AutoUpdate] = ?, [HWG] = ?, [WG] = ?, [RG] = ?, [Kostenart] = ?, [VK1] = ?, [VK2] = ?, [KzFestpreis] = ?, [AufschlagDM] = ?, [Aufschlag] = ?, " &
                        "[KzCuAufschlag] = ?, [TextKennz] = ?, [FormelID] = ?, [BildID] = ?, [BildSize] = ?, [PosArt] = ?, [ZusKostensatz] = ?, [ZusKostenDM] = ?, [ZusKostenText] = ?, [EK] = ?, [Zeitansatz] = ?, [VKInclMwSt] = ?, [MaschinenGrpNr] = ?, [KzKasse] = ?, [VK3] = ?, [CuBasis] = ?, " &
                        "[KzMitarbeiterUmsatz] = ?, [LohnMin] = ?, [KzKostenintensiv] = ?, [EKFremd] = ?, [EKMasch] = ?, [Hersteller] = ?, [MaschNr] = ?, [MaschMin] = ?, [EKMaschProStd] = ?, [WerkzeugNr] = ?, [BemerkungenIntern] = ?, [ErlösGrp] = ?, [LohnGrp] = ?, [VKFremd] = ?, [VKMasch] = ?, " &
                        "[AufschlagFremd] = ?, [AufschlagMasch] = ?, [Kz35a] = ?, [EK2] = ?, [RabattVK3] = ?, [RabattEK2] = ?, [UnterGrp] = ?, [LegrVPEDruckinfo] = ?, [LangtextNr] = ?  " &
                        "WHERE IdentNr = ?"


                    ' Parameters follow the SET list order, because OleDb matches ? by position.
                    ' The order differs from Insert only in that IdentNr moves from first to last.
                    Using oCmd As New OleDbCommand(sSql, oConn)
                        oCmd.Parameters.Add("@Matchcode", OleDbType.VarChar).Value = c_left(Matchcode, 20)
                        oCmd.Parameters.Add("@EAN", OleDbType.VarChar).Value = c_left(EAN, 13)
                        oCmd.Parameters.Add("@WerksNr", OleDbType.VarChar).Value = c_left(WerksNr, 50)
                        oCmd.Parameters.Add("@LfKennz", OleDbType.VarChar).Value = c_left(LfKennz, 4)
                        oCmd.Parameters.Add("@ArtikelNr", OleDbType.VarChar).Value = c_left(ArtikelNr, 18)
                        oCmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = c_left(Grp, 20)
                        oCmd.Parameters.Add("@Kurztext1", OleDbType.VarChar).Value = c_left(Kurztext1, 40)
                        oCmd.Parameters.Add("@Kurztext2", OleDbType.VarChar).Value = c_left(Kurztext2, 40)
                        oCmd.Parameters.Add("@Bemerkungen", OleDbType.VarChar).Value = Bemerkungen
                        oCmd.Parameters.Add("@LangtextRtf", OleDbType.VarChar).Value = LangtextRtf
                        oCmd.Parameters.Add("@kzLangtext", OleDbType.Boolean).Value = kzLangtext
                        oCmd.Parameters.Add("@Langtext", OleDbType.VarChar).Value = Langtext
                        oCmd.Parameters.Add("@DimText", OleDbType.VarChar).Value = DimText
                        oCmd.Parameters.Add("@PE", OleDbType.Integer).Value = PE
                        oCmd.Parameters.Add("@VPE", OleDbType.Double).Value = VPE
                        oCmd.Parameters.Add("@pME", OleDbType.VarChar).Value = c_left(pME, 4)
                        oCmd.Parameters.Add("@CuRel", OleDbType.Integer).Value = CuRel
                        oCmd.Parameters.Add("@CuGewicht", OleDbType.Double).Value = CuGewicht
                        oCmd.Parameters.Add("@BruttoPreis", OleDbType.Double).Value = BruttoPreis
                        oCmd.Parameters.Add("@Rabatt", OleDbType.Double).Value = Rabatt
                        oCmd.Parameters.Add("@NettoPreis", OleDbType.Double).Value = NettoPreis
                        ' cmdPars_AddDate must add exactly one parameter here, the 22nd, matching
                        ' [Stand] in the SET list.
                        cmdPars_AddDate(oCmd, "Stand", Stand)
                        oCmd.Parameters.Add("@AutoUpdate", OleDbType.Boolean).Value = AutoUpdate
                        oCmd.Parameters.Add("@HWG", OleDbType.VarChar).Value = c_left(HWG, 3)
                        oCmd.Parameters.Add("@WG", OleDbType.VarChar).Value = c_left(WG, 10)
                        oCmd.Parameters.Add("@RG", OleDbType.VarChar).Value = c_left(RG, 4)
                        oCmd.Parameters.Add("@Kostenart", OleDbType.Integer).Value = Kostenart
                        oCmd.Parameters.Add("@VK1", OleDbType.Double).Value = VK1
                        oCmd.Parameters.Add("@VK2", OleDbType.Double).Value = VK2
                        oCmd.Parameters.Add("@KzFestpreis", OleDbType.Boolean).Value = KzFestpreis
                        oCmd.Parameters.Add("@AufschlagDM", OleDbType.Double).Value = AufschlagDM
                        oCmd.Parameters.Add("@Aufschlag", OleDbType.Double).Value = Aufschlag
                        oCmd.Parameters.Add("@KzCuAufschlag", OleDbType.Boolean).Value = KzCuAufschlag
                        oCmd.Parameters.Add("@TextKennz", OleDbType.Integer).Value = TextKennz
                        oCmd.Parameters.Add("@FormelID", OleDbType.Integer).Value = FormelID
                        oCmd.Parameters.Add("@BildID", OleDbType.Integer).Value = BildID
                        oCmd.Parameters.Add("@BildSize", OleDbType.Double).Value = BildSize
                        oCmd.Parameters.Add("@PosArt", OleDbType.VarChar).Value = c_left(PosArt, 10)
                        oCmd.Parameters.Add("@ZusKostensatz", OleDbType.Double).Value = ZusKostensatz
                        oCmd.Parameters.Add("@ZusKostenDM", OleDbType.Double).Value = ZusKostenDM
                        oCmd.Parameters.Add("@ZusKostenText", OleDbType.VarChar).Value = ZusKostenText
                        oCmd.Parameters.Add("@EK", OleDbType.Double).Value = EK
                        oCmd.Parameters.Add("@Zeitansatz", OleDbType.VarChar).Value = c_left(Zeitansatz, 20)
                        oCmd.Parameters.Add("@VKInclMwSt", OleDbType.Double).Value = VKInclMwSt
                        oCmd.Parameters.Add("@MaschinenGrpNr", OleDbType.VarChar).Value = c_left(MaschinenGrpNr, 20)
                        oCmd.Parameters.Add("@KzKasse", OleDbType.Boolean).Value = KzKasse
                        oCmd.Parameters.Add("@VK3", OleDbType.Double).Value = VK3
                        oCmd.Parameters.Add("@CuBasis", OleDbType.Double).Value = CuBasis
                        oCmd.Parameters.Add("@KzMitarbeiterUmsatz", OleDbType.Boolean).Value = KzMitarbeiterUmsatz
                        oCmd.Parameters.Add("@LohnMin", OleDbType.Double).Value = LohnMin
                        oCmd.Parameters.Add("@KzKostenintensiv", OleDbType.Boolean).Value = KzKostenintensiv
                        oCmd.Parameters.Add("@EKFremd", OleDbType.Double).Value = EKFremd
                        oCmd.Parameters.Add("@EKMasch", OleDbType.Double).Value = EKMasch
                        oCmd.Parameters.Add("@Hersteller", OleDbType.VarChar).Value = c_left(Hersteller, 20)
                        oCmd.Parameters.Add("@MaschNr", OleDbType.VarChar).Value = c_left(MaschNr, 20)
                        oCmd.Parameters.Add("@MaschMin", OleDbType.Double).Value = MaschMin
                        oCmd.Parameters.Add("@EKMaschProStd", OleDbType.Double).Value = EKMaschProStd
                        oCmd.Parameters.Add("@WerkzeugNr", OleDbType.VarChar).Value = c_left(WerkzeugNr, 20)
                        oCmd.Parameters.Add("@BemerkungenIntern", OleDbType.VarChar).Value = BemerkungenIntern
                        oCmd.Parameters.Add("@ErloesGrp", OleDbType.Integer).Value = ErloesGrp
                        oCmd.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = LohnGrp
                        oCmd.Parameters.Add("@VKFremd", OleDbType.Double).Value = VKFremd
                        oCmd.Parameters.Add("@VKMasch", OleDbType.Double).Value = VKMasch
                        oCmd.Parameters.Add("@AufschlagFremd", OleDbType.Double).Value = AufschlagFremd
                        oCmd.Parameters.Add("@AufschlagMasch", OleDbType.Double).Value = AufschlagMasch
                        oCmd.Parameters.Add("@Kz35a", OleDbType.Boolean).Value = Kz35a
                        oCmd.Parameters.Add("@EK2", OleDbType.Double).Value = EK2
                        oCmd.Parameters.Add("@RabattVK3", OleDbType.Double).Value = RabattVK3
                        oCmd.Parameters.Add("@RabattEK2", OleDbType.Double).Value = RabattEK2
                        oCmd.Parameters.Add("@UnterGrp", OleDbType.VarChar).Value = c_left(UnterGrp, 20)
                        oCmd.Parameters.Add("@LegrVPEDruckinfo", OleDbType.Double).Value = LegrVPEDruckinfo
                        oCmd.Parameters.Add("@LangtextNr", OleDbType.VarChar).Value = c_left(LangtextNr, 20)
                        ' Bound last for WHERE IdentNr = ? and, unlike in Insert, without c_left,
                        ' so it is compared exactly as the property holds it.
                        oCmd.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = IdentNr

                        Try
                            oConn.Open()
                            ' UPDATE returns no rows; the scalar is discarded and the number of
                            ' changed rows is not read.
                            oCmd.ExecuteScalar()
                            oConn.Close()
                            ' Also True when no row matched the key, since zero changed rows
                            ' raises no exception.
                            bRet = True
                        Catch ex As Exception
                            If oConn.State <> ConnectionState.Closed Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        ' False only when no connection was available or a step threw.
        Return bRet
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.Update "
        Dim bRet As Boolean = False

        Try
            Dim oConn As MySqlConnection = dbMaterial.getConnMySQL()

            If Not IsNothing(oConn) Then
                Using oConn
                    ' The ME column takes @pME and ErlösGrp takes @ErloesGrp, the same names
                    ' InsertMySQL uses.
                    Dim sSql As String = "UPDATE " & TableName & " SET  `Matchcode`=@Matchcode, `EAN`=@EAN, `WerksNr`=@WerksNr, `LfKennz`=@LfKennz, `ArtikelNr`=@ArtikelNr, `Grp`=@Grp, `Kurztext1`=@Kurztext1, `Kurztext2`=@Kurztext2, `Bemerkungen`=@Bemerkungen, `LangtextRtf`=@LangtextRtf, `kzLangtext`=@kzLangtext, `Langtext`=@Langtext, `DimText`=@DimText, `PE`=@PE, " &
                        "`VPE`=@VPE, `ME`=@pME, `CuRel`=@CuRel, `CuGewicht`=@CuGewicht, `BruttoPreis`=@BruttoPreis, `Rabatt`=@Rabatt, `NettoPreis`=@NettoPreis, `Stand`=@Stand, `AutoUpdate`=@AutoUpdate, `HWG`=@HWG, `WG`=@WG, `RG`=@RG, `Kostenart`=@Kostenart, `VK1`=@VK1, `VK2`=@VK2, `KzFestpreis`=@KzFestpreis, `AufschlagDM`=@AufschlagDM, `Aufschlag`=@Aufschlag, " &
                        "`KzCuAufschlag`=@KzCuAufschlag, `TextKennz`=@TextKennz, `FormelID`=@FormelID, `BildID`=@BildID, `BildSize`=@BildSize, `PosArt`=@PosArt, `ZusKostensatz`=@ZusKostensatz, `ZusKostenDM`=@ZusKostenDM, `ZusKostenText`=@ZusKostenText, `EK`=@EK, `Zeitansatz`=@Zeitansatz, `VKInclMwSt`=@VKInclMwSt, `MaschinenGrpNr`=@MaschinenGrpNr, `KzKasse`=@KzKasse, `VK3`=@VK3, `CuBasis`=@CuBasis, " &
                        "`KzMitarbeiterUmsatz`=@KzMitarbeiterUmsatz, `LohnMin`=@LohnMin, `KzKostenintensiv`=@KzKostenintensiv, `EKFremd`=@EKFremd, `EKMasch`=@EKMasch, `Hersteller`=@Hersteller, `MaschNr`=@MaschNr, `MaschMin`=@MaschMin, `EKMaschProStd`=@EKMaschProStd, `WerkzeugNr`=@WerkzeugNr, `BemerkungenIntern`=@BemerkungenIntern, `ErlösGrp`=@ErloesGrp, `LohnGrp`=@LohnGrp, `VKFremd`=@VKFremd, `VKMasch`=@VKMasch, " &
                        "`AufschlagFremd`=@AufschlagFremd, `AufschlagMasch`=@AufschlagMasch, `Kz35a`=@Kz35a, `EK2`=@EK2, `RabattVK3`=@RabattVK3, `RabattEK2`=@RabattEK2, `UnterGrp`=@UnterGrp, `LegrVPEDruckinfo`=@LegrVPEDruckinfo, `LangtextNr`=@LangtextNr  " &
                        "WHERE IdentNr = @IdentNr"

                    Using oCmd As New MySqlCommand(sSql, oConn)
                        oCmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 20))
                        oCmd.Parameters.AddWithValue("@EAN", c_left(EAN, 13))
                        oCmd.Parameters.AddWithValue("@WerksNr", c_left(WerksNr, 50))
                        oCmd.Parameters.AddWithValue("@LfKennz", c_left(LfKennz, 4))
                        oCmd.Parameters.AddWithValue("@ArtikelNr", c_left(ArtikelNr, 18))
                        oCmd.Parameters.AddWithValue("@Grp", c_left(Grp, 20))
                        oCmd.Parameters.AddWithValue("@Kurztext1", c_left(Kurztext1, 40))
                        oCmd.Parameters.AddWithValue("@Kurztext2", c_left(Kurztext2, 40))
                        oCmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        oCmd.Parameters.AddWithValue("@LangtextRtf", LangtextRtf)
                        oCmd.Parameters.AddWithValue("@kzLangtext", kzLangtext)
                        oCmd.Parameters.AddWithValue("@Langtext", Langtext)
                        oCmd.Parameters.AddWithValue("@DimText", DimText)
                        oCmd.Parameters.AddWithValue("@PE", PE)
                        oCmd.Parameters.AddWithValue("@VPE", VPE)
                        oCmd.Parameters.AddWithValue("@pME", c_left(pME, 4))
                        oCmd.Parameters.AddWithValue("@CuRel", CuRel)
                        oCmd.Parameters.AddWithValue("@CuGewicht", CuGewicht)
                        oCmd.Parameters.AddWithValue("@BruttoPreis", BruttoPreis)
                        oCmd.Parameters.AddWithValue("@Rabatt", Rabatt)
                        oCmd.Parameters.AddWithValue("@NettoPreis", NettoPreis)
                        ' Must provide the @Stand name used in the SET list.
                        cmdPars_AddDate(oCmd, "Stand", Stand)
                        oCmd.Parameters.AddWithValue("@AutoUpdate", AutoUpdate)
                        oCmd.Parameters.AddWithValue("@HWG", c_left(HWG, 3))
                        oCmd.Parameters.AddWithValue("@WG", c_left(WG, 10))
                        oCmd.Parameters.AddWithValue("@RG", c_left(RG, 4))
                        oCmd.Parameters.AddWithValue("@Kostenart", Kostenart)
                        oCmd.Parameters.AddWithValue("@VK1", VK1)
                        oCmd.Parameters.AddWithValue("@VK2", VK2)
                        oCmd.Parameters.AddWithValue("@KzFestpreis", KzFestpreis)
                        oCmd.Parameters.AddWithValue("@AufschlagDM", AufschlagDM)
                        oCmd.Parameters.AddWithValue("@Aufschlag", Aufschlag)
                        oCmd.Parameters.AddWithValue("@KzCuAufschlag", KzCuAufschlag)
                        oCmd.Parameters.AddWithValue("@TextKennz", TextKennz)
                        oCmd.Parameters.AddWithValue("@FormelID", FormelID)
                        oCmd.Parameters.AddWithValue("@BildID", BildID)
                        oCmd.Parameters.AddWithValue("@BildSize", BildSize)
                        oCmd.Parameters.AddWithValue("@PosArt", c_left(PosArt, 10))
                        oCmd.Parameters.AddWithValue("@ZusKostensatz", ZusKostensatz)
                        oCmd.Parameters.AddWithValue("@ZusKostenDM", ZusKostenDM)
                        oCmd.Parameters.AddWithValue("@ZusKostenText", ZusKostenText)
                        oCmd.Parameters.AddWithValue("@EK", EK)
                        oCmd.Parameters.AddWithValue("@Zeitansatz", c_left(Zeitansatz, 20))
                        oCmd.Parameters.AddWithValue("@VKInclMwSt", VKInclMwSt)
                        oCmd.Parameters.AddWithValue("@MaschinenGrpNr", c_left(MaschinenGrpNr, 20))
                        oCmd.Parameters.AddWithValue("@KzKasse", KzKasse)
                        oCmd.Parameters.AddWithValue("@VK3", VK3)
                        oCmd.Parameters.AddWithValue("@CuBasis", CuBasis)
                        oCmd.Parameters.AddWithValue("@KzMitarbeiterUmsatz", KzMitarbeiterUmsatz)
                        oCmd.Parameters.AddWithValue("@LohnMin", LohnMin)
                        oCmd.Parameters.AddWithValue("@KzKostenintensiv", KzKostenintensiv)
                        oCmd.Parameters.AddWithValue("@EKFremd", EKFremd)
                        oCmd.Parameters.AddWithValue("@EKMasch", EKMasch)
                        oCmd.Parameters.AddWithValue("@Hersteller", c_left(Hersteller, 20))
                        oCmd.Parameters.AddWithValue("@MaschNr", c_left(MaschNr, 20))
                        oCmd.Parameters.AddWithValue("@MaschMin", MaschMin)
                        oCmd.Parameters.AddWithValue("@EKMaschProStd", EKMaschProStd)
                        oCmd.Parameters.AddWithValue("@WerkzeugNr", c_left(WerkzeugNr, 20))
                        oCmd.Parameters.AddWithValue("@BemerkungenIntern", BemerkungenIntern)
                        ' Fills ErlösGrp through the placeholder without the umlaut.
                        oCmd.Parameters.AddWithValue("@ErloesGrp", ErloesGrp)
                        oCmd.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        oCmd.Parameters.AddWithValue("@VKFremd", VKFremd)
                        oCmd.Parameters.AddWithValue("@VKMasch", VKMasch)
                        oCmd.Parameters.AddWithValue("@AufschlagFremd", AufschlagFremd)
                        oCmd.Parameters.AddWithValue("@AufschlagMasch", AufschlagMasch)
                        oCmd.Parameters.AddWithValue("@Kz35a", Kz35a)
                        oCmd.Parameters.AddWithValue("@EK2", EK2)
                        oCmd.Parameters.AddWithValue("@RabattVK3", RabattVK3)
                        oCmd.Parameters.AddWithValue("@RabattEK2", RabattEK2)
                        oCmd.Parameters.AddWithValue("@UnterGrp", c_left(UnterGrp, 20))
                        oCmd.Parameters.AddWithValue("@LegrVPEDruckinfo", LegrVPEDruckinfo)
                        oCmd.Parameters.AddWithValue("@LangtextNr", c_left(LangtextNr, 20))
                        ' Key for WHERE only, bound without c_left as in the Access path.
                        oCmd.Parameters.AddWithValue("@IdentNr", IdentNr)

                        Try
                            oConn.Open()
                            ' As in the Access path, the result and the count of changed rows are
                            ' ignored.
                            oCmd.ExecuteScalar()
                            oConn.Close()
                            ' True also when no row had this IdentNr.
                            bRet = True
                        Catch ex As Exception
                            If oConn.State <> ConnectionState.Closed Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Deletes every row matching sFilter on the active backend. It returns True when the statement
    ''' ran, whether it removed zero, one or many rows, and it leaves this object's properties
    ''' unchanged.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.DeleteByFilter "
        Dim bRet As Boolean = False

        Try
            If dbMaterial.IsMySQL Then
                bRet = DeleteByFilterMySQL(sFilter)
            Else
                bRet = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        ' Stays False if the backend helper reported a failure or the dispatch threw.
        Return bRet
    End Function

    ''' <summary>
    ''' Access delete. sFilter is placed after WHERE verbatim, with no * to % conversion and no
    ''' quoting, so callers must escape values themselves, for example IdentNr = 'AB''12'.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.DeleteByFilterMySQL "
        Dim bRet As Boolean = False

        Try
            Dim oConn As OleDbConnection = dbMaterial.getConnOleDB()

            If Not IsNothing(oConn) Then
                Using oConn
                    ' An empty sFilter leaves a bare where at the end, which the database rejects
                    ' as a syntax error. The catch reports it and the method returns False, so an
                    ' empty filter never deletes the whole table.
                    Dim sSql As String = "Delete from " & TableName & " where " & sFilter

                    Using oCmd As New OleDbCommand(sSql, oConn)
                        Try
                            oConn.Open()
                            ' ExecuteScalar runs the DELETE; its result is ignored, and the number
                            ' of deleted rows is not reported.
                            oCmd.ExecuteScalar()
                            oConn.Close()
                            ' Reached when the DELETE ran, even if nothing matched.
                            bRet = True
                        Catch ex As Exception
                            ' Closes an open connection before msgError runs; Using disposes it in
                            ' any case.
                            If oConn.State <> ConnectionState.Closed Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        ' False only when no connection was available or a step threw.
        Return bRet
    End Function

    ''' <summary>
    ''' MySQL twin of DeleteByFilterAccess, with the same verbatim filter and the same result for an
    ''' empty filter.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim sMeth As String = "Function Tab_Artikel_Base.DeleteByFilterAccess "
        Dim bRet As Boolean = False

        Try
            Dim oConn As MySqlConnection = dbMaterial.getConnMySQL()

            If Not IsNothing(oConn) Then
                Using oConn
                    ' The filter is spliced in unchanged, exactly as on the Access side.
                    Dim sSql As String = "Delete  from " & TableName & " where " & sFilter

                    Using oCmd As New MySqlCommand(sSql, oConn)
                        Try
                            oConn.Open()
                            ' The result is ignored, and the number of deleted rows is not
                            ' reported.
                            oCmd.ExecuteScalar()
                            oConn.Close()
                            ' Reached when the DELETE ran, even if nothing matched.
                            bRet = True
                        Catch ex As Exception
                            If oConn.State <> ConnectionState.Closed Then oConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        ' False only when no connection was available or a step threw.
        Return bRet
    End Function

End Class
