''' <summary>
''' Holds one eTermin_Calendar row (CalendarID, CalendarName) and reads, inserts, updates and
''' deletes it in MySQL or in Access through OleDb. Each public operation checks dbAdressen.IsMySQL
''' and calls the matching private variant. Reads copy only the first matching row into the
''' properties and record the outcome in NoMatch, which Read and ReadByFilter return inverted.
''' Insert and Update write the current property values, with the name passed through c_left(…, 50),
''' and Update finds its row by the current CalendarID. Each method catches exceptions and passes
''' them to msgError instead of rethrowing.
''' </summary>
Public MustInherit Class Tab_eTermin_Calendar_Base
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' SQL is built from this property, so pointing it at another table works only if that table
    ''' has the same CalendarID and CalendarName columns.
    ''' </summary>
    Public Property TableName As String = "eTermin_Calendar"


    ''' <summary>
    ''' True means the last read found no row. Each read variant sets it True before querying and
    ''' False only after copying a row. Its initial False does not mean a row was read.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    Public Property CalendarID As Integer = 0
    Public Property CalendarName As String = ""

    Public Sub New()

        DB_Check_Init(DBGrp)

    End Sub

    ''' <summary>
    ''' A constructor cannot return a result, so callers must check NoMatch afterwards. When nothing
    ''' matches, CalendarID keeps the passed value and CalendarName keeps its default "".
    ''' </summary>
    Public Sub New(_CalendarID As Integer)
        Dim sFunctionName As String = "Sub Tab_eTermin_Calendar_Base.new "
        Try
            DB_Check_Init(DBGrp)

            CalendarID = _CalendarID

            Dim sFilter As String = "CalendarID = " & CalendarID
            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' CalendarID is set to the argument before the lookup. On no match it stays there, and
    ''' CalendarName keeps whatever value it held before. Example: Read(4) with no row 4 returns
    ''' False with CalendarID = 4.
    ''' </summary>
    Public Function Read(_CalendarID As Integer) As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.Read "

        Try
            CalendarID = _CalendarID
            Dim sFilter As String = "CalendarID = " & CalendarID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try


        Read = Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter is a raw SQL condition. sOrderBy decides which row is loaded when several match,
    ''' because only the first row is kept.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.ReadByFilter " & sFilter
        Try

            If dbAdressen.IsMySQL = True Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        ReadByFilter = Not NoMatch
    End Function

    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.ReadByFilterAccess " & sFilter

        Try
            ' Reset before any query, so a failed connection or query reports no match instead of
            ' a stale earlier result.
            NoMatch = True
            Using Connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not IsNothing(Connection) Then

                    ' SELECT * is used because the columns are read by name below, not by
                    ' position.
                    Dim sSQL As String = "SELECT * FROM " & TableName

                    If Len(sFilter) <> 0 Then
                        ' Every '*' in the filter becomes '%', so "CalendarName LIKE 'Te*'" is
                        ' sent as "CalendarName LIKE 'Te%'". This also changes any asterisk meant
                        ' literally.
                        sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text)
                        sSQL = sSQL & " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) <> 0 Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If

                    Using command As New OleDb.OleDbCommand(sSQL, Connection)
                        Try
                            Connection.Open()
                            Dim reader As OleDb.OleDbDataReader = command.ExecuteReader()
                            ' The loop exits after the first row, so at most one row is copied and
                            ' any others in the result are ignored.
                            While reader.Read()
                                CalendarID = col_int(reader, "CalendarID")
                                CalendarName = col_Str(reader, "CalendarName", 0)
                                NoMatch = False
                                Exit While
                            End While
                            ' Close runs only on the normal path. If the query throws, the outer
                            ' Using disposes the connection.
                            Connection.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try

        ReadByFilterAccess = Not NoMatch
    End Function

    ''' <summary>
    ''' Same steps as ReadByFilterAccess, using the MySQL connection and command types, including
    ''' the '*' to '%' replacement and the single-row read.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.Read "

        Try
            NoMatch = True
            Using Connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not IsNothing(Connection) Then

                    Dim sSQL As String = "SELECT * FROM " & TableName

                    If Len(sFilter) <> 0 Then
                        sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text)
                        sSQL = sSQL & " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) <> 0 Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, Connection)
                        Try
                            Connection.Open()
                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = command.ExecuteReader()
                            While reader.Read()
                                CalendarID = col_int(reader, "CalendarID")
                                CalendarName = col_Str(reader, "CalendarName", 0)
                                NoMatch = False
                                Exit While
                            End While
                            Connection.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        ReadByFilterMySQL = Not NoMatch
    End Function

    ''' <summary>
    ''' Returns False when the dispatch itself throws, otherwise the result of the chosen variant.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.Insert "

        Insert = False
        Try

            If dbAdressen.IsMySQL = True Then
                Insert = InsertMySQL()
            Else
                Insert = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    Private Function InsertAccess() As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.InsertAccess "
        InsertAccess = False

        Try
            Using Connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not IsNothing(Connection) Then
                    ' OleDb binds ? placeholders by position, not by name. The two Parameters.Add
                    ' calls below must stay in the same order as the column list.
                    Dim sSQL As String = "INSERT INTO " & TableName & _
                                         " ([CalendarID], [CalendarName])" & _
                                         " VALUES (?, ?)"
                    Using command As New OleDb.OleDbCommand(sSQL, Connection)
                        With command
                            ' The caller supplies CalendarID. No generated key is read back after
                            ' the insert.
                            .Parameters.Add("@CalendarID", OleDb.OleDbType.Integer).Value = CalendarID
                            ' The name goes through c_left(…, 50) before it is written, with
                            ' Update using the same call.
                            .Parameters.Add("@CalendarName", OleDb.OleDbType.VarChar).Value = c_left(CalendarName, 50)
                        End With
                        Try
                            Connection.Open()
                            ' ExecuteScalar just runs the INSERT and its return value is
                            ' discarded. Success here means only that no exception was raised.
                            command.ExecuteScalar()
                            Connection.Close()
                            InsertAccess = True
                        Catch ex As Exception
                            ' Closes the connection before reporting, since the Open may have
                            ' succeeded before the statement failed.
                            If Not Connection.State = ConnectionState.Closed Then Connection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function
    Private Function InsertMySQL() As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.InsertMySQL "
        InsertMySQL = False

        Try
            Using Connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not IsNothing(Connection) Then
                    ' Unlike OleDb, MySQL parameters are matched by their @ names, so the
                    ' AddWithValue order does not matter here.
                    Dim sSQL As String = "INSERT INTO " & TableName & _
                                         " (`CalendarID`, `CalendarName`)" & _
                                         " VALUES (@CalendarID, @CalendarName)"
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, Connection)
                        With command
                            .Parameters.AddWithValue("@CalendarID", CalendarID)
                            .Parameters.AddWithValue("@CalendarName", c_left(CalendarName, 50))
                        End With
                        Try
                            Connection.Open()
                            command.ExecuteScalar()
                            Connection.Close()
                            InsertMySQL = True
                        Catch ex As Exception
                            If Not Connection.State = ConnectionState.Closed Then Connection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function


    ''' <summary>
    ''' Update writes to the row whose key equals the current CalendarID, so load or set the object
    ''' before changing CalendarName.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.Update "

        Update = False
        Try

            If dbAdressen.IsMySQL = True Then
                Update = UpdateMySQL()
            Else
                Update = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function

    Function UpdateAccess() As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.Update "

        UpdateAccess = False

        Try

            Using Connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not IsNothing(Connection) Then
                    ' The WHERE uses the current CalendarID and the SET writes that same value
                    ' back, so this method cannot change a row's key. With CalendarID = 5 the
                    ' statement ends in "WHERE CalendarID = 5". Both ? placeholders are in SET, so
                    ' the Add calls bind to them in order.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & _
                    " [CalendarID] = ?," &
                    " [CalendarName] = ? " &
                    " WHERE CalendarID = " & CalendarID

                    Using command As New OleDb.OleDbCommand(sSQL, Connection)
                        With command

                            .Parameters.Add("@CalendarID", OleDb.OleDbType.Integer).Value = CalendarID
                            .Parameters.Add("@CalendarName", OleDb.OleDbType.VarChar).Value = c_left(CalendarName, 50)
                        End With
                        Try
                            Connection.Open()
                            ' The number of affected rows is not checked, so True is returned even
                            ' when no row had this CalendarID.
                            command.ExecuteScalar()
                            Connection.Close()
                            UpdateAccess = True
                        Catch ex As Exception
                            If Not Connection.State = ConnectionState.Closed Then Connection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function
    Private Function UpdateMySQL() As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.Update "
        UpdateMySQL = False

        Try

            Using Connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not IsNothing(Connection) Then
                    ' The MySQL form uses the same key logic, with named @ parameters for the SET
                    ' values and the WHERE value concatenated from CalendarID.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & _
                    " `CalendarID`=@CalendarID," &
                    " `CalendarName`=@CalendarName " &
                    " WHERE CalendarID = " & CalendarID

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, Connection)
                        With command
                            .Parameters.AddWithValue("@CalendarID", CalendarID)
                            .Parameters.AddWithValue("@CalendarName", c_left(CalendarName, 50))
                        End With
                        Try
                            Connection.Open()
                            command.ExecuteScalar()
                            Connection.Close()
                            UpdateMySQL = True
                        Catch ex As Exception
                            If Not Connection.State = ConnectionState.Closed Then Connection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' sFilter is appended after WHERE as is, for example "CalendarID = 7" removes that row. Unlike
    ''' the reads, no '*' to '%' replacement is done. An empty filter leaves a bare WHERE, which is
    ''' not valid SQL, so the error goes to msgError and the result is False.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.DeleteByFilter "

        DeleteByFilter = False
        Try

            If dbAdressen.IsMySQL = True Then
                DeleteByFilter = DeleteByFilterMySQL(sFilter)
            Else
                DeleteByFilter = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try


    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.DeleteByFilterMySQL "

        DeleteByFilterAccess = False
        Try
            Using Connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not IsNothing(Connection) Then


                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter

                    Using command As New OleDb.OleDbCommand(sSQL, Connection)
                        Try
                            Connection.Open()
                            ' True means only that the DELETE ran without an exception. It may
                            ' have removed no rows or several.
                            command.ExecuteScalar()
                            Connection.Close()
                            DeleteByFilterAccess = True
                        Catch ex As Exception
                            If Not Connection.State = ConnectionState.Closed Then Connection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sFunctionName As String = "Function Tab_eTermin_Calendar_Base.DeleteByFilterAccess "
        DeleteByFilterMySQL = False
        Try
            Using Connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not IsNothing(Connection) Then


                    ' Same statement as the Access variant. The extra space does not change the
                    ' SQL.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, Connection)
                        Try
                            Connection.Open()
                            command.ExecuteScalar()
                            Connection.Close()
                            DeleteByFilterMySQL = True
                        Catch ex As Exception
                            If Not Connection.State = ConnectionState.Closed Then Connection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function
End Class
