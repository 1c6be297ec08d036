' Maps rows of the MobilSpool table onto this object's properties and writes them back, choosing
' at each public call between an OleDb (Access) path and a MySQL path according to
' dbProjekt.IsMySQL. ReadByFilter fills the properties from the first row matching a SQL condition
' and records success in NoMatch, which Read and the constructor that takes an ID reuse. Insert
' and Update send the current property values as parameters, while Update and the read paths also
' splice ID or caller-supplied filter text directly into the SQL. Every method catches its own
' exceptions, reports them through msgError and signals failure only through its Boolean result or
' NoMatch.
Option Compare Text

Public MustInherit Class Tab_MobilSpool_Base

    ''' <summary>
    ''' Only handed to DB_Check_Init by the constructors; the actual connections always come from
    ''' dbProjekt.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Every SELECT, INSERT, UPDATE and DELETE built here concatenates this name into the SQL, so
    ''' changing it redirects all of them.
    ''' </summary>
    Public Property TableName As String = "MobilSpool"

    ''' <summary>
    ''' True after a read that found no row or failed. Read and ReadByFilter return its negation as
    ''' their result.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    Public Property ID As Integer = 0
    Public Property Funktion As String = ""
    Public Property Belegart As String = ""
    Public Property BelegNr As String = ""
    Public Property MitarbNr As Integer = 0
    ''' <summary>
    ''' Has no initializer, so until a read assigns it, it holds the Date default of 1/1/0001, as
    ''' does Erstellt.
    ''' </summary>
    Public Property Gesendet As Date
    Public Property Erstellt As Date
    Public Property KzStorno As Boolean = False
    Public Property MobilApp As String = ""
    Public Property TabFilter As String = ""
    Public Property MitarbListe As String = ""
    Public Property Sendefehler As String = ""


    ''' <summary>
    ''' The DBGrp initializer has already run when this body executes, so DB_Check_Init receives
    ''' "PROJEKT" unless the initializer is changed.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Loads the row with the given ID. Any failure is reported and swallowed, so callers must
    ''' check NoMatch to know whether the object was filled.
    ''' </summary>
    Public Sub New(_ID As Integer)
        Const conMyName As String = "Sub Tab_MobilSpool_Base.new "
        Try
            DB_Check_Init(DBGrp)

            ID = _ID
            ' For _ID = 42 this builds "ID = 42", which ReadByFilterAccess turns into SELECT *
            ' FROM MobilSpool WHERE ID = 42.
            Dim sFilter As String = "ID = " & ID
            ReadByFilter(sFilter)
        Catch ex As Exception

            msgError(ex, "")
        End Try


    End Sub

    ''' <summary>
    ''' ID is set to _ID before the query, so after a miss ID holds the requested value while the
    ''' other properties keep whatever they held before.
    ''' </summary>
    Public Function Read(_ID As Integer) As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.Read "
        Try
            ID = _ID
            Dim sFilter As String = "ID = " & ID
            ReadByFilter(sFilter)
        Catch ex As Exception

            msgError(ex, "")
        End Try
        ' If an exception escapes before a read path resets NoMatch, the result reflects NoMatch
        ' from the previous read.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter and sOrderBy are raw SQL fragments placed after WHERE and ORDER BY. Only the first
    ''' returned row is loaded, so sOrderBy decides which row wins when several match.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim conMyName As String = "Function Tab_MobilSpool_Base.ReadByFilter " & sFilter
        ' db statt dbExt

        Try

            ' The same check is repeated in Insert, Update and DeleteByFilter, so a single object
            ' always follows whichever backend dbProjekt reports at the moment of each call.
            If dbProjekt.IsMySQL Then
                ' MySQL

                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Sets NoMatch to True first, so any failure or empty result leaves NoMatch True. Properties
    ''' are overwritten only when a row is actually read.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim conMyName As String = "Function Tab_MobilSpool_Base.ReadByFilterAccess " & sFilter
        ' db statt dbExt

        Try
            NoMatch = True
            Dim conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()

            If Not IsNothing(conn) Then
                ' Disposes the connection when the block ends, so each call obtains its connection
                ' from dbProjekt anew.
                Using conn

                    Dim sSQL As String = "SELECT * FROM " & TableName
                    ' Len is zero for an empty or Nothing filter, which converts to False, so an
                    ' empty filter selects the whole table.
                    If Len(sFilter) Then
                        ' Every asterisk becomes %, including asterisks inside quoted values. For
                        ' example, "BelegNr LIKE 'A*'" becomes "BelegNr LIKE 'A%'".
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL += " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL += " ORDER BY " & sOrderBy
                    End If

                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, conn)

                        Try
                            conn.Open()
                            Dim readerDB As OleDb.OleDbDataReader = cmd.ExecuteReader()
                            ' Column values are converted through the col_int, col_Str, col_date
                            ' and col_bool helpers. The field order here does not need to match
                            ' the SELECT because columns are addressed by name.
                            While readerDB.Read

                                ID = col_int(readerDB, "ID")
                                Funktion = col_Str(readerDB, "Funktion", 0)
                                Belegart = col_Str(readerDB, "Belegart", 0)
                                BelegNr = col_Str(readerDB, "BelegNr", 0)
                                MitarbNr = col_int(readerDB, "MitarbNr")
                                Gesendet = col_date(readerDB, "Gesendet")
                                Erstellt = col_date(readerDB, "Erstellt")
                                KzStorno = col_bool(readerDB, "KzStorno")
                                MobilApp = col_Str(readerDB, "MobilApp", 0)
                                TabFilter = col_Str(readerDB, "TabFilter", 0)
                                MitarbListe = col_Str(readerDB, "MitarbListe", 0)
                                Sendefehler = col_Str(readerDB, "Sendefehler", 0)

                                ' Cleared only after all twelve assignments succeed. If any
                                ' conversion throws, the catch below runs and NoMatch stays True
                                ' even though some properties were already overwritten.
                                NoMatch = False
                                ' Leaves after the first row, so further matches are ignored and
                                ' the reader is not drained.
                                Exit While

                            End While
                            conn.Close()
                        Catch ex As Exception
                            ' Errors from opening the connection, executing the query or reading
                            ' the row land here. The outer catch only covers getConnOleDB and
                            ' building the command.
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        ' Returns True only if a row was read completely.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Mirrors ReadByFilterAccess step by step, including the asterisk-to-percent replacement and
    ''' the stop after the first row. Only the connection, command and reader types differ.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.Read "
        ' db statt dbExt

        Try
            NoMatch = True
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()

            If Not IsNothing(conn) Then
                Using conn

                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL += " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL += " ORDER BY " & sOrderBy
                    End If

                    Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        Try
                            conn.Open()
                            Dim readerDB As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                            While readerDB.Read

                                ID = col_int(readerDB, "ID")
                                Funktion = col_Str(readerDB, "Funktion", 0)
                                Belegart = col_Str(readerDB, "Belegart", 0)
                                BelegNr = col_Str(readerDB, "BelegNr", 0)
                                MitarbNr = col_int(readerDB, "MitarbNr")
                                Gesendet = col_date(readerDB, "Gesendet")
                                Erstellt = col_date(readerDB, "Erstellt")
                                KzStorno = col_bool(readerDB, "KzStorno")
                                MobilApp = col_Str(readerDB, "MobilApp", 0)
                                TabFilter = col_Str(readerDB, "TabFilter", 0)
                                MitarbListe = col_Str(readerDB, "MitarbListe", 0)
                                Sendefehler = col_Str(readerDB, "Sendefehler", 0)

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
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Returns True only when the backend-specific insert ran without an exception. ID is neither
    ''' written nor read back, so it keeps its value after Insert.
    ''' </summary>
    Public Function Insert() As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.Insert "
        Dim bInsert As Boolean = False
        ' db statt dbExt

        Try
            If dbProjekt.IsMySQL Then
                bInsert = InsertMySQL()
            Else
                bInsert = InsertAccess()
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bInsert
    End Function

    ''' <summary>
    ''' OleDb binds each ? by position, not by name. The parameters must therefore be added in
    ''' exactly the order of the column list, and the @ names serve only as labels.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.InsertAccess "
        Dim bInsert As Boolean = False

        Try
            Dim conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(conn) Then
                Using conn
                    Dim sSQL As String
                    ' ID is absent from both the column list and the VALUES list, so the row's ID
                    ' is supplied by the database rather than taken from this object.
                    sSQL = "INSERT INTO " & TableName & " ([Funktion], [Belegart], [BelegNr], [MitarbNr], [Gesendet], [Erstellt], [KzStorno], [MobilApp], [TabFilter], [MitarbListe], [Sendefehler]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, conn)

                        ' Funktion, Belegart, BelegNr and MobilApp pass through c_left with 50.
                        ' TabFilter, MitarbListe and Sendefehler are sent unchanged.
                        cmd.Parameters.Add("@Funktion", OleDb.OleDbType.VarChar).Value = c_left(Funktion, 50)
                        cmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Belegart, 50)
                        cmd.Parameters.Add("@BelegNr", OleDb.OleDbType.VarChar).Value = c_left(BelegNr, 50)
                        cmd.Parameters.Add("@MitarbNr", OleDb.OleDbType.Integer).Value = MitarbNr
                        ' These calls sit in the fifth and sixth positions, matching Gesendet and
                        ' Erstellt in the column list. Reordering them would shift every later ?
                        ' by position.
                        cmdPars_AddDate(cmd, "Gesendet", Gesendet)
                        cmdPars_AddDate(cmd, "Erstellt", Erstellt)
                        cmd.Parameters.Add("@KzStorno", OleDb.OleDbType.Boolean).Value = KzStorno
                        cmd.Parameters.Add("@MobilApp", OleDb.OleDbType.VarChar).Value = c_left(MobilApp, 50)
                        cmd.Parameters.Add("@TabFilter", OleDb.OleDbType.VarChar).Value = TabFilter
                        cmd.Parameters.Add("@MitarbListe", OleDb.OleDbType.VarChar).Value = MitarbListe
                        cmd.Parameters.Add("@Sendefehler", OleDb.OleDbType.VarChar).Value = Sendefehler

                        Try
                            conn.Open()
                            ' The scalar result is discarded. Success means only that the
                            ' statement ran without throwing.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bInsert = True
                        Catch ex As Exception
                            ' Closes the connection only if Open succeeded before the failure,
                            ' then reports the error, so bInsert stays False.
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If

                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bInsert
    End Function

    ''' <summary>
    ''' Same flow as InsertAccess. MySQL binds the @ placeholders by name, so here the order of
    ''' AddWithValue calls does not have to follow the column list.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.InsertMySQL "
        Dim bInsert As Boolean = False


        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(conn) Then
                Using conn
                    Dim sSQL As String
                    ' Backticks quote the column names for MySQL, where the Access version uses
                    ' square brackets.
                    sSQL = "INSERT INTO " & TableName & " (`Funktion`, `Belegart`, `BelegNr`, `MitarbNr`, `Gesendet`, `Erstellt`, `KzStorno`, `MobilApp`, `TabFilter`, `MitarbListe`, `Sendefehler`) VALUES (@Funktion, @Belegart, @BelegNr, @MitarbNr, @Gesendet, @Erstellt, @KzStorno, @MobilApp, @TabFilter, @MitarbListe, @Sendefehler)"
                    Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        ' AddWithValue infers each parameter type from the .NET value, unlike the
                        ' explicit OleDbType values in the Access path.
                        cmd.Parameters.AddWithValue("@Funktion", c_left(Funktion, 50))
                        cmd.Parameters.AddWithValue("@Belegart", c_left(Belegart, 50))
                        cmd.Parameters.AddWithValue("@BelegNr", c_left(BelegNr, 50))
                        cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        cmdPars_AddDate(cmd, "Gesendet", Gesendet)
                        cmdPars_AddDate(cmd, "Erstellt", Erstellt)
                        cmd.Parameters.AddWithValue("@KzStorno", KzStorno)
                        cmd.Parameters.AddWithValue("@MobilApp", c_left(MobilApp, 50))
                        cmd.Parameters.AddWithValue("@TabFilter", TabFilter)
                        cmd.Parameters.AddWithValue("@MitarbListe", MitarbListe)
                        cmd.Parameters.AddWithValue("@Sendefehler", Sendefehler)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bInsert = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If

                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bInsert

    End Function

    ''' <summary>
    ''' Writes every non-key column of the row whose ID equals the current ID property. Call Read
    ''' first, or set ID yourself, so that it addresses the intended row.
    ''' </summary>
    Public Function Update() As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.Update "
        Dim bUpdate As Boolean = False
        ' db statt dbExt

        Try
            If dbProjekt.IsMySQL Then
                bUpdate = UpdateMySQL()
            Else
                bUpdate = UpdateAccess()
            End If

        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bUpdate
    End Function

    ''' <summary>
    ''' True only means the statement executed. An ID that matches no row still yields True, because
    ''' the affected-row count is never inspected.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.Update "
        Dim bUpdate As Boolean = False

        Try
            Dim conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(conn) Then
                Using conn
                    Dim sSQL As String
                    ' ID is concatenated into the WHERE clause instead of being bound, so the
                    ' eleven ? placeholders cover only the SET columns.
                    sSQL = "UPDATE " & TableName & " SET " &
                        " [Funktion] = ?, [Belegart] = ?, [BelegNr] = ?, [MitarbNr] = ?, [Gesendet] = ?, [Erstellt] = ?, [KzStorno] = ?, [MobilApp] = ?, [TabFilter] = ?, [MitarbListe] = ?, [Sendefehler] = ? " &
                        " WHERE ID = " & ID
                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, conn)

                        ' The same positional rule as in InsertAccess applies: these eleven Add
                        ' calls must stay in the SET order, with the two date helpers at positions
                        ' five and six.
                        cmd.Parameters.Add("@Funktion", OleDb.OleDbType.VarChar).Value = c_left(Funktion, 50)
                        cmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Belegart, 50)
                        cmd.Parameters.Add("@BelegNr", OleDb.OleDbType.VarChar).Value = c_left(BelegNr, 50)
                        cmd.Parameters.Add("@MitarbNr", OleDb.OleDbType.Integer).Value = MitarbNr
                        cmdPars_AddDate(cmd, "Gesendet", Gesendet)
                        cmdPars_AddDate(cmd, "Erstellt", Erstellt)
                        cmd.Parameters.Add("@KzStorno", OleDb.OleDbType.Boolean).Value = KzStorno
                        cmd.Parameters.Add("@MobilApp", OleDb.OleDbType.VarChar).Value = c_left(MobilApp, 50)
                        cmd.Parameters.Add("@TabFilter", OleDb.OleDbType.VarChar).Value = TabFilter
                        cmd.Parameters.Add("@MitarbListe", OleDb.OleDbType.VarChar).Value = MitarbListe
                        cmd.Parameters.Add("@Sendefehler", OleDb.OleDbType.VarChar).Value = Sendefehler

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bUpdate = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If

                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bUpdate
    End Function

    ''' <summary>
    ''' Same as UpdateAccess, but with named @ parameters and backtick-quoted columns. It also
    ''' reports success regardless of how many rows changed.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.Update "
        Dim bUpdate As Boolean = False
        ' db statt dbExt


        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(conn) Then
                Using conn
                    Dim sSQL As String
                    ' With the default ID of 0, the WHERE clause becomes "ID = 0".
                    sSQL = "UPDATE " & TableName & " SET " &
                        " `Funktion`=@Funktion, `Belegart`=@Belegart, `BelegNr`=@BelegNr, `MitarbNr`=@MitarbNr, `Gesendet`=@Gesendet, `Erstellt`=@Erstellt, `KzStorno`=@KzStorno, `MobilApp`=@MobilApp, `TabFilter`=@TabFilter, `MitarbListe`=@MitarbListe, `Sendefehler`=@Sendefehler " &
                        " WHERE ID = " & ID
                    Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        cmd.Parameters.AddWithValue("@Funktion", c_left(Funktion, 50))
                        cmd.Parameters.AddWithValue("@Belegart", c_left(Belegart, 50))
                        cmd.Parameters.AddWithValue("@BelegNr", c_left(BelegNr, 50))
                        cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        cmdPars_AddDate(cmd, "Gesendet", Gesendet)
                        cmdPars_AddDate(cmd, "Erstellt", Erstellt)
                        cmd.Parameters.AddWithValue("@KzStorno", KzStorno)
                        cmd.Parameters.AddWithValue("@MobilApp", c_left(MobilApp, 50))
                        cmd.Parameters.AddWithValue("@TabFilter", TabFilter)
                        cmd.Parameters.AddWithValue("@MitarbListe", MitarbListe)
                        cmd.Parameters.AddWithValue("@Sendefehler", Sendefehler)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bUpdate = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If

                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bUpdate
    End Function

    ''' <summary>
    ''' sFilter is inserted after WHERE unchanged. Unlike ReadByFilter, no asterisk is turned into
    ''' %, and no check is made for an empty filter, so callers must always pass a complete
    ''' condition.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.DeleteByFilter "
        Dim bDelete As Boolean = False

        Try
            If dbProjekt.IsMySQL Then
                bDelete = DeleteByFilterMySQL(sFilter)
            Else
                bDelete = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bDelete
    End Function

    ''' <summary>
    ''' Returns True when the DELETE ran without an exception, whether or not any rows matched.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.DeleteByFilterMySQL "
        Dim bDelete As Boolean = False


        Try
            Dim conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()

            If Not IsNothing(conn) Then
                Using conn

                    ' For sFilter "BelegNr = '17'" this sends: Delete from MobilSpool where
                    ' BelegNr = '17'.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, conn)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bDelete = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If

                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bDelete
    End Function

    ''' <summary>
    ''' Same flow as DeleteByFilterAccess, using the MySQL connection and command types.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Const conMyName As String = "Function Tab_MobilSpool_Base.DeleteByFilterAccess "
        Dim bDelete As Boolean = False
        ' db statt dbExt


        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()

            If Not IsNothing(conn) Then
                Using conn

                    ' The doubled space after Delete does not change the statement.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bDelete = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If

                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception

            msgError(ex, "")
        End Try
        Return bDelete
    End Function


End Class
