' Loads rows of the pptProjekt table into Items as Tab_pptProjekt objects holding Ppt and Value.
' Fill picks the MySQL or Access path from dbProjekt.IsMySQL. Each private path clears Items,
' builds a SELECT from the optional filter and order texts, and passes it to the matching public
' _U method, which reads a DataTable and appends one item per row. Errors go to msgError and come
' back as False, never as an exception.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_pptProjektList_Base
    Public Property DBGrp As String = "PROJEKT"

    Public Property OK As Boolean = False

    ''' <summary>
    ''' Results collect here, and only the private Fill paths clear the list, so calling
    ''' Fill_MySQL_U or Fill_Access_U directly appends to whatever an earlier call loaded.
    ''' </summary>
    Public Property Items As New List(Of Tab_pptProjekt)

    Public Sub New()
        Dim M As String = "Sub Tab_pptProjektList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds and loads in one step; a failed load leaves OK False, so callers should check OK
    ''' rather than assume Items reflects the filter.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        Dim M As String = "Sub Tab_pptProjektList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
    End Sub
    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim M As String = "Function Tab_pptProjektList.Fill "
        Dim Result As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                Result = Fill_MySQL(sFilter, sOrderBy)
            Else
                Result = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Result
    End Function
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim M As String = "Function Tab_pptProjektList.Fill " & sFilter
        Dim Result As Boolean = False
        Try
            ' OK and Items are reset before the query runs, so a failed call never leaves rows
            ' from an earlier Fill behind.
            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT `Ppt`, `Value` " &
                                " FROM pptProjekt "
            ' Filter and order texts go into the query verbatim and must be valid MySQL; with
            ' filter Ppt = 'X' and order Value the query ends in WHERE Ppt = 'X' ORDER BY Value.
            If c_len(sFilter) Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If
            Result = Fill_MySQL_U(SQL)
            OK = Result
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Result
    End Function
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim M As String = "Function Tab_pptProjektList.Fill_U "
        Dim Result As Boolean = False
        Try
            Dim dt As New DataTable
            Dim dbm As MySqlConnection = dbProjekt.getConnMySQL
            ' Without a connection the method returns False and adds nothing.
            If Not IsNothing(dbm) Then
                If DT_FromSQL_MySQL(dbm, dt, SQL, "pptProjekt") Then
                    For Each dw In dt.Rows
                        Dim itm As New Tab_pptProjekt
                        itm.Ppt = c_str(dw.Item("Ppt"))
                        itm.Value = c_str(dw.Item("Value"))
                        Items.Add(itm)
                    Next
                    ' True means the query ran, not that rows were found, so OK can be True while
                    ' Items is empty.
                    Result = True
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Result
    End Function
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim M As String = "Function Tab_pptProjektList.Fill_Access " & sFilter
        Dim Result As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' Same query as the MySQL path but with bracket quoting, so filter and order text must
            ' suit the Access provider's syntax.
            Dim SQL As String = "SELECT [Ppt], [Value] " &
                                " FROM pptProjekt "
            If c_len(sFilter) Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If
            Result = Fill_Access_U(SQL)
            OK = Result
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Works like Fill_MySQL_U over an OleDb connection: it also only appends, and it also returns
    ''' True when there are zero rows.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim M As String = "Function Tab_pptProjektList.Fill_Access_U "
        Dim Result As Boolean = False
        Try
            Dim dt As New DataTable
            Dim dbm As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(dbm) Then
                If DT_FromSQL_Access(dbm, dt, SQL, "pptProjekt") Then
                    For Each dw In dt.Rows
                        Dim itm As New Tab_pptProjekt
                        itm.Ppt = c_str(dw.Item("Ppt"))
                        itm.Value = c_str(dw.Item("Value"))
                        Items.Add(itm)
                    Next
                    Result = True
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Result
    End Function
End Class
