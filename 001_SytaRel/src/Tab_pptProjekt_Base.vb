' Holds one pptProjekt row, with Ppt as the key and Value as the text stored for it, and reads,
' inserts, updates or deletes it in MySQL or Access, choosing the backend on each call from
' dbProjekt.IsMySQL. Each public method dispatches to a backend method that gets its own
' connection from dbProjekt, runs one statement and closes the connection again. Read and the key
' constructor build an escaped equality filter and set bExactKey around ReadByFilter, which copies
' the first matching row into Ppt and Value and sets NoMatch. Insert and Update send the current
' property values as parameters, and failures are reported through msgError and returned as False.
Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_pptProjekt_Base
    Public Property DBGrp As String = "PROJEKT"
    Public Property TableName As String = "pptProjekt"
    ''' <summary>
    ''' Set True at the start of every read and False only once a row has been copied, so it is True
    ''' both when no row matched and when the query could not run.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    Public Property Ppt As String = ""
    Public Property Value As String = ""

    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    Public Sub New()
        ' Leaves Ppt and Value empty and NoMatch False, ready for the properties to be set before
        ' Insert.
        DB_Check_Init(DBGrp)
    End Sub

    Public Sub New(ByVal _Ppt As String)
        Dim M As String = "Sub Tab_pptProjekt_Base.new "
        Try
            DB_Check_Init(DBGrp)
            Ppt = _Ppt
            ' The key is escaped and quoted as an equality test; for Access the key O'Hara becomes
            ' Ppt = 'O''Hara'.
            Dim sFilter As String = "Ppt = '" & EscapeSQL(Ppt) & "'"
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Nothing becomes an empty string; MySQL uses the library's escaping, and Access only doubles
    ''' single quotes.
    ''' </summary>
    Private Function EscapeSQL(ByVal s As String) As String
        If s Is Nothing Then Return ""
        If dbProjekt.IsMySQL Then Return MySqlHelper.EscapeString(s)
        Return Replace(s, "'", "''")
    End Function
    ''' <summary>
    ''' Ppt is set to the requested key before reading, so after a miss Ppt holds that key while
    ''' Value keeps whatever it held before. Returns True only when a row was found.
    ''' </summary>
    Public Function Read(ByVal _Ppt As String) As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.Read "
        Try
            Ppt = _Ppt
            Dim sFilter As String = "Ppt = '" & EscapeSQL(Ppt) & "'"
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' The filter is raw SQL supplied by the caller; unless bExactKey is set, every * in it becomes
    ''' %, and only the first row returned is used, so sOrderBy decides which row wins when several
    ''' match.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.ReadByFilter " & sFilter
        Try
            If dbProjekt.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.ReadByFilterAccess " & sFilter
        Try
            NoMatch = True
            Using dbConn = dbProjekt.getConnOleDB
                ' With no connection NoMatch stays True, and the method reports no match without
                ' running any SQL.
                If IsNothing(dbConn) Then Exit Try
                ' The row is read with SELECT *, and the two columns are then taken by name, so
                ' other columns in the table do not matter.
                Dim sSQL = "SELECT * FROM " & TableName
                If Len(sFilter) Then
                    ' Every '*' in the filter becomes '%', the wildcard the OleDb provider expects
                    ' in LIKE. This includes any '*' inside quoted values, except in the exact key
                    ' filter of Read and New.
                    If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                    sSQL = sSQL & " WHERE " & sFilter
                End If
                If Len(sOrderBy) Then sSQL = sSQL & " ORDER BY " & sOrderBy
                Using dbComm As New OleDbCommand(sSQL, dbConn)
                    Try
                        dbConn.Open()
                        Dim dr As OleDbDataReader = dbComm.ExecuteReader
                        ' The loop body runs at most once; for example filter Ppt LIKE 'Tab*' with
                        ' order Ppt loads the alphabetically first key starting with Tab.
                        Do While dr.Read
                            Ppt = col_Str(dr, "Ppt")
                            Value = col_Str(dr, "Value")
                            NoMatch = False
                            Exit Do
                        Loop
                        dbConn.Close()
                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.Read "
        Try
            NoMatch = True
            ' Same steps as the Access path, run over a MySQL connection and command.
            Using dbConn = dbProjekt.getConnMySQL
                If IsNothing(dbConn) Then Exit Try
                Dim sSQL = "SELECT * FROM " & TableName
                If Len(sFilter) Then
                    ' Every '*' in the filter becomes '%' for MySQL LIKE, including any '*' inside
                    ' quoted values, except in the exact key filter of Read and New.
                    If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                    sSQL = sSQL & " WHERE " & sFilter
                End If
                If Len(sOrderBy) Then sSQL = sSQL & " ORDER BY " & sOrderBy
                Using dbComm As New MySqlCommand(sSQL, dbConn)
                    Try
                        dbConn.Open()
                        Dim dr As MySqlDataReader = dbComm.ExecuteReader
                        Do While dr.Read
                            Ppt = col_Str(dr, "Ppt")
                            Value = col_Str(dr, "Value")
                            NoMatch = False
                            Exit Do
                        Loop
                        dbConn.Close()
                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Adds the current Ppt and Value as a new row without first checking for an existing one, so
    ''' whether a repeated key is accepted depends on the table itself.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.Insert "
        Dim Result As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                Result = InsertMySQL()
            Else
                Result = InsertAccess()
            End If
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function
    Private Function InsertAccess() As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.InsertAccess "
        Dim Result As Boolean = False
        Try
            Using dbConn = dbProjekt.getConnOleDB
                If IsNothing(dbConn) Then
                    Exit Try
                End If
                ' OleDb binds the ? placeholders by position, not by name, so the two parameters
                ' must be added in the column order Ppt, Value.
                Dim SQL As String = "INSERT INTO " & TableName & " ([Ppt], [Value]) VALUES (?, ?)"
                Using dbCmd As New OleDbCommand(SQL, dbConn)
                    ' Ppt is cut to 50 characters; a 60-character key is stored as its first 50,
                    ' so a later Read with the full key, which is not cut, will not find it.
                    dbCmd.Parameters.Add("@Ppt", OleDbType.VarChar).Value = c_left(Ppt, 50)
                    dbCmd.Parameters.Add("@Value", OleDbType.VarChar).Value = Value
                    Try
                        dbConn.Open()
                        ' ExecuteScalar runs a statement that returns no rows; its result is
                        ' ignored, and success means only that no exception was raised.
                        dbCmd.ExecuteScalar()
                        dbConn.Close()
                        Result = True
                    Catch ex As Exception
                        ' State is treated as a Boolean: Closed is 0, so any other state closes
                        ' the connection before the error is reported.
                        If dbConn.State Then
                            dbConn.Close()
                        End If
                        modSonst.msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function
    Private Function InsertMySQL() As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.InsertMySQL "
        Dim Result As Boolean = False
        Try
            Using dbConn = dbProjekt.getConnMySQL
                If IsNothing(dbConn) Then
                    Exit Try
                End If
                ' MySQL binds the parameters by name, so their order here does not matter, but the
                ' same 50-character cut of Ppt applies.
                Dim SQL As String = "INSERT INTO " & TableName & " (`Ppt`, `Value`) VALUES (@Ppt, @Value)"
                Using dbCmd As New MySqlCommand(SQL, dbConn)
                    dbCmd.Parameters.AddWithValue("@Ppt", c_left(Ppt, 50))
                    dbCmd.Parameters.AddWithValue("@Value", Value)
                    Try
                        dbConn.Open()
                        dbCmd.ExecuteScalar()
                        dbConn.Close()
                        Result = True
                    Catch ex As Exception
                        If dbConn.State Then
                            dbConn.Close()
                        End If
                        modSonst.msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Changes only the Value of rows whose Ppt equals the key cut to 50 characters and never
    ''' changes Ppt itself; it returns True even when no row matched, since the affected count is
    ''' not checked.
    ''' </summary>
    Public Function Update() As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.Update "
        Dim Result As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                Result = UpdateMySQL()
            Else
                Result = UpdateAccess()
            End If
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function
    Public Function UpdateAccess() As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.Update "
        Dim Result As Boolean = False
        Try
            Using dbConn = dbProjekt.getConnOleDB
                If IsNothing(dbConn) Then Exit Try
                ' Placeholder order is SET first and then WHERE, so Value must be added before
                ' Ppt.
                Dim SQL As String = "UPDATE " & TableName & " SET " & " [Value] = ? " & " WHERE Ppt = ?"
                Using dbCmd As New OleDbCommand(SQL, dbConn)
                    dbCmd.Parameters.Add("@Value", OleDbType.VarChar).Value = Value
                    dbCmd.Parameters.Add("@Ppt", OleDbType.VarChar).Value = c_left(Ppt, 50)
                    Try
                        dbConn.Open()
                        dbCmd.ExecuteScalar()
                        dbConn.Close()
                        Result = True
                    Catch ex As Exception
                        If dbConn.State Then dbConn.Close()
                        modSonst.msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.Update "
        Dim Result As Boolean = False
        Try
            Using dbConn = dbProjekt.getConnMySQL
                If IsNothing(dbConn) Then Exit Try
                Dim SQL As String = "UPDATE " & TableName & " SET " &
                                                              " `Value`=@Value " &
                                                              " WHERE Ppt = @Ppt"
                Using dbCmd As New MySqlCommand(SQL, dbConn)
                    dbCmd.Parameters.AddWithValue("@Value", Value)
                    dbCmd.Parameters.AddWithValue("@Ppt", c_left(Ppt, 50))
                    Try
                        dbConn.Open()
                        dbCmd.ExecuteScalar()
                        dbConn.Close()
                        Result = True
                    Catch ex As Exception
                        If dbConn.State Then dbConn.Close()
                        modSonst.msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' The filter goes into the DELETE verbatim, with no escaping and no * to % translation. An
    ''' empty filter leaves a bare WHERE that fails to run and returns False, and a successful run
    ''' returns True even if nothing was deleted.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.DeleteByFilter "
        Dim Result As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                Result = DeleteByFilterMySQL(sFilter)
            Else
                Result = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.DeleteByFilterMySQL "
        Dim Result As Boolean = False
        Try
            Using dbConn = dbProjekt.getConnOleDB
                If IsNothing(dbConn) Then Exit Try
                ' Every row matching the filter is deleted, not only the row currently loaded in
                ' this object.
                Dim SQL As String = "Delete from " & TableName & " where " & sFilter
                Using dbCmd As New OleDbCommand(SQL, dbConn)
                    Try
                        dbConn.Open()
                        dbCmd.ExecuteScalar()
                        dbConn.Close()
                        Result = True
                    Catch ex As Exception
                        If dbConn.State Then dbConn.Close()
                        modSonst.msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim M As String = "Function Tab_pptProjekt_Base.DeleteByFilterAccess "
        Dim Result As Boolean = False
        Try
            Using dbConn = dbProjekt.getConnMySQL
                If IsNothing(dbConn) Then Exit Try
                ' Same statement as the Access path, run through a MySQL command.
                Dim SQL As String = "Delete  from " & TableName & " where " & sFilter
                Using dbCmd As New MySqlCommand(SQL, dbConn)
                    Try
                        dbConn.Open()
                        dbCmd.ExecuteScalar()
                        dbConn.Close()
                        Result = True
                    Catch ex As Exception
                        If dbConn.State Then dbConn.Close()
                        modSonst.msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return Result
    End Function
End Class
