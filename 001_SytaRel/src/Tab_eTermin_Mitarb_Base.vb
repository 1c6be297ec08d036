' Maps one row of table eTermin_Mitarb, keyed by MitarbNr, onto the properties MitarbNr,
' CalendarID, CalendarName and SyncAktiv, and reads, inserts, updates or deletes it in the
' database group ADRESSEN. ReadByFilter, Insert, Update and DeleteByFilter ask dbAdressen.IsMySQL
' and hand off to an OleDb variant or a MySQL variant that build the same SQL, each with its
' provider's parameter style. A read fills the properties from the first matching row and sets
' NoMatch, and Insert and Update write the current property values back, so callers read or set
' properties first and then write. Exceptions are caught and handed to msgError, and the Boolean
' result is not set to True in that case. Option Compare Text makes string comparisons with =
' case-insensitive in this file.
Option Compare Text

Public MustInherit Class Tab_eTermin_Mitarb_Base
    ''' <summary>
    ''' Both constructors pass this to DB_Check_Init; property initializers run before the
    ''' constructor body, so it already holds "ADRESSEN" at that point.
    ''' </summary>
    Property DBGrp As String = "ADRESSEN"

    ' Zu verwendende Table des Classen-Zugriffs.


    Property TableName As String = "eTermin_Mitarb"

    ' Wenn nach Read kein Satz gefunden wurde ist dieser Field True.

    Property NoMatch As Boolean = False


    ''' <summary>
    ''' Key column: Read stores the requested number here before querying, and both Update variants
    ''' use the current value in their WHERE clause, so it decides which row gets changed.
    ''' </summary>
    Property MitarbNr As Integer = 0

    ''' <summary>
    ''' A read that finds no row leaves CalendarID, CalendarName and SyncAktiv at whatever values
    ''' the object held before.
    ''' </summary>
    Property CalendarID As Integer = 0
    Property CalendarName As String = ""
    Property SyncAktiv As Boolean = False


    ''' <summary>
    ''' Only prepares the database group; all properties keep their initial values (0, empty string,
    ''' False) until a read or an assignment.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Reads the row at once; on a miss NoMatch is True, MitarbNr holds the requested number and
    ''' the other properties keep 0, empty string and False.
    ''' </summary>
    Public Sub New(ByVal _MitarbNr As Integer)
        Dim S As String = "Sub Tab_eTermin_Mitarb_Base.new "

        Try
            DB_Check_Init(DBGrp)

            MitarbNr = _MitarbNr
            Dim sFilter As String = "MitarbNr = " & MitarbNr
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Builds an equality filter and reuses ReadByFilter, e.g. 42 gives "MitarbNr = 42". MitarbNr
    ''' is set first, so after a miss it holds the requested number while the other properties are
    ''' unchanged.
    ''' </summary>
    Function Read(ByVal _MitarbNr As Integer) As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.Read "

        Try
            MitarbNr = _MitarbNr
            Dim sFilter As String = "MitarbNr = " & MitarbNr
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter and sOrderBy are SQL fragments placed after WHERE and ORDER BY. An empty filter
    ''' selects from the whole table, so the first row in sOrderBy order, or in the provider's order
    ''' without it, is loaded.
    ''' </summary>
    Function ReadByFilter(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.ReadByFilter " & sFilter

        Try
            ' Same provider switch as in Insert, Update and DeleteByFilter: the MySQL path when
            ' dbAdressen reports MySQL, otherwise the OleDb path.
            If dbAdressen.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch 'True: OK gelesen; False: Nicht gefunden
    End Function
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.ReadByFilterAccess " & sFilter

        Try
            NoMatch = True

            Dim conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()

            ' If getConnOleDB returns Nothing, no query runs and NoMatch stays True, so the method
            ' reports not found.
            If Not IsNothing(conn) Then
                ' The Using block disposes the connection at its end, even after an error inside
                ' it.
                Using conn
                    Dim sSQL As String = "SELECT * FROM " & TableName

                    ' Len is non-zero for any non-empty filter, which the If treats as True.
                    If Len(sFilter) Then
                        ' Asterisk wildcards become percent signs, e.g. "CalendarName LIKE
                        ' 'Team*'" is sent as "CalendarName LIKE 'Team%'".
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sSQL = sSQL & " ORDER BY " & sOrderBy

                    Using cmd As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim reader = cmd.ExecuteReader
                            While reader.Read()

                                MitarbNr = col_int(reader, "MitarbNr")
                                CalendarID = col_int(reader, "CalendarID")
                                CalendarName = col_Str(reader, "CalendarName", 0)
                                SyncAktiv = col_bool(reader, "SyncAktiv")

                                ' Reached only once a row exists; with several matches, which row
                                ' comes first depends on sOrderBy.
                                NoMatch = False
                                Exit While							' Nur den 1. Satz lesen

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

        Return Not NoMatch 'True: OK gelesen; False: Nicht gefunden
    End Function
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.Read "

        Try
            ' Same flow as the OleDb read: the flag starts True and is cleared only after a row
            ' has been copied.
            NoMatch = True

            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then
                Using conn
                    Dim sSQL As String = "SELECT * FROM " & TableName

                    If Len(sFilter) Then
                        ' Same wildcard rewrite as the OleDb path, so a filter behaves alike on
                        ' both providers.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sSQL = sSQL & " ORDER BY " & sOrderBy

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim reader = cmd.ExecuteReader
                            While reader.Read()

                                MitarbNr = col_int(reader, "MitarbNr")
                                CalendarID = col_int(reader, "CalendarID")
                                CalendarName = col_Str(reader, "CalendarName", 0)
                                SyncAktiv = col_bool(reader, "SyncAktiv")

                                NoMatch = False
                                Exit While							' Nur den 1. Satz lesen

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

        Return Not NoMatch 'True: OK gelesen; False: Nicht gefunden
    End Function

    ''' <summary>
    ''' Writes the current property values as a new row and returns True once the statement ran
    ''' without an exception. It does not look for an existing row with this MitarbNr, so what a
    ''' duplicate does depends on the table's constraints.
    ''' </summary>
    Function Insert() As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.Insert "
        Dim bRC As Boolean = False

        Try
            If dbAdressen.IsMySQL Then
                bRC = InsertMySQL()
            Else
                bRC = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function
    Private Function InsertAccess() As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.InsertAccess "
        Dim bRC As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()

            If Not IsNothing(conn) Then
                Using conn

                    ' OleDb binds ? placeholders by position, not by name, so the four
                    ' Parameters.Add calls below must keep the order of this column list.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([MitarbNr], [CalendarID], [CalendarName], [SyncAktiv]) VALUES (?, ?, ?, ?)"

                    Using cmd As New OleDb.OleDbCommand(sSQL, conn)
                        cmd.Parameters.Add("@MitarbNr", OleDb.OleDbType.Integer).Value = MitarbNr
                        cmd.Parameters.Add("@CalendarID", OleDb.OleDbType.Integer).Value = CalendarID
                        cmd.Parameters.Add("@CalendarName", OleDb.OleDbType.VarChar).Value = c_left(CalendarName, 50)
                        cmd.Parameters.Add("@SyncAktiv", OleDb.OleDbType.Boolean).Value = SyncAktiv

                        Try
                            conn.Open()
                            ' The return value of ExecuteScalar is ignored; success is judged only
                            ' by the absence of an exception.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
                        Catch ex As Exception
                            ' State 0 is ConnectionState.Closed, so Close runs only when Open
                            ' succeeded and the command failed after it.
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function
    Private Function InsertMySQL() As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.InsertMySQL "
        Dim bRC As Boolean = False

        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then
                Using conn

                    ' MySqlClient binds by the @ names, so the order of the AddWithValue calls
                    ' does not matter; AddWithValue takes the parameter types from the .NET
                    ' values.
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`MitarbNr`, `CalendarID`, `CalendarName`, `SyncAktiv`) VALUES (@MitarbNr, @CalendarID, @CalendarName, @SyncAktiv)"

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        cmd.Parameters.AddWithValue("@CalendarID", CalendarID)
                        cmd.Parameters.AddWithValue("@CalendarName", c_left(CalendarName, 50))
                        cmd.Parameters.AddWithValue("@SyncAktiv", SyncAktiv)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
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

        Return bRC
    End Function

    ''' <summary>
    ''' Rewrites the row whose MitarbNr equals the current property. Because that same value is
    ''' written back into MitarbNr, a row cannot be moved to another number this way. If no row
    ''' matches, nothing changes and the result is still True.
    ''' </summary>
    Function Update() As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.Update "
        Dim bRC As Boolean = False

        Try
            If dbAdressen.IsMySQL Then
                bRC = UpdateMySQL()
            Else
                bRC = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function
    ''' <summary>
    ''' The SET values go through positional ? parameters in column order, while the key is
    ''' concatenated as a number, e.g. MitarbNr 42 ends the statement with "WHERE MitarbNr = 42".
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.Update "
        Dim bRC As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()

            If Not IsNothing(conn) Then
                Using conn
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & " [MitarbNr] = ?, [CalendarID] = ?, [CalendarName] = ?, [SyncAktiv] = ? " & " WHERE MitarbNr = " & MitarbNr

                    Using cmd As New OleDb.OleDbCommand(sSQL, conn)
                        cmd.Parameters.Add("@MitarbNr", OleDb.OleDbType.Integer).Value = MitarbNr
                        cmd.Parameters.Add("@CalendarID", OleDb.OleDbType.Integer).Value = CalendarID
                        cmd.Parameters.Add("@CalendarName", OleDb.OleDbType.VarChar).Value = c_left(CalendarName, 50)
                        cmd.Parameters.Add("@SyncAktiv", OleDb.OleDbType.Boolean).Value = SyncAktiv

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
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
        Return bRC
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.Update "
        Dim bRC As Boolean = False

        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then
                Using conn

                    ' Same statement with named parameters; MitarbNr appears both as @MitarbNr in
                    ' SET and as a literal number in WHERE.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & " `MitarbNr`=@MitarbNr, `CalendarID`=@CalendarID, `CalendarName`=@CalendarName, `SyncAktiv`=@SyncAktiv " & " WHERE MitarbNr = " & MitarbNr

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        cmd.Parameters.AddWithValue("@CalendarID", CalendarID)
                        cmd.Parameters.AddWithValue("@CalendarName", c_left(CalendarName, 50))
                        cmd.Parameters.AddWithValue("@SyncAktiv", SyncAktiv)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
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

        Return bRC
    End Function

    ''' <summary>
    ''' Deletes every row matching sFilter, not only the loaded one, e.g. "MitarbNr = 42", and
    ''' leaves the properties unchanged. Unlike ReadByFilter, asterisks are not turned into percent
    ''' signs. An empty filter leaves a bare WHERE, which the database rejects, so the error goes to
    ''' msgError and False is returned.
    ''' </summary>
    Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.DeleteByFilter "
        Dim bRC As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                bRC = DeleteByFilterMySQL(sFilter)
            Else
                bRC = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function

    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.DeleteByFilterMySQL "
        Dim bRC As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()

            If Not IsNothing(conn) Then
                Using conn
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter

                    Using cmd As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' True even when no row matched, since only an exception counts as
                            ' failure.
                            bRC = True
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
        Return bRC
    End Function
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim S As String = "Function Tab_eTermin_Mitarb_Base.DeleteByFilterAccess "
        Dim bRC As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then
                Using conn
                    ' Same DELETE as the OleDb variant; the filter is appended without any
                    ' rewriting.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRC = True
                        Catch ex As Exception
                            ' Closes only a connection that Open left open, as in the insert and
                            ' update variants.
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function


End Class
