' Loads many DienstPpt rows into Items, one Tab_DienstPpt per row, and chooses the MySQL or OLE DB
' path from dbDaten.IsMySQL. The filter constructor calls Fill at once. Fill resets Items and OK,
' builds a SELECT of Feld, Wert and Grp with the optional WHERE and ORDER BY, and hands the SQL to
' the matching *_U method, which runs the query and appends the rows. OK mirrors the outcome of
' the last Fill.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_DienstPptList_Base

    Public Property DBGrp As String = "DATEN"
    ''' <summary>
    ''' Set False at the start of each Fill and True only when its *_U step succeeds. Calling
    ''' Fill_MySQL_U or Fill_Access_U directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Cleared by Fill_MySQL and Fill_Access, but not by the *_U methods, which only append.
    ''' </summary>
    Public Property Items As New List(Of Tab_DienstPpt)

    Public Sub New()
        Dim sSub As String = "Sub Tab_DienstPptList.new "
        Try
            DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills immediately. Failures are reported through msgError and leave OK False, so callers
    ''' check OK after construction.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_DienstPptList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)

            Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Public Function Fill(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_DienstPptList.Fill "
        Fill = False
        Try
            If dbDaten.IsMySQL = True Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_DienstPptList.Fill " & sFilter
        Dim SQL As String
        Fill_MySQL = False

        Try
            OK = False
            Items.Clear()

            SQL = "SELECT `Feld`, `Wert`, `Grp`  FROM DienstPpt "
            ' Filter and order are pasted in as SQL text. Unlike the reads in Tab_DienstPpt_Base,
            ' * is not turned into %, so LIKE patterns must already use %. The filter is tested
            ' with c_len and the order with Len.
            If c_len(sFilter) <> 0 Then
                SQL = SQL + " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                SQL = SQL + " ORDER BY " & sOrderBy
            End If
            Fill_MySQL = Fill_MySQL_U(SQL)
            OK = Fill_MySQL
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Public so callers can run their own SELECT. It appends to Items without clearing, and the
    ''' SQL must return columns named Feld, Wert and Grp. The result is True only when a connection
    ''' was obtained and DT_FromSQL_MySQL reported success.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_DienstPptList.Fill_U "
        Dim DT As DataTable
        Dim dRow As Object
        Dim item As Tab_DienstPpt
        Dim conn As MySqlConnection
        Fill_MySQL_U = False

        Try
            DT = New DataTable
            conn = dbDaten.getConnMySQL()
            If IsNothing(conn) = False Then
                If DT_FromSQL_MySQL(conn, DT, SQL, "DienstPpt") = True Then
                    For Each dRow In DT.Rows
                        ' Each item comes from the parameterless constructor, so DB_Check_Init
                        ' runs once per row, and the item's NoMatch stays at its default of False.
                        item = New Tab_DienstPpt
                        item.Feld = c_str(dRow("Feld"))
                        item.Wert = c_str(dRow("Wert"))
                        item.Grp = c_str(dRow("Grp"))
                        Items.Add(item)
                    Next
                    Fill_MySQL_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_DienstPptList.Fill_Access " & sFilter
        Dim SQL As String
        Fill_Access = False

        Try
            OK = False
            Items.Clear()

            SQL = "SELECT [Feld], [Wert], [Grp]  FROM DienstPpt "
            If c_len(sFilter) <> 0 Then
                SQL = SQL + " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                SQL = SQL + " ORDER BY " & sOrderBy
            End If
            Fill_Access = Fill_Access_U(SQL)
            OK = Fill_Access
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    ''' <summary>
    ''' OLE DB twin of Fill_MySQL_U with the same column and appending rules.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_DienstPptList.Fill_Access_U "
        Dim DT As DataTable
        Dim dRow As Object
        Dim item As Tab_DienstPpt
        Dim conn As OleDbConnection
        Fill_Access_U = False

        Try
            DT = New DataTable
            conn = dbDaten.getConnOleDB()
            If IsNothing(conn) = False Then
                If DT_FromSQL_Access(conn, DT, SQL, "DienstPpt") = True Then
                    For Each dRow In DT.Rows
                        item = New Tab_DienstPpt
                        item.Feld = c_str(dRow("Feld"))
                        item.Wert = c_str(dRow("Wert"))
                        item.Grp = c_str(dRow("Grp"))
                        Items.Add(item)
                    Next
                    Fill_Access_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function


End Class
