' Reads and writes single rows of the DienstPpt table, keyed by Feld, against MySQL or OLE DB
' depending on dbDaten.IsMySQL. Each public operation (ReadByFilter, Insert, Update,
' DeleteByFilter) checks that flag and hands off to a private method per backend. That method
' opens its own connection, runs one statement and disposes the connection. Reads copy the first
' returned row into Feld, Wert and Grp and clear NoMatch. Insert and Update send those same
' properties as parameters, so callers set them first. Errors are caught and reported through
' msgError instead of reaching the caller.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_DienstPpt_Base

    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors. As a property initializer it is already set
    ''' when the constructor body runs.
    ''' </summary>
    Public Property DBGrp As String = "DATEN"

    ''' <summary>
    ''' Every statement built here takes its table name from this property, concatenated straight
    ''' into the SQL text.
    ''' </summary>
    Public Property TableName As String = "DienstPpt"

    ''' <summary>
    ''' Starts False. Each read sets it True before querying and back to False only when a row
    ''' arrives, so it means something only after a read. An instance from the parameterless
    ''' constructor reports False even though nothing was read.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key column. Insert and Update pass it through c_left with 50, and Update also uses it in the
    ''' WHERE clause.
    ''' </summary>
    Public Property Feld As String = ""
    Public Property Wert As String = ""
    Public Property Grp As String = ""

    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    ''' <summary>
    ''' Only initializes the database group and leaves the properties empty for the caller to fill
    ''' before Insert. The list classes build their items this way.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)

    End Sub


    ''' <summary>
    ''' Looks up the row whose Feld equals _Feld. The key is escaped with SQL_Literal and quoted
    ''' before it enters the filter. Afterwards NoMatch tells whether the row exists, and Feld still
    ''' holds _Feld when no row was found.
    ''' </summary>
    Public Sub New(_Feld As String)
        Dim sSub As String = "Sub Tab_DienstPpt_Base.new "
        Dim sFilter As String
        Try

            DB_Check_Init(DBGrp)

            Feld = _Feld

            sFilter = "Feld = '" & SQL_Literal(Feld, dbDaten) & "'"
            ' Set only around this read and reset right after it, so later ReadByFilter calls on
            ' the instance get the wildcard rewrite again.
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same exact-key lookup as the constructor, on an existing instance. With no matching row,
    ''' Wert and Grp keep what an earlier read left, so rely on the result rather than on Wert.
    ''' Example: after Read("A") found Wert "1", Read("B") with no row returns False, Feld becomes
    ''' "B" and Wert is still "1".
    ''' </summary>
    Public Function Read(_Feld As String) As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.Read "
        Dim sFilter As String

        Try
            Feld = _Feld

            sFilter = "Feld = '" & SQL_Literal(Feld, dbDaten) & "'"
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False

        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try

        Return (Not (NoMatch))
    End Function


    ''' <summary>
    ''' Loads the first row matching a WHERE fragment built by the caller into this instance. The
    ''' optional ORDER BY decides which row comes first when several match. The filter goes in as
    ''' SQL text, so values in it must already be quoted. The private methods' return values are
    ''' ignored here, and the result is read from NoMatch.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.ReadByFilter " & sFilter

        Try
            If dbDaten.IsMySQL = True Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try

        Return (Not (NoMatch))
    End Function

    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.ReadByFilterAccess " & sFilter
        Dim sSQL As String


        Try
            ' Treated as missing until a row is read, so a null connection or a failed query
            ' leaves NoMatch True.
            NoMatch = True
            Dim conn As OleDb.OleDbConnection = dbDaten.getConnOleDB()
            If Not (IsNothing(conn)) Then
                ' Using disposes the connection when the block ends, so getConnOleDB must hand out
                ' a connection this method may own.
                Using conn
                    ' SELECT * means the table must supply columns named Feld, Wert and Grp for
                    ' the col_Str calls below.
                    sSQL = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Every * becomes %, the wildcard OLE DB expects in LIKE, e.g. Feld
                        ' LIKE 'Mail*' becomes Feld LIKE 'Mail%'. A literal * inside a value
                        ' is rewritten as well, except when New or Read looks up a key.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If

                    Using command As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim reader As OleDb.OleDbDataReader
                            reader = command.ExecuteReader()
                            While reader.Read()
                                Feld = col_Str(reader, "Feld")
                                Wert = col_Str(reader, "Wert")
                                Grp = col_Str(reader, "Grp")
                                NoMatch = False
                                ' Only the first row is copied; the loop is left at once, so any
                                ' further matches are ignored.
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            ' Errors while opening or reading are reported here. The method then
                            ' reaches its Return, which gives False if no row was copied.
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try

        Return (Not (NoMatch))
    End Function


    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.Read "
        Dim sSQL As String

        Try
            ' Mirror of the OLE DB read using MySqlClient; NoMatch starts True for the same
            ' reason.
            NoMatch = True
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbDaten.getConnMySQL()
            If Not (IsNothing(conn)) Then
                Using conn
                    sSQL = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Same * to % rewrite as the OLE DB path; % is also the LIKE wildcard in
                        ' MySQL.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If

                    Using command As New MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader
                            reader = command.ExecuteReader()
                            While reader.Read()
                                Feld = col_Str(reader, "Feld")
                                Wert = col_Str(reader, "Wert")
                                Grp = col_Str(reader, "Grp")
                                NoMatch = False
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try

        Return (Not (NoMatch))
    End Function

    ''' <summary>
    ''' Adds a row from the current Feld, Wert and Grp. No existence check is made, so callers such
    ''' as SetWert choose between Insert and Update by reading first.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.Insert "
        Insert = False

        Try
            If dbDaten.IsMySQL = True Then
                Insert = InsertMySQL()
            Else
                Insert = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function

    Private Function InsertAccess() As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.InsertAccess "
        Dim sSQL As String
        InsertAccess = False

        Try
            Dim conn As OleDb.OleDbConnection = dbDaten.getConnOleDB()
            If Not (IsNothing(conn)) Then
                Using conn
                    ' OLE DB binds ? markers by position, not by the names given below. The three
                    ' Add calls must therefore stay in column order: Feld, Wert, Grp.
                    sSQL = "INSERT INTO " & TableName & " ([Feld], [Wert], [Grp]) VALUES (?, ?, ?)"

                    Using command As New OleDb.OleDbCommand(sSQL, conn)
                        ' Feld and Grp go through c_left with 50, while Wert is sent unchanged.
                        command.Parameters.Add("@Feld", OleDb.OleDbType.VarChar).Value = c_left(Feld, 50)
                        command.Parameters.Add("@Wert", OleDb.OleDbType.VarChar).Value = Wert
                        command.Parameters.Add("@Grp", OleDb.OleDbType.VarChar).Value = c_left(Grp, 50)
                        Try
                            conn.Open()
                            ' The value ExecuteScalar returns is not used. True is set only after
                            ' the statement and Close both succeed.
                            command.ExecuteScalar()
                            conn.Close()
                            InsertAccess = True
                        Catch ex As Exception
                            ' Closes only if Open got that far, then reports the error; the
                            ' function keeps its False result.
                            If Not (conn.State = ConnectionState.Closed) Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function

    Private Function InsertMySQL() As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.InsertMySQL "
        Dim sSQL As String
        InsertMySQL = False

        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbDaten.getConnMySQL()
            If Not (IsNothing(conn)) Then
                Using conn
                    ' MySqlClient binds parameters by their @ names, so the order of the
                    ' AddWithValue calls does not matter here.
                    sSQL = "INSERT INTO " & TableName & " (`Feld`, `Wert`, `Grp`) VALUES (@Feld, @Wert, @Grp)"

                    Using command As New MySqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@Feld", c_left(Feld, 50))
                        command.Parameters.AddWithValue("@Wert", Wert)
                        command.Parameters.AddWithValue("@Grp", c_left(Grp, 50))
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            InsertMySQL = True
                        Catch ex As Exception
                            If Not (conn.State = ConnectionState.Closed) Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Rewrites Wert and Grp of every row whose Feld equals the current Feld. A key with no row is
    ''' not an error: the statement affects nothing and the result is still True.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.Update "
        Update = False

        Try
            If dbDaten.IsMySQL = True Then
                Update = UpdateMySQL()
            Else
                Update = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function

    Public Function UpdateAccess() As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.Update "
        Dim sSQL As String
        UpdateAccess = False

        Try
            Dim conn As OleDb.OleDbConnection = dbDaten.getConnOleDB()
            If Not (IsNothing(conn)) Then
                Using conn
                    sSQL = "UPDATE " & TableName & " SET  [Wert] = ?, [Grp] = ? "
                    sSQL = sSQL & " WHERE Feld = ?"

                    Using command As New OleDb.OleDbCommand(sSQL, conn)
                        ' Positional binding again: Wert, Grp, then Feld for the WHERE, matching
                        ' the three ? in that order. Moving the Feld line first would compare the
                        ' key column against the Wert text.
                        command.Parameters.Add("@Wert", OleDb.OleDbType.VarChar).Value = Wert
                        command.Parameters.Add("@Grp", OleDb.OleDbType.VarChar).Value = c_left(Grp, 50)
                        ' Passed through the same c_left with 50 as in Insert, so the WHERE
                        ' compares against the form of the key that Insert stored.
                        command.Parameters.Add("@Feld", OleDb.OleDbType.VarChar).Value = c_left(Feld, 50)

                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            UpdateAccess = True
                        Catch ex As Exception
                            If Not (conn.State = ConnectionState.Closed) Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.Update "
        Dim sSQL As String
        UpdateMySQL = False

        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbDaten.getConnMySQL()
            If Not (IsNothing(conn)) Then
                Using conn
                    ' Same statement with named @ parameters, so binding order is free here.
                    sSQL = "UPDATE " & TableName & " SET  `Wert`=@Wert, `Grp`=@Grp "
                    sSQL = sSQL & " WHERE Feld = @Feld"

                    Using command As New MySqlCommand(sSQL, conn)
                        command.Parameters.AddWithValue("@Wert", Wert)
                        command.Parameters.AddWithValue("@Grp", c_left(Grp, 50))
                        command.Parameters.AddWithValue("@Feld", c_left(Feld, 50))

                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            UpdateMySQL = True
                        Catch ex As Exception
                            If Not (conn.State = ConnectionState.Closed) Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Deletes all rows matching a WHERE fragment built by the caller, and returns True even when
    ''' no row matched. Unlike ReadByFilter, the filter gets no * to % rewrite. It is appended after
    ''' WHERE even when empty, so an empty filter makes the statement fail, which is reported and
    ''' returns False.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.DeleteByFilter "
        DeleteByFilter = False

        Try
            If dbDaten.IsMySQL = True Then
                DeleteByFilter = DeleteByFilterMySQL(sFilter)
            Else
                DeleteByFilter = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function


    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.DeleteByFilterMySQL "
        Dim sSQL As String
        DeleteByFilterAccess = False

        Try
            Dim conn As OleDb.OleDbConnection = dbDaten.getConnOleDB()
            If Not (IsNothing(conn)) Then
                Using conn
                    ' The filter is concatenated as SQL text, so any values in it must already be
                    ' quoted.
                    sSQL = "Delete from " & TableName & " where " & sFilter

                    Using command As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            DeleteByFilterAccess = True
                        Catch ex As Exception
                            If Not (conn.State = ConnectionState.Closed) Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function

    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_DienstPpt_Base.DeleteByFilterAccess "
        Dim sSQL As String
        DeleteByFilterMySQL = False

        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbDaten.getConnMySQL()
            If Not (IsNothing(conn)) Then
                Using conn
                    ' Same raw concatenation as the OLE DB delete, with no emptiness check on
                    ' sFilter.
                    sSQL = "Delete  from " & TableName & " where " & sFilter

                    Using command As New MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            DeleteByFilterMySQL = True
                        Catch ex As Exception
                            If Not (conn.State = ConnectionState.Closed) Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try
    End Function

End Class
