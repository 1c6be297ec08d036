Option Compare Text

Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports MySql.Data
Imports Google.Apis.Calendar.v3.Data

#Region "TabImp"
''' <summary>
''' MustInherit, so only derived classes are created; they reach the two constructors here. Each
''' instance holds one position row: the properties mirror the row's columns, and Read, Insert,
''' Update and DeleteByFilter move them to and from the table named by TableName on whichever
''' backend dbBeleg points to.
''' </summary>
Public MustInherit Class Tab_AuftragPos_Base
    ''' <summary>
    ''' Set only by Init from its argument; together with Zus it yields TableName, and it picks the
    ''' database group in Init's Select Case.
    ''' </summary>
    Public Property Belegart As String = ""
    ''' <summary>
    ''' Connection source for every query. Each public method asks it whether it is MySQL and then
    ''' calls it for a connection of the matching provider type.
    ''' </summary>
    Public Property dbBeleg As DB
    ''' <summary>
    ''' Suffix appended to Belegart when Init builds TableName. Changing it after construction has
    ''' no effect until Init runs again.
    ''' </summary>
    Public Property Zus As String = "Pos"
    ''' <summary>
    ''' Left empty for any Belegart that Init's Select Case does not match.
    ''' </summary>
    Public Property DBGrp As String = ""
    ''' <summary>
    ''' Spliced unquoted into every SELECT, INSERT, UPDATE and DELETE statement, so it must be a
    ''' plain table name valid on both backends.
    ''' </summary>
    Public Property TableName As String = ""

    ''' <summary>
    ''' Result flag of the last read. The backend readers set it to True before querying and back to
    ''' False only after a row has been loaded, so it stays True when there is no row, no connection
    ''' or an error.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key of the row. Insert never writes it, so after Insert this object keeps whatever PosiD it
    ''' already had. Update uses it as the only WHERE condition, and Read sets it to the requested
    ''' id before querying.
    ''' </summary>
    Public Property PosiD As Integer = 0
    Public Property TiteliD As Integer = 0
    Public Property PosNrInt As Integer = 0
    Public Property UPosNr As Integer = 0
    Public Property ParentID As Integer = 0
    Public Property KzKalk As Boolean = False
    Public Property PosNr As String = ""
    Public Property PosArt As String = ""
    Public Property IdentNr As String = ""
    Public Property ArtikelNr As String = ""
    Public Property Text As String = ""
    Public Property TextSpeicher As String = ""
    Public Property KzText As Boolean = False
    Public Property LohnGrp As Integer = 0
    Public Property LohnProStd As Double = 0
    Public Property LohnMin As Double = 0
    Public Property CuRel As Integer = 0
    Public Property CuGewicht As Double = 0
    Public Property EKohneCU As Double = 0
    Public Property EKMat As Double = 0
    Public Property EKLohn As Double = 0
    Public Property EK As Double = 0
    Public Property AufschlagMat As Double = 0
    Public Property AufschlagLohn As Double = 0
    Public Property Aufschlag As Double = 0
    Public Property VKMat As Double = 0
    Public Property VKLohn As Double = 0
    Public Property VK As Double = 0
    Public Property VKinclMwSt As Double = 0
    Public Property pME As String = ""
    Public Property PE As Integer = 0
    Public Property VPE As Double = 0
    Public Property Menge As Double = 0
    Public Property Kostenart As Integer = 0
    Public Property KzCuAufschlag As Boolean = False
    Public Property VKListe As Double = 0
    Public Property RG As String = ""
    Public Property KdnRabatt As Double = 0
    Public Property FormelID As Integer = 0
    Public Property BildID As Integer = 0
    Public Property BildSize As Double = 0
    Public Property KzAufm As Boolean = False
    Public Property LfKennz As String = ""
    Public Property VKinclMwStListe As Double = 0
    Public Property WerkzeugNr As String = ""
    Public Property WerkzeugKosten As Double = 0
    Public Property A As Double = 0
    Public Property B As Double = 0
    Public Property C As Double = 0
    Public Property D As Double = 0
    Public Property VKListe2 As Double = 0
    Public Property CuBasis As Double = 0
    Public Property PosAufschlag As Double = 0
    Public Property PosUmsatzMitarbeiter As Double = 0
    Public Property Zeile As String = ""
    Public Property EKFremd As Double = 0
    Public Property EKMasch As Double = 0
    Public Property AufschlagFremd As Double = 0
    Public Property AufschlagMasch As Double = 0
    Public Property VKFremd As Double = 0
    Public Property VKMasch As Double = 0
    Public Property MaschNr As String = ""
    Public Property MaschMin As Double = 0
    Public Property EKMaschProStd As Double = 0
    Public Property KzPos35a As Boolean = False
    Public Property PosBetrag35a As Double = 0
    Public Property Betrag35a As Double = 0
    Public Property RabattMat1 As Double = 0
    ''' <summary>
    ''' Stored in the column posGUID. Insert and Update pass it through modAf.c_left with a length
    ''' of 36 before binding it.
    ''' </summary>
    Public Property posGUID As String = ""

    ''' <summary>
    ''' Only sets up the table and backend; all row properties keep their declared defaults (0, ""
    ''' or False) until Read or the caller fills them.
    ''' </summary>
    Public Sub New(sBelegart As String)
        Init(sBelegart)
    End Sub
    ''' <summary>
    ''' Sets up the backend and then loads the row with the given PosiD into this object.
    ''' </summary>
    Public Sub New(sBelegart As String, _PosiD As Integer)
        Dim sFN As String = "Sub Tab_AuftragPos_Base.new " & _PosiD
        ' Any error from Init or Read is reported through msgError instead of being thrown, so the
        ' object is still created. Callers must check NoMatch to learn whether the row was found.
        Try
            Init(sBelegart)
            PosiD = _PosiD
            ' Its Boolean result is discarded here; the outcome is left in NoMatch.
            Read(PosiD)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Must run before any read or write, because TableName and dbBeleg are set only here. Both
    ''' constructors call it first.
    ''' </summary>
    Public Sub Init(ByVal sBelegart As String)
        Dim sFN As String = "Sub Tab_Auftrag_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            ' Example: "Auftrag" with the default Zus "Pos" gives the table AuftragPos, and
            ' "WaBericht" gives WaBerichtPos.
            TableName = Belegart & Zus
            ' Option Compare Text makes this comparison case-insensitive, so "auftrag" also
            ' selects the first branch. Any other value leaves DBGrp empty and dbBeleg unassigned,
            ' and later calls then fail at dbBeleg.IsMySQL.
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    ' DB_Check_Init runs for the group before the module-level database object is
                    ' taken, so dbBeleg is assigned only after that call returns.
                    DB_Check_Init(DBGrp)
                    ' dbBeleg refers to the same object as dbAuftrag, so every instance of this
                    ' type with this Belegart shares it.
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    DB_Check_Init(DBGrp)
                    ' The "WaBericht" branch uses the "Wartung" group and its database object
                    ' instead of the Auftrag ones.
                    dbBeleg = dbWartung
            End Select
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Loads one row by its key. It builds an equality filter and delegates to ReadByFilter. The
    ''' result is True when a row was found and False otherwise.
    ''' </summary>
    Public Function Read(ByVal _PosiD As Integer) As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.Read " & _PosiD
        Try
            ' Set before querying, so PosiD shows the requested id even when no row matches. A
            ' successful read overwrites it with the stored value.
            PosiD = _PosiD
            ' The integer is concatenated as text. For example, 42 gives the filter "PosiD = 42",
            ' which is valid on both backends.
            Dim sFilter As String = "PosiD = " & PosiD & ""
            Call ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' Reads the flag rather than ReadByFilter's return value. If an exception is thrown before
        ' a backend reader resets NoMatch, this returns the flag left by the previous read.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Loads the first row that matches a caller-supplied WHERE condition and optional ORDER BY
    ''' text. The sort order decides which row wins when several match.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.ReadByFilter " & sFilter
        Try

            ' Picks the provider-specific reader. The two readers build the same SELECT and load
            ' the same columns and differ only in the ADO.NET classes they use.
            If dbBeleg.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If


        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' True only when a row was loaded. On False the properties, except in the cases described
        ' in the readers, still hold their earlier values.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' OLE DB version of ReadByFilter. It loads at most one row into the properties and returns Not
    ''' NoMatch.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.ReadByFilterAccess " & sFilter
        Try
            ' Reset first so that every early exit (no connection, empty result, error) reports no
            ' match.
            NoMatch = True
            ' When the source returns Nothing, the If below skips all work and the method returns
            ' False through NoMatch.
            Dim conn As OleDbConnection = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                ' The connection obtained from dbBeleg is disposed when this block ends, so it is
                ' used only for this one query.
                Using conn
                    ' Example: with TableName "AuftragPos", filter "PosiD = 42" and order
                    ' "PosNrInt", the statement becomes SELECT * FROM AuftragPos WHERE PosiD = 42
                    ' ORDER BY PosNrInt.
                    Dim strSQL = "SELECT * FROM " & TableName
                    ' Len returns the character count, and any nonzero count converts to True. An
                    ' empty filter therefore selects the whole table and loads its first row.
                    If Len(sFilter) Then
                        ' Every asterisk in the filter becomes a percent sign, wherever it
                        ' appears. For example, ArtikelNr LIKE 'AB*' is sent as ArtikelNr LIKE
                        ' 'AB%'. The rest of the text is spliced in as given.
                        sFilter = Replace(sFilter, "*", "%")
                        strSQL = strSQL & " WHERE " & sFilter
                    End If
                    ' The sort text is appended verbatim after ORDER BY. Column names in it must
                    ' follow the backend's quoting rules.
                    If (Len(sOrderBy)) Then strSQL = strSQL & " ORDER BY " & sOrderBy

                    ' The filter and sort text are part of the command text itself, so this
                    ' command binds no parameters.
                    Using cmd As OleDbCommand = New OleDbCommand(strSQL, conn)
                        Try
                            ' Open and execution errors are caught by the inner handler and
                            ' reported there. In that case NoMatch stays True.
                            conn.Open()
                            Dim reader As OleDbDataReader = cmd.ExecuteReader()
                            ' The loop body ends with Exit While, so at most the first row is
                            ' read. Any further matching rows are ignored.
                            While reader.Read

                                ' Each column is read by name through the col_* helpers chosen by
                                ' property type: col_int, col_bool, col_Str or col_dbl. If one of
                                ' them throws part way through, the properties already assigned
                                ' keep their new values while NoMatch stays True.
                                PosiD = col_int(reader, "PosiD")

                                TiteliD = col_int(reader, "TiteliD")
                                PosNrInt = col_int(reader, "PosNrInt")
                                UPosNr = col_int(reader, "UPosNr")
                                ParentID = col_int(reader, "ParentID")
                                KzKalk = col_bool(reader, "KzKalk")
                                PosNr = col_Str(reader, "PosNr", 0)
                                PosArt = col_Str(reader, "PosArt", 0)
                                IdentNr = col_Str(reader, "IdentNr", 0)
                                ArtikelNr = col_Str(reader, "ArtikelNr", 0)
                                Text = col_Str(reader, "Text", 0)
                                TextSpeicher = col_Str(reader, "TextSpeicher", 0)
                                KzText = col_bool(reader, "KzText")
                                LohnGrp = col_int(reader, "LohnGrp")
                                LohnProStd = col_dbl(reader, "LohnProStd")
                                LohnMin = col_dbl(reader, "LohnMin")
                                CuRel = col_int(reader, "CuRel")
                                CuGewicht = col_dbl(reader, "CuGewicht")
                                EKohneCU = col_dbl(reader, "EKohneCU")
                                EKMat = col_dbl(reader, "EKMat")
                                EKLohn = col_dbl(reader, "EKLohn")
                                EK = col_dbl(reader, "EK")
                                AufschlagMat = col_dbl(reader, "AufschlagMat")
                                AufschlagLohn = col_dbl(reader, "AufschlagLohn")
                                Aufschlag = col_dbl(reader, "Aufschlag")
                                VKMat = col_dbl(reader, "VKMat")
                                VKLohn = col_dbl(reader, "VKLohn")
                                VK = col_dbl(reader, "VK")
                                VKinclMwSt = col_dbl(reader, "VKinclMwSt")
                                ' The property pME is filled from the column named ME.
                                pME = col_Str(reader, "ME", 0)
                                PE = col_int(reader, "PE")
                                VPE = col_dbl(reader, "VPE")
                                Menge = col_dbl(reader, "Menge")
                                Kostenart = col_int(reader, "Kostenart")
                                KzCuAufschlag = col_bool(reader, "KzCuAufschlag")
                                VKListe = col_dbl(reader, "VKListe")
                                RG = col_Str(reader, "RG", 0)
                                KdnRabatt = col_dbl(reader, "KdnRabatt")
                                FormelID = col_int(reader, "FormelID")
                                BildID = col_int(reader, "BildID")
                                BildSize = col_dbl(reader, "BildSize")
                                KzAufm = col_bool(reader, "KzAufm")
                                LfKennz = col_Str(reader, "LfKennz", 0)
                                VKinclMwStListe = col_dbl(reader, "VKinclMwStListe")
                                WerkzeugNr = col_Str(reader, "WerkzeugNr", 0)
                                WerkzeugKosten = col_dbl(reader, "WerkzeugKosten")
                                A = col_dbl(reader, "A")
                                B = col_dbl(reader, "B")
                                C = col_dbl(reader, "C")
                                D = col_dbl(reader, "D")
                                VKListe2 = col_dbl(reader, "VKListe2")
                                CuBasis = col_dbl(reader, "CuBasis")
                                PosAufschlag = col_dbl(reader, "PosAufschlag")
                                PosUmsatzMitarbeiter = col_dbl(reader, "PosUmsatzMitarbeiter")
                                Zeile = col_Str(reader, "Zeile", 0)
                                EKFremd = col_dbl(reader, "EKFremd")
                                EKMasch = col_dbl(reader, "EKMasch")
                                AufschlagFremd = col_dbl(reader, "AufschlagFremd")
                                AufschlagMasch = col_dbl(reader, "AufschlagMasch")
                                VKFremd = col_dbl(reader, "VKFremd")
                                VKMasch = col_dbl(reader, "VKMasch")
                                MaschNr = col_Str(reader, "MaschNr", 0)
                                MaschMin = col_dbl(reader, "MaschMin")
                                EKMaschProStd = col_dbl(reader, "EKMaschProStd")
                                KzPos35a = col_bool(reader, "KzPos35a")
                                PosBetrag35a = col_dbl(reader, "PosBetrag35a")
                                Betrag35a = col_dbl(reader, "Betrag35a")
                                RabattMat1 = col_dbl(reader, "RabattMat1")
                                posGUID = col_Str(reader, "posGUID", 0)
                                ' Cleared only after every column has been copied, so NoMatch =
                                ' False means the whole row was loaded.
                                NoMatch = False
                                ' Leaves the loop after the first row. The ORDER BY supplied by
                                ' the caller therefore decides which row is returned.
                                Exit While
                            End While
                            ' Reached only when reading succeeded. On an exception, the enclosing
                            ' Using blocks still dispose the command and the connection.
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try

                    End Using
                End Using

            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' The same flag that ReadByFilter returns to its caller.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' MySQL version of ReadByFilter. Its statement text, wildcard replacement, column mapping and
    ''' single-row rule are the same as in ReadByFilterAccess.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.Read " & _PosiD
        Try
            ' As in the OLE DB reader, the flag starts at True so every path that loads no row
            ' reports a miss.
            NoMatch = True
            ' A missing connection skips the query and leaves NoMatch True.
            Dim conn As MySqlConnection = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    ' Same text as the OLE DB version. Because the filter is spliced in directly,
                    ' any quoting inside it must be MySQL syntax, such as backticks rather than
                    ' square brackets.
                    Dim strSQL = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' The same asterisk-to-percent replacement as the OLE DB reader, so
                        ' callers can use the same filter strings with either backend.
                        sFilter = Replace(sFilter, "*", "%")
                        strSQL = strSQL & " WHERE " & sFilter
                    End If
                    If (Len(sOrderBy)) Then strSQL = strSQL & " ORDER BY " & sOrderBy

                    Using cmd As MySqlCommand = New MySqlCommand(strSQL, conn)
                        Try
                            conn.Open()
                            Dim reader As MySqlDataReader = cmd.ExecuteReader()
                            ' Only the first row is read: the loop ends with Exit While after the
                            ' column copy.
                            While reader.Read

                                PosiD = col_int(reader, "PosiD")

                                TiteliD = col_int(reader, "TiteliD")
                                PosNrInt = col_int(reader, "PosNrInt")
                                UPosNr = col_int(reader, "UPosNr")
                                ParentID = col_int(reader, "ParentID")
                                KzKalk = col_bool(reader, "KzKalk")
                                PosNr = col_Str(reader, "PosNr", 0)
                                PosArt = col_Str(reader, "PosArt", 0)
                                IdentNr = col_Str(reader, "IdentNr", 0)
                                ArtikelNr = col_Str(reader, "ArtikelNr", 0)
                                Text = col_Str(reader, "Text", 0)
                                TextSpeicher = col_Str(reader, "TextSpeicher", 0)
                                KzText = col_bool(reader, "KzText")
                                LohnGrp = col_int(reader, "LohnGrp")
                                LohnProStd = col_dbl(reader, "LohnProStd")
                                LohnMin = col_dbl(reader, "LohnMin")
                                CuRel = col_int(reader, "CuRel")
                                CuGewicht = col_dbl(reader, "CuGewicht")
                                EKohneCU = col_dbl(reader, "EKohneCU")
                                EKMat = col_dbl(reader, "EKMat")
                                EKLohn = col_dbl(reader, "EKLohn")
                                EK = col_dbl(reader, "EK")
                                AufschlagMat = col_dbl(reader, "AufschlagMat")
                                AufschlagLohn = col_dbl(reader, "AufschlagLohn")
                                Aufschlag = col_dbl(reader, "Aufschlag")
                                VKMat = col_dbl(reader, "VKMat")
                                VKLohn = col_dbl(reader, "VKLohn")
                                VK = col_dbl(reader, "VK")
                                VKinclMwSt = col_dbl(reader, "VKinclMwSt")
                                ' As on the OLE DB path, the column ME fills pME.
                                pME = col_Str(reader, "ME", 0)
                                PE = col_int(reader, "PE")
                                VPE = col_dbl(reader, "VPE")
                                Menge = col_dbl(reader, "Menge")
                                Kostenart = col_int(reader, "Kostenart")
                                KzCuAufschlag = col_bool(reader, "KzCuAufschlag")
                                VKListe = col_dbl(reader, "VKListe")
                                RG = col_Str(reader, "RG", 0)
                                KdnRabatt = col_dbl(reader, "KdnRabatt")
                                FormelID = col_int(reader, "FormelID")
                                BildID = col_int(reader, "BildID")
                                BildSize = col_dbl(reader, "BildSize")
                                KzAufm = col_bool(reader, "KzAufm")
                                LfKennz = col_Str(reader, "LfKennz", 0)
                                VKinclMwStListe = col_dbl(reader, "VKinclMwStListe")
                                WerkzeugNr = col_Str(reader, "WerkzeugNr", 0)
                                WerkzeugKosten = col_dbl(reader, "WerkzeugKosten")
                                A = col_dbl(reader, "A")
                                B = col_dbl(reader, "B")
                                C = col_dbl(reader, "C")
                                D = col_dbl(reader, "D")
                                VKListe2 = col_dbl(reader, "VKListe2")
                                CuBasis = col_dbl(reader, "CuBasis")
                                PosAufschlag = col_dbl(reader, "PosAufschlag")
                                PosUmsatzMitarbeiter = col_dbl(reader, "PosUmsatzMitarbeiter")
                                Zeile = col_Str(reader, "Zeile", 0)
                                EKFremd = col_dbl(reader, "EKFremd")
                                EKMasch = col_dbl(reader, "EKMasch")
                                AufschlagFremd = col_dbl(reader, "AufschlagFremd")
                                AufschlagMasch = col_dbl(reader, "AufschlagMasch")
                                VKFremd = col_dbl(reader, "VKFremd")
                                VKMasch = col_dbl(reader, "VKMasch")
                                MaschNr = col_Str(reader, "MaschNr", 0)
                                MaschMin = col_dbl(reader, "MaschMin")
                                EKMaschProStd = col_dbl(reader, "EKMaschProStd")
                                KzPos35a = col_bool(reader, "KzPos35a")
                                PosBetrag35a = col_dbl(reader, "PosBetrag35a")
                                Betrag35a = col_dbl(reader, "Betrag35a")
                                RabattMat1 = col_dbl(reader, "RabattMat1")
                                posGUID = col_Str(reader, "posGUID", 0)
                                ' Cleared only after the complete copy has run.
                                NoMatch = False
                                Exit While
                            End While
                            ' Closed explicitly on success. The outer Using disposes the
                            ' connection on both paths.
                            conn.Close()
                        Catch ex As Exception
                            ' Errors are reported here and not rethrown. The caller sees only
                            ' NoMatch = True.
                            msgError(ex, "")
                        End Try

                    End Using
                End Using

            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' Mirrors ReadByFilterAccess: True only when a full row was copied.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Adds the current property values as a new row on the active backend. It returns True when
    ''' the statement ran without an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.Insert "
        ' Stays False when the backend call throws or returns False.
        Dim bErg As Boolean = False
        Try
            ' The same backend switch as ReadByFilter. Both insert methods bind the same property
            ' values and pass the same string values through modAf.c_left.
            If dbBeleg.IsMySQL Then
                bErg = InsertMySQL()
            Else
                bErg = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' The new key is not read back, so PosiD is unchanged after a successful insert. Call Read
        ' or ReadByFilter to get the stored row.
        Return bErg
    End Function
    ''' <summary>
    ''' OLE DB insert: it writes every row property except PosiD, in declaration order.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.InsertAccess "
        Dim bErg As Boolean = False
        Try
            ' With no connection, nothing is inserted and the method returns False without
            ' reporting an error.
            Dim conn As OleDbConnection = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn
                    ' OLE DB parameters are positional: each ? is filled by the parameter at the
                    ' same index, whatever its name. The Add calls below must therefore stay in
                    ' exactly the order of this column list.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([TiteliD], [PosNrInt], [UPosNr], [ParentID], [KzKalk], [PosNr], [PosArt], [IdentNr], [ArtikelNr], [Text], [TextSpeicher], [KzText], [LohnGrp], [LohnProStd], [LohnMin], [CuRel], [CuGewicht], [EKohneCU], [EKMat], [EKLohn], [EK], [AufschlagMat], [AufschlagLohn], [Aufschlag], [VKMat], [VKLohn], [VK], [VKinclMwSt], [ME], [PE], [VPE], [Menge], [Kostenart], [KzCuAufschlag], [VKListe], [RG], [KdnRabatt], [FormelID], [BildID], [BildSize], [KzAufm], [LfKennz], [VKinclMwStListe], [WerkzeugNr], [WerkzeugKosten], [A], [B], [C], [D], [VKListe2], [CuBasis], [PosAufschlag], [PosUmsatzMitarbeiter], [Zeile], [EKFremd], [EKMasch], [AufschlagFremd], [AufschlagMasch], [VKFremd], [VKMasch], [MaschNr], [MaschMin], [EKMaschProStd], [KzPos35a], [PosBetrag35a], [Betrag35a], [RabattMat1], [posGUID]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    ' The command is disposed by Using even when execution fails.
                    Using cmd = New OleDbCommand(sSQL, conn)
                        ' The "@" names only label the parameters for OLE DB. Binding follows the
                        ' order of the Add calls, and each OleDbType matches the property's .NET
                        ' type.
                        cmd.Parameters.Add("@TiteliD", OleDbType.Integer).Value = TiteliD
                        cmd.Parameters.Add("@PosNrInt", OleDbType.Integer).Value = PosNrInt
                        cmd.Parameters.Add("@UPosNr", OleDbType.Integer).Value = UPosNr
                        cmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = ParentID
                        cmd.Parameters.Add("@KzKalk", OleDbType.Boolean).Value = KzKalk
                        ' String columns with a fixed size are passed through modAf.c_left with a
                        ' length argument (10 here, 20 for IdentNr, 18 for ArtikelNr, 4 for ME, RG
                        ' and LfKennz, 80 for Zeile, 36 for posGUID). The insert, update and MySQL
                        ' paths all use the same lengths.
                        cmd.Parameters.Add("@PosNr", OleDbType.VarChar).Value = modAf.c_left(PosNr, 10)
                        cmd.Parameters.Add("@PosArt", OleDbType.VarChar).Value = modAf.c_left(PosArt, 10)
                        cmd.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = modAf.c_left(IdentNr, 20)
                        cmd.Parameters.Add("@ArtikelNr", OleDbType.VarChar).Value = modAf.c_left(ArtikelNr, 18)
                        ' Text and TextSpeicher are bound unchanged, without a length argument.
                        cmd.Parameters.Add("@Text", OleDbType.VarChar).Value = Text
                        cmd.Parameters.Add("@TextSpeicher", OleDbType.VarChar).Value = TextSpeicher
                        cmd.Parameters.Add("@KzText", OleDbType.Boolean).Value = KzText
                        cmd.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = LohnGrp
                        cmd.Parameters.Add("@LohnProStd", OleDbType.Double).Value = LohnProStd
                        cmd.Parameters.Add("@LohnMin", OleDbType.Double).Value = LohnMin
                        cmd.Parameters.Add("@CuRel", OleDbType.Integer).Value = CuRel
                        cmd.Parameters.Add("@CuGewicht", OleDbType.Double).Value = CuGewicht
                        cmd.Parameters.Add("@EKohneCU", OleDbType.Double).Value = EKohneCU
                        cmd.Parameters.Add("@EKMat", OleDbType.Double).Value = EKMat
                        cmd.Parameters.Add("@EKLohn", OleDbType.Double).Value = EKLohn
                        cmd.Parameters.Add("@EK", OleDbType.Double).Value = EK
                        cmd.Parameters.Add("@AufschlagMat", OleDbType.Double).Value = AufschlagMat
                        cmd.Parameters.Add("@AufschlagLohn", OleDbType.Double).Value = AufschlagLohn
                        cmd.Parameters.Add("@Aufschlag", OleDbType.Double).Value = Aufschlag
                        cmd.Parameters.Add("@VKMat", OleDbType.Double).Value = VKMat
                        cmd.Parameters.Add("@VKLohn", OleDbType.Double).Value = VKLohn
                        cmd.Parameters.Add("@VK", OleDbType.Double).Value = VK
                        cmd.Parameters.Add("@VKinclMwSt", OleDbType.Double).Value = VKinclMwSt
                        ' The 29th parameter, bound to the column ME. The statement reads only its
                        ' position, so the label pME does not matter.
                        cmd.Parameters.Add("@pME", OleDbType.VarChar).Value = modAf.c_left(pME, 4)
                        cmd.Parameters.Add("@PE", OleDbType.Integer).Value = PE
                        cmd.Parameters.Add("@VPE", OleDbType.Double).Value = VPE
                        cmd.Parameters.Add("@Menge", OleDbType.Double).Value = Menge
                        cmd.Parameters.Add("@Kostenart", OleDbType.Integer).Value = Kostenart
                        cmd.Parameters.Add("@KzCuAufschlag", OleDbType.Boolean).Value = KzCuAufschlag
                        cmd.Parameters.Add("@VKListe", OleDbType.Double).Value = VKListe
                        cmd.Parameters.Add("@RG", OleDbType.VarChar).Value = modAf.c_left(RG, 4)
                        cmd.Parameters.Add("@KdnRabatt", OleDbType.Double).Value = KdnRabatt
                        cmd.Parameters.Add("@FormelID", OleDbType.Integer).Value = FormelID
                        cmd.Parameters.Add("@BildID", OleDbType.Integer).Value = BildID
                        cmd.Parameters.Add("@BildSize", OleDbType.Double).Value = BildSize
                        cmd.Parameters.Add("@KzAufm", OleDbType.Boolean).Value = KzAufm
                        cmd.Parameters.Add("@LfKennz", OleDbType.VarChar).Value = modAf.c_left(LfKennz, 4)
                        cmd.Parameters.Add("@VKinclMwStListe", OleDbType.Double).Value = VKinclMwStListe
                        cmd.Parameters.Add("@WerkzeugNr", OleDbType.VarChar).Value = modAf.c_left(WerkzeugNr, 20)
                        cmd.Parameters.Add("@WerkzeugKosten", OleDbType.Double).Value = WerkzeugKosten
                        cmd.Parameters.Add("@A", OleDbType.Double).Value = A
                        cmd.Parameters.Add("@B", OleDbType.Double).Value = B
                        cmd.Parameters.Add("@C", OleDbType.Double).Value = C
                        cmd.Parameters.Add("@D", OleDbType.Double).Value = D
                        cmd.Parameters.Add("@VKListe2", OleDbType.Double).Value = VKListe2
                        cmd.Parameters.Add("@CuBasis", OleDbType.Double).Value = CuBasis
                        cmd.Parameters.Add("@PosAufschlag", OleDbType.Double).Value = PosAufschlag
                        cmd.Parameters.Add("@PosUmsatzMitarbeiter", OleDbType.Double).Value = PosUmsatzMitarbeiter
                        cmd.Parameters.Add("@Zeile", OleDbType.VarChar).Value = modAf.c_left(Zeile, 80)
                        cmd.Parameters.Add("@EKFremd", OleDbType.Double).Value = EKFremd
                        cmd.Parameters.Add("@EKMasch", OleDbType.Double).Value = EKMasch
                        cmd.Parameters.Add("@AufschlagFremd", OleDbType.Double).Value = AufschlagFremd
                        cmd.Parameters.Add("@AufschlagMasch", OleDbType.Double).Value = AufschlagMasch
                        cmd.Parameters.Add("@VKFremd", OleDbType.Double).Value = VKFremd
                        cmd.Parameters.Add("@VKMasch", OleDbType.Double).Value = VKMasch
                        cmd.Parameters.Add("@MaschNr", OleDbType.VarChar).Value = modAf.c_left(MaschNr, 20)
                        cmd.Parameters.Add("@MaschMin", OleDbType.Double).Value = MaschMin
                        cmd.Parameters.Add("@EKMaschProStd", OleDbType.Double).Value = EKMaschProStd
                        cmd.Parameters.Add("@KzPos35a", OleDbType.Boolean).Value = KzPos35a
                        cmd.Parameters.Add("@PosBetrag35a", OleDbType.Double).Value = PosBetrag35a
                        cmd.Parameters.Add("@Betrag35a", OleDbType.Double).Value = Betrag35a
                        cmd.Parameters.Add("@RabattMat1", OleDbType.Double).Value = RabattMat1
                        ' Last parameter, matching the last column in the list. Any column added
                        ' to the statement needs its parameter at the same position here.
                        cmd.Parameters.Add("@posGUID", OleDbType.VarChar).Value = modAf.c_left(posGUID, 36)
                        ' The open, execute and close steps are guarded together, so a failing
                        ' insert is reported and turns into a False result.
                        Try
                            conn.Open()
                            ' ExecuteScalar is used only to run the statement, and its return
                            ' value is discarded. Success means that no exception occurred.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' Set only after Close, so a failure while closing also yields False.
                            bErg = True
                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so any other state converts to True and
                            ' the connection is closed before the error is reported.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' False for a missing connection or any exception, otherwise True.
        Return bErg
    End Function
    ''' <summary>
    ''' MySQL insert: it writes the same columns and values as InsertAccess, but binds them by name.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.InsertMySQL "
        Dim bErg As Boolean = False
        Try
            Dim conn As MySqlConnection = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    ' The MySQL provider matches placeholders by name. The order of the
                    ' AddWithValue calls is free, but each placeholder needs a parameter with the
                    ' same name. The column ME takes the value of @pME.
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`TiteliD`, `PosNrInt`, `UPosNr`, `ParentID`, `KzKalk`, `PosNr`, `PosArt`, `IdentNr`, `ArtikelNr`, `Text`, `TextSpeicher`, `KzText`, `LohnGrp`, `LohnProStd`, `LohnMin`, `CuRel`, `CuGewicht`, `EKohneCU`, `EKMat`, `EKLohn`, `EK`, `AufschlagMat`, `AufschlagLohn`, `Aufschlag`, `VKMat`, `VKLohn`, `VK`, `VKinclMwSt`, `ME`, `PE`, `VPE`, `Menge`, `Kostenart`, `KzCuAufschlag`, `VKListe`, `RG`, `KdnRabatt`, `FormelID`, `BildID`, `BildSize`, `KzAufm`, `LfKennz`, `VKinclMwStListe`, `WerkzeugNr`, `WerkzeugKosten`, `A`, `B`, `C`, `D`, `VKListe2`, `CuBasis`, `PosAufschlag`, `PosUmsatzMitarbeiter`, `Zeile`, `EKFremd`, `EKMasch`, `AufschlagFremd`, `AufschlagMasch`, `VKFremd`, `VKMasch`, `MaschNr`, `MaschMin`, `EKMaschProStd`, `KzPos35a`, `PosBetrag35a`, `Betrag35a`, `RabattMat1`, `posGUID`) VALUES (@TiteliD, @PosNrInt, @UPosNr, @ParentID, @KzKalk, @PosNr, @PosArt, @IdentNr, @ArtikelNr, @Text, @TextSpeicher, @KzText, @LohnGrp, @LohnProStd, @LohnMin, @CuRel, @CuGewicht, @EKohneCU, @EKMat, @EKLohn, @EK, @AufschlagMat, @AufschlagLohn, @Aufschlag, @VKMat, @VKLohn, @VK, @VKinclMwSt, @pME, @PE, @VPE, @Menge, @Kostenart, @KzCuAufschlag, @VKListe, @RG, @KdnRabatt, @FormelID, @BildID, @BildSize, @KzAufm, @LfKennz, @VKinclMwStListe, @WerkzeugNr, @WerkzeugKosten, @A, @B, @C, @D, @VKListe2, @CuBasis, @PosAufschlag, @PosUmsatzMitarbeiter, @Zeile, @EKFremd, @EKMasch, @AufschlagFremd, @AufschlagMasch, @VKFremd, @VKMasch, @MaschNr, @MaschMin, @EKMaschProStd, @KzPos35a, @PosBetrag35a, @Betrag35a, @RabattMat1, @posGUID)"
                    ' The same guard, execution and cleanup structure as InsertAccess.
                    Using cmd = New MySqlCommand(sSQL, conn)
                        ' AddWithValue infers the MySQL type from the .NET value: Integer,
                        ' Boolean, Double or String.
                        cmd.Parameters.AddWithValue("@TiteliD", TiteliD)
                        cmd.Parameters.AddWithValue("@PosNrInt", PosNrInt)
                        cmd.Parameters.AddWithValue("@UPosNr", UPosNr)
                        cmd.Parameters.AddWithValue("@ParentID", ParentID)
                        cmd.Parameters.AddWithValue("@KzKalk", KzKalk)
                        cmd.Parameters.AddWithValue("@PosNr", modAf.c_left(PosNr, 10))
                        cmd.Parameters.AddWithValue("@PosArt", modAf.c_left(PosArt, 10))
                        cmd.Parameters.AddWithValue("@IdentNr", modAf.c_left(IdentNr, 20))
                        cmd.Parameters.AddWithValue("@ArtikelNr", modAf.c_left(ArtikelNr, 18))
                        ' As on the OLE DB path, the long text fields are bound without going
                        ' through modAf.c_left.
                        cmd.Parameters.AddWithValue("@Text", Text)
                        cmd.Parameters.AddWithValue("@TextSpeicher", TextSpeicher)
                        cmd.Parameters.AddWithValue("@KzText", KzText)
                        cmd.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        cmd.Parameters.AddWithValue("@LohnProStd", LohnProStd)
                        cmd.Parameters.AddWithValue("@LohnMin", LohnMin)
                        cmd.Parameters.AddWithValue("@CuRel", CuRel)
                        cmd.Parameters.AddWithValue("@CuGewicht", CuGewicht)
                        cmd.Parameters.AddWithValue("@EKohneCU", EKohneCU)
                        cmd.Parameters.AddWithValue("@EKMat", EKMat)
                        cmd.Parameters.AddWithValue("@EKLohn", EKLohn)
                        cmd.Parameters.AddWithValue("@EK", EK)
                        cmd.Parameters.AddWithValue("@AufschlagMat", AufschlagMat)
                        cmd.Parameters.AddWithValue("@AufschlagLohn", AufschlagLohn)
                        cmd.Parameters.AddWithValue("@Aufschlag", Aufschlag)
                        cmd.Parameters.AddWithValue("@VKMat", VKMat)
                        cmd.Parameters.AddWithValue("@VKLohn", VKLohn)
                        cmd.Parameters.AddWithValue("@VK", VK)
                        cmd.Parameters.AddWithValue("@VKinclMwSt", VKinclMwSt)
                        ' The name must stay @pME because the statement uses that placeholder for
                        ' the column ME.
                        cmd.Parameters.AddWithValue("@pME", modAf.c_left(pME, 4))
                        cmd.Parameters.AddWithValue("@PE", PE)
                        cmd.Parameters.AddWithValue("@VPE", VPE)
                        cmd.Parameters.AddWithValue("@Menge", Menge)
                        cmd.Parameters.AddWithValue("@Kostenart", Kostenart)
                        cmd.Parameters.AddWithValue("@KzCuAufschlag", KzCuAufschlag)
                        cmd.Parameters.AddWithValue("@VKListe", VKListe)
                        cmd.Parameters.AddWithValue("@RG", modAf.c_left(RG, 4))
                        cmd.Parameters.AddWithValue("@KdnRabatt", KdnRabatt)
                        cmd.Parameters.AddWithValue("@FormelID", FormelID)
                        cmd.Parameters.AddWithValue("@BildID", BildID)
                        cmd.Parameters.AddWithValue("@BildSize", BildSize)
                        cmd.Parameters.AddWithValue("@KzAufm", KzAufm)
                        cmd.Parameters.AddWithValue("@LfKennz", modAf.c_left(LfKennz, 4))
                        cmd.Parameters.AddWithValue("@VKinclMwStListe", VKinclMwStListe)
                        cmd.Parameters.AddWithValue("@WerkzeugNr", modAf.c_left(WerkzeugNr, 20))
                        cmd.Parameters.AddWithValue("@WerkzeugKosten", WerkzeugKosten)
                        cmd.Parameters.AddWithValue("@A", A)
                        cmd.Parameters.AddWithValue("@B", B)
                        cmd.Parameters.AddWithValue("@C", C)
                        cmd.Parameters.AddWithValue("@D", D)
                        cmd.Parameters.AddWithValue("@VKListe2", VKListe2)
                        cmd.Parameters.AddWithValue("@CuBasis", CuBasis)
                        cmd.Parameters.AddWithValue("@PosAufschlag", PosAufschlag)
                        cmd.Parameters.AddWithValue("@PosUmsatzMitarbeiter", PosUmsatzMitarbeiter)
                        cmd.Parameters.AddWithValue("@Zeile", modAf.c_left(Zeile, 80))
                        cmd.Parameters.AddWithValue("@EKFremd", EKFremd)
                        cmd.Parameters.AddWithValue("@EKMasch", EKMasch)
                        cmd.Parameters.AddWithValue("@AufschlagFremd", AufschlagFremd)
                        cmd.Parameters.AddWithValue("@AufschlagMasch", AufschlagMasch)
                        cmd.Parameters.AddWithValue("@VKFremd", VKFremd)
                        cmd.Parameters.AddWithValue("@VKMasch", VKMasch)
                        cmd.Parameters.AddWithValue("@MaschNr", modAf.c_left(MaschNr, 20))
                        cmd.Parameters.AddWithValue("@MaschMin", MaschMin)
                        cmd.Parameters.AddWithValue("@EKMaschProStd", EKMaschProStd)
                        cmd.Parameters.AddWithValue("@KzPos35a", KzPos35a)
                        cmd.Parameters.AddWithValue("@PosBetrag35a", PosBetrag35a)
                        cmd.Parameters.AddWithValue("@Betrag35a", Betrag35a)
                        cmd.Parameters.AddWithValue("@RabattMat1", RabattMat1)
                        ' The same length argument of 36 as in InsertAccess and both update
                        ' methods.
                        cmd.Parameters.AddWithValue("@posGUID", modAf.c_left(posGUID, 36))
                        Try
                            conn.Open()
                            ' ExecuteNonQuery here, where the OLE DB path uses ExecuteScalar. Its
                            ' affected-row count is not checked either.
                            cmd.ExecuteNonQuery()
                            conn.Close()
                            bErg = True
                        Catch ex As Exception
                            ' Closes the connection only when its state is not Closed (0), then
                            ' reports the error.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' True once the statement has run without an exception.
        Return bErg
    End Function
    ''' <summary>
    ''' Overwrites the row whose key equals PosiD with all current property values. It returns True
    ''' when the statement ran without an exception, even if no row had that key.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.Update "
        Dim bErg As Boolean = False
        Try
            ' Selects the provider-specific update from the same flag that the read, insert and
            ' delete dispatchers test.
            If dbBeleg.IsMySQL Then
                bErg = UpdateMySQL()
            Else
                bErg = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bErg
    End Function
    ''' <summary>
    ''' OLE DB update. It is Public, so callers can reach it directly; Update calls it only when
    ''' dbBeleg is not MySQL. Every column except PosiD is overwritten, so an object not filled by
    ''' Read writes its default values (0, "", False) into the row.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.Update "
        Dim bErg As Boolean = False
        Try
            ' A missing connection returns False without reporting an error.
            Dim conn As OleDbConnection = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn
                    ' The SET list follows the same column order as InsertAccess, and the key
                    ' condition comes last. The parameter for the WHERE clause must therefore be
                    ' added after all the SET values.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & _
                        " [TiteliD] = ?" & _
                        ", [PosNrInt] = ?" & _
                        ", [UPosNr] = ?" & _
                        ", [ParentID] = ?" & _
                        ", [KzKalk] = ?" & _
                        ", [PosNr] = ?" & _
                        ", [PosArt] = ?" & _
                        ", [IdentNr] = ?" & _
                        ", [ArtikelNr] = ?" & _
                        ", [Text] = ?" & _
                        ", [TextSpeicher] = ?" & _
                        ", [KzText] = ?" & _
                        ", [LohnGrp] = ?" & _
                        ", [LohnProStd] = ?" & _
                        ", [LohnMin] = ?" & _
                        ", [CuRel] = ?" & _
                        ", [CuGewicht] = ?" & _
                        ", [EKohneCU] = ?" & _
                        ", [EKMat] = ?" & _
                        ", [EKLohn] = ?" & _
                        ", [EK] = ?" & _
                        ", [AufschlagMat] = ?" & _
                        ", [AufschlagLohn] = ?" & _
                        ", [Aufschlag] = ?" & _
                        ", [VKMat] = ?" & _
                        ", [VKLohn] = ?" & _
                        ", [VK] = ?" & _
                        ", [VKinclMwSt] = ?" & _
                        ", [ME] = ?" & _
                        ", [PE] = ?" & _
                        ", [VPE] = ?" & _
                        ", [Menge] = ?" & _
                        ", [Kostenart] = ?" & _
                        ", [KzCuAufschlag] = ?" & _
                        ", [VKListe] = ?" & _
                        ", [RG] = ?" & _
                        ", [KdnRabatt] = ?" & _
                        ", [FormelID] = ?" & _
                        ", [BildID] = ?" & _
                        ", [BildSize] = ?" & _
                        ", [KzAufm] = ?" & _
                        ", [LfKennz] = ?" & _
                        ", [VKinclMwStListe] = ?" & _
                        ", [WerkzeugNr] = ?" & _
                        ", [WerkzeugKosten] = ?" & _
                        ", [A] = ?" & _
                        ", [B] = ?" & _
                        ", [C] = ?" & _
                        ", [D] = ?" & _
                        ", [VKListe2] = ?" & _
                        ", [CuBasis] = ?" & _
                        ", [PosAufschlag] = ?" & _
                        ", [PosUmsatzMitarbeiter] = ?" & _
                        ", [Zeile] = ?" & _
                        ", [EKFremd] = ?" & _
                        ", [EKMasch] = ?" & _
                        ", [AufschlagFremd] = ?" & _
                        ", [AufschlagMasch] = ?" & _
                        ", [VKFremd] = ?" & _
                        ", [VKMasch] = ?" & _
                        ", [MaschNr] = ?" & _
                        ", [MaschMin] = ?" & _
                        ", [EKMaschProStd] = ?" & _
                        ", [KzPos35a] = ?" & _
                        ", [PosBetrag35a] = ?" & _
                        ", [Betrag35a] = ?" & _
                        ", [RabattMat1] = ?" & _
                        ", [posGUID] = ? " & _
                        " WHERE [PosiD] = ?"


                    ' Because binding is positional, these Add calls repeat the insert order
                    ' exactly, followed by the key.
                    Using cmd = New OleDbCommand(sSQL, conn)
                        cmd.Parameters.Add("@TiteliD", OleDbType.Integer).Value = TiteliD
                        cmd.Parameters.Add("@PosNrInt", OleDbType.Integer).Value = PosNrInt
                        cmd.Parameters.Add("@UPosNr", OleDbType.Integer).Value = UPosNr
                        cmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = ParentID
                        cmd.Parameters.Add("@KzKalk", OleDbType.Boolean).Value = KzKalk
                        cmd.Parameters.Add("@PosNr", OleDbType.VarChar).Value = modAf.c_left(PosNr, 10)
                        cmd.Parameters.Add("@PosArt", OleDbType.VarChar).Value = modAf.c_left(PosArt, 10)
                        cmd.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = modAf.c_left(IdentNr, 20)
                        cmd.Parameters.Add("@ArtikelNr", OleDbType.VarChar).Value = modAf.c_left(ArtikelNr, 18)
                        cmd.Parameters.Add("@Text", OleDbType.VarChar).Value = Text
                        cmd.Parameters.Add("@TextSpeicher", OleDbType.VarChar).Value = TextSpeicher
                        cmd.Parameters.Add("@KzText", OleDbType.Boolean).Value = KzText
                        cmd.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = LohnGrp
                        cmd.Parameters.Add("@LohnProStd", OleDbType.Double).Value = LohnProStd
                        cmd.Parameters.Add("@LohnMin", OleDbType.Double).Value = LohnMin
                        cmd.Parameters.Add("@CuRel", OleDbType.Integer).Value = CuRel
                        cmd.Parameters.Add("@CuGewicht", OleDbType.Double).Value = CuGewicht
                        cmd.Parameters.Add("@EKohneCU", OleDbType.Double).Value = EKohneCU
                        cmd.Parameters.Add("@EKMat", OleDbType.Double).Value = EKMat
                        cmd.Parameters.Add("@EKLohn", OleDbType.Double).Value = EKLohn
                        cmd.Parameters.Add("@EK", OleDbType.Double).Value = EK
                        cmd.Parameters.Add("@AufschlagMat", OleDbType.Double).Value = AufschlagMat
                        cmd.Parameters.Add("@AufschlagLohn", OleDbType.Double).Value = AufschlagLohn
                        cmd.Parameters.Add("@Aufschlag", OleDbType.Double).Value = Aufschlag
                        cmd.Parameters.Add("@VKMat", OleDbType.Double).Value = VKMat
                        cmd.Parameters.Add("@VKLohn", OleDbType.Double).Value = VKLohn
                        cmd.Parameters.Add("@VK", OleDbType.Double).Value = VK
                        cmd.Parameters.Add("@VKinclMwSt", OleDbType.Double).Value = VKinclMwSt
                        cmd.Parameters.Add("@pME", OleDbType.VarChar).Value = modAf.c_left(pME, 4)
                        cmd.Parameters.Add("@PE", OleDbType.Integer).Value = PE
                        cmd.Parameters.Add("@VPE", OleDbType.Double).Value = VPE
                        cmd.Parameters.Add("@Menge", OleDbType.Double).Value = Menge
                        cmd.Parameters.Add("@Kostenart", OleDbType.Integer).Value = Kostenart
                        cmd.Parameters.Add("@KzCuAufschlag", OleDbType.Boolean).Value = KzCuAufschlag
                        cmd.Parameters.Add("@VKListe", OleDbType.Double).Value = VKListe
                        cmd.Parameters.Add("@RG", OleDbType.VarChar).Value = modAf.c_left(RG, 4)
                        cmd.Parameters.Add("@KdnRabatt", OleDbType.Double).Value = KdnRabatt
                        cmd.Parameters.Add("@FormelID", OleDbType.Integer).Value = FormelID
                        cmd.Parameters.Add("@BildID", OleDbType.Integer).Value = BildID
                        cmd.Parameters.Add("@BildSize", OleDbType.Double).Value = BildSize
                        cmd.Parameters.Add("@KzAufm", OleDbType.Boolean).Value = KzAufm
                        cmd.Parameters.Add("@LfKennz", OleDbType.VarChar).Value = modAf.c_left(LfKennz, 4)
                        cmd.Parameters.Add("@VKinclMwStListe", OleDbType.Double).Value = VKinclMwStListe
                        cmd.Parameters.Add("@WerkzeugNr", OleDbType.VarChar).Value = modAf.c_left(WerkzeugNr, 20)
                        cmd.Parameters.Add("@WerkzeugKosten", OleDbType.Double).Value = WerkzeugKosten
                        cmd.Parameters.Add("@A", OleDbType.Double).Value = A
                        cmd.Parameters.Add("@B", OleDbType.Double).Value = B
                        cmd.Parameters.Add("@C", OleDbType.Double).Value = C
                        cmd.Parameters.Add("@D", OleDbType.Double).Value = D
                        cmd.Parameters.Add("@VKListe2", OleDbType.Double).Value = VKListe2
                        cmd.Parameters.Add("@CuBasis", OleDbType.Double).Value = CuBasis
                        cmd.Parameters.Add("@PosAufschlag", OleDbType.Double).Value = PosAufschlag
                        cmd.Parameters.Add("@PosUmsatzMitarbeiter", OleDbType.Double).Value = PosUmsatzMitarbeiter
                        cmd.Parameters.Add("@Zeile", OleDbType.VarChar).Value = modAf.c_left(Zeile, 80)
                        cmd.Parameters.Add("@EKFremd", OleDbType.Double).Value = EKFremd
                        cmd.Parameters.Add("@EKMasch", OleDbType.Double).Value = EKMasch
                        cmd.Parameters.Add("@AufschlagFremd", OleDbType.Double).Value = AufschlagFremd
                        cmd.Parameters.Add("@AufschlagMasch", OleDbType.Double).Value = AufschlagMasch
                        cmd.Parameters.Add("@VKFremd", OleDbType.Double).Value = VKFremd
                        cmd.Parameters.Add("@VKMasch", OleDbType.Double).Value = VKMasch
                        cmd.Parameters.Add("@MaschNr", OleDbType.VarChar).Value = modAf.c_left(MaschNr, 20)
                        cmd.Parameters.Add("@MaschMin", OleDbType.Double).Value = MaschMin
                        cmd.Parameters.Add("@EKMaschProStd", OleDbType.Double).Value = EKMaschProStd
                        cmd.Parameters.Add("@KzPos35a", OleDbType.Boolean).Value = KzPos35a
                        cmd.Parameters.Add("@PosBetrag35a", OleDbType.Double).Value = PosBetrag35a
                        cmd.Parameters.Add("@Betrag35a", OleDbType.Double).Value = Betrag35a
                        cmd.Parameters.Add("@RabattMat1", OleDbType.Double).Value = RabattMat1
                        cmd.Parameters.Add("@posGUID", OleDbType.VarChar).Value = modAf.c_left(posGUID, 36)
                        ' Bound last because the WHERE ? is the final placeholder. Moving this
                        ' line would shift every value one column over.
                        cmd.Parameters.Add("@PosiD", OleDbType.Integer).Value = PosiD
                        Try
                            conn.Open()
                            ' The statement is run and its result discarded. An update that
                            ' matches no row still reaches bErg = True.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bErg = True
                        Catch ex As Exception
                            ' A connection left in any state other than Closed (0) is closed
                            ' before the error is shown.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' False only for a missing connection or an exception.
        Return bErg
    End Function
    ''' <summary>
    ''' MySQL update: the same columns and key condition as UpdateAccess, with named placeholders.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.Update "
        Dim bErg As Boolean = False
        Try
            Dim conn As MySqlConnection = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    ' Placeholders are matched by name, so @PosiD in the WHERE clause is filled by
                    ' the parameter of that name no matter where it is added.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & _
                    " `TiteliD`=@TiteliD" & _
                    ", `PosNrInt`=@PosNrInt" & _
                    ", `UPosNr`=@UPosNr" & _
                    ", `ParentID`=@ParentID" & _
                    ", `KzKalk`=@KzKalk" & _
                    ", `PosNr`=@PosNr" & _
                    ", `PosArt`=@PosArt" & _
                    ", `IdentNr`=@IdentNr" & _
                    ", `ArtikelNr`=@ArtikelNr" & _
                    ", `Text`=@Text" & _
                    ", `TextSpeicher`=@TextSpeicher" & _
                    ", `KzText`=@KzText" & _
                    ", `LohnGrp`=@LohnGrp" & _
                    ", `LohnProStd`=@LohnProStd" & _
                    ", `LohnMin`=@LohnMin" & _
                    ", `CuRel`=@CuRel" & _
                    ", `CuGewicht`=@CuGewicht" & _
                    ", `EKohneCU`=@EKohneCU" & _
                    ", `EKMat`=@EKMat" & _
                    ", `EKLohn`=@EKLohn" & _
                    ", `EK`=@EK" & _
                    ", `AufschlagMat`=@AufschlagMat" & _
                    ", `AufschlagLohn`=@AufschlagLohn" & _
                    ", `Aufschlag`=@Aufschlag" & _
                    ", `VKMat`=@VKMat" & _
                    ", `VKLohn`=@VKLohn" & _
                    ", `VK`=@VK" & _
                    ", `VKinclMwSt`=@VKinclMwSt" & _
                    ", `ME`=@pME" & _
                    ", `PE`=@PE" & _
                    ", `VPE`=@VPE" & _
                    ", `Menge`=@Menge" & _
                    ", `Kostenart`=@Kostenart" & _
                    ", `KzCuAufschlag`=@KzCuAufschlag" & _
                    ", `VKListe`=@VKListe" & _
                    ", `RG`=@RG" & _
                    ", `KdnRabatt`=@KdnRabatt" & _
                    ", `FormelID`=@FormelID" & _
                    ", `BildID`=@BildID" & _
                    ", `BildSize`=@BildSize" & _
                    ", `KzAufm`=@KzAufm" & _
                    ", `LfKennz`=@LfKennz" & _
                    ", `VKinclMwStListe`=@VKinclMwStListe" & _
                    ", `WerkzeugNr`=@WerkzeugNr" & _
                    ", `WerkzeugKosten`=@WerkzeugKosten" & _
                    ", `A`=@A" & _
                    ", `B`=@B" & _
                    ", `C`=@C" & _
                    ", `D`=@D" & _
                    ", `VKListe2`=@VKListe2" & _
                    ", `CuBasis`=@CuBasis" & _
                    ", `PosAufschlag`=@PosAufschlag" & _
                    ", `PosUmsatzMitarbeiter`=@PosUmsatzMitarbeiter" & _
                    ", `Zeile`=@Zeile" & _
                    ", `EKFremd`=@EKFremd" & _
                    ", `EKMasch`=@EKMasch" & _
                    ", `AufschlagFremd`=@AufschlagFremd" & _
                    ", `AufschlagMasch`=@AufschlagMasch" & _
                    ", `VKFremd`=@VKFremd" & _
                    ", `VKMasch`=@VKMasch" & _
                    ", `MaschNr`=@MaschNr" & _
                    ", `MaschMin`=@MaschMin" & _
                    ", `EKMaschProStd`=@EKMaschProStd" & _
                    ", `KzPos35a`=@KzPos35a" & _
                    ", `PosBetrag35a`=@PosBetrag35a" & _
                    ", `Betrag35a`=@Betrag35a" & _
                    ", `RabattMat1`=@RabattMat1" & _
                    ", `posGUID`=@posGUID " & _
                    " WHERE PosiD = @PosiD"


                    ' The disposal and error handling match UpdateAccess.
                    Using cmd = New MySqlCommand(sSQL, conn)
                        cmd.Parameters.AddWithValue("@TiteliD", TiteliD)
                        cmd.Parameters.AddWithValue("@PosNrInt", PosNrInt)
                        cmd.Parameters.AddWithValue("@UPosNr", UPosNr)
                        cmd.Parameters.AddWithValue("@ParentID", ParentID)
                        cmd.Parameters.AddWithValue("@KzKalk", KzKalk)
                        cmd.Parameters.AddWithValue("@PosNr", modAf.c_left(PosNr, 10))
                        cmd.Parameters.AddWithValue("@PosArt", modAf.c_left(PosArt, 10))
                        cmd.Parameters.AddWithValue("@IdentNr", modAf.c_left(IdentNr, 20))
                        cmd.Parameters.AddWithValue("@ArtikelNr", modAf.c_left(ArtikelNr, 18))
                        cmd.Parameters.AddWithValue("@Text", Text)
                        cmd.Parameters.AddWithValue("@TextSpeicher", TextSpeicher)
                        cmd.Parameters.AddWithValue("@KzText", KzText)
                        cmd.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        cmd.Parameters.AddWithValue("@LohnProStd", LohnProStd)
                        cmd.Parameters.AddWithValue("@LohnMin", LohnMin)
                        cmd.Parameters.AddWithValue("@CuRel", CuRel)
                        cmd.Parameters.AddWithValue("@CuGewicht", CuGewicht)
                        cmd.Parameters.AddWithValue("@EKohneCU", EKohneCU)
                        cmd.Parameters.AddWithValue("@EKMat", EKMat)
                        cmd.Parameters.AddWithValue("@EKLohn", EKLohn)
                        cmd.Parameters.AddWithValue("@EK", EK)
                        cmd.Parameters.AddWithValue("@AufschlagMat", AufschlagMat)
                        cmd.Parameters.AddWithValue("@AufschlagLohn", AufschlagLohn)
                        cmd.Parameters.AddWithValue("@Aufschlag", Aufschlag)
                        cmd.Parameters.AddWithValue("@VKMat", VKMat)
                        cmd.Parameters.AddWithValue("@VKLohn", VKLohn)
                        cmd.Parameters.AddWithValue("@VK", VK)
                        cmd.Parameters.AddWithValue("@VKinclMwSt", VKinclMwSt)
                        ' The column ME is set from @pME, as in the insert.
                        cmd.Parameters.AddWithValue("@pME", modAf.c_left(pME, 4))
                        cmd.Parameters.AddWithValue("@PE", PE)
                        cmd.Parameters.AddWithValue("@VPE", VPE)
                        cmd.Parameters.AddWithValue("@Menge", Menge)
                        cmd.Parameters.AddWithValue("@Kostenart", Kostenart)
                        cmd.Parameters.AddWithValue("@KzCuAufschlag", KzCuAufschlag)
                        cmd.Parameters.AddWithValue("@VKListe", VKListe)
                        cmd.Parameters.AddWithValue("@RG", modAf.c_left(RG, 4))
                        cmd.Parameters.AddWithValue("@KdnRabatt", KdnRabatt)
                        cmd.Parameters.AddWithValue("@FormelID", FormelID)
                        cmd.Parameters.AddWithValue("@BildID", BildID)
                        cmd.Parameters.AddWithValue("@BildSize", BildSize)
                        cmd.Parameters.AddWithValue("@KzAufm", KzAufm)
                        cmd.Parameters.AddWithValue("@LfKennz", modAf.c_left(LfKennz, 4))
                        cmd.Parameters.AddWithValue("@VKinclMwStListe", VKinclMwStListe)
                        cmd.Parameters.AddWithValue("@WerkzeugNr", modAf.c_left(WerkzeugNr, 20))
                        cmd.Parameters.AddWithValue("@WerkzeugKosten", WerkzeugKosten)
                        cmd.Parameters.AddWithValue("@A", A)
                        cmd.Parameters.AddWithValue("@B", B)
                        cmd.Parameters.AddWithValue("@C", C)
                        cmd.Parameters.AddWithValue("@D", D)
                        cmd.Parameters.AddWithValue("@VKListe2", VKListe2)
                        cmd.Parameters.AddWithValue("@CuBasis", CuBasis)
                        cmd.Parameters.AddWithValue("@PosAufschlag", PosAufschlag)
                        cmd.Parameters.AddWithValue("@PosUmsatzMitarbeiter", PosUmsatzMitarbeiter)
                        cmd.Parameters.AddWithValue("@Zeile", modAf.c_left(Zeile, 80))
                        cmd.Parameters.AddWithValue("@EKFremd", EKFremd)
                        cmd.Parameters.AddWithValue("@EKMasch", EKMasch)
                        cmd.Parameters.AddWithValue("@AufschlagFremd", AufschlagFremd)
                        cmd.Parameters.AddWithValue("@AufschlagMasch", AufschlagMasch)
                        cmd.Parameters.AddWithValue("@VKFremd", VKFremd)
                        cmd.Parameters.AddWithValue("@VKMasch", VKMasch)
                        cmd.Parameters.AddWithValue("@MaschNr", modAf.c_left(MaschNr, 20))
                        cmd.Parameters.AddWithValue("@MaschMin", MaschMin)
                        cmd.Parameters.AddWithValue("@EKMaschProStd", EKMaschProStd)
                        cmd.Parameters.AddWithValue("@KzPos35a", KzPos35a)
                        cmd.Parameters.AddWithValue("@PosBetrag35a", PosBetrag35a)
                        cmd.Parameters.AddWithValue("@Betrag35a", Betrag35a)
                        cmd.Parameters.AddWithValue("@RabattMat1", RabattMat1)
                        cmd.Parameters.AddWithValue("@posGUID", modAf.c_left(posGUID, 36))
                        ' Supplies the key for the WHERE clause. Its position in the list does not
                        ' matter for named binding.
                        cmd.Parameters.AddWithValue("@PosiD", PosiD)
                        Try
                            conn.Open()
                            ' Executed for its side effect only. The number of affected rows is
                            ' not checked.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bErg = True
                        Catch ex As Exception
                            ' Closes the connection if it is in any state other than Closed, then
                            ' reports the error through msgError.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' True when the update ran without an exception, whether or not a row matched.
        Return bErg
    End Function
    ''' <summary>
    ''' Deletes every row that matches the caller's WHERE condition on the active backend. It
    ''' returns True when the statement ran without an exception.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.DeleteByFilter "
        Dim bErg As Boolean = False
        Try
            ' The same backend switch as the read, insert and update paths.
            If dbBeleg.IsMySQL Then
                bErg = DeleteByFilterMySQL(sFilter)
            Else
                bErg = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' False when a backend call failed or had no connection.
        Return bErg
    End Function
    ''' <summary>
    ''' OLE DB delete. Unlike ReadByFilter, it leaves asterisks in the filter unchanged, so a
    ''' pattern written as 'AB*' is sent as is.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.DeleteByFilterMySQL "
        Dim bErg As Boolean = False
        Try
            Dim conn As OleDbConnection = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn
                    ' Example: the filter "PosiD = 42" gives Delete from AuftragPos where PosiD =
                    ' 42. An empty filter leaves nothing after "where", the statement fails to
                    ' run, the error is reported, and the method returns False.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd = New OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            ' The result of ExecuteScalar is discarded. Deleting zero rows still
                            ' counts as success.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bErg = True
                        Catch ex As Exception
                            ' Closes the connection only when its state is not Closed, then
                            ' reports the error.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' True once the delete statement has executed without an exception.
        Return bErg
    End Function
    ''' <summary>
    ''' MySQL delete. It uses the same filter handling as the OLE DB version, with no wildcard
    ''' replacement.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim sFN As String = "Function Tab_AuftragPos.DeleteByFilterAccess "
        Dim bErg As Boolean = False
        Try
            Dim conn As MySqlConnection = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    ' The filter is spliced in as given, so any quoted names in it must use MySQL
                    ' backticks.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd = New MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            ' Executed only for its side effect; the number of rows removed is not
                            ' checked.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bErg = True
                        Catch ex As Exception
                            ' The connection is closed when its state is anything but Closed, and
                            ' the exception goes to msgError instead of the caller.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' False for a missing connection or a failed statement, otherwise True.
        Return bErg
    End Function

End Class

#End Region
