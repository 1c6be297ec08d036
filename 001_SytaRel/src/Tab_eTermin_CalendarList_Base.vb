''' <summary>
''' Loads rows of eTermin_Calendar into Items as Tab_eTermin_Calendar objects, using MySQL or Access
''' (OleDb) SQL depending on dbAdressen.IsMySQL. Fill is the entry point and picks Fill_MySQL or
''' Fill_Access. Each of those resets OK, clears Items, builds a SELECT of CalendarID and
''' CalendarName with an optional WHERE and ORDER BY, and hands the text to its _U method. The _U
''' method runs the query and appends one item per row. OK mirrors the result of the last Fill.
''' Exceptions go to msgError, so callers get False instead of an exception.
''' </summary>
Public MustInherit Class Tab_eTermin_CalendarList_Base
    Public Property DBGrp As String = "ADRESSEN"
    Public Property OK As Boolean = False

    ''' <summary>
    ''' The list is created once and reused. Fill_MySQL and Fill_Access clear it first, so after a
    ''' Fill it holds only that query's rows.
    ''' </summary>
    Public Property Items As List(Of Tab_eTermin_Calendar) = New List(Of Tab_eTermin_Calendar)
    Public Sub New()
        Dim sFunctionName As String = "Sub Tab_eTermin_CalendarList.new "

        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Runs DB_Check_Init with DBGrp before Fill, because Fill reads dbAdressen. A failure in
    ''' either step goes to msgError and leaves Items empty or partly filled, and OK shows which
    ''' case applies.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sFunctionName As String = "Sub Tab_eTermin_CalendarList.new " & sFilter

        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns False both when the query reports failure and when an exception is caught. On True,
    ''' Items holds the matching rows, which may be none.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_CalendarList.Fill "

        Fill = False
        Try

            If dbAdressen.IsMySQL = True Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Fill
    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_CalendarList.Fill " & sFilter

        Fill_MySQL = False

        Try
            OK = False
            Items.Clear()

            Dim sSQL As String = "SELECT `CalendarID`, `CalendarName` " & _
                                 " FROM eTermin_Calendar "

            ' sFilter is a raw SQL condition appended as is: "CalendarID = 3" yields "SELECT
            ' `CalendarID`, `CalendarName`  FROM eTermin_Calendar  WHERE CalendarID = 3".
            If (c_len(sFilter) <> 0) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If

            If (Len(sOrderBy) <> 0) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            ' OK is assigned only here, after the query. If an exception skips this line, OK stays
            ' False from the reset above.
            Fill_MySQL = Fill_MySQL_U(sSQL)
            OK = Fill_MySQL
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
    ''' <summary>
    ''' Public and does not clear Items, so a direct call appends to whatever the list already
    ''' holds. The SQL must return CalendarID and CalendarName columns, because each row is read by
    ''' those names. Returns True whenever DT_FromSQL_MySQL succeeds, even with zero rows.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean

        Dim sSubName As String = "Function Tab_eTermin_CalendarList.Fill_U "
        Dim bRC As Boolean = False

        Try
            Dim DT As New DataTable

            Dim Connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
            ' Without a connection nothing is queried or added, and the result stays False.
            If Not IsNothing(Connection) Then
                If DT_FromSQL_MySQL(Connection, DT, SQL, "eTermin_Calendar") = True Then
                    For Each DR In DT.Rows
                        Dim Item As New Tab_eTermin_Calendar
                        Item.CalendarID = c_int(DR("CalendarID"))
                        Item.CalendarName = c_str(DR("CalendarName"))

                        Me.Items.Add(Item)
                    Next

                    bRC = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_CalendarList.Fill_Access " & sFilter

        Fill_Access = False

        Try
            OK = False
            Items.Clear()

            ' Same shape as the MySQL query, with square-bracket quoting of the column names
            ' instead of backticks.
            Dim sSQL As String = "SELECT [CalendarID], [CalendarName] " & _
                                 " FROM eTermin_Calendar "

            If (c_len(sFilter) <> 0) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If

            If (Len(sOrderBy) <> 0) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            Fill_Access = Fill_Access_U(sSQL)
            OK = Fill_Access
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
    ''' <summary>
    ''' OleDb counterpart of Fill_MySQL_U with the same rules. It appends without clearing, needs
    ''' both columns in the result, and returns True on a successful query even with no rows.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean

        Dim sSubName As String = "Function Tab_eTermin_CalendarList.Fill_Access_U "
        Dim bRC As Boolean = False

        Try
            Dim DT As New DataTable

            Dim Connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
            If Not IsNothing(Connection) Then
                If DT_FromSQL_Access(Connection, DT, SQL, "eTermin_Calendar") = True Then
                    For Each DR In DT.Rows
                        Dim Item As New Tab_eTermin_Calendar
                        Item.CalendarID = c_int(DR("CalendarID"))
                        Item.CalendarName = c_str(DR("CalendarName"))

                        Me.Items.Add(Item)
                    Next

                    bRC = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

End Class
