Imports MySql.Data.MySqlClient

''' <summary>Formelbasis - Unterstützung bei der Ermittlung der Inhalte von Preis, Kalkulationswerten und Wiederbeschaffungswerten</summary>
Public MustInherit Class Tab_FormelnList_Base
    ''' <summary>
    ''' Database group handed to DB_Check_Init; both constructors set it to MATERIAL before anything
    ''' else runs.
    ''' </summary>
    Public Property DBGrp As String
    ''' <summary>
    ''' Set only by Fill_MySQL or Fill_Access from their result; calling Fill_MySQL_U or
    ''' Fill_Access_U directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean
    ''' <summary>
    ''' Result rows, one Tab_Formeln per database row, kept in the order the query returned them.
    ''' </summary>
    Public Property Items As List(Of Tab_Formeln)
    ''' <summary>
    ''' Prepares an empty list and checks the database group but runs no query, so OK stays False
    ''' until Fill is called.
    ''' </summary>
    Public Sub New()
        DBGrp = "MATERIAL"
        OK = False
        Items = New List(Of Tab_Formeln)

        Dim sFctName As String = "Sub Tab_FormelnList.new "
        Try
            DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex)

        End Try
    End Sub
    ''' <summary>
    ''' Loads at once; an empty sFilter still calls Fill and reads every row, which is what a
    ''' parameterless Tab_FormelnList reaches because its optional arguments default to empty
    ''' strings.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        DBGrp = "MATERIAL"
        OK = False
        Items = New List(Of Tab_Formeln)

        Dim sFctName As String = "Sub Tab_FormelnList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)

            ' Failures in initialisation or loading go to msgError and are not rethrown, so
            ' callers must check OK rather than rely on an exception.
            Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex)

        End Try

    End Sub
    ''' <summary>
    ''' Chooses the backend from dbMaterial.IsMySQL; on any exception it reports through msgError
    ''' and returns False instead of throwing.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFctName As String = "Function Tab_FormelnList.Fill "
        Fill = False

        Try

            If (dbMaterial.IsMySQL = True) Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)

            End If


        Catch ex As Exception
            msgError(ex)

        End Try

    End Function
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFctName As String = "Function Tab_FormelnList.Fill " & sFilter
        Fill_MySQL = False

        Try
            OK = False
            ' Clearing first makes every Fill replace the list instead of appending to the
            ' previous result.
            Items.Clear()

            Dim SQL As String = "SELECT `ID`, `Formelname`, `Formel`, `NameA`, `NameB`, `NameC`, `NameD`, `Nachkommastellen`, `EPMulti`, `NKA`, `NKB`, `NKC`, `NKD`, `LenA`, `LenB`, `LenC`, `LenD`  FROM Formeln "
            ' Filter and order text are inserted as given, e.g. sFilter "ID=3" and sOrderBy
            ' "Formelname" produce "... FROM Formeln  WHERE ID=3 ORDER BY Formelname".
            If (c_len(sFilter) <> 0) Then SQL = SQL & " WHERE " & sFilter
            If (Len(sOrderBy) <> 0) Then SQL = SQL & " ORDER BY " & sOrderBy
            Fill_MySQL = Fill_MySQL_U(SQL)
            OK = Fill_MySQL

        Catch ex As Exception
            msgError(ex)

        End Try

    End Function
    ''' <summary>
    ''' Runs any SELECT and appends mapped rows without clearing Items; the query must return all
    ''' seventeen columns, because each is read by name and a missing one raises an exception that
    ''' is caught here, returning False after earlier rows may already have been added.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFctName As String = "Function Tab_FormelnList.Fill_U "
        Fill_MySQL_U = False

        Try
            Dim dt As New DataTable
            Dim conn As MySqlConnection = dbMaterial.getConnMySQL
            ' A Nothing connection or a failed query returns False; a query that returns zero rows
            ' still returns True with nothing added.
            If ((Not IsNothing(conn)) AndAlso (DT_FromSQL_MySQL(conn, dt, SQL, "Formeln"))) Then
                For Each dr In dt.Rows
                    Dim row As New Tab_Formeln
                    row.ID = c_int(dr("ID"))
                    row.Formelname = c_str(dr("Formelname"))
                    row.Formel = c_str(dr("Formel"))
                    row.NameA = c_str(dr("NameA"))
                    row.NameB = c_str(dr("NameB"))
                    row.NameC = c_str(dr("NameC"))
                    row.NameD = c_str(dr("NameD"))
                    row.Nachkommastellen = c_int(dr("Nachkommastellen"))
                    row.EPMulti = c_str(dr("EPMulti"))
                    row.NKA = c_int(dr("NKA"))
                    row.NKB = c_int(dr("NKB"))
                    row.NKC = c_int(dr("NKC"))
                    row.NKD = c_int(dr("NKD"))
                    row.LenA = c_int(dr("LenA"))
                    row.LenB = c_int(dr("LenB"))
                    row.LenC = c_int(dr("LenC"))
                    row.LenD = c_int(dr("LenD"))
                    Items.Add(row)
                Next
                Fill_MySQL_U = True
            End If

        Catch ex As Exception
            msgError(ex)

        End Try

    End Function
    ''' <summary>
    ''' Same flow as Fill_MySQL, but the column list uses square-bracket quoting for the Access
    ''' dialect instead of backticks.
    ''' </summary>
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFctName As String = "Function Tab_FormelnList.Fill_Access " & sFilter
        Fill_Access = False

        Try
            OK = False
            Items.Clear()

            Dim SQL As String = "SELECT [ID], [Formelname], [Formel], [NameA], [NameB], [NameC], [NameD], [Nachkommastellen], [EPMulti], [NKA], [NKB], [NKC], [NKD], [LenA], [LenB], [LenC], [LenD]  FROM Formeln "
            If (c_len(sFilter) <> 0) Then SQL = SQL & " WHERE " & sFilter
            If (Len(sOrderBy) <> 0) Then SQL = SQL & " ORDER BY " & sOrderBy
            Fill_Access = Fill_Access_U(SQL)
            OK = Fill_Access

        Catch ex As Exception
            msgError(ex)

        End Try

    End Function
    ''' <summary>
    ''' Mirrors Fill_MySQL_U over an OleDb connection; the same column, append and return rules
    ''' apply.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim sFctName As String = "Function Tab_FormelnList.Fill_Access_U "
        Fill_Access_U = False

        Try
            Dim dt As New DataTable
            Dim conn As System.Data.OleDb.OleDbConnection = dbMaterial.getConnOleDB
            If ((Not IsNothing(conn)) AndAlso (DT_FromSQL_Access(conn, dt, SQL, "Formeln"))) Then
                For Each dr In dt.Rows
                    Dim row As New Tab_Formeln
                    row.ID = c_int(dr("ID"))
                    row.Formelname = c_str(dr("Formelname"))
                    row.Formel = c_str(dr("Formel"))
                    row.NameA = c_str(dr("NameA"))
                    row.NameB = c_str(dr("NameB"))
                    row.NameC = c_str(dr("NameC"))
                    row.NameD = c_str(dr("NameD"))
                    row.Nachkommastellen = c_int(dr("Nachkommastellen"))
                    row.EPMulti = c_str(dr("EPMulti"))
                    row.NKA = c_int(dr("NKA"))
                    row.NKB = c_int(dr("NKB"))
                    row.NKC = c_int(dr("NKC"))
                    row.NKD = c_int(dr("NKD"))
                    row.LenA = c_int(dr("LenA"))
                    row.LenB = c_int(dr("LenB"))
                    row.LenC = c_int(dr("LenC"))
                    row.LenD = c_int(dr("LenD"))
                    Items.Add(row)
                Next
                Fill_Access_U = True
            End If

        Catch ex As Exception
            msgError(ex)

        End Try

    End Function


End Class
