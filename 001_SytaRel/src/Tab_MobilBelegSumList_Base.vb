' Loads rows of the MobilBelegSum table into a list of Tab_MobilBelegSum objects, each holding
' Belegart and Nr. It uses a MySQL or an OleDb connection, depending on dbProjekt.IsMySQL. Fill
' picks the backend, and its private helper clears Items and builds a SELECT from the optional
' filter and order. The matching _U method then runs that SQL into a DataTable and appends one
' item per row. Errors are passed to msgError rather than thrown, so callers see a failure only
' through the Boolean result or the OK property.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_MobilBelegSumList_Base

    Public Property DBGrp As String = "PROJEKT"

    ''' <summary>
    ''' Set only by Fill, to its result. It stays False after a failed fill, or when only a _U
    ''' method was called directly.
    ''' </summary>
    Public Property OK As Boolean = False

    Public Property Items As New List(Of Tab_MobilBelegSum)

    Public Sub New()
        '0-Nothing
        Const cFun As String = "Sub Tab_MobilBelegSumList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills at once. Fill catches its own errors, so a failed query leaves OK False and an empty
    ''' list instead of throwing from the constructor.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim cFun As String = "Sub Tab_MobilBelegSumList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True even when the query matches no rows. False means there was no connection or the
    ''' query or load failed.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Const cFun As String = "Function Tab_MobilBelegSumList.Fill "
        Dim bRet As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
            OK = bRet
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim cFun As String = "Function Tab_MobilBelegSumList.Fill " & sFilter
        Dim bRet As Boolean = False
        Try
            OK = False
            ' Cleared before the query, so a failed fill leaves an empty list rather than the rows
            ' of an earlier fill.
            Items.Clear()
            Dim sSQL As String = "SELECT `Belegart`, `Nr`  " &
                                 "FROM MobilBelegSum "
            ' The filter and order text go into the statement unchanged, so they must be valid
            ' MySQL. Example: filter Nr > 3 with order Nr gives SELECT ... FROM MobilBelegSum
            ' WHERE Nr > 3 ORDER BY Nr.
            If c_len(sFilter) Then
                sSQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                sSQL &= " ORDER BY " & sOrderBy
            End If
            bRet = Fill_MySQL_U(sSQL)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Public, so a caller can run its own SELECT, which must return Belegart and Nr columns. Rows
    ''' are appended without clearing Items, so calling it twice accumulates both results.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Const cFun As String = "Function Tab_MobilBelegSumList.Fill_U "
        Dim oItem As Tab_MobilBelegSum
        Dim bRet As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As MySqlConnection = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "MobilBelegSum") Then
                    For Each row In dt.Rows
                        oItem = New Tab_MobilBelegSum
                        oItem.Belegart = c_str(row!Belegart)
                        oItem.Nr = c_int(row!Nr)
                        Items.Add(oItem)
                    Next
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim cFun As String = "Function Tab_MobilBelegSumList.Fill_Access " & sFilter
        Dim bRet As Boolean = False
        Try
            OK = False
            Items.Clear()
            Dim sSQL As String = "SELECT [Belegart], [Nr]  " &
                                 "FROM MobilBelegSum "
            ' Same steps as the MySQL path but with bracketed column names; the filter and order
            ' text must suit the OleDb provider.
            If c_len(sFilter) Then
                sSQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                sSQL &= " ORDER BY " & sOrderBy
            End If
            bRet = Fill_Access_U(sSQL)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Public Function Fill_Access_U(SQL As String) As Boolean
        Const cFun As String = "Function Tab_MobilBelegSumList.Fill_Access_U "
        Dim oItem As Tab_MobilBelegSum
        Dim bRet As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "MobilBelegSum") Then
                    For Each row In dt.Rows
                        oItem = New Tab_MobilBelegSum
                        oItem.Belegart = c_str(row!Belegart)
                        oItem.Nr = c_int(row!Nr)
                        Items.Add(oItem)
                    Next
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

End Class
