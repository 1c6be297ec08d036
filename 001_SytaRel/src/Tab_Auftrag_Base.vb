Option Compare Text
Imports MySql.Data.MySqlClient
Public MustInherit Class Tab_Auftrag_Base
    ''' <summary>
    ''' Holds the document type given to Init. Init compares it against "Auftrag" and "WaBericht" to
    ''' pick the database group and connection. Init also uses it as the first part of TableName, so
    ''' it decides which table every read, insert, update and delete runs against.
    ''' </summary>
    Public Property Belegart As String = ""
    ''' <summary>
    ''' Set only by Init, and only for the two document types Init knows. Every data method first
    ''' asks it IsMySQL to choose its Access or MySQL path, then asks it for a connection. While it
    ''' is Nothing, each public data method fails at that first check, reports the error through
    ''' msgError and returns False.
    ''' </summary>
    Public Property dbBeleg As DB '(dbAuftrag, dbWartung)
    ''' <summary>
    ''' Suffix that Init appends to Belegart to build TableName. It is still "" when a constructor
    ''' calls Init, so TableName then equals Belegart. A changed suffix takes effect only when Init
    ''' is called again afterwards.
    ''' </summary>
    Public Property Zus As String = ""
    Public Property DBGrp As String = ""
    ''' <summary>
    ''' Table name that goes straight into every SELECT, INSERT, UPDATE and DELETE statement. It is
    ''' recomputed only in Init as Belegart &amp; Zus. Example: Belegart "Auftrag" with Zus "" gives
    ''' "SELECT * FROM Auftrag".
    ''' </summary>
    Public Property TableName As String = ""
    ''' <summary>
    ''' Result flag of the last read. Both ReadByFilter variants set it to True before querying and
    ''' back to False only when a row is loaded. Read and ReadByFilter return its negation, so True
    ''' here means the last filter found no row.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Record key. Read builds its filter from it, UpdateAccess and UpdateMySQL use it only in
    ''' their WHERE clause, so an update never changes it. Both insert paths write it as a plain
    ''' column, so the caller must set it before Insert.
    ''' </summary>
    Public Property Nr As Integer = 0
    ''' <summary>
    ''' From here to MitarbNrMobil, each property maps to one table column of the same or similar
    ''' name. Both read paths fill them in the same order, and all four write methods send them in
    ''' that order.
    ''' </summary>
    Public Property ProjektID As Integer = 0
    Public Property Belegtext As String = ""
    ''' <summary>
    ''' Date properties have no initializer, so until a read fills them they hold Date's default
    ''' value. The write methods pass every date through cmdPars_AddDate instead of adding the
    ''' parameter directly.
    ''' </summary>
    Public Property Datum As Date
    Public Property UnserZeichen As String = ""
    Public Property Sachbearbeiter As String = ""
    Public Property KundenNr As Integer = 0
    Public Property Matchcode As String = ""
    Public Property Name1 As String = ""
    Public Property Name2 As String = ""
    Public Property Name3 As String = ""
    ''' <summary>
    ''' Maps to the column "Straße". SPLZ and SOrt below map to "S-PLZ" and "S-Ort". These column
    ''' names contain characters that need bracket quoting in Access and backtick quoting in MySQL,
    ''' as the write statements show.
    ''' </summary>
    Public Property Strasse As String = ""
    Public Property SPLZ As String = ""
    Public Property SOrt As String = ""
    Public Property Ansprechpartner As String = ""
    Public Property Objekt As String = ""
    Public Property ObjID As Integer = 0
    Public Property ObjMatchcode As String = ""
    Public Property ObjName1 As String = ""
    Public Property ObjName2 As String = ""
    Public Property ObjName3 As String = ""
    Public Property ObjStrasse As String = ""
    Public Property ObjSPLZ As String = ""
    Public Property ObjSOrt As String = ""
    Public Property ObjAnsprechpartner As String = ""
    Public Property AnlID As Integer = 0
    ''' <summary>
    ''' Vortext, Nachtext, Vortext2 and Notiz are the only string columns written without c_left.
    ''' Every other string property goes through c_left with a fixed number in each write method.
    ''' </summary>
    Public Property Vortext As String = ""
    Public Property Nachtext As String = ""
    Public Property Erloeskonto As String = ""
    Public Property PreislisteNr As Integer = 0
    Public Property LohnHptGrp As Integer = 0
    Public Property LohnGrp As Integer = 0
    Public Property StdME As String = ""
    ''' <summary>
    ''' Flags read with col_bool. They are written as OleDbType.Boolean on Access and as plain
    ''' Boolean values through AddWithValue on MySQL. KzÜbernommen is the column behind
    ''' Kzuebernommen.
    ''' </summary>
    Public Property KzAutoNum As Boolean = False
    Public Property Kzuebernommen As Boolean = False
    Public Property KzCuAufschlag As Boolean = False
    Public Property KzListenpreis As Boolean = False
    Public Property RabattHptGrp As String = ""
    Public Property Flag As Integer = 0
    Public Property Vortext2 As String = ""
    Public Property Kostenstelle As String = ""
    Public Property MitarbNr As Integer = 0
    Public Property AuftragErteiltdurch As String = ""
    Public Property MontageStelle As String = ""
    Public Property Abgeschlossen As Date
    Public Property Notiz As String = ""
    Public Property Tel1 As String = ""
    Public Property ObjTel1 As String = ""
    Public Property AutoNumStep As Integer = 0
    Public Property Anrede As String = ""
    Public Property ObjAnrede As String = ""
    Public Property Zahlziel As Integer = 0
    Public Property SkontoTage As Integer = 0
    Public Property Skontosatz As Double = 0
    Public Property SkontoTage2 As Integer = 0
    Public Property Skontosatz2 As Double = 0
    Public Property SkontoTage3 As Integer = 0
    Public Property Skontosatz3 As Double = 0
    Public Property Kategorie As String = ""
    Public Property Status As String = ""
    Public Property MwSt As Double = 0
    Public Property AufschlagMat As Double = 0
    Public Property CuNotierung As Double = 0
    Public Property Briefanrede As String = ""
    Public Property objBriefanrede As String = ""
    Public Property ErloesGrp As Integer = 0
    Public Property AufschlagMasch As Double = 0
    Public Property AufschlagFremd As Double = 0
    Public Property AufschlagLohn As Double = 0
    Public Property NrTempMobil As String = ""
    Public Property StatusAbarbeitung As String = ""
    Public Property StatusAbarbeitungU As String = ""
    Public Property StatusDatumZeit As Date
    Public Property Wiedervorlage As Date
    Public Property LastUpdateMobil As Date
    Public Property LastUpdateFirma As Date
    Public Property MitarbNrMobil As Integer = 0


    ''' <summary>
    ''' Creates an object with all columns at their defaults and no database read. Init runs, so
    ''' TableName and dbBeleg are ready for a later Insert, Read or ReadByFilter.
    ''' </summary>
    Public Sub New(sBelegart As String)
        Init(sBelegart)
    End Sub

    ''' <summary>
    ''' Loads an existing record: Init picks table and connection, then Read(Nr) fetches the row.
    ''' Errors are reported through msgError and not rethrown, so the caller learns whether a row
    ''' was found only from NoMatch afterwards.
    ''' </summary>
    Public Sub New(sBelegart As String, _Nr As Integer)
        Dim sP As String = "Sub Tab_Auftrag_Base.new " & _Nr
        Try
            Init(sBelegart)
            ' Also assigned inside Read. Setting it here leaves Nr holding the requested key even
            ' if Read fails before its own assignment.
            Me.Nr = _Nr
            Read(Nr)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Must run before any data method, because it sets both the table name and the connection they
    ''' all use. A document type other than the two listed leaves DBGrp and dbBeleg as they were,
    ''' which after construction is "" and Nothing.
    ''' </summary>
    Public Sub Init(sBelegart As String)
        Dim sP As String = "Sub Tab_Auftrag_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            TableName = Belegart & Zus

            ' Under Option Compare Text these string comparisons ignore case, so "auftrag" and
            ' "AUFTRAG" also select the Auftrag branch.
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    ' DB_Check_Init is called with the group name before dbAuftrag is assigned to
                    ' dbBeleg. Keep this order so the module-level reference is read only after
                    ' that call has run.
                    Call DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    Call DB_Check_Init(DBGrp)
                    ' The WaBericht document type uses the "Wartung" group and dbWartung, while
                    ' TableName still comes from Belegart. The table is therefore "WaBericht" plus
                    ' Zus.
                    dbBeleg = dbWartung
            End Select
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads one record by key through ReadByFilter. It returns True when a row was found, and the
    ''' properties then hold that row's values.
    ''' </summary>
    Public Function Read(_Nr As Integer) As Boolean
        Dim sP As String = "Function Tab_Auftrag.Read " & _Nr
        Try
            Me.Nr = _Nr
            ' Builds an unquoted numeric filter. For example, key 1042 gives "Nr = 1042", which
            ' ReadByFilter turns into "SELECT * FROM Auftrag WHERE Nr = 1042".
            Dim s As String = "Nr = " & Nr & ""
            ReadByFilter(s)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        ' The value comes from NoMatch, not from ReadByFilter's return value. Both are the same
        ' unless an exception stops the read before NoMatch is set.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Public read entry point. dbBeleg.IsMySQL decides which private variant runs. Both take a raw
    ''' SQL WHERE fragment and an optional ORDER BY fragment, load at most the first matching row
    ''' into the properties, and leave the result in NoMatch.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sP As String = "Function Tab_Auftrag.ReadByFilter " & sFilter
        Try
            If dbBeleg.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Reads through OleDb. The filter and sort text are placed into the SQL as given, so column
    ''' names with special characters must be written in brackets by the caller, for example
    ''' "[S-Ort] = 'Berlin'".
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sP As String = "Function Tab_Auftrag.ReadByFilterAccess " & sFilter
        Try
            ' Set before anything else, so an empty result, a missing connection or a failed query
            ' all leave NoMatch True and make the method return False.
            NoMatch = True
            Using connW As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB
                ' Returning inside the Using block still disposes the connection. NoMatch is
                ' already True at this point.
                If IsNothing(connW) Then Return False
                Dim sSQL As String = "SELECT * FROM " & TableName
                ' Len returns the string length, and a non-zero length counts as True, so an empty
                ' filter adds no WHERE clause. The query then returns every row, and the first
                ' one, in database order, is loaded.
                If Len(sFilter) Then
                    ' Every asterisk in the filter becomes a percent sign, so callers can write
                    ' "Matchcode LIKE 'Mül*'" and it runs as "Matchcode LIKE 'Mül%'". Any other
                    ' asterisk in the text, including one inside a quoted value, is replaced as
                    ' well.
                    sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text)
                    sSQL &= " WHERE " & sFilter
                End If
                ' Only the first row of the result is used, so the sort order decides which record
                ' is loaded. For example, filter "KundenNr = 7" with order "Datum DESC" loads that
                ' customer's newest record.
                If Len(sOrderBy) Then sSQL &= " ORDER BY " & sOrderBy
                Using cmd As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(sSQL, connW)
                    Try
                        ' The inner Try catches failures from opening or running the query, for
                        ' example a bad filter expression. msgError reports them, and NoMatch
                        ' stays True.
                        connW.Open()
                        Dim readerW As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader
                        ' Each column is read by name through the col_ helpers matching the
                        ' property's type. A renamed or missing column therefore fails here and
                        ' aborts the whole load, leaving properties assigned so far with the new
                        ' row's values and NoMatch still True.
                        While readerW.Read()
                            Nr = col_int(readerW, "Nr")
                            ProjektID = col_int(readerW, "ProjektID")
                            Belegtext = col_Str(readerW, "Belegtext", 0)
                            Datum = col_date(readerW, "Datum")
                            UnserZeichen = col_Str(readerW, "UnserZeichen", 0)
                            Sachbearbeiter = col_Str(readerW, "Sachbearbeiter", 0)
                            KundenNr = col_int(readerW, "KundenNr")
                            Matchcode = col_Str(readerW, "Matchcode", 0)
                            Name1 = col_Str(readerW, "Name1", 0)
                            Name2 = col_Str(readerW, "Name2", 0)
                            Name3 = col_Str(readerW, "Name3", 0)
                            ' Column names are given exactly as they appear in the table,
                            ' including ß, hyphens and, for MwSt, the percent sign. SELECT * needs
                            ' no quoting here, but the names must match the INSERT and UPDATE
                            ' column lists.
                            Strasse = col_Str(readerW, "Straße", 0)
                            SPLZ = col_Str(readerW, "S-PLZ", 0)
                            SOrt = col_Str(readerW, "S-Ort", 0)
                            Ansprechpartner = col_Str(readerW, "Ansprechpartner", 0)
                            Objekt = col_Str(readerW, "Objekt", 0)
                            ObjID = col_int(readerW, "ObjID")
                            ObjMatchcode = col_Str(readerW, "ObjMatchcode", 0)
                            ObjName1 = col_Str(readerW, "ObjName1", 0)
                            ObjName2 = col_Str(readerW, "ObjName2", 0)
                            ObjName3 = col_Str(readerW, "ObjName3", 0)
                            ObjStrasse = col_Str(readerW, "ObjStraße", 0)
                            ObjSPLZ = col_Str(readerW, "ObjS-PLZ", 0)
                            ObjSOrt = col_Str(readerW, "ObjS-Ort", 0)
                            ObjAnsprechpartner = col_Str(readerW, "ObjAnsprechpartner", 0)
                            AnlID = col_int(readerW, "AnlID")
                            Vortext = col_Str(readerW, "Vortext", 0)
                            Nachtext = col_Str(readerW, "Nachtext", 0)
                            Erloeskonto = col_Str(readerW, "Erlöskonto", 0)
                            PreislisteNr = col_int(readerW, "PreislisteNr")
                            LohnHptGrp = col_int(readerW, "LohnHptGrp")
                            LohnGrp = col_int(readerW, "LohnGrp")
                            StdME = col_Str(readerW, "StdME", 0)
                            KzAutoNum = col_bool(readerW, "KzAutoNum")
                            Kzuebernommen = col_bool(readerW, "KzÜbernommen")
                            KzCuAufschlag = col_bool(readerW, "KzCuAufschlag")
                            KzListenpreis = col_bool(readerW, "KzListenpreis")
                            RabattHptGrp = col_Str(readerW, "RabattHptGrp", 0)
                            Flag = col_int(readerW, "Flag")
                            Vortext2 = col_Str(readerW, "Vortext2", 0)
                            Kostenstelle = col_Str(readerW, "Kostenstelle", 0)
                            MitarbNr = col_int(readerW, "MitarbNr")
                            AuftragErteiltdurch = col_Str(readerW, "AuftragErteiltdurch", 0)
                            MontageStelle = col_Str(readerW, "MontageStelle", 0)
                            Abgeschlossen = col_date(readerW, "Abgeschlossen")
                            Notiz = col_Str(readerW, "Notiz", 0)
                            Tel1 = col_Str(readerW, "Tel1", 0)
                            ObjTel1 = col_Str(readerW, "ObjTel1", 0)
                            AutoNumStep = col_int(readerW, "AutoNumStep")
                            Anrede = col_Str(readerW, "Anrede", 0)
                            ObjAnrede = col_Str(readerW, "ObjAnrede", 0)
                            Zahlziel = col_int(readerW, "Zahlziel")
                            SkontoTage = col_int(readerW, "SkontoTage")
                            Skontosatz = col_dbl(readerW, "Skontosatz")
                            SkontoTage2 = col_int(readerW, "SkontoTage2")
                            Skontosatz2 = col_dbl(readerW, "Skontosatz2")
                            SkontoTage3 = col_int(readerW, "SkontoTage3")
                            Skontosatz3 = col_dbl(readerW, "Skontosatz3")
                            Kategorie = col_Str(readerW, "Kategorie", 0)
                            Status = col_Str(readerW, "Status", 0)
                            MwSt = col_dbl(readerW, "MwSt%")
                            AufschlagMat = col_dbl(readerW, "AufschlagMat")
                            CuNotierung = col_dbl(readerW, "CuNotierung")
                            Briefanrede = col_Str(readerW, "Briefanrede", 0)
                            objBriefanrede = col_Str(readerW, "objBriefanrede", 0)
                            ErloesGrp = col_int(readerW, "ErlösGrp")
                            AufschlagMasch = col_dbl(readerW, "AufschlagMasch")
                            AufschlagFremd = col_dbl(readerW, "AufschlagFremd")
                            AufschlagLohn = col_dbl(readerW, "AufschlagLohn")
                            NrTempMobil = col_Str(readerW, "NrTempMobil", 0)
                            StatusAbarbeitung = col_Str(readerW, "StatusAbarbeitung", 0)
                            StatusAbarbeitungU = col_Str(readerW, "StatusAbarbeitungU", 0)
                            StatusDatumZeit = col_date(readerW, "StatusDatumZeit")
                            Wiedervorlage = col_date(readerW, "Wiedervorlage")
                            LastUpdateMobil = col_date(readerW, "LastUpdateMobil")
                            LastUpdateFirma = col_date(readerW, "LastUpdateFirma")
                            MitarbNrMobil = col_int(readerW, "MitarbNrMobil")
                            ' Set only after all 77 columns have been copied, so NoMatch False
                            ' means the properties hold a complete row.
                            NoMatch = False
                            ' Leaves the loop after the first row. Further matching rows are never
                            ' read, so a non-unique filter loads only one record.
                            Exit While
                        End While
                        ' Reached only when the query ran. The Using blocks still dispose the
                        ' command and connection if an error skips this line.
                        connW.Close()
                    Catch ex As Exception
                        Call msgError(ex, "")
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' MySQL twin of ReadByFilterAccess, with the same query building, asterisk replacement,
    ''' first-row-only loading and NoMatch handling. Column names with special characters in the
    ''' filter or sort must be quoted with backticks here, for example "`S-Ort` = 'Berlin'".
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sP As String = "Function Tab_Auftrag.Read " & _Nr
        Try
            NoMatch = True
            Using connW As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
                If IsNothing(connW) Then Return False
                Dim sSQL As String = "SELECT * FROM " & TableName
                If Len(sFilter) Then
                    ' Same wildcard rewrite as the Access path, so one filter string written with
                    ' "*" works on both back ends, as long as it uses no back-end-specific
                    ' quoting.
                    sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text)
                    sSQL &= " WHERE " & sFilter
                End If
                If Len(sOrderBy) Then sSQL &= " ORDER BY " & sOrderBy

                Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sSQL, connW)
                    Try
                        connW.Open()
                        Dim readerW As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader
                        ' Column-to-property mapping identical to the Access reader. A column
                        ' added to the table must be added to both readers, both inserts and both
                        ' updates to round-trip.
                        While readerW.Read()
                            Nr = col_int(readerW, "Nr")
                            ProjektID = col_int(readerW, "ProjektID")
                            Belegtext = col_Str(readerW, "Belegtext", 0)
                            Datum = col_date(readerW, "Datum")
                            UnserZeichen = col_Str(readerW, "UnserZeichen", 0)
                            Sachbearbeiter = col_Str(readerW, "Sachbearbeiter", 0)
                            KundenNr = col_int(readerW, "KundenNr")
                            Matchcode = col_Str(readerW, "Matchcode", 0)
                            Name1 = col_Str(readerW, "Name1", 0)
                            Name2 = col_Str(readerW, "Name2", 0)
                            Name3 = col_Str(readerW, "Name3", 0)
                            Strasse = col_Str(readerW, "Straße", 0)
                            SPLZ = col_Str(readerW, "S-PLZ", 0)
                            SOrt = col_Str(readerW, "S-Ort", 0)
                            Ansprechpartner = col_Str(readerW, "Ansprechpartner", 0)
                            Objekt = col_Str(readerW, "Objekt", 0)
                            ObjID = col_int(readerW, "ObjID")
                            ObjMatchcode = col_Str(readerW, "ObjMatchcode", 0)
                            ObjName1 = col_Str(readerW, "ObjName1", 0)
                            ObjName2 = col_Str(readerW, "ObjName2", 0)
                            ObjName3 = col_Str(readerW, "ObjName3", 0)
                            ObjStrasse = col_Str(readerW, "ObjStraße", 0)
                            ObjSPLZ = col_Str(readerW, "ObjS-PLZ", 0)
                            ObjSOrt = col_Str(readerW, "ObjS-Ort", 0)
                            ObjAnsprechpartner = col_Str(readerW, "ObjAnsprechpartner", 0)
                            AnlID = col_int(readerW, "AnlID")
                            Vortext = col_Str(readerW, "Vortext", 0)
                            Nachtext = col_Str(readerW, "Nachtext", 0)
                            Erloeskonto = col_Str(readerW, "Erlöskonto", 0)
                            PreislisteNr = col_int(readerW, "PreislisteNr")
                            LohnHptGrp = col_int(readerW, "LohnHptGrp")
                            LohnGrp = col_int(readerW, "LohnGrp")
                            StdME = col_Str(readerW, "StdME", 0)
                            KzAutoNum = col_bool(readerW, "KzAutoNum")
                            Kzuebernommen = col_bool(readerW, "KzÜbernommen")
                            KzCuAufschlag = col_bool(readerW, "KzCuAufschlag")
                            KzListenpreis = col_bool(readerW, "KzListenpreis")
                            RabattHptGrp = col_Str(readerW, "RabattHptGrp", 0)
                            Flag = col_int(readerW, "Flag")
                            Vortext2 = col_Str(readerW, "Vortext2", 0)
                            Kostenstelle = col_Str(readerW, "Kostenstelle", 0)
                            MitarbNr = col_int(readerW, "MitarbNr")
                            AuftragErteiltdurch = col_Str(readerW, "AuftragErteiltdurch", 0)
                            MontageStelle = col_Str(readerW, "MontageStelle", 0)
                            Abgeschlossen = col_date(readerW, "Abgeschlossen")
                            Notiz = col_Str(readerW, "Notiz", 0)
                            Tel1 = col_Str(readerW, "Tel1", 0)
                            ObjTel1 = col_Str(readerW, "ObjTel1", 0)
                            AutoNumStep = col_int(readerW, "AutoNumStep")
                            Anrede = col_Str(readerW, "Anrede", 0)
                            ObjAnrede = col_Str(readerW, "ObjAnrede", 0)
                            Zahlziel = col_int(readerW, "Zahlziel")
                            SkontoTage = col_int(readerW, "SkontoTage")
                            Skontosatz = col_dbl(readerW, "Skontosatz")
                            SkontoTage2 = col_int(readerW, "SkontoTage2")
                            Skontosatz2 = col_dbl(readerW, "Skontosatz2")
                            SkontoTage3 = col_int(readerW, "SkontoTage3")
                            Skontosatz3 = col_dbl(readerW, "Skontosatz3")
                            Kategorie = col_Str(readerW, "Kategorie", 0)
                            Status = col_Str(readerW, "Status", 0)
                            MwSt = col_dbl(readerW, "MwSt%")
                            AufschlagMat = col_dbl(readerW, "AufschlagMat")
                            CuNotierung = col_dbl(readerW, "CuNotierung")
                            Briefanrede = col_Str(readerW, "Briefanrede", 0)
                            objBriefanrede = col_Str(readerW, "objBriefanrede", 0)
                            ErloesGrp = col_int(readerW, "ErlösGrp")
                            AufschlagMasch = col_dbl(readerW, "AufschlagMasch")
                            AufschlagFremd = col_dbl(readerW, "AufschlagFremd")
                            AufschlagLohn = col_dbl(readerW, "AufschlagLohn")
                            NrTempMobil = col_Str(readerW, "NrTempMobil", 0)
                            StatusAbarbeitung = col_Str(readerW, "StatusAbarbeitung", 0)
                            StatusAbarbeitungU = col_Str(readerW, "StatusAbarbeitungU", 0)
                            StatusDatumZeit = col_date(readerW, "StatusDatumZeit")
                            Wiedervorlage = col_date(readerW, "Wiedervorlage")
                            LastUpdateMobil = col_date(readerW, "LastUpdateMobil")
                            LastUpdateFirma = col_date(readerW, "LastUpdateFirma")
                            MitarbNrMobil = col_int(readerW, "MitarbNrMobil")
                            ' As in the Access reader, NoMatch turns False only after the full row
                            ' is loaded, and the loop exits after one row.
                            NoMatch = False
                            Exit While
                        End While
                        connW.Close()
                    Catch ex As Exception
                        Call msgError(ex, "")
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Writes the current property values as a new row through the back end that dbBeleg reports.
    ''' It returns True only when the statement ran without error. The caller is responsible for Nr,
    ''' which is written as given.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sP As String = "Function Tab_Auftrag.Insert "
        Dim bRc As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                bRc = InsertMySQL()
            Else
                bRc = InsertAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function
    ''' <summary>
    ''' Inserts through OleDb with positional "?" placeholders. OleDb binds parameters by their
    ''' order in the Parameters collection, not by the "@" names given to Add, so those names only
    ''' label the values.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sP As String = "Function Tab_Auftrag.InsertAccess "
        Dim bRc As Boolean = False
        Try
            Using connW As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB
                If IsNothing(connW) Then Return False
                Dim sSQL As String = "INSERT INTO " & TableName
                ' The 77 column names are bracket-quoted because several contain ß, hyphens, Ü or
                ' a percent sign. Their order here fixes the order in which parameters must be
                ' added below.
                sSQL &= " ([Nr], [ProjektID], [Belegtext], [Datum], [UnserZeichen],"
                sSQL &= " [Sachbearbeiter], [KundenNr], [Matchcode], [Name1], [Name2],"
                sSQL &= " [Name3], [Straße], [S-PLZ], [S-Ort], [Ansprechpartner],"
                sSQL &= " [Objekt], [ObjID], [ObjMatchcode], [ObjName1], [ObjName2],"
                sSQL &= " [ObjName3], [ObjStraße], [ObjS-PLZ], [ObjS-Ort], [ObjAnsprechpartner],"
                sSQL &= " [AnlID], [Vortext], [Nachtext], [Erlöskonto], [PreislisteNr],"
                sSQL &= " [LohnHptGrp], [LohnGrp], [StdME], [KzAutoNum], [KzÜbernommen],"
                sSQL &= " [KzCuAufschlag], [KzListenpreis], [RabattHptGrp], [Flag], [Vortext2],"
                sSQL &= " [Kostenstelle], [MitarbNr], [AuftragErteiltdurch], [MontageStelle], [Abgeschlossen],"
                sSQL &= " [Notiz], [Tel1], [ObjTel1], [AutoNumStep], [Anrede],"
                sSQL &= " [ObjAnrede], [Zahlziel], [SkontoTage], [Skontosatz], [SkontoTage2],"
                sSQL &= " [Skontosatz2], [SkontoTage3], [Skontosatz3], [Kategorie], [Status],"
                sSQL &= " [MwSt%], [AufschlagMat], [CuNotierung], [Briefanrede], [objBriefanrede],"
                sSQL &= " [ErlösGrp], [AufschlagMasch], [AufschlagFremd], [AufschlagLohn], [NrTempMobil],"
                sSQL &= " [StatusAbarbeitung], [StatusAbarbeitungU], [StatusDatumZeit], [Wiedervorlage], [LastUpdateMobil],"
                sSQL &= " [LastUpdateFirma], [MitarbNrMobil])"
                ' Seven lines of ten placeholders plus seven more give 77, one for each column
                ' listed above. Adding or removing a column means changing both lists and the
                ' parameter sequence together.
                sSQL &= " VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?,"
                sSQL &= " ?, ?, ?, ?, ?, ?, ?, ?, ?, ?,"
                sSQL &= " ?, ?, ?, ?, ?, ?, ?, ?, ?, ?,"
                sSQL &= " ?, ?, ?, ?, ?, ?, ?, ?, ?, ?,"
                sSQL &= " ?, ?, ?, ?, ?, ?, ?, ?, ?, ?,"
                sSQL &= " ?, ?, ?, ?, ?, ?, ?, ?, ?, ?,"
                sSQL &= " ?, ?, ?, ?, ?, ?, ?, ?, ?, ?,"
                sSQL &= " ?, ?, ?, ?, ?, ?, ?)"
                Using cmd As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(sSQL, connW)
                    ' Parameter order must follow the column list exactly. For example, the 12th
                    ' Add ("@Strasse") fills the 12th column, [Straße]. Swapping two Add lines
                    ' would silently write each value into the other column, or fail on a type
                    ' mismatch.
                    cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Nr
                    cmd.Parameters.Add("@ProjektID", OleDb.OleDbType.Integer).Value = ProjektID
                    ' String columns go through c_left with a per-column number: 30 here, 5 for
                    ' Erlöskonto, 4 for StdME. The same numbers appear in all four write methods,
                    ' so a change for one column belongs in each of them.
                    cmd.Parameters.Add("@Belegtext", OleDb.OleDbType.VarChar).Value = c_left(Belegtext, 30)
                    ' This helper takes the place of a direct Add for date columns. For the
                    ' placeholder count to stay at 77, it must add exactly one parameter at this
                    ' position.
                    cmdPars_AddDate(cmd, "Datum", Datum)
                    cmd.Parameters.Add("@UnserZeichen", OleDb.OleDbType.VarChar).Value = c_left(UnserZeichen, 20)
                    cmd.Parameters.Add("@Sachbearbeiter", OleDb.OleDbType.VarChar).Value = c_left(Sachbearbeiter, 20)
                    cmd.Parameters.Add("@KundenNr", OleDb.OleDbType.Integer).Value = KundenNr
                    cmd.Parameters.Add("@Matchcode", OleDb.OleDbType.VarChar).Value = c_left(Matchcode, 30)
                    cmd.Parameters.Add("@Name1", OleDb.OleDbType.VarChar).Value = c_left(Name1, 40)
                    cmd.Parameters.Add("@Name2", OleDb.OleDbType.VarChar).Value = c_left(Name2, 40)
                    cmd.Parameters.Add("@Name3", OleDb.OleDbType.VarChar).Value = c_left(Name3, 40)
                    cmd.Parameters.Add("@Strasse", OleDb.OleDbType.VarChar).Value = c_left(Strasse, 40)
                    cmd.Parameters.Add("@SPLZ", OleDb.OleDbType.VarChar).Value = c_left(SPLZ, 10)
                    cmd.Parameters.Add("@SOrt", OleDb.OleDbType.VarChar).Value = c_left(SOrt, 40)
                    cmd.Parameters.Add("@Ansprechpartner", OleDb.OleDbType.VarChar).Value = c_left(Ansprechpartner, 50)
                    cmd.Parameters.Add("@Objekt", OleDb.OleDbType.VarChar).Value = c_left(Objekt, 50)
                    cmd.Parameters.Add("@ObjID", OleDb.OleDbType.Integer).Value = ObjID
                    cmd.Parameters.Add("@ObjMatchcode", OleDb.OleDbType.VarChar).Value = c_left(ObjMatchcode, 30)
                    cmd.Parameters.Add("@ObjName1", OleDb.OleDbType.VarChar).Value = c_left(ObjName1, 40)
                    cmd.Parameters.Add("@ObjName2", OleDb.OleDbType.VarChar).Value = c_left(ObjName2, 40)
                    cmd.Parameters.Add("@ObjName3", OleDb.OleDbType.VarChar).Value = c_left(ObjName3, 40)
                    cmd.Parameters.Add("@ObjStrasse", OleDb.OleDbType.VarChar).Value = c_left(ObjStrasse, 40)
                    cmd.Parameters.Add("@ObjSPLZ", OleDb.OleDbType.VarChar).Value = c_left(ObjSPLZ, 10)
                    cmd.Parameters.Add("@ObjSOrt", OleDb.OleDbType.VarChar).Value = c_left(ObjSOrt, 40)
                    cmd.Parameters.Add("@ObjAnsprechpartner", OleDb.OleDbType.VarChar).Value = c_left(ObjAnsprechpartner, 50)
                    cmd.Parameters.Add("@AnlID", OleDb.OleDbType.Integer).Value = AnlID
                    ' Passed without c_left, unlike the neighbouring string columns, so the full
                    ' text is sent to the database.
                    cmd.Parameters.Add("@Vortext", OleDb.OleDbType.VarChar).Value = Vortext
                    cmd.Parameters.Add("@Nachtext", OleDb.OleDbType.VarChar).Value = Nachtext
                    cmd.Parameters.Add("@Erloeskonto", OleDb.OleDbType.VarChar).Value = c_left(Erloeskonto, 5)
                    cmd.Parameters.Add("@PreislisteNr", OleDb.OleDbType.Integer).Value = PreislisteNr
                    cmd.Parameters.Add("@LohnHptGrp", OleDb.OleDbType.Integer).Value = LohnHptGrp
                    cmd.Parameters.Add("@LohnGrp", OleDb.OleDbType.Integer).Value = LohnGrp
                    cmd.Parameters.Add("@StdME", OleDb.OleDbType.VarChar).Value = c_left(StdME, 4)
                    cmd.Parameters.Add("@KzAutoNum", OleDb.OleDbType.Boolean).Value = KzAutoNum
                    cmd.Parameters.Add("@Kzuebernommen", OleDb.OleDbType.Boolean).Value = Kzuebernommen
                    cmd.Parameters.Add("@KzCuAufschlag", OleDb.OleDbType.Boolean).Value = KzCuAufschlag
                    cmd.Parameters.Add("@KzListenpreis", OleDb.OleDbType.Boolean).Value = KzListenpreis
                    cmd.Parameters.Add("@RabattHptGrp", OleDb.OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
                    cmd.Parameters.Add("@Flag", OleDb.OleDbType.Integer).Value = Flag
                    cmd.Parameters.Add("@Vortext2", OleDb.OleDbType.VarChar).Value = Vortext2
                    cmd.Parameters.Add("@Kostenstelle", OleDb.OleDbType.VarChar).Value = c_left(Kostenstelle, 10)
                    cmd.Parameters.Add("@MitarbNr", OleDb.OleDbType.Integer).Value = MitarbNr
                    cmd.Parameters.Add("@AuftragErteiltdurch", OleDb.OleDbType.VarChar).Value = c_left(AuftragErteiltdurch, 50)
                    cmd.Parameters.Add("@MontageStelle", OleDb.OleDbType.VarChar).Value = c_left(MontageStelle, 50)
                    cmdPars_AddDate(cmd, "Abgeschlossen", Abgeschlossen)
                    cmd.Parameters.Add("@Notiz", OleDb.OleDbType.VarChar).Value = Notiz
                    cmd.Parameters.Add("@Tel1", OleDb.OleDbType.VarChar).Value = c_left(Tel1, 50)
                    cmd.Parameters.Add("@ObjTel1", OleDb.OleDbType.VarChar).Value = c_left(ObjTel1, 50)
                    cmd.Parameters.Add("@AutoNumStep", OleDb.OleDbType.Integer).Value = AutoNumStep
                    cmd.Parameters.Add("@Anrede", OleDb.OleDbType.VarChar).Value = c_left(Anrede, 40)
                    cmd.Parameters.Add("@ObjAnrede", OleDb.OleDbType.VarChar).Value = c_left(ObjAnrede, 40)
                    cmd.Parameters.Add("@Zahlziel", OleDb.OleDbType.Integer).Value = Zahlziel
                    cmd.Parameters.Add("@SkontoTage", OleDb.OleDbType.Integer).Value = SkontoTage
                    ' Discount rates, VAT and surcharges are sent as OleDbType.Double. Day counts
                    ' and IDs are sent as OleDbType.Integer, matching the col_int and col_dbl
                    ' readers.
                    cmd.Parameters.Add("@Skontosatz", OleDb.OleDbType.Double).Value = Skontosatz
                    cmd.Parameters.Add("@SkontoTage2", OleDb.OleDbType.Integer).Value = SkontoTage2
                    cmd.Parameters.Add("@Skontosatz2", OleDb.OleDbType.Double).Value = Skontosatz2
                    cmd.Parameters.Add("@SkontoTage3", OleDb.OleDbType.Integer).Value = SkontoTage3
                    cmd.Parameters.Add("@Skontosatz3", OleDb.OleDbType.Double).Value = Skontosatz3
                    cmd.Parameters.Add("@Kategorie", OleDb.OleDbType.VarChar).Value = c_left(Kategorie, 50)
                    cmd.Parameters.Add("@Status", OleDb.OleDbType.VarChar).Value = c_left(Status, 50)
                    cmd.Parameters.Add("@MwSt", OleDb.OleDbType.Double).Value = MwSt
                    cmd.Parameters.Add("@AufschlagMat", OleDb.OleDbType.Double).Value = AufschlagMat
                    cmd.Parameters.Add("@CuNotierung", OleDb.OleDbType.Double).Value = CuNotierung
                    cmd.Parameters.Add("@Briefanrede", OleDb.OleDbType.VarChar).Value = c_left(Briefanrede, 80)
                    cmd.Parameters.Add("@objBriefanrede", OleDb.OleDbType.VarChar).Value = c_left(objBriefanrede, 80)
                    cmd.Parameters.Add("@ErloesGrp", OleDb.OleDbType.Integer).Value = ErloesGrp
                    cmd.Parameters.Add("@AufschlagMasch", OleDb.OleDbType.Double).Value = AufschlagMasch
                    cmd.Parameters.Add("@AufschlagFremd", OleDb.OleDbType.Double).Value = AufschlagFremd
                    cmd.Parameters.Add("@AufschlagLohn", OleDb.OleDbType.Double).Value = AufschlagLohn
                    cmd.Parameters.Add("@NrTempMobil", OleDb.OleDbType.VarChar).Value = c_left(NrTempMobil, 20)
                    cmd.Parameters.Add("@StatusAbarbeitung", OleDb.OleDbType.VarChar).Value = c_left(StatusAbarbeitung, 50)
                    cmd.Parameters.Add("@StatusAbarbeitungU", OleDb.OleDbType.VarChar).Value = c_left(StatusAbarbeitungU, 50)
                    cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                    cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                    cmdPars_AddDate(cmd, "LastUpdateMobil", LastUpdateMobil)
                    cmdPars_AddDate(cmd, "LastUpdateFirma", LastUpdateFirma)
                    cmd.Parameters.Add("@MitarbNrMobil", OleDb.OleDbType.Integer).Value = MitarbNrMobil
                    ' The connection opens only after every parameter is set. A failure while
                    ' building the parameters is caught by the outer Try instead, and the method
                    ' returns False without touching the database.
                    Try
                        connW.Open()
                        ' Used to run the INSERT. Its return value is ignored, and success is
                        ' judged only by the absence of an exception.
                        cmd.ExecuteScalar()
                        connW.Close()
                        ' Set only after execution and close both succeeded, so any exception on
                        ' the way leaves the method returning False.
                        bRc = True
                    Catch ex As Exception
                        ' ConnectionState.Closed is 0, so any other state converts to True and the
                        ' connection is closed before the error is reported. The Using block would
                        ' dispose it anyway.
                        If CInt(connW.State) Then connW.Close()
                        Call msgError(ex, "")
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function

    ''' <summary>
    ''' Inserts through MySqlClient with named placeholders. Unlike the OleDb path, parameters bind
    ''' by name, so the order of the AddWithValue calls does not matter, but every placeholder name
    ''' must have a matching parameter.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sP As String = "Function Tab_Auftrag.InsertMySQL "
        ' The function-name assignment is overridden by the explicit Return bRc at the end, so bRc
        ' alone decides the result.
        InsertMySQL = False
        Dim bRc As Boolean = False
        Try
            Using connW As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
                If IsNothing(connW) Then Return False
                Dim sSQL As String = "INSERT INTO " & TableName
                ' Backticks quote the MySQL column names that contain ß, hyphens, Ü or a percent
                ' sign. The column list matches the Access insert one for one.
                sSQL &= " (`Nr`, `ProjektID`, `Belegtext`, `Datum`, `UnserZeichen`,"
                sSQL &= " `Sachbearbeiter`, `KundenNr`, `Matchcode`, `Name1`, `Name2`,"
                sSQL &= " `Name3`, `Straße`, `S-PLZ`, `S-Ort`, `Ansprechpartner`,"
                sSQL &= " `Objekt`, `ObjID`, `ObjMatchcode`, `ObjName1`, `ObjName2`,"
                sSQL &= " `ObjName3`, `ObjStraße`, `ObjS-PLZ`, `ObjS-Ort`, `ObjAnsprechpartner`,"
                sSQL &= " `AnlID`, `Vortext`, `Nachtext`, `Erlöskonto`, `PreislisteNr`,"
                sSQL &= " `LohnHptGrp`, `LohnGrp`, `StdME`, `KzAutoNum`, `KzÜbernommen`,"
                sSQL &= " `KzCuAufschlag`, `KzListenpreis`, `RabattHptGrp`, `Flag`, `Vortext2`,"
                sSQL &= " `Kostenstelle`, `MitarbNr`, `AuftragErteiltdurch`, `MontageStelle`, `Abgeschlossen`,"
                sSQL &= " `Notiz`, `Tel1`, `ObjTel1`, `AutoNumStep`, `Anrede`,"
                sSQL &= " `ObjAnrede`, `Zahlziel`, `SkontoTage`, `Skontosatz`, `SkontoTage2`,"
                sSQL &= " `Skontosatz2`, `SkontoTage3`, `Skontosatz3`, `Kategorie`, `Status`,"
                sSQL &= " `MwSt%`, `AufschlagMat`, `CuNotierung`, `Briefanrede`, `objBriefanrede`,"
                sSQL &= " `ErlösGrp`, `AufschlagMasch`, `AufschlagFremd`, `AufschlagLohn`, `NrTempMobil`,"
                sSQL &= " `StatusAbarbeitung`, `StatusAbarbeitungU`, `StatusDatumZeit`, `Wiedervorlage`, `LastUpdateMobil`,"
                sSQL &= " `LastUpdateFirma`, `MitarbNrMobil`)"
                ' Placeholder names use ASCII spellings of the columns: @Strasse for `Straße`,
                ' @SPLZ for `S-PLZ`, @Erloeskonto for `Erlöskonto`, @MwSt for `MwSt%`. The names
                ' passed to AddWithValue below must match these exactly.
                sSQL &= " VALUES (@Nr, @ProjektID, @Belegtext, @Datum, @UnserZeichen, @Sachbearbeiter, @KundenNr, @Matchcode, @Name1, @Name2,"
                sSQL &= " @Name3, @Strasse, @SPLZ, @SOrt, @Ansprechpartner, @Objekt, @ObjID, @ObjMatchcode, @ObjName1, @ObjName2,"
                sSQL &= " @ObjName3, @ObjStrasse, @ObjSPLZ, @ObjSOrt, @ObjAnsprechpartner, @AnlID, @Vortext, @Nachtext, @Erloeskonto, @PreislisteNr,"
                sSQL &= " @LohnHptGrp, @LohnGrp, @StdME, @KzAutoNum, @Kzuebernommen, @KzCuAufschlag, @KzListenpreis, @RabattHptGrp, @Flag, @Vortext2,"
                sSQL &= " @Kostenstelle, @MitarbNr, @AuftragErteiltdurch, @MontageStelle, @Abgeschlossen, @Notiz, @Tel1, @ObjTel1, @AutoNumStep, @Anrede,"
                sSQL &= " @ObjAnrede, @Zahlziel, @SkontoTage, @Skontosatz, @SkontoTage2, @Skontosatz2, @SkontoTage3, @Skontosatz3, @Kategorie, @Status,"
                sSQL &= " @MwSt, @AufschlagMat, @CuNotierung, @Briefanrede, @objBriefanrede, @ErloesGrp, @AufschlagMasch, @AufschlagFremd, @AufschlagLohn, @NrTempMobil,"
                sSQL &= " @StatusAbarbeitung, @StatusAbarbeitungU, @StatusDatumZeit, @Wiedervorlage, @LastUpdateMobil, @LastUpdateFirma, @MitarbNrMobil)"
                Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sSQL, connW)
                    ' AddWithValue derives the database type from the .NET value: Integer for key
                    ' and number columns, Double for rates, Boolean for flags and String for text.
                    cmd.Parameters.AddWithValue("@Nr", Nr)
                    cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                    cmd.Parameters.AddWithValue("@Belegtext", c_left(Belegtext, 30))
                    ' Called with the bare name "Datum", while the SQL uses @Datum. The helper is
                    ' relied on to add the parameter under the name that the placeholder expects.
                    cmdPars_AddDate(cmd, "Datum", Datum)
                    cmd.Parameters.AddWithValue("@UnserZeichen", c_left(UnserZeichen, 20))
                    cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 20))
                    cmd.Parameters.AddWithValue("@KundenNr", KundenNr)
                    cmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 30))
                    cmd.Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                    cmd.Parameters.AddWithValue("@Name2", c_left(Name2, 40))
                    cmd.Parameters.AddWithValue("@Name3", c_left(Name3, 40))
                    cmd.Parameters.AddWithValue("@Strasse", c_left(Strasse, 40))
                    cmd.Parameters.AddWithValue("@SPLZ", c_left(SPLZ, 10))
                    cmd.Parameters.AddWithValue("@SOrt", c_left(SOrt, 40))
                    cmd.Parameters.AddWithValue("@Ansprechpartner", c_left(Ansprechpartner, 50))
                    cmd.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                    cmd.Parameters.AddWithValue("@ObjID", ObjID)
                    cmd.Parameters.AddWithValue("@ObjMatchcode", c_left(ObjMatchcode, 30))
                    cmd.Parameters.AddWithValue("@ObjName1", c_left(ObjName1, 40))
                    cmd.Parameters.AddWithValue("@ObjName2", c_left(ObjName2, 40))
                    cmd.Parameters.AddWithValue("@ObjName3", c_left(ObjName3, 40))
                    cmd.Parameters.AddWithValue("@ObjStrasse", c_left(ObjStrasse, 40))
                    cmd.Parameters.AddWithValue("@ObjSPLZ", c_left(ObjSPLZ, 10))
                    cmd.Parameters.AddWithValue("@ObjSOrt", c_left(ObjSOrt, 40))
                    cmd.Parameters.AddWithValue("@ObjAnsprechpartner", c_left(ObjAnsprechpartner, 50))
                    cmd.Parameters.AddWithValue("@AnlID", AnlID)
                    cmd.Parameters.AddWithValue("@Vortext", Vortext)
                    cmd.Parameters.AddWithValue("@Nachtext", Nachtext)
                    cmd.Parameters.AddWithValue("@Erloeskonto", c_left(Erloeskonto, 5))
                    cmd.Parameters.AddWithValue("@PreislisteNr", PreislisteNr)
                    cmd.Parameters.AddWithValue("@LohnHptGrp", LohnHptGrp)
                    cmd.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                    cmd.Parameters.AddWithValue("@StdME", c_left(StdME, 4))
                    cmd.Parameters.AddWithValue("@KzAutoNum", KzAutoNum)
                    cmd.Parameters.AddWithValue("@Kzuebernommen", Kzuebernommen)
                    cmd.Parameters.AddWithValue("@KzCuAufschlag", KzCuAufschlag)
                    cmd.Parameters.AddWithValue("@KzListenpreis", KzListenpreis)
                    cmd.Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
                    cmd.Parameters.AddWithValue("@Flag", Flag)
                    cmd.Parameters.AddWithValue("@Vortext2", Vortext2)
                    cmd.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                    cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                    cmd.Parameters.AddWithValue("@AuftragErteiltdurch", c_left(AuftragErteiltdurch, 50))
                    cmd.Parameters.AddWithValue("@MontageStelle", c_left(MontageStelle, 50))
                    cmdPars_AddDate(cmd, "Abgeschlossen", Abgeschlossen)
                    cmd.Parameters.AddWithValue("@Notiz", Notiz)
                    cmd.Parameters.AddWithValue("@Tel1", c_left(Tel1, 50))
                    cmd.Parameters.AddWithValue("@ObjTel1", c_left(ObjTel1, 50))
                    cmd.Parameters.AddWithValue("@AutoNumStep", AutoNumStep)
                    cmd.Parameters.AddWithValue("@Anrede", c_left(Anrede, 40))
                    cmd.Parameters.AddWithValue("@ObjAnrede", c_left(ObjAnrede, 40))
                    cmd.Parameters.AddWithValue("@Zahlziel", Zahlziel)
                    cmd.Parameters.AddWithValue("@SkontoTage", SkontoTage)
                    cmd.Parameters.AddWithValue("@Skontosatz", Skontosatz)
                    cmd.Parameters.AddWithValue("@SkontoTage2", SkontoTage2)
                    cmd.Parameters.AddWithValue("@Skontosatz2", Skontosatz2)
                    cmd.Parameters.AddWithValue("@SkontoTage3", SkontoTage3)
                    cmd.Parameters.AddWithValue("@Skontosatz3", Skontosatz3)
                    cmd.Parameters.AddWithValue("@Kategorie", c_left(Kategorie, 50))
                    cmd.Parameters.AddWithValue("@Status", c_left(Status, 50))
                    cmd.Parameters.AddWithValue("@MwSt", MwSt)
                    cmd.Parameters.AddWithValue("@AufschlagMat", AufschlagMat)
                    cmd.Parameters.AddWithValue("@CuNotierung", CuNotierung)
                    cmd.Parameters.AddWithValue("@Briefanrede", c_left(Briefanrede, 80))
                    cmd.Parameters.AddWithValue("@objBriefanrede", c_left(objBriefanrede, 80))
                    cmd.Parameters.AddWithValue("@ErloesGrp", ErloesGrp)
                    cmd.Parameters.AddWithValue("@AufschlagMasch", AufschlagMasch)
                    cmd.Parameters.AddWithValue("@AufschlagFremd", AufschlagFremd)
                    cmd.Parameters.AddWithValue("@AufschlagLohn", AufschlagLohn)
                    cmd.Parameters.AddWithValue("@NrTempMobil", c_left(NrTempMobil, 20))
                    cmd.Parameters.AddWithValue("@StatusAbarbeitung", c_left(StatusAbarbeitung, 50))
                    cmd.Parameters.AddWithValue("@StatusAbarbeitungU", c_left(StatusAbarbeitungU, 50))
                    cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                    cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                    cmdPars_AddDate(cmd, "LastUpdateMobil", LastUpdateMobil)
                    cmdPars_AddDate(cmd, "LastUpdateFirma", LastUpdateFirma)
                    cmd.Parameters.AddWithValue("@MitarbNrMobil", MitarbNrMobil)

                    Try
                        connW.Open()
                        ' Runs the INSERT with the same error handling as the Access variant. A
                        ' duplicate Nr or a type mismatch ends up in the Catch below, and the
                        ' method returns False.
                        cmd.ExecuteScalar()
                        connW.Close()
                        bRc = True
                    Catch ex As Exception
                        If CInt(connW.State) Then connW.Close()
                        Call msgError(ex, "")
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function

    ''' <summary>
    ''' Writes the current property values back to the row whose Nr equals the Nr property, choosing
    ''' the back end through dbBeleg.IsMySQL. Nr itself is never changed by an update.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sP As String = "Function Tab_Auftrag.Update "
        Dim bRc As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                bRc = UpdateMySQL()
            Else
                bRc = UpdateAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function

    ''' <summary>
    ''' OleDb update with 76 positional SET placeholders followed by one for the WHERE clause. As
    ''' with the insert, parameters bind purely by their order of addition.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sP As String = "Function Tab_Auftrag.Update "
        Dim bRc As Boolean = False
        Try
            Using connW As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB
                If IsNothing(connW) Then Return False
                ' The SET list overwrites every column except Nr, so Read (or full assignment)
                ' should come first, or columns not set will be overwritten with defaults.
                Dim sSQL As String = "UPDATE " & TableName & " SET "
                sSQL &= " [ProjektID] = ?, [Belegtext] = ?, [Datum] = ?, [UnserZeichen] = ?, [Sachbearbeiter] = ?,"
                sSQL &= " [KundenNr] = ?, [Matchcode] = ?, [Name1] = ?, [Name2] = ?, [Name3] = ?,"
                sSQL &= " [Straße] = ?, [S-PLZ] = ?, [S-Ort] = ?, [Ansprechpartner] = ?, [Objekt] = ?,"
                sSQL &= " [ObjID] = ?, [ObjMatchcode] = ?, [ObjName1] = ?, [ObjName2] = ?, [ObjName3] = ?,"
                sSQL &= " [ObjStraße] = ?, [ObjS-PLZ] = ?, [ObjS-Ort] = ?, [ObjAnsprechpartner] = ?, [AnlID] = ?,"
                sSQL &= " [Vortext] = ?, [Nachtext] = ?, [Erlöskonto] = ?, [PreislisteNr] = ?, [LohnHptGrp] = ?,"
                sSQL &= " [LohnGrp] = ?, [StdME] = ?, [KzAutoNum] = ?, [KzÜbernommen] = ?, [KzCuAufschlag] = ?,"
                sSQL &= " [KzListenpreis] = ?, [RabattHptGrp] = ?, [Flag] = ?, [Vortext2] = ?, [Kostenstelle] = ?,"
                sSQL &= " [MitarbNr] = ?, [AuftragErteiltdurch] = ?, [MontageStelle] = ?, [Abgeschlossen] = ?, [Notiz] = ?,"
                sSQL &= " [Tel1] = ?, [ObjTel1] = ?, [AutoNumStep] = ?, [Anrede] = ?, [ObjAnrede] = ?,"
                sSQL &= " [Zahlziel] = ?, [SkontoTage] = ?, [Skontosatz] = ?, [SkontoTage2] = ?, [Skontosatz2] = ?,"
                sSQL &= " [SkontoTage3] = ?, [Skontosatz3] = ?, [Kategorie] = ?, [Status] = ?, [MwSt%] = ?,"
                sSQL &= " [AufschlagMat] = ?, [CuNotierung] = ?, [Briefanrede] = ?, [objBriefanrede] = ?, [ErlösGrp] = ?,"
                sSQL &= " [AufschlagMasch] = ?, [AufschlagFremd] = ?, [AufschlagLohn] = ?, [NrTempMobil] = ?, [StatusAbarbeitung] = ?,"
                sSQL &= " [StatusAbarbeitungU] = ?, [StatusDatumZeit] = ?, [Wiedervorlage] = ?, [LastUpdateMobil] = ?, [LastUpdateFirma] = ?,"
                sSQL &= " [MitarbNrMobil] = ? "
                ' The key placeholder comes last in the statement, so its parameter must be added
                ' last.
                sSQL &= " WHERE [Nr] = ?"
                Using cmd As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(sSQL, connW)
                    ' Binding starts with ProjektID because Nr is not in the SET list. The
                    ' sequence otherwise equals the insert's with Nr moved to the end.
                    cmd.Parameters.Add("@ProjektID", OleDb.OleDbType.Integer).Value = ProjektID
                    cmd.Parameters.Add("@Belegtext", OleDb.OleDbType.VarChar).Value = c_left(Belegtext, 30)
                    cmdPars_AddDate(cmd, "Datum", Datum)
                    cmd.Parameters.Add("@UnserZeichen", OleDb.OleDbType.VarChar).Value = c_left(UnserZeichen, 20)
                    cmd.Parameters.Add("@Sachbearbeiter", OleDb.OleDbType.VarChar).Value = c_left(Sachbearbeiter, 20)
                    cmd.Parameters.Add("@KundenNr", OleDb.OleDbType.Integer).Value = KundenNr
                    cmd.Parameters.Add("@Matchcode", OleDb.OleDbType.VarChar).Value = c_left(Matchcode, 30)
                    cmd.Parameters.Add("@Name1", OleDb.OleDbType.VarChar).Value = c_left(Name1, 40)
                    cmd.Parameters.Add("@Name2", OleDb.OleDbType.VarChar).Value = c_left(Name2, 40)
                    cmd.Parameters.Add("@Name3", OleDb.OleDbType.VarChar).Value = c_left(Name3, 40)
                    cmd.Parameters.Add("@Strasse", OleDb.OleDbType.VarChar).Value = c_left(Strasse, 40)
                    cmd.Parameters.Add("@SPLZ", OleDb.OleDbType.VarChar).Value = c_left(SPLZ, 10)
                    cmd.Parameters.Add("@SOrt", OleDb.OleDbType.VarChar).Value = c_left(SOrt, 40)
                    cmd.Parameters.Add("@Ansprechpartner", OleDb.OleDbType.VarChar).Value = c_left(Ansprechpartner, 50)
                    cmd.Parameters.Add("@Objekt", OleDb.OleDbType.VarChar).Value = c_left(Objekt, 50)
                    cmd.Parameters.Add("@ObjID", OleDb.OleDbType.Integer).Value = ObjID
                    cmd.Parameters.Add("@ObjMatchcode", OleDb.OleDbType.VarChar).Value = c_left(ObjMatchcode, 30)
                    cmd.Parameters.Add("@ObjName1", OleDb.OleDbType.VarChar).Value = c_left(ObjName1, 40)
                    cmd.Parameters.Add("@ObjName2", OleDb.OleDbType.VarChar).Value = c_left(ObjName2, 40)
                    cmd.Parameters.Add("@ObjName3", OleDb.OleDbType.VarChar).Value = c_left(ObjName3, 40)
                    cmd.Parameters.Add("@ObjStrasse", OleDb.OleDbType.VarChar).Value = c_left(ObjStrasse, 40)
                    cmd.Parameters.Add("@ObjSPLZ", OleDb.OleDbType.VarChar).Value = c_left(ObjSPLZ, 10)
                    cmd.Parameters.Add("@ObjSOrt", OleDb.OleDbType.VarChar).Value = c_left(ObjSOrt, 40)
                    cmd.Parameters.Add("@ObjAnsprechpartner", OleDb.OleDbType.VarChar).Value = c_left(ObjAnsprechpartner, 50)
                    cmd.Parameters.Add("@AnlID", OleDb.OleDbType.Integer).Value = AnlID
                    cmd.Parameters.Add("@Vortext", OleDb.OleDbType.VarChar).Value = Vortext
                    cmd.Parameters.Add("@Nachtext", OleDb.OleDbType.VarChar).Value = Nachtext
                    cmd.Parameters.Add("@Erloeskonto", OleDb.OleDbType.VarChar).Value = c_left(Erloeskonto, 5)
                    cmd.Parameters.Add("@PreislisteNr", OleDb.OleDbType.Integer).Value = PreislisteNr
                    cmd.Parameters.Add("@LohnHptGrp", OleDb.OleDbType.Integer).Value = LohnHptGrp
                    cmd.Parameters.Add("@LohnGrp", OleDb.OleDbType.Integer).Value = LohnGrp
                    cmd.Parameters.Add("@StdME", OleDb.OleDbType.VarChar).Value = c_left(StdME, 4)
                    cmd.Parameters.Add("@KzAutoNum", OleDb.OleDbType.Boolean).Value = KzAutoNum
                    cmd.Parameters.Add("@Kzuebernommen", OleDb.OleDbType.Boolean).Value = Kzuebernommen
                    cmd.Parameters.Add("@KzCuAufschlag", OleDb.OleDbType.Boolean).Value = KzCuAufschlag
                    cmd.Parameters.Add("@KzListenpreis", OleDb.OleDbType.Boolean).Value = KzListenpreis
                    cmd.Parameters.Add("@RabattHptGrp", OleDb.OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
                    cmd.Parameters.Add("@Flag", OleDb.OleDbType.Integer).Value = Flag
                    cmd.Parameters.Add("@Vortext2", OleDb.OleDbType.VarChar).Value = Vortext2
                    cmd.Parameters.Add("@Kostenstelle", OleDb.OleDbType.VarChar).Value = c_left(Kostenstelle, 10)
                    cmd.Parameters.Add("@MitarbNr", OleDb.OleDbType.Integer).Value = MitarbNr
                    cmd.Parameters.Add("@AuftragErteiltdurch", OleDb.OleDbType.VarChar).Value = c_left(AuftragErteiltdurch, 50)
                    cmd.Parameters.Add("@MontageStelle", OleDb.OleDbType.VarChar).Value = c_left(MontageStelle, 50)
                    cmdPars_AddDate(cmd, "Abgeschlossen", Abgeschlossen)
                    cmd.Parameters.Add("@Notiz", OleDb.OleDbType.VarChar).Value = Notiz
                    cmd.Parameters.Add("@Tel1", OleDb.OleDbType.VarChar).Value = c_left(Tel1, 50)
                    cmd.Parameters.Add("@ObjTel1", OleDb.OleDbType.VarChar).Value = c_left(ObjTel1, 50)
                    cmd.Parameters.Add("@AutoNumStep", OleDb.OleDbType.Integer).Value = AutoNumStep
                    cmd.Parameters.Add("@Anrede", OleDb.OleDbType.VarChar).Value = c_left(Anrede, 40)
                    cmd.Parameters.Add("@ObjAnrede", OleDb.OleDbType.VarChar).Value = c_left(ObjAnrede, 40)
                    cmd.Parameters.Add("@Zahlziel", OleDb.OleDbType.Integer).Value = Zahlziel
                    cmd.Parameters.Add("@SkontoTage", OleDb.OleDbType.Integer).Value = SkontoTage
                    cmd.Parameters.Add("@Skontosatz", OleDb.OleDbType.Double).Value = Skontosatz
                    cmd.Parameters.Add("@SkontoTage2", OleDb.OleDbType.Integer).Value = SkontoTage2
                    cmd.Parameters.Add("@Skontosatz2", OleDb.OleDbType.Double).Value = Skontosatz2
                    cmd.Parameters.Add("@SkontoTage3", OleDb.OleDbType.Integer).Value = SkontoTage3
                    cmd.Parameters.Add("@Skontosatz3", OleDb.OleDbType.Double).Value = Skontosatz3
                    cmd.Parameters.Add("@Kategorie", OleDb.OleDbType.VarChar).Value = c_left(Kategorie, 50)
                    cmd.Parameters.Add("@Status", OleDb.OleDbType.VarChar).Value = c_left(Status, 50)
                    cmd.Parameters.Add("@MwSt", OleDb.OleDbType.Double).Value = MwSt
                    cmd.Parameters.Add("@AufschlagMat", OleDb.OleDbType.Double).Value = AufschlagMat
                    cmd.Parameters.Add("@CuNotierung", OleDb.OleDbType.Double).Value = CuNotierung
                    cmd.Parameters.Add("@Briefanrede", OleDb.OleDbType.VarChar).Value = c_left(Briefanrede, 80)
                    cmd.Parameters.Add("@objBriefanrede", OleDb.OleDbType.VarChar).Value = c_left(objBriefanrede, 80)
                    cmd.Parameters.Add("@ErloesGrp", OleDb.OleDbType.Integer).Value = ErloesGrp
                    cmd.Parameters.Add("@AufschlagMasch", OleDb.OleDbType.Double).Value = AufschlagMasch
                    cmd.Parameters.Add("@AufschlagFremd", OleDb.OleDbType.Double).Value = AufschlagFremd
                    cmd.Parameters.Add("@AufschlagLohn", OleDb.OleDbType.Double).Value = AufschlagLohn
                    cmd.Parameters.Add("@NrTempMobil", OleDb.OleDbType.VarChar).Value = c_left(NrTempMobil, 20)
                    cmd.Parameters.Add("@StatusAbarbeitung", OleDb.OleDbType.VarChar).Value = c_left(StatusAbarbeitung, 50)
                    cmd.Parameters.Add("@StatusAbarbeitungU", OleDb.OleDbType.VarChar).Value = c_left(StatusAbarbeitungU, 50)
                    cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                    cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                    cmdPars_AddDate(cmd, "LastUpdateMobil", LastUpdateMobil)
                    cmdPars_AddDate(cmd, "LastUpdateFirma", LastUpdateFirma)
                    cmd.Parameters.Add("@MitarbNrMobil", OleDb.OleDbType.Integer).Value = MitarbNrMobil
                    ' Added last to fill the WHERE [Nr] = ? placeholder. If no row has this Nr,
                    ' the UPDATE changes nothing and raises no error, so the method still returns
                    ' True.
                    cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Nr
                    Try
                        connW.Open()
                        ' Success is reported when no exception occurs, regardless of how many
                        ' rows were affected.
                        cmd.ExecuteScalar()
                        connW.Close()
                        bRc = True
                    Catch ex As Exception
                        If CInt(connW.State) Then connW.Close()
                        Call msgError(ex, "")
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim sP As String = "Function Tab_Auftrag.Update "
        UpdateMySQL = False
        Dim bRc As Boolean = False
        Try
            Using connW As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
                If IsNothing(connW) Then Return False
                Dim sSQL As String = "UPDATE " & TableName & " SET "
                ' Each SET pair maps a backtick-quoted column to its ASCII-named placeholder, for
                ' example `Straße`=@Strasse and `MwSt%`=@MwSt, the same names the MySQL insert
                ' uses.
                sSQL &= " `ProjektID`=@ProjektID, `Belegtext`=@Belegtext, `Datum`=@Datum, `UnserZeichen`=@UnserZeichen, `Sachbearbeiter`=@Sachbearbeiter,"
                sSQL &= " `KundenNr`=@KundenNr, `Matchcode`=@Matchcode, `Name1`=@Name1, `Name2`=@Name2, `Name3`=@Name3,"
                sSQL &= " `Straße`=@Strasse, `S-PLZ`=@SPLZ, `S-Ort`=@SOrt, `Ansprechpartner`=@Ansprechpartner, `Objekt`=@Objekt,"
                sSQL &= " `ObjID`=@ObjID, `ObjMatchcode`=@ObjMatchcode, `ObjName1`=@ObjName1, `ObjName2`=@ObjName2, `ObjName3`=@ObjName3,"
                sSQL &= " `ObjStraße`=@ObjStrasse, `ObjS-PLZ`=@ObjSPLZ, `ObjS-Ort`=@ObjSOrt, `ObjAnsprechpartner`=@ObjAnsprechpartner, `AnlID`=@AnlID,"
                sSQL &= " `Vortext`=@Vortext, `Nachtext`=@Nachtext, `Erlöskonto`=@Erloeskonto, `PreislisteNr`=@PreislisteNr, `LohnHptGrp`=@LohnHptGrp,"
                sSQL &= " `LohnGrp`=@LohnGrp, `StdME`=@StdME, `KzAutoNum`=@KzAutoNum, `KzÜbernommen`=@Kzuebernommen, `KzCuAufschlag`=@KzCuAufschlag,"
                sSQL &= " `KzListenpreis`=@KzListenpreis, `RabattHptGrp`=@RabattHptGrp, `Flag`=@Flag, `Vortext2`=@Vortext2, `Kostenstelle`=@Kostenstelle,"
                sSQL &= " `MitarbNr`=@MitarbNr, `AuftragErteiltdurch`=@AuftragErteiltdurch, `MontageStelle`=@MontageStelle, `Abgeschlossen`=@Abgeschlossen, `Notiz`=@Notiz,"
                sSQL &= " `Tel1`=@Tel1, `ObjTel1`=@ObjTel1, `AutoNumStep`=@AutoNumStep, `Anrede`=@Anrede, `ObjAnrede`=@ObjAnrede,"
                sSQL &= " `Zahlziel`=@Zahlziel, `SkontoTage`=@SkontoTage, `Skontosatz`=@Skontosatz, `SkontoTage2`=@SkontoTage2, `Skontosatz2`=@Skontosatz2,"
                sSQL &= " `SkontoTage3`=@SkontoTage3, `Skontosatz3`=@Skontosatz3, `Kategorie`=@Kategorie, `Status`=@Status, `MwSt%`=@MwSt,"
                sSQL &= " `AufschlagMat`=@AufschlagMat, `CuNotierung`=@CuNotierung, `Briefanrede`=@Briefanrede, `objBriefanrede`=@objBriefanrede, `ErlösGrp`=@ErloesGrp,"
                sSQL &= " `AufschlagMasch`=@AufschlagMasch, `AufschlagFremd`=@AufschlagFremd, `AufschlagLohn`=@AufschlagLohn, `NrTempMobil`=@NrTempMobil, `StatusAbarbeitung`=@StatusAbarbeitung,"
                sSQL &= " `StatusAbarbeitungU`=@StatusAbarbeitungU, `StatusDatumZeit`=@StatusDatumZeit, `Wiedervorlage`=@Wiedervorlage, `LastUpdateMobil`=@LastUpdateMobil, `LastUpdateFirma`=@LastUpdateFirma,"
                sSQL &= " `MitarbNrMobil`=@MitarbNrMobil "
                ' Nr needs no quoting, unlike the columns with special characters in the SET list.
                sSQL &= " WHERE Nr = @Nr"
                Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sSQL, connW)
                    cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                    cmd.Parameters.AddWithValue("@Belegtext", c_left(Belegtext, 30))
                    cmdPars_AddDate(cmd, "Datum", Datum)
                    cmd.Parameters.AddWithValue("@UnserZeichen", c_left(UnserZeichen, 20))
                    cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 20))
                    cmd.Parameters.AddWithValue("@KundenNr", KundenNr)
                    cmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 30))
                    cmd.Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                    cmd.Parameters.AddWithValue("@Name2", c_left(Name2, 40))
                    cmd.Parameters.AddWithValue("@Name3", c_left(Name3, 40))
                    cmd.Parameters.AddWithValue("@Strasse", c_left(Strasse, 40))
                    cmd.Parameters.AddWithValue("@SPLZ", c_left(SPLZ, 10))
                    cmd.Parameters.AddWithValue("@SOrt", c_left(SOrt, 40))
                    cmd.Parameters.AddWithValue("@Ansprechpartner", c_left(Ansprechpartner, 50))
                    cmd.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                    cmd.Parameters.AddWithValue("@ObjID", ObjID)
                    cmd.Parameters.AddWithValue("@ObjMatchcode", c_left(ObjMatchcode, 30))
                    cmd.Parameters.AddWithValue("@ObjName1", c_left(ObjName1, 40))
                    cmd.Parameters.AddWithValue("@ObjName2", c_left(ObjName2, 40))
                    cmd.Parameters.AddWithValue("@ObjName3", c_left(ObjName3, 40))
                    cmd.Parameters.AddWithValue("@ObjStrasse", c_left(ObjStrasse, 40))
                    cmd.Parameters.AddWithValue("@ObjSPLZ", c_left(ObjSPLZ, 10))
                    cmd.Parameters.AddWithValue("@ObjSOrt", c_left(ObjSOrt, 40))
                    cmd.Parameters.AddWithValue("@ObjAnsprechpartner", c_left(ObjAnsprechpartner, 50))
                    cmd.Parameters.AddWithValue("@AnlID", AnlID)
                    cmd.Parameters.AddWithValue("@Vortext", Vortext)
                    cmd.Parameters.AddWithValue("@Nachtext", Nachtext)
                    cmd.Parameters.AddWithValue("@Erloeskonto", c_left(Erloeskonto, 5))
                    cmd.Parameters.AddWithValue("@PreislisteNr", PreislisteNr)
                    cmd.Parameters.AddWithValue("@LohnHptGrp", LohnHptGrp)
                    cmd.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                    cmd.Parameters.AddWithValue("@StdME", c_left(StdME, 4))
                    cmd.Parameters.AddWithValue("@KzAutoNum", KzAutoNum)
                    cmd.Parameters.AddWithValue("@Kzuebernommen", Kzuebernommen)
                    cmd.Parameters.AddWithValue("@KzCuAufschlag", KzCuAufschlag)
                    cmd.Parameters.AddWithValue("@KzListenpreis", KzListenpreis)
                    cmd.Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
                    cmd.Parameters.AddWithValue("@Flag", Flag)
                    cmd.Parameters.AddWithValue("@Vortext2", Vortext2)
                    cmd.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                    cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                    cmd.Parameters.AddWithValue("@AuftragErteiltdurch", c_left(AuftragErteiltdurch, 50))
                    cmd.Parameters.AddWithValue("@MontageStelle", c_left(MontageStelle, 50))
                    cmdPars_AddDate(cmd, "Abgeschlossen", Abgeschlossen)
                    cmd.Parameters.AddWithValue("@Notiz", Notiz)
                    cmd.Parameters.AddWithValue("@Tel1", c_left(Tel1, 50))
                    cmd.Parameters.AddWithValue("@ObjTel1", c_left(ObjTel1, 50))
                    cmd.Parameters.AddWithValue("@AutoNumStep", AutoNumStep)
                    cmd.Parameters.AddWithValue("@Anrede", c_left(Anrede, 40))
                    cmd.Parameters.AddWithValue("@ObjAnrede", c_left(ObjAnrede, 40))
                    cmd.Parameters.AddWithValue("@Zahlziel", Zahlziel)
                    cmd.Parameters.AddWithValue("@SkontoTage", SkontoTage)
                    cmd.Parameters.AddWithValue("@Skontosatz", Skontosatz)
                    cmd.Parameters.AddWithValue("@SkontoTage2", SkontoTage2)
                    cmd.Parameters.AddWithValue("@Skontosatz2", Skontosatz2)
                    cmd.Parameters.AddWithValue("@SkontoTage3", SkontoTage3)
                    cmd.Parameters.AddWithValue("@Skontosatz3", Skontosatz3)
                    cmd.Parameters.AddWithValue("@Kategorie", c_left(Kategorie, 50))
                    cmd.Parameters.AddWithValue("@Status", c_left(Status, 50))
                    cmd.Parameters.AddWithValue("@MwSt", MwSt)
                    cmd.Parameters.AddWithValue("@AufschlagMat", AufschlagMat)
                    cmd.Parameters.AddWithValue("@CuNotierung", CuNotierung)
                    cmd.Parameters.AddWithValue("@Briefanrede", c_left(Briefanrede, 80))
                    cmd.Parameters.AddWithValue("@objBriefanrede", c_left(objBriefanrede, 80))
                    cmd.Parameters.AddWithValue("@ErloesGrp", ErloesGrp)
                    cmd.Parameters.AddWithValue("@AufschlagMasch", AufschlagMasch)
                    cmd.Parameters.AddWithValue("@AufschlagFremd", AufschlagFremd)
                    cmd.Parameters.AddWithValue("@AufschlagLohn", AufschlagLohn)
                    cmd.Parameters.AddWithValue("@NrTempMobil", c_left(NrTempMobil, 20))
                    cmd.Parameters.AddWithValue("@StatusAbarbeitung", c_left(StatusAbarbeitung, 50))
                    cmd.Parameters.AddWithValue("@StatusAbarbeitungU", c_left(StatusAbarbeitungU, 50))
                    cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                    cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                    cmdPars_AddDate(cmd, "LastUpdateMobil", LastUpdateMobil)
                    cmdPars_AddDate(cmd, "LastUpdateFirma", LastUpdateFirma)
                    cmd.Parameters.AddWithValue("@MitarbNrMobil", MitarbNrMobil)
                    ' Supplies the key for the WHERE clause. As on the Access path, a key with no
                    ' matching row raises no error and the method returns True.
                    cmd.Parameters.AddWithValue("@Nr", Nr)

                    Try
                        connW.Open()
                        cmd.ExecuteScalar()
                        connW.Close()
                        bRc = True
                    Catch ex As Exception
                        If CInt(connW.State) Then connW.Close()
                        Call msgError(ex, "")
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function

    ''' <summary>
    ''' Deletes every row that matches a raw SQL WHERE fragment, using the back end that dbBeleg
    ''' reports. Example: DeleteByFilter("Nr = 1042") removes that one record. A filter matching
    ''' several rows removes them all.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sP As String = "Function Tab_Auftrag.DeleteByFilter "
        Dim bRc As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                bRc = DeleteByFilterMySQL(sFilter)
            Else
                bRc = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function
    ''' <summary>
    ''' OleDb delete. Unlike the read paths, the filter is not rewritten, so an asterisk stays an
    ''' asterisk and is sent to the database as written.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sP As String = "Function Tab_Auftrag.DeleteByFilterMySQL "
        Dim bRc As Boolean = False
        Try
            Using connW As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB
                If IsNothing(connW) Then Return False
                ' The WHERE keyword is always added. An empty filter therefore produces an
                ' incomplete statement that fails on execution and is reported through msgError,
                ' and the method returns False instead of deleting anything.
                Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                Using cmd As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand(sSQL, connW)
                    Try
                        connW.Open()
                        ' Success means only that no exception occurred. A filter that matches no
                        ' rows still returns True.
                        cmd.ExecuteScalar()
                        connW.Close()
                        bRc = True
                    Catch ex As Exception
                        If CInt(connW.State) Then connW.Close()
                        Call msgError(ex, "")
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function
    ''' <summary>
    ''' MySQL twin of DeleteByFilterAccess, with the same rules: a raw filter, no asterisk
    ''' replacement, a mandatory WHERE clause, and True whenever the statement runs without error.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sP As String = "Function Tab_Auftrag.DeleteByFilterAccess "
        Dim bRc As Boolean = False
        Try
            Using connW As MySqlConnection = dbBeleg.getConnMySQL
                If IsNothing(connW) Then Return False
                ' Column names with special characters in the filter need backtick quoting here,
                ' for example "`S-PLZ` = '10115'", while the Access path expects brackets.
                Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                Using cmd As MySqlCommand = New MySqlCommand(sSQL, connW)
                    Try
                        connW.Open()
                        cmd.ExecuteScalar()
                        connW.Close()
                        bRc = True
                    Catch ex As Exception
                        ' Closes a connection that is not in the Closed state before the error is
                        ' reported. The result stays False.
                        If CInt(connW.State) Then connW.Close()
                        Call msgError(ex, "")
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRc
    End Function

End Class
