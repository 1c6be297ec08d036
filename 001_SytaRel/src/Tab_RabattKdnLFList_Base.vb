Imports MySql.Data.MySqlClient

''' <summary>
''' Keeps an in-memory list of RabattKdnLF rows, loaded from a MySQL or an Access database as
''' dbMaterial.IsMySQL decides; Items holds the rows and OK records whether the last Fill succeeded.
''' </summary>
Public MustInherit Class Tab_RabattKdnLFList_Base
    Public Property DBGrp As String = "MATERIAL"
    ''' <summary>
    ''' Only Fill sets this, and each backend fill resets it to False first; calling a _U method
    ''' directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False
    Property Items As New List(Of Tab_RabattKdnLF)

    ''' <summary>
    ''' Only prepares the database group, so Items stays empty until Fill is called.
    ''' </summary>
    Public Sub New()
        Const cFnName As String = "Sub Tab_RabattKdnLFList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the rows at construction, but any exception goes to msgError instead of propagating,
    ''' so callers should check OK.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim cFnName As String = "Sub Tab_RabattKdnLFList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' The backend is chosen on every call, so the filter text must suit whichever SQL dialect is
    ''' active.
    ''' </summary>
    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Const cFnName As String = "Function Tab_RabattKdnLFList.Fill "
        Dim bOK As Boolean = False
        Try
            If dbMaterial.IsMySQL Then
                bOK = Fill_MySQL(sFilter, sOrderBy)
            Else
                bOK = Fill_Access(sFilter, sOrderBy)
            End If
            OK = bOK
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bOK
    End Function
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim cFnName As String = "Function Tab_RabattKdnLFList.Fill " & sFilter
        Dim bOK As Boolean = False
        Try
            OK = False
            ' Clearing first makes Fill replace the list, because Fill_MySQL_U only appends.
            Items.Clear()
            ' [RabattHptGrp]
            ' [LfKennz]
            ' [VKRabattsatz]
            ' [EKAufschlagsatz]
            ' [Beschreibung]
            Dim SQL As String = "SELECT `RabattHptGrp`, `LfKennz`, `VKRabattsatz`, `EKAufschlagsatz`, `Beschreibung`  FROM RabattKdnLF "
            ' Filter and sort text are appended verbatim: filter LfKennz = 'A' with order
            ' RabattHptGrp gives "...FROM RabattKdnLF  WHERE LfKennz = 'A' ORDER BY RabattHptGrp",
            ' and an empty argument leaves its clause out.
            If (c_len(sFilter) <> 0) Then SQL = SQL & " WHERE " & sFilter
            If Len((sOrderBy)) <> 0 Then SQL = SQL & " ORDER BY " & sOrderBy
            bOK = Fill_MySQL_U(SQL)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Runs any SELECT it is given and appends one Tab_RabattKdnLF per result row, reading the five
    ''' columns by name, so the query must return columns with these names; Items is not cleared and
    ''' OK is not set here.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Const cFnName As String = "Function Tab_RabattKdnLFList.Fill_U "
        Dim bOK As Boolean = False
        Try
            Dim DT As New DataTable
            Dim conn As MySqlConnection = dbMaterial.getConnMySQL
            ' Without a connection the method returns False and adds nothing.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, DT, SQL, "RabattKdnLF") Then
                    Dim Row As Object
                    For Each Row In DT.Rows
                        Dim X As New Tab_RabattKdnLF
                        X.RabattHptGrp = c_str(Row("RabattHptGrp"))
                        X.LfKennz = c_str(Row("LfKennz"))
                        X.VKRabattsatz = c_dbl(Row("VKRabattsatz"))
                        X.EKAufschlagsatz = c_dbl(Row("EKAufschlagsatz"))
                        X.Beschreibung = c_str(Row("Beschreibung"))
                        Items.Add(X)
                    Next
                    ' Still True when the query returns zero rows; False means there was no
                    ' connection or DT_FromSQL_MySQL reported failure.
                    bOK = True
                End If
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim cFnName As String = "Function Tab_RabattKdnLFList.Fill_Access " & sFilter
        Dim bOK As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' [RabattHptGrp]
            ' [LfKennz]
            ' [VKRabattsatz]
            ' [EKAufschlagsatz]
            ' [Beschreibung]
            Dim SQL As String = "SELECT [RabattHptGrp], [LfKennz], [VKRabattsatz], [EKAufschlagsatz], [Beschreibung]  FROM RabattKdnLF "
            If (c_len(sFilter) <> 0) Then SQL = SQL & " WHERE " & sFilter
            If Len((sOrderBy)) <> 0 Then SQL = SQL & " ORDER BY " & sOrderBy
            bOK = Fill_Access_U(SQL)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Works like Fill_MySQL_U over the OleDb connection: it appends without clearing Items,
    ''' returns True even when there are no rows, and returns False when the connection is missing
    ''' or the load fails.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Const cFnName As String = "Function Tab_RabattKdnLFList.Fill_Access_U "
        Dim bOK As Boolean = False
        Try
            Dim DT As New DataTable
            Dim conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, DT, SQL, "RabattKdnLF") Then
                    Dim Row As Object
                    For Each Row In DT.Rows
                        Dim X As New Tab_RabattKdnLF
                        X.RabattHptGrp = c_str(Row("RabattHptGrp"))
                        X.LfKennz = c_str(Row("LfKennz"))
                        X.VKRabattsatz = c_dbl(Row("VKRabattsatz"))
                        X.EKAufschlagsatz = c_dbl(Row("EKAufschlagsatz"))
                        X.Beschreibung = c_str(Row("Beschreibung"))
                        Items.Add(X)
                    Next
                    bOK = True
                End If
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bOK
    End Function


End Class
