Option Compare Text

''' <summary>
''' MustInherit base that holds one MobilStatusBelege row in its properties. Each public operation
''' checks dbProjekt.IsMySQL at call time and runs either a MySQL or an OleDb version that builds
''' the same SQL. Exceptions are passed to msgError and not rethrown, so callers learn the outcome
''' only from the Boolean results and NoMatch.
''' </summary>
Public MustInherit Class Tab_MobilStatusBelege_Base
    ''' <summary>
    ''' Both constructors pass this group name to DB_Check_Init before any database work.
    ''' </summary>
    Public Property DBGrp As [String] = "PROJEKT"
    ''' <summary>
    ''' Concatenated into every SELECT, INSERT, UPDATE and DELETE below, so changing it retargets
    ''' all of them at once.
    ''' </summary>
    Public Property TableName As [String] = "MobilStatusBelege"
    ''' <summary>
    ''' Each read sets this to True before it starts and back to False only after it has copied a
    ''' row, and both read paths return Not NoMatch. Insert, Update and Delete never touch it.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key of the row. Reads fill it and Update uses it in its WHERE clause. Insert does not send
    ''' it, and nothing reads it back afterwards, so after an Insert it keeps whatever value it had
    ''' before.
    ''' </summary>
    Public Property GUID As Integer = 0
    Public Property Belegart As String = ""
    Public Property BelegNr As Integer = 0
    Public Property ProjektID As Integer = 0
    Public Property MitarbeiterNr As Integer = 0
    ''' <summary>
    ''' Has no initializer, so it starts at Date's default value, and Insert or Update will write
    ''' that value if nobody sets it.
    ''' </summary>
    Public Property DatumZeit As Date
    Public Property Status As String = ""
    Public Property Mitarbeiter As String = ""
    Public Property Bemerkungen As String = ""
    Public Property Dateiname As String = ""


    ''' <summary>
    ''' Only initializes the database group. All properties keep their defaults until a Read or
    ''' ReadByFilter fills them.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads by key. For example, _GUID 42 becomes the filter "GUID = 42". A constructor cannot
    ''' return a result, so the caller must check NoMatch to learn whether the row was found.
    ''' </summary>
    Public Sub New(_GUID As Integer)
        Dim s As String = "Sub Tab_MobilStatusBelege_Base.new "

        Try
            DB_Check_Init(DBGrp)

            Me.GUID = _GUID

            Dim sFilter As [String] = "GUID = " & Me.GUID
            ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets GUID before reading. On a miss, GUID therefore holds the requested key while the other
    ''' fields keep their earlier values. Unlike the constructors, it does not call DB_Check_Init.
    ''' </summary>
    Public Function Read(_GUID As Integer) As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.Read "

        Try
            Me.GUID = _GUID

            Dim sFilter As [String] = "GUID = " & Me.GUID
            ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not Me.NoMatch
    End Function
    ''' <summary>
    ''' sFilter is inserted as a raw SQL condition and sOrderBy as a raw ORDER BY list. Returns True
    ''' only if a row was copied into the properties.
    ''' </summary>
    Public Function ReadByFilter(sFilter As [String], Optional sOrderBy As String = "") As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.ReadByFilter " + sFilter

        Try
            If (dbProjekt.IsMySQL) Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not Me.NoMatch
    End Function

    Private Function ReadByFilterAccess(sFilter As [String], Optional sOrderBy As String = "") As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.ReadByFilterAccess " + sFilter

        Try
            ' Set before the connection is requested, so a missing connection or any failure
            ' before the first row still reports no match.
            Me.NoMatch = True

            Using conn = dbProjekt.getConnOleDB()

                ' If no connection comes back, no SQL is run, NoMatch stays True and the method
                ' returns False.
                If Not IsNothing(conn) Then

                    Dim [sSQL] As [String] = "SELECT * FROM " & TableName
                    ' Len returns a nonzero number, which counts as True, for any non-empty
                    ' filter. An empty filter adds no WHERE clause, so the first row the table
                    ' returns is loaded.
                    If Len(sFilter) Then
                        ' Turns asterisk wildcards into SQL ones. For example, "Dateiname LIKE
                        ' 'abc*'" becomes "Dateiname LIKE 'abc%'".
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    ' Because only the first row is kept, the sort order decides which row wins.
                    ' For example, "DatumZeit DESC" loads the newest matching entry.
                    If Len(sOrderBy) Then sSQL = sSQL & " ORDER BY " & sOrderBy

                    Using cmd = New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim dr = cmd.ExecuteReader()
                            ' Copies only the first returned row and then leaves with Exit While.
                            ' If three rows match, the other two are ignored. If none match, every
                            ' property keeps its previous value.
                            While dr.Read()
                                Me.GUID = col_int(dr, "GUID")
                                Me.Belegart = col_Str(dr, "Belegart", 0)
                                Me.BelegNr = col_int(dr, "BelegNr")
                                Me.ProjektID = col_int(dr, "ProjektID")
                                Me.MitarbeiterNr = col_int(dr, "MitarbeiterNr")
                                Me.DatumZeit = col_date(dr, "DatumZeit")
                                Me.Status = col_Str(dr, "Status", 0)
                                Me.Mitarbeiter = col_Str(dr, "Mitarbeiter", 0)
                                Me.Bemerkungen = col_Str(dr, "Bemerkungen", 0)
                                Me.Dateiname = col_Str(dr, "Dateiname", 0)

                                ' Cleared only after all ten columns have been assigned.
                                Me.NoMatch = False

                                Exit While
                            End While

                            conn.Close()
                        Catch ex As Exception
                            ' Failures while opening or reading end up here. Since no row was
                            ' copied, NoMatch is still True.
                            Call msgError(ex, "")
                        End Try

                    End Using
                End If

            End Using

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' Mirrors ReadByFilterAccess with MySQL types: same column mapping, same wildcard rule and
    ''' same first-row rule. A column added to one branch must also be added to the other.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As [String], Optional sOrderBy As String = "") As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.Read "

        Try
            Me.NoMatch = True

            Using conn = dbProjekt.getConnMySQL()

                If Not IsNothing(conn) Then

                    Dim [sSQL] As [String] = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sSQL = sSQL & " ORDER BY " & sOrderBy

                    Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim dr = cmd.ExecuteReader()
                            While dr.Read()
                                ' Same assignment order as the OleDb branch.
                                Me.GUID = col_int(dr, "GUID")
                                Me.Belegart = col_Str(dr, "Belegart", 0)
                                Me.BelegNr = col_int(dr, "BelegNr")
                                Me.ProjektID = col_int(dr, "ProjektID")
                                Me.MitarbeiterNr = col_int(dr, "MitarbeiterNr")
                                Me.DatumZeit = col_date(dr, "DatumZeit")
                                Me.Status = col_Str(dr, "Status", 0)
                                Me.Mitarbeiter = col_Str(dr, "Mitarbeiter", 0)
                                Me.Bemerkungen = col_Str(dr, "Bemerkungen", 0)
                                Me.Dateiname = col_Str(dr, "Dateiname", 0)

                                Me.NoMatch = False

                                Exit While
                            End While

                            conn.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try

                    End Using
                End If

            End Using

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not Me.NoMatch
    End Function

    ' Insert
    Public Function Insert() As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.Insert "
        Dim bReturn As Boolean = False

        ' Runs the INSERT for the selected backend. Returns True only when the statement ran
        ' without an exception.
        Try
            If (dbProjekt.IsMySQL) Then
                bReturn = InsertMySQL()
            Else
                bReturn = InsertAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Inserts the nine data columns. GUID is left out of the column list.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.InsertAccess "
        Dim bReturn As Boolean = False

        Try

            Using conn = dbProjekt.getConnOleDB()

                If Not IsNothing(conn) Then

                    Dim [sSQL] As [String] = "INSERT INTO " & TableName & " ([Belegart], [BelegNr], [ProjektID], [MitarbeiterNr], [DatumZeit], [Status], [Mitarbeiter], [Bemerkungen], [Dateiname]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    ' OleDb binds "?" placeholders by position, not by the parameter names. The
                    ' Add calls must therefore follow exactly the column order in sSQL.
                    Using cmd = New OleDb.OleDbCommand(sSQL, conn)
                        ' Parameters

                        cmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Me.Belegart, 50)
                        cmd.Parameters.Add("@BelegNr", OleDb.OleDbType.Integer).Value = Me.BelegNr
                        cmd.Parameters.Add("@ProjektID", OleDb.OleDbType.Integer).Value = Me.ProjektID
                        cmd.Parameters.Add("@MitarbeiterNr", OleDb.OleDbType.Integer).Value = Me.MitarbeiterNr
                        ' Must stay in fifth place so that it fills the fifth "?", which is
                        ' DatumZeit.
                        cmdPars_AddDate(cmd, "DatumZeit", Me.DatumZeit)
                        ' Belegart, Status and Mitarbeiter are passed through c_left with 50.
                        ' Bemerkungen and Dateiname are bound unchanged.
                        cmd.Parameters.Add("@Status", OleDb.OleDbType.VarChar).Value = c_left(Me.Status, 50)
                        cmd.Parameters.Add("@Mitarbeiter", OleDb.OleDbType.VarChar).Value = c_left(Me.Mitarbeiter, 50)
                        cmd.Parameters.Add("@Bemerkungen", OleDb.OleDbType.VarChar).Value = Me.Bemerkungen
                        cmd.Parameters.Add("@Dateiname", OleDb.OleDbType.VarChar).Value = Me.Dateiname

                        Try
                            conn.Open()
                            ' The scalar result is discarded. Success is judged only by the
                            ' absence of an exception.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' Reached only after Open and the statement have both completed.
                            bReturn = True

                        Catch ex As Exception
                            ' Closes the connection before reporting the error. The Using blocks
                            ' dispose it in any case.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If

            End Using

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Same insert as InsertAccess, but MySQL binds the @ parameters by name, so the order of the
    ''' AddWithValue calls does not affect which column gets which value.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.InsertMySQL "
        Dim bReturn As Boolean = False

        Try

            Using conn = dbProjekt.getConnMySQL()

                If Not IsNothing(conn) Then

                    ' Backticks quote the column names for MySQL, where the OleDb branch uses
                    ' square brackets.
                    Dim [sSQL] As [String] = "INSERT INTO " & TableName & " (`Belegart`, `BelegNr`, `ProjektID`, `MitarbeiterNr`, `DatumZeit`, `Status`, `Mitarbeiter`, `Bemerkungen`, `Dateiname`) VALUES (@Belegart, @BelegNr, @ProjektID, @MitarbeiterNr, @DatumZeit, @Status, @Mitarbeiter, @Bemerkungen, @Dateiname)"
                    Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        ' Parameters
                        cmd.Parameters.AddWithValue("@Belegart", c_left(Me.Belegart, 50))
                        cmd.Parameters.AddWithValue("@BelegNr", Me.BelegNr)
                        cmd.Parameters.AddWithValue("@ProjektID", Me.ProjektID)
                        cmd.Parameters.AddWithValue("@MitarbeiterNr", Me.MitarbeiterNr)
                        ' Passes the name without the "@" prefix, exactly as the OleDb branch
                        ' does.
                        cmdPars_AddDate(cmd, "DatumZeit", Me.DatumZeit)
                        cmd.Parameters.AddWithValue("@Status", c_left(Me.Status, 50))
                        cmd.Parameters.AddWithValue("@Mitarbeiter", c_left(Me.Mitarbeiter, 50))
                        cmd.Parameters.AddWithValue("@Bemerkungen", Me.Bemerkungen)
                        cmd.Parameters.AddWithValue("@Dateiname", Me.Dateiname)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If

            End Using

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function

    ' Update
    Public Function Update() As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.Update "
        Dim bReturn As Boolean = False

        ' Writes the current property values to the row whose key equals GUID, using the selected
        ' backend.
        Try
            If (dbProjekt.IsMySQL) Then
                bReturn = UpdateMySQL()
            Else
                bReturn = UpdateAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Overwrites all nine data columns of the row with the current GUID. It returns True even when
    ''' no row has that key, because the number of affected rows is never checked.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.Update "
        Dim bReturn As Boolean = False

        Try

            Using conn = dbProjekt.getConnOleDB()

                If Not IsNothing(conn) Then

                    ' GUID is concatenated as an integer, so for example GUID 7 gives "WHERE GUID
                    ' = 7". GUID should come from a Read first.
                    Dim [sSQL] As [String] = "UPDATE " & TableName &
                                             " SET  [Belegart] = ?, [BelegNr] = ?, [ProjektID] = ?, [MitarbeiterNr] = ?, [DatumZeit] = ?, [Status] = ?, [Mitarbeiter] = ?, [Bemerkungen] = ?, [Dateiname] = ? " &
                                             " WHERE GUID = " & GUID
                    ' Positional binding again: the nine Add calls must match the order of the SET
                    ' list.
                    Using cmd = New OleDb.OleDbCommand(sSQL, conn)
                        ' Parameters
                        cmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Me.Belegart, 50)
                    cmd.Parameters.Add("@BelegNr", OleDb.OleDbType.Integer).Value = Me.BelegNr
                        cmd.Parameters.Add("@ProjektID", OleDb.OleDbType.Integer).Value = Me.ProjektID
                        cmd.Parameters.Add("@MitarbeiterNr", OleDb.OleDbType.Integer).Value = Me.MitarbeiterNr
                        ' Fills the fifth "?", which is DatumZeit, so it must stay between
                        ' MitarbeiterNr and Status.
                        cmdPars_AddDate(cmd, "DatumZeit", Me.DatumZeit)
                    cmd.Parameters.Add("@Status", OleDb.OleDbType.VarChar).Value = c_left(Me.Status, 50)
                    cmd.Parameters.Add("@Mitarbeiter", OleDb.OleDbType.VarChar).Value = c_left(Me.Mitarbeiter, 50)
                        cmd.Parameters.Add("@Bemerkungen", OleDb.OleDbType.VarChar).Value = Me.Bemerkungen
                        cmd.Parameters.Add("@Dateiname", OleDb.OleDbType.VarChar).Value = Me.Dateiname

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If

            End Using

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' MySQL counterpart of UpdateAccess, with named parameters and the same GUID-based WHERE
    ''' clause.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.Update "
        Dim bReturn As Boolean = False

        Try

            Using conn = dbProjekt.getConnMySQL()

                If Not IsNothing(conn) Then

                    ' Same column set and key rule as the OleDb statement.
                    Dim [sSQL] As [String] = "UPDATE " & TableName & " SET  `Belegart`=@Belegart, `BelegNr`=@BelegNr, `ProjektID`=@ProjektID, `MitarbeiterNr`=@MitarbeiterNr, `DatumZeit`=@DatumZeit, `Status`=@Status, `Mitarbeiter`=@Mitarbeiter, `Bemerkungen`=@Bemerkungen, `Dateiname`=@Dateiname " & " WHERE GUID = " & GUID
                    Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        ' Parameters
                    cmd.Parameters.AddWithValue("@Belegart", c_left(Me.Belegart, 50))
                    cmd.Parameters.AddWithValue("@BelegNr", Me.BelegNr)
                    cmd.Parameters.AddWithValue("@ProjektID", Me.ProjektID)
                    cmd.Parameters.AddWithValue("@MitarbeiterNr", Me.MitarbeiterNr)
                    ' Same date helper as the insert, called with the plain column name.
                    cmdPars_AddDate(cmd, "DatumZeit", Me.DatumZeit)
                    cmd.Parameters.AddWithValue("@Status", c_left(Me.Status, 50))
                    cmd.Parameters.AddWithValue("@Mitarbeiter", c_left(Me.Mitarbeiter, 50))
                        cmd.Parameters.AddWithValue("@Bemerkungen", Me.Bemerkungen)
                        cmd.Parameters.AddWithValue("@Dateiname", Me.Dateiname)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If

            End Using

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function


    ' delete
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.DeleteByFilter "
        Dim bReturn As Boolean = False

        ' Deletes every row that matches sFilter, using the selected backend. Neither the
        ' properties nor NoMatch are changed.
        Try
            If (dbProjekt.IsMySQL) Then
                bReturn = DeleteByFilterMySQL(sFilter)
            Else
                bReturn = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Returns True whenever the DELETE runs without an exception, including when no row matched.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.DeleteByFilterMySQL "
        Dim bReturn As Boolean = False

        Try

            Using conn = dbProjekt.getConnOleDB()

                If Not IsNothing(conn) Then

                    ' Unlike the read paths, asterisks are not converted here. An empty filter
                    ' leaves a bare WHERE, so the statement fails and the method returns False.
                    Dim [sSQL] As [String] = "Delete from " & TableName & " where " & sFilter

                    Using cmd = New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If

            End Using

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function

    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim s As String = "Function Tab_MobilStatusBelege_Base.DeleteByFilterAccess "
        Dim bReturn As Boolean = False

        Try

            Using conn = dbProjekt.getConnMySQL()

                If Not IsNothing(conn) Then

                    ' Same statement shape as the OleDb branch, and likewise without wildcard
                    ' conversion.
                    Dim [sSQL] As [String] = "Delete  from " & TableName & " where " & sFilter

                    Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True

                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If

            End Using

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bReturn
    End Function
End Class
