Option Compare Text

''' <summary>
''' Holds one row of the BelegCopy table in its properties. ReadByFilter loads the first matching
''' row into them, and Insert and Update write them back. Each public operation checks
''' dbProjekt.IsMySQL and hands off to a matching Access (OleDb) or MySQL method. Errors are
''' reported through msgError instead of being thrown, so callers must check NoMatch or the Boolean
''' result.
''' </summary>
Public MustInherit Class Tab_BelegCopy_Base

    ''' <summary>
    ''' Both constructors pass this group name to modDB.DB_Check_Init before any other database
    ''' work.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Concatenated directly into every SELECT, INSERT, UPDATE and DELETE statement built below.
    ''' </summary>
    Public Property TableName As String = "BelegCopy"

    ''' <summary>
    ''' Each backend read sets this True before it runs and sets it False only after copying a row.
    ''' Read and ReadByFilter return its negation, so a failed connection or query also counts as no
    ''' match.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Used as the key in the WHERE clause of Update. Insert does not write it and does not read it
    ''' back, so after an insert it keeps whatever value it had before (0 on a fresh object).
    ''' </summary>
    Public Property BelegCopyID As Integer = 0

    Public Property QBelegart As String = ""
    Public Property QBelegNr As Integer = 0
    Public Property ZBelegart As String = ""
    Public Property ZBelegNr As Integer = 0
    ''' <summary>
    ''' Has no default. It is passed to the database only through cmdPars_AddDate.
    ''' </summary>
    Public Property Datum As Date
    Public Property User As String = ""

    ''' <summary>
    ''' Creates an empty record with default values and reads nothing. Fill the properties and call
    ''' Insert, or call Read later.
    ''' </summary>
    Public Sub New()
        modDB.DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row with the given ID while constructing. A missing row or an error does not
    ''' throw, so check NoMatch after New.
    ''' </summary>
    Public Sub New(ByVal _BelegCopyID As Integer)
        Dim errTxt As String = "Sub Tab_BelegCopy_Base.new "

        Try
            modDB.DB_Check_Init(DBGrp)
            BelegCopyID = _BelegCopyID

            Dim sFilter As String
            ' Example: an ID of 42 gives the filter text "BelegCopyID = 42".
            sFilter = "BelegCopyID = " & BelegCopyID

            Me.ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex, "")

        End Try
    End Sub

    ''' <summary>
    ''' Loads a row into an existing instance. If no row matches, BelegCopyID still takes the
    ''' requested value, but the other properties keep their previous contents.
    ''' </summary>
    Public Function Read(ByVal _BelegCopyID As Integer) As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.Read "

        Try

            BelegCopyID = _BelegCopyID

            Dim sFilter As String
            sFilter = "BelegCopyID = " & BelegCopyID

            Me.ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex, "")

        End Try
        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' sFilter is inserted as WHERE text and sOrderBy as ORDER BY text. Only the first row in that
    ''' order is loaded. An empty filter reads the first row of the whole table.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.ReadByFilter " & sFilter
        Try

            ' The same dbProjekt flag decides the backend for reads, inserts, updates and deletes.
            If dbProjekt.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch
    End Function

    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.ReadByFilterAccess " & sFilter
        Try

            ' Set before the connection is fetched, so every early exit or exception leaves the
            ' object reporting no match.
            NoMatch = True

            Dim conn As OleDb.OleDbConnection

            conn = dbProjekt.getConnOleDB
            ' If getConnOleDB gives Nothing, no query runs and the method returns False.
            If Not IsNothing(conn) Then
                ' The connection is disposed at End Using, so each call consumes the connection it
                ' got from getConnOleDB.
                Using conn

                    '					Sql mit Filter zusammenbauen
                    Dim sSql As String = "SELECT * FROM " & TableName
                    ' Len returns a number, and any nonzero length counts as True here. An empty
                    ' filter adds no WHERE clause.
                    If Len(sFilter) Then
                        ' Lets callers write * as the wildcard. Example: "QBelegart LIKE 'R*'"
                        ' becomes "QBelegart LIKE 'R%'".
                        sFilter = Replace(sFilter, "*", "%")
                        sSql += " WHERE " & sFilter
                    End If
                    ' With several matches, this ordering decides which row is loaded first.
                    If Len(sOrderBy) Then
                        sSql += " ORDER BY " & sOrderBy
                    End If

                    Using cmd As New OleDb.OleDbCommand(sSql, conn)

                        Try
                            '' Open connection.
                            conn.Open()

                            '' Execute query.
                            Dim reader As OleDb.OleDbDataReader = cmd.ExecuteReader()

                            ' Copies the first row and then leaves the loop, so any further
                            ' matching rows are ignored.
                            While (reader.Read())

                                BelegCopyID = col_int(reader, "BelegCopyID")
                                QBelegart = col_Str(reader, "QBelegart", 0)
                                QBelegNr = col_int(reader, "QBelegNr")
                                ZBelegart = col_Str(reader, "ZBelegart", 0)
                                ZBelegNr = col_int(reader, "ZBelegNr")
                                Datum = col_date(reader, "Datum")
                                User = col_Str(reader, "User", 0)

                                ' The only place NoMatch is cleared, and it happens only after all
                                ' seven columns have been copied.
                                NoMatch = False
                                Exit While
                            End While

                            '' Close connection.
                            conn.Close()

                        Catch ex As Exception
                            ' Errors from opening the connection or executing the query land here.
                            ' NoMatch stays True unless the row was already copied.
                            msgError(ex, "")
                        End Try

                    End Using 'cmd As New OleDb.OleDbCommand(sSql, conn)

                End Using 'conn 
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' Same logic as ReadByFilterAccess, using the MySQL connection and command types.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.Read "
        Try

            ' Set before the connection is fetched, so a missing connection or an exception
            ' returns False.
            NoMatch = True

            Dim conn As MySql.Data.MySqlClient.MySqlConnection

            conn = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    '					Sql mit Filter zusammenbauen
                    Dim sSql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' The same * to % rewrite as the Access path, so a filter behaves the same
                        ' on both backends.
                        sFilter = Replace(sFilter, "*", "%")
                        sSql += " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSql += " ORDER BY " & sOrderBy
                    End If

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, conn)

                        Try
                            '' Open connection.
                            conn.Open()

                            '' Execute query.
                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()

                            ' Only the first row is taken, in sOrderBy order if one was given.
                            While (reader.Read())

                                BelegCopyID = col_int(reader, "BelegCopyID")
                                QBelegart = col_Str(reader, "QBelegart", 0)
                                QBelegNr = col_int(reader, "QBelegNr")
                                ZBelegart = col_Str(reader, "ZBelegart", 0)
                                ZBelegNr = col_int(reader, "ZBelegNr")
                                Datum = col_date(reader, "Datum")
                                User = col_Str(reader, "User", 0)

                                NoMatch = False
                                Exit While
                            End While

                            '' Close connection.
                            conn.Close()

                        Catch ex As Exception
                            ' A failed open or query leaves NoMatch True, and the caller gets
                            ' False.
                            msgError(ex, "")
                        End Try

                    End Using 'cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, conn)

                End Using 'conn 
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' Returns True only if the INSERT ran without an exception. The new row's ID is not fetched
    ''' back into BelegCopyID.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.Insert "
        Dim rc As Boolean = False
        Try

            If dbProjekt.IsMySQL Then
                rc = InsertMySQL()
            Else
                rc = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    Private Function InsertAccess() As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.InsertAccess "
        Dim rc As Boolean = False
        Try

            Dim conn As OleDb.OleDbConnection

            conn = dbProjekt.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' OleDb binds ? placeholders by position, not by name. The parameters below
                    ' must be added in exactly this column order.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([QBelegart], [QBelegNr], [ZBelegart], [ZBelegNr], [Datum], [User]) VALUES (?, ?, ?, ?, ?, ?)"

                    Using cmd As New OleDb.OleDbCommand(sSQL, conn)

                        ' Each text value goes through c_left with 50 before it is bound.
                        cmd.Parameters.Add("@QBelegart", OleDb.OleDbType.VarChar).Value = c_left(QBelegart, 50)
                        cmd.Parameters.Add("@QBelegNr", OleDb.OleDbType.Integer).Value = QBelegNr
                        cmd.Parameters.Add("@ZBelegart", OleDb.OleDbType.VarChar).Value = c_left(ZBelegart, 50)
                        cmd.Parameters.Add("@ZBelegNr", OleDb.OleDbType.Integer).Value = ZBelegNr
                        ' Adds the Datum parameter as the fifth entry. Moving this call would
                        ' shift every later positional value.
                        cmdPars_AddDate(cmd, "Datum", Datum)
                        cmd.Parameters.Add("@User", OleDb.OleDbType.VarChar).Value = c_left(User, 50)

                        Try
                            'open connection
                            conn.Open()
                            'execute nonquery
                            cmd.ExecuteScalar()
                            'close connection
                            conn.Close()
                            rc = True

                        Catch ex As Exception
                            ' Closes the connection on failure before reporting, and rc stays
                            ' False.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using 'cmd As New OleDb.OleDbCommand(sSQL, conn)

                End Using 'conn
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' Same insert as InsertAccess, but the MySQL command binds named @ parameters, so their order
    ''' here does not matter.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.InsertMySQL "
        Dim rc As Boolean = False
        Try

            Dim conn As MySql.Data.MySqlClient.MySqlConnection

            conn = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    ' Backticks quote the column names for MySQL, as square brackets do in the
                    ' Access statement.
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`QBelegart`, `QBelegNr`, `ZBelegart`, `ZBelegNr`, `Datum`, `User`) VALUES (@QBelegart, @QBelegNr, @ZBelegart, @ZBelegNr, @Datum, @User)"

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        cmd.Parameters.AddWithValue("@QBelegart", c_left(QBelegart, 50))
                        cmd.Parameters.AddWithValue("@QBelegNr", QBelegNr)
                        cmd.Parameters.AddWithValue("@ZBelegart", c_left(ZBelegart, 50))
                        cmd.Parameters.AddWithValue("@ZBelegNr", ZBelegNr)
                        ' The same helper as the Access path, this time given a MySqlCommand.
                        cmdPars_AddDate(cmd, "Datum", Datum)
                        cmd.Parameters.AddWithValue("@User", c_left(User, 50))

                        Try
                            'open connection
                            conn.Open()
                            'execute nonquery
                            cmd.ExecuteScalar()
                            'close connection
                            conn.Close()
                            ' Set only after the statement ran without an exception.
                            rc = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using 'cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                End Using 'conn
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function


    ''' <summary>
    ''' Writes all six data columns to the row whose ID equals BelegCopyID, choosing the backend
    ''' like Insert does.
    ''' </summary>
    Public Function Update() As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.Update "
        Dim rc As Boolean = False
        Try

            If dbProjekt.IsMySQL Then
                rc = UpdateMySQL()
            Else
                rc = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    Public Function UpdateAccess() As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.Update "
        Dim rc As Boolean = False
        Try

            Dim conn As OleDb.OleDbConnection

            conn = dbProjekt.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' The key is appended as a literal, and the other values are bound as ?
                    ' parameters. If no row has this ID, nothing changes, but the method still
                    ' returns True because rc depends only on the absence of an exception.
                    Dim sSQL As String = "UPDATE " & TableName & " SET  [QBelegart] = ?, [QBelegNr] = ?, [ZBelegart] = ?, [ZBelegNr] = ?, [Datum] = ?, [User] = ?  WHERE BelegCopyID = " & BelegCopyID

                    Using cmd As New OleDb.OleDbCommand(sSQL, conn)

                        ' These parameters must follow the SET order: QBelegart, QBelegNr,
                        ' ZBelegart, ZBelegNr, Datum, User.
                        cmd.Parameters.Add("@QBelegart", OleDb.OleDbType.VarChar).Value = c_left(QBelegart, 50)
                        cmd.Parameters.Add("@QBelegNr", OleDb.OleDbType.Integer).Value = QBelegNr
                        cmd.Parameters.Add("@ZBelegart", OleDb.OleDbType.VarChar).Value = c_left(ZBelegart, 50)
                        cmd.Parameters.Add("@ZBelegNr", OleDb.OleDbType.Integer).Value = ZBelegNr
                        cmdPars_AddDate(cmd, "Datum", Datum)
                        cmd.Parameters.Add("@User", OleDb.OleDbType.VarChar).Value = c_left(User, 50)

                        Try
                            'open connection
                            conn.Open()
                            'execute nonquery
                            cmd.ExecuteScalar()
                            'close connection
                            conn.Close()
                            ' Reports success of execution only. The number of affected rows is
                            ' not checked.
                            rc = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using 'cmd As New OleDb.OleDbCommand(sSQL, conn)

                End Using 'conn
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.Update "
        Dim rc As Boolean = False
        Try

            Dim conn As MySql.Data.MySqlClient.MySqlConnection

            conn = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    ' Named @ parameters bind by name here. The key is again appended as a literal
                    ' after WHERE.
                    Dim sSQL As String = "UPDATE " & TableName & " SET  `QBelegart`=@QBelegart, `QBelegNr`=@QBelegNr, `ZBelegart`=@ZBelegart, `ZBelegNr`=@ZBelegNr, `Datum`=@Datum, `User`=@User  WHERE BelegCopyID = " & BelegCopyID

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        cmd.Parameters.AddWithValue("@QBelegart", c_left(QBelegart, 50))
                        cmd.Parameters.AddWithValue("@QBelegNr", QBelegNr)
                        cmd.Parameters.AddWithValue("@ZBelegart", c_left(ZBelegart, 50))
                        cmd.Parameters.AddWithValue("@ZBelegNr", ZBelegNr)
                        cmdPars_AddDate(cmd, "Datum", Datum)
                        cmd.Parameters.AddWithValue("@User", c_left(User, 50))

                        Try
                            'open connection
                            conn.Open()
                            'execute nonquery
                            cmd.ExecuteScalar()
                            'close connection
                            conn.Close()
                            ' True as soon as the statement runs, even if it matched no row.
                            rc = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using 'cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                End Using 'conn
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' sFilter always follows WHERE without any rewriting. An empty filter leaves an incomplete
    ''' statement that fails to execute, so the method returns False.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.DeleteByFilter "
        Dim rc As Boolean = False
        Try

            If dbProjekt.IsMySQL Then
                rc = DeleteByFilterMySQL(sFilter)
            Else
                rc = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc

    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.DeleteByFilterMySQL "
        Dim rc As Boolean = False
        Try

            Dim conn As OleDb.OleDbConnection

            conn = dbProjekt.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' Unlike ReadByFilter, no * to % replacement is done, so wildcards must
                    ' already be written as %.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As New OleDb.OleDbCommand(sSQL, conn)

                        Try
                            'open connection
                            conn.Open()
                            'execute nonquery
                            cmd.ExecuteScalar()
                            'close connection
                            conn.Close()
                            ' Set after execution regardless of how many rows were removed.
                            rc = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using 'cmd As New OleDb.OleDbCommand(sSQL, conn)

                End Using 'conn
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc

    End Function

    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim errTxt As String = "Function Tab_BelegCopy_Base.DeleteByFilterAccess "
        Dim rc As Boolean = False
        Try

            Dim conn As MySql.Data.MySqlClient.MySqlConnection

            conn = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    ' Builds the same DELETE as the Access path. The filter text is used
                    ' unchanged.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        Try
                            'open connection
                            conn.Open()
                            'execute nonquery
                            cmd.ExecuteScalar()
                            'close connection
                            conn.Close()
                            rc = True

                        Catch ex As Exception
                            ' Any failure closes the connection, reports through msgError and
                            ' returns False.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try

                    End Using 'cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                End Using 'conn
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc

    End Function

End Class
