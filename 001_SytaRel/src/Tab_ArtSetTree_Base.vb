''' <summary>
''' Maps one row of table ArtSetTree onto the public properties and reads, inserts, updates and
''' deletes it. Every public data operation asks dbSet.IsMySQL on each call and dispatches to an
''' Access (OleDb) or MySQL variant that builds the SQL, opens a connection obtained from dbSet,
''' runs it and closes it. Reads copy only the first matching row into the properties and record the
''' outcome in NoMatch. Insert writes the new key back into ID, and Update targets the row whose key
''' equals the current ID, so a Read, the ID constructor or Insert must come first. Exceptions are
''' caught and handed to msgError, and the method then reports False.
''' </summary>
Public MustInherit Class Tab_ArtSetTree_Base
    ''' <summary>
    ''' The initializer runs before either constructor body, so DB_Check_Init receives "SET" unless
    ''' a caller changes DBGrp afterwards.
    ''' </summary>
    Public Property DBGrp As String = "SET"
    ''' <summary>
    ''' Spliced unquoted into every SELECT, INSERT, UPDATE and DELETE statement below.
    ''' </summary>
    Public Property TableName As String = "ArtSetTree"
    ''' <summary>
    ''' Each read sets this True first and clears it only after copying a row, so a failed
    ''' connection or query also leaves it True; Insert, Update and Delete never touch it.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Stays 0 until a read or Insert sets it; Update uses it as the only key in its WHERE clause.
    ''' </summary>
    Public Property ID As Int32 = 0
    ''' <summary>
    ''' On write, Nr, Text and ParentNr pass through c_left with a limit of 50 and BildName with 40.
    ''' </summary>
    Public Property Nr As String = ""
    Public Property ParentID As Int32 = 0
    Public Property Text As String = ""
    Public Property BildName As String = ""
    Public Property ParentNr As String = ""


    ''' <summary>
    ''' Builds an empty record with the default values; nothing is read.
    ''' </summary>
    Public Sub New()
        modDB.DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Loads the row by key like Read, but there is no return value, so the caller checks NoMatch.
    ''' </summary>
    Public Sub New(ByVal _ID As Int32)
        Dim sSub As String = "Sub Tab_ArtSetTree_Base.new "
        Try
            modDB.DB_Check_Init(DBGrp)
            Me.ID = _ID
            Dim sFilter As String
            ' The ID is an integer concatenated straight in, e.g. 17 gives the filter "ID = 17".
            sFilter = "ID = " & Me.ID
            ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' If no row matches, ID keeps the requested value while the other properties keep whatever
    ''' they held before, so the result must be checked.
    ''' </summary>
    Public Function Read(ByVal _ID As Int32) As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.Read "
        Try
            Me.ID = _ID
            Dim sFilter As String
            sFilter = "ID = " & Me.ID
            ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' Derived from NoMatch rather than the helper's return, so it is also False after an
        ' exception inside the read.
        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' sFilter is raw SQL for the WHERE clause without the keyword; every "*" in it becomes "%", so
    ''' "Nr LIKE 'A*'" runs as "Nr LIKE 'A%'". An empty filter reads the first row of the whole
    ''' table.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.ReadByFilter " & sFilter
        Try
            ' The backend is chosen anew on every call, so switching dbSet between calls changes
            ' which database is read.
            If dbSet.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch
    End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.ReadByFilterAccess " & sFilter
        Try

            ' Set before anything can fail, so a missing connection or an exception falls through
            ' to a False result.
            NoMatch = True
            Dim conn As OleDb.OleDbConnection = dbSet.getConnOleDB
            ' When getConnOleDB yields Nothing, nothing is queried and the method returns False.
            If Not IsNothing(conn) Then
                ' Using disposes this connection at the end of the block, so the object handed out
                ' by getConnOleDB can't be used again after this call.
                Using conn

                    Dim sql = "SELECT * FROM " & Me.TableName
                    If Len(sFilter) <> 0 Then
                        ' Replace with start 1 and count -1 swaps all asterisks, including any
                        ' inside quoted literals.
                        sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sql = sql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If
                    Using command As New OleDb.OleDbCommand(sql, conn)
                        Try
                            conn.Open()
                            Dim reader As OleDb.OleDbDataReader = command.ExecuteReader()
                            ' Exit While stops after the first row, so with several matches
                            ' sOrderBy decides which one is copied, e.g. "Nr DESC" takes the
                            ' highest Nr.
                            While reader.Read
                                Me.ID = col_int(reader, "ID")
                                Me.Nr = col_Str(reader, "Nr", 0)
                                Me.ParentID = col_int(reader, "ParentID")
                                Me.Text = col_Str(reader, "Text", 0)
                                Me.BildName = col_Str(reader, "BildName", 0)
                                Me.ParentNr = col_Str(reader, "ParentNr", 0)

                                ' Cleared only after all six columns have been copied, so a read
                                ' error mid-row still reports no match even though some properties
                                ' have already changed.
                                NoMatch = False

                                Exit While
                            End While
                            ' Reached only on success; after an exception the enclosing Using
                            ' still disposes the connection.
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch
    End Function

    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.Read "
        Try

            ' Same flow as the Access variant: pessimistic NoMatch, filter with "*" turned into
            ' "%", then only the first row is copied.
            NoMatch = True
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    Dim sql = "SELECT * FROM " & Me.TableName
                    If Len(sFilter) <> 0 Then
                        sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sql = sql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                        Try
                            conn.Open()
                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = command.ExecuteReader()
                            ' Exit While below limits the copy to one row, exactly as in
                            ' ReadByFilterAccess.
                            While reader.Read
                                Me.ID = col_int(reader, "ID")
                                Me.Nr = col_Str(reader, "Nr", 0)
                                Me.ParentID = col_int(reader, "ParentID")
                                Me.Text = col_Str(reader, "Text", 0)
                                Me.BildName = col_Str(reader, "BildName", 0)
                                Me.ParentNr = col_Str(reader, "ParentNr", 0)

                                NoMatch = False

                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' Returns True only when the INSERT ran and the new key was stored in ID; on False, ID is left
    ''' unchanged.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.Insert "
        Dim bOK As Boolean = False
        Try
            If dbSet.IsMySQL Then
                bOK = InsertMySQL()
            Else
                bOK = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function InsertAccess() As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.InsertAccess "
        Dim bOK As Boolean = False
        Try

            Dim conn As OleDb.OleDbConnection = dbSet.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' OleDb binds "?" placeholders by position, so the parameters below must be
                    ' added in exactly this column order; their names aren't matched. ID is left
                    ' out so the database assigns it.
                    Dim sql = "INSERT INTO " & Me.TableName & " ([Nr], [ParentID], [Text], [BildName], [ParentNr])" &
                                " VALUES (?, ?, ?, ?, ?)"

                    Using command As New OleDb.OleDbCommand(sql, conn)
                        command.Parameters.Add("@Nr", OleDb.OleDbType.VarChar).Value = c_left(Me.Nr, 50)
                        command.Parameters.Add("@ParentID", OleDb.OleDbType.Integer).Value = Me.ParentID
                        command.Parameters.Add("@Text", OleDb.OleDbType.VarChar).Value = c_left(Me.Text, 50)
                        command.Parameters.Add("@BildName", OleDb.OleDbType.VarChar).Value = c_left(Me.BildName, 40)
                        command.Parameters.Add("@ParentNr", OleDb.OleDbType.VarChar).Value = c_left(Me.ParentNr, 50)
                        Try
                            conn.Open()
                            ' ExecuteScalar runs the INSERT only; its result is ignored.
                            command.ExecuteScalar()
                            ' Called before Close, on the same open connection that did the
                            ' insert, so the key is read in that connection's context.
                            Me.ID = OleDb_GetAutoID(conn)
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            ' 0 is ConnectionState.Closed, so only an open connection is closed
                            ' here.
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function InsertMySQL() As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.InsertMySQL "
        Dim bOK As Boolean = False
        Try

            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    ' Unlike the Access variant, MySQL binds these parameters by name, so their
                    ' order doesn't matter.
                    Dim sql = "INSERT INTO " & Me.TableName & " (`Nr`, `ParentID`, `Text`, `BildName`, `ParentNr`)" &
                                " VALUES (@Nr, @ParentID, @Text, @BildName, @ParentNr)"
                    ' The batch returns LAST_INSERT_ID(), which MySQL keeps per connection, so
                    ' ExecuteScalar yields the key of the row just inserted on this connection.
                    sql = sql & ";SELECT LAST_INSERT_ID();"
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                        command.Parameters.AddWithValue("@Nr", c_left(Me.Nr, 50))
                        command.Parameters.AddWithValue("@ParentID", Me.ParentID)
                        command.Parameters.AddWithValue("@Text", c_left(Me.Text, 50))
                        command.Parameters.AddWithValue("@BildName", c_left(Me.BildName, 40))
                        command.Parameters.AddWithValue("@ParentNr", c_left(Me.ParentNr, 50))
                        Try
                            conn.Open()
                            ' The scalar from the SELECT is converted with c_int and becomes the
                            ' record's new key.
                            Me.ID = c_int(command.ExecuteScalar())
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Writes all five data columns to the row whose key equals ID. bOK only says the statement
    ''' ran: the affected-row count isn't read, so an ID of 0 or one matching no row still gives
    ''' True.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.Update "
        Dim bOK As Boolean = False
        Try
            If dbSet.IsMySQL Then
                bOK = UpdateMySQL()
            Else
                bOK = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Public Function UpdateAccess() As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.Update "
        Dim bOK As Boolean = False
        Try

            Dim conn As OleDb.OleDbConnection = dbSet.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' ID is concatenated into the WHERE clause while the five values bind
                    ' positionally, in the order of the Parameters.Add calls below.
                    Dim sql = "UPDATE " & Me.TableName & " SET " &
                                " [Nr] = ?, [ParentID] = ?, [Text] = ?, [BildName] = ?, [ParentNr] = ? " &
                                " WHERE ID = " & Me.ID

                    Using command As New OleDb.OleDbCommand(sql, conn)
                        command.Parameters.Add("@Nr", OleDb.OleDbType.VarChar).Value = c_left(Me.Nr, 50)
                        command.Parameters.Add("@ParentID", OleDb.OleDbType.Integer).Value = Me.ParentID
                        command.Parameters.Add("@Text", OleDb.OleDbType.VarChar).Value = c_left(Me.Text, 50)
                        command.Parameters.Add("@BildName", OleDb.OleDbType.VarChar).Value = c_left(Me.BildName, 40)
                        command.Parameters.Add("@ParentNr", OleDb.OleDbType.VarChar).Value = c_left(Me.ParentNr, 50)
                        Try
                            conn.Open()
                            ' ExecuteScalar runs the UPDATE; no value is read back.
                            command.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.Update "
        Dim bOK As Boolean = False
        Try

            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    ' Named parameters here, with the key again concatenated as an integer.
                    Dim sql = "UPDATE " & Me.TableName & " SET " &
                                " `Nr`=@Nr, `ParentID`=@ParentID, `Text`=@Text, `BildName`=@BildName, `ParentNr`=@ParentNr " &
                                " WHERE ID = " & Me.ID

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                        command.Parameters.AddWithValue("@Nr", c_left(Me.Nr, 50))
                        command.Parameters.AddWithValue("@ParentID", Me.ParentID)
                        command.Parameters.AddWithValue("@Text", c_left(Me.Text, 50))
                        command.Parameters.AddWithValue("@BildName", c_left(Me.BildName, 40))
                        command.Parameters.AddWithValue("@ParentNr", c_left(Me.ParentNr, 50))
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' sFilter is raw WHERE text and must not be empty, since "where " alone is invalid SQL, which
    ''' ends in msgError and False. Unlike ReadByFilter, "*" is not turned into "%". The properties
    ''' are not cleared.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.DeleteByFilter "
        Dim bOK As Boolean = False
        Try
            If dbSet.IsMySQL Then
                bOK = DeleteByFilterMySQL(sFilter)
            Else
                bOK = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.DeleteByFilterMySQL "
        Dim bOK As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbSet.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn

                    ' Every row matching the filter is deleted, not just the one held in ID.
                    Dim sql = "Delete from " & Me.TableName & " where " & sFilter
                    Using command As New OleDb.OleDbCommand(sql, conn)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_ArtSetTree_Base.DeleteByFilterAccess "
        Dim bOK As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn

                    ' Same statement as the Access variant; True means it ran, not that any row
                    ' was removed.
                    Dim sql = "Delete  from " & Me.TableName & " where " & sFilter
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function
End Class
