Imports MySql.Data.MySqlClient

''' <summary>
''' Loads rows of the DokumentDateien table into a list of Tab_DokumentDateien records, taking a
''' MySQL path or an Access (OLE DB) path depending on dbBriefe.IsMySQL. Fill picks the path.
''' Fill_MySQL and Fill_Access reset state and build a SELECT with an optional WHERE and ORDER BY.
''' The _U methods run any SQL and append one record per result row. Items and OK are the shared
''' state, and errors are passed to msgError rather than thrown, so callers must check the Boolean
''' result or OK.
''' </summary>
Public MustInherit Class Tab_DokumentDateienList_Base
    ' Class for Table DokumentDateien

    Public Property DBGrp As String = "BRIEFE"
    ''' <summary>
    ''' Set only by Fill_MySQL and Fill_Access, to their result. Calling Fill_MySQL_U or
    ''' Fill_Access_U directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Records are added in the row order of the query result. Only the Fill_MySQL and Fill_Access
    ''' paths clear the list first.
    ''' </summary>
    Public Property Items As List(Of Tab_DokumentDateien) = New List(Of Tab_DokumentDateien)()

    Public Sub New()
        Dim myProcName As String = "Sub Tab_DokumentDateienList.new "

        Try
            ' The DBGrp initializer runs before the constructor body, so "BRIEFE" is already set
            ' when the database group is initialised here.
            Call modDB.DB_Check_Init(DBGrp)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' A constructor cannot return the fill result, so callers read OK afterwards to learn whether
    ''' the load worked.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim myProcName As String = "Sub Tab_DokumentDateienList.new " & sFilter

        Try
            Call modDB.DB_Check_Init(DBGrp)
            Call Fill(sFilter, sOrderBy)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub


    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim myProcName As String = "Function Tab_DokumentDateienList.Fill "
        Dim bRc As Boolean = False

        Try
            ' The branch is chosen on every call, so the same instance follows whichever backend
            ' dbBriefe reports at that moment.
            If dbBriefe.IsMySQL Then
                bRc = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRc = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Fill = bRc
    End Function
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim myProcName As String = "Function Tab_DokumentDateienList.Fill " & sFilter
        Dim bRc As Boolean = False

        Try
            ' OK and Items are reset before the query is built, so a failure leaves an empty list
            ' and OK False rather than rows from an earlier fill.
            OK = False
            Call Items.Clear()

            Dim sSQL As String = "SELECT " &
        "`DateiNr`, " &
        "`DateiBez`, " &
        "`Grp`, " &
        "`Suchwort1`, " &
        "`Suchwort2`, " &
        "`Suchwort3`, " &
        "`Beschreibung`, " &
        "`DateiName`, " &
        "`DateiEndung`, " &
        "`DatumZeit`, " &
        "`DateiKByte`, " &
        "`ProjektID`, " &
        "`Belegart`, " &
        "`BelegNr`, " &
        "`Adressart`, " &
        "`AdressNr`, " &
        "`ObjID`, " &
        "`Objekt`, " &
        "`MitarbNr`, " &
        "`KzReadOnly` " &
        " FROM DokumentDateien "
            ' The c_len result is used as a Boolean, so any nonzero length adds the clause. The
            ' filter text is inserted as given and must use MySQL syntax; for example "ProjektID =
            ' 5" with order "DatumZeit" yields "... FROM DokumentDateien  WHERE ProjektID = 5
            ' ORDER BY DatumZeit".
            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If

            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If
            bRc = Fill_MySQL_U(sSQL)
            OK = bRc
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Fill_MySQL = bRc
    End Function
    ''' <summary>
    ''' Runs any SQL whose result carries all twenty column names. Returns True even when no rows
    ''' come back, and False when there is no connection or DT_FromSQL_MySQL reports failure.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim myProcName As String = "Function Tab_DokumentDateienList.Fill_U "
        Dim bRc As Boolean = False
        Dim rec As Tab_DokumentDateien
        Dim dt As DataTable
        Dim cnMySQL As MySql.Data.MySqlClient.MySqlConnection

        Try
            dt = New DataTable()
            cnMySQL = dbBriefe.getConnMySQL()

            If Not IsNothing(cnMySQL) Then
                If DT_FromSQL_MySQL(cnMySQL, dt, SQL, "DokumentDateien") Then
                    ' Each row is read by column name. If custom SQL omits a column, the DataRow
                    ' indexer throws, the catch below returns False, and rows already added stay
                    ' in Items.
                    For Each oRec As Object In dt.Rows
                        rec = New Tab_DokumentDateien
                        rec.DateiNr = c_str(oRec("DateiNr"))
                        rec.DateiBez = c_str(oRec("DateiBez"))
                        rec.Grp = c_str(oRec("Grp"))
                        rec.Suchwort1 = c_str(oRec("Suchwort1"))
                        rec.Suchwort2 = c_str(oRec("Suchwort2"))
                        rec.Suchwort3 = c_str(oRec("Suchwort3"))
                        rec.Beschreibung = c_str(oRec("Beschreibung"))
                        rec.DateiName = c_str(oRec("DateiName"))
                        rec.DateiEndung = c_str(oRec("DateiEndung"))
                        ' The date, double, integer and Boolean columns go through their own c_
                        ' conversion helpers, while the text columns go through c_str.
                        rec.DatumZeit = c_Date(oRec("DatumZeit"))
                        rec.DateiKByte = c_dbl(oRec("DateiKByte"))
                        rec.ProjektID = c_int(oRec("ProjektID"))
                        rec.Belegart = c_str(oRec("Belegart"))
                        rec.BelegNr = c_int(oRec("BelegNr"))
                        rec.Adressart = c_str(oRec("Adressart"))
                        rec.AdressNr = c_int(oRec("AdressNr"))
                        rec.ObjID = c_int(oRec("ObjID"))
                        rec.Objekt = c_str(oRec("Objekt"))
                        rec.MitarbNr = c_int(oRec("MitarbNr"))
                        rec.KzReadOnly = c_bool(oRec("KzReadOnly"))
                        Call Me.Items.Add(rec)
                    Next
                    bRc = True
                End If

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Fill_MySQL_U = bRc
    End Function


    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim myProcName As String = "Function Tab_DokumentDateienList.Fill_Access " & sFilter
        Dim bRc As Boolean = False

        Try
            OK = False
            Call Items.Clear()

            ' This is the same column list as the MySQL query, quoted with Access brackets. Keep
            ' both lists, and both row mappings, in step when a column changes.
            Dim sSQL As String = "SELECT " &
        "[DateiNr], " &
        "[DateiBez], " &
        "[Grp], " &
        "[Suchwort1], " &
        "[Suchwort2], " &
        "[Suchwort3], " &
        "[Beschreibung], " &
        "[DateiName], " &
        "[DateiEndung], " &
        "[DatumZeit], " &
        "[DateiKByte], " &
        "[ProjektID], " &
        "[Belegart], " &
        "[BelegNr], " &
        "[Adressart], " &
        "[AdressNr], " &
        "[ObjID], " &
        "[Objekt], " &
        "[MitarbNr], " &
        "[KzReadOnly] " &
        " FROM DokumentDateien "
            ' The filter and order text must be in Access SQL syntax on this path, because they
            ' are appended unchanged.
            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If

            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If
            bRc = Fill_Access_U(sSQL)
            OK = bRc
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Fill_Access = bRc
    End Function
    ''' <summary>
    ''' Mirrors Fill_MySQL_U over an OLE DB connection. It does not clear Items or set OK, and it
    ''' returns True for an empty result.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim myProcName As String = "Function Tab_DokumentDateienList.Fill_Access_U "
        Dim bRc As Boolean = False
        Dim rec As Tab_DokumentDateien
        Dim dt As DataTable
        Dim cnOleDB As System.Data.OleDb.OleDbConnection

        Try
            dt = New DataTable()
            cnOleDB = dbBriefe.getConnOleDB()

            If Not IsNothing(cnOleDB) Then
                ' Nothing is added unless DT_FromSQL_Access reports success, so a failed query
                ' leaves Items as it was before this call.
                If DT_FromSQL_Access(cnOleDB, dt, SQL, "DokumentDateien") Then
                    For Each oRec As Object In dt.Rows
                        rec = New Tab_DokumentDateien
                        rec.DateiNr = c_str(oRec("DateiNr"))
                        rec.DateiBez = c_str(oRec("DateiBez"))
                        rec.Grp = c_str(oRec("Grp"))
                        rec.Suchwort1 = c_str(oRec("Suchwort1"))
                        rec.Suchwort2 = c_str(oRec("Suchwort2"))
                        rec.Suchwort3 = c_str(oRec("Suchwort3"))
                        rec.Beschreibung = c_str(oRec("Beschreibung"))
                        rec.DateiName = c_str(oRec("DateiName"))
                        rec.DateiEndung = c_str(oRec("DateiEndung"))
                        rec.DatumZeit = c_Date(oRec("DatumZeit"))
                        rec.DateiKByte = c_dbl(oRec("DateiKByte"))
                        rec.ProjektID = c_int(oRec("ProjektID"))
                        rec.Belegart = c_str(oRec("Belegart"))
                        rec.BelegNr = c_int(oRec("BelegNr"))
                        rec.Adressart = c_str(oRec("Adressart"))
                        rec.AdressNr = c_int(oRec("AdressNr"))
                        rec.ObjID = c_int(oRec("ObjID"))
                        rec.Objekt = c_str(oRec("Objekt"))
                        rec.MitarbNr = c_int(oRec("MitarbNr"))
                        rec.KzReadOnly = c_bool(oRec("KzReadOnly"))
                        Call Me.Items.Add(rec)
                    Next
                    bRc = True
                End If

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Fill_Access_U = bRc
    End Function

End Class
