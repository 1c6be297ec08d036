' Reads, inserts, updates and deletes rows of the ws_LogErr table through one object whose
' properties mirror the table's columns. On every call, each public operation checks
' dbProjekt.IsMySQL and hands off to a MySQL or an OleDb twin that builds equivalent SQL, so both
' halves of a pair must be changed together. Reads copy the first matching row into the properties
' and record the outcome in NoMatch. Insert and Update write the current property values back, so
' a caller sets or reads the properties first. Errors are caught and passed to msgError instead of
' being thrown to the caller.
Imports SytaRel.modDB
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

''' <summary>
''' One instance holds one row at a time and can be reused across reads, so any property a later
''' read does not overwrite keeps its earlier value.
''' </summary>
Public MustInherit Class Tab_ws_LogErr_Base

    ''' <summary>
    ''' DBGrp and TableName are initialised before either constructor body runs, so DB_Check_Init
    ''' receives "PROJEKT" and every SQL statement below is built from TableName.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    Public Property TableName As String = "ws_LogErr"
    ''' <summary>
    ''' NoMatch starts False, so an object built with New() and never read looks like a hit; each
    ''' read sets it True first and clears it only once a row has been copied.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ' Primary Keys
    '  ID => as Integer

    Public Property ID As Integer = 0
    ''' <summary>
    ''' DatumZeit has no initializer, so it holds DateTime.MinValue until a read or the caller sets
    ''' it, and that is the value Insert or Update would send.
    ''' </summary>
    Public Property DatumZeit As DateTime
    Public Property MeldungKurz As String = ""
    Public Property MeldungLang As String = ""
    Public Property ZusatzInfo As String = ""
    Public Property AktionGrp As String = ""
    Public Property Aktion As String = ""
    Public Property Tabelle As String = ""
    Public Property KeyNr As String = ""
    Public Property GUIDLog As String = ""

    ''' <summary>
    ''' Prepares the PROJEKT group but reads nothing; the properties keep their initial values until
    ''' a read.
    ''' </summary>
    Sub New()
        DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Loads the row whose ID equals _ID. ID is assigned before the query, so on a miss the object
    ''' still carries _ID, the other columns keep their defaults and NoMatch is True. A constructor
    ''' returns nothing, so the caller must check NoMatch. Example: New(42) builds the filter "ID =
    ''' 42".
    ''' </summary>
    Sub New(_ID As Integer)
        Dim xFuncName As String = "Sub Tab_ws_LogErr_Base.new "

        Try
            DB_Check_Init(DBGrp)
            ID = _ID
            Dim sFilter As String = "ID = " & ID
            Call ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Same lookup as the constructor but on an existing object, returning True when a row was
    ''' found. On a miss, ID already holds _ID while the other properties keep whatever an earlier
    ''' read or the caller left in them.
    ''' </summary>
    Public Function Read(_ID As Integer) As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.Read "

        Try
            ID = _ID
            Dim sFilter As String = "ID = " & ID
            Call ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Chooses the backend and returns Not NoMatch. sFilter is raw SQL text for the WHERE clause
    ''' and sOrderBy for ORDER BY; an empty filter reads the whole table and keeps the first row
    ''' returned.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.ReadByFilter " & sFilter

        Try
            If dbProjekt.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.ReadByFilterAccess " & sFilter

        Try
            ' Set before anything can fail, so a missing connection, a query error and an empty
            ' result all leave NoMatch True.
            NoMatch = True

            Dim SQLCon As OleDbConnection = dbProjekt.getConnOleDB()
            ' When getConnOleDB gives back Nothing, no query runs and the read counts as a miss;
            ' otherwise Using disposes the connection when the block ends.
            If Not IsNothing(SQLCon) Then
                Using SQLCon

                    Dim sSQL As String = "SELECT * FROM " & TableName
                    ' Len returns 0 for an empty or Nothing string, which converts to False, so no
                    ' WHERE clause is added; any nonzero length adds one.
                    If Len(sFilter) Then
                        ' Every asterisk in the filter becomes the SQL % wildcard (a count of -1
                        ' means all occurrences), for example "KeyNr LIKE 'AB*'" becomes "KeyNr
                        ' LIKE 'AB%'".
                        sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL &= " ORDER BY " & sOrderBy
                    End If

                    ' The connection is opened only inside this inner Try, so a failure to open is
                    ' reported by its handler and the read stays a miss.
                    Using SQLcmd As OleDbCommand = New OleDbCommand(sSQL, SQLCon)
                        Try
                            SQLCon.Open()

                            Dim SQLRead As OleDbDataReader
                            SQLRead = SQLcmd.ExecuteReader

                            ' Only the first row returned is copied, because Exit While leaves
                            ' after one pass; with several matches, sOrderBy decides which row is
                            ' loaded. Each column name read here must match the table exactly.
                            While SQLRead.Read
                                ID = col_int(SQLRead, "ID")
                                DatumZeit = col_date(SQLRead, "DatumZeit")
                                MeldungKurz = col_Str(SQLRead, "MeldungKurz", 0)
                                MeldungLang = col_Str(SQLRead, "MeldungLang", 0)
                                ZusatzInfo = col_Str(SQLRead, "ZusatzInfo", 0)
                                AktionGrp = col_Str(SQLRead, "AktionGrp", 0)
                                Aktion = col_Str(SQLRead, "Aktion", 0)
                                Tabelle = col_Str(SQLRead, "Tabelle", 0)
                                KeyNr = col_Str(SQLRead, "KeyNr", 0)
                                GUIDLog = col_Str(SQLRead, "GUIDLog", 0)

                                ' Cleared only after every column has been copied; if a col_
                                ' helper throws midway, NoMatch stays True even though some
                                ' properties have already changed.
                                NoMatch = False
                                Exit While
                            End While

                            SQLCon.Close()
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
    ''' MySQL counterpart of ReadByFilterAccess, with the same wildcard replacement, first-row rule
    ''' and NoMatch handling.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.Read "

        Try
            NoMatch = True

            Dim SQLCon As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(SQLCon) Then
                Using SQLCon

                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL &= " ORDER BY " & sOrderBy
                    End If

                    Using SQLcmd As MySqlCommand = New MySqlCommand(sSQL, SQLCon)
                        Try
                            SQLCon.Open()

                            Dim SQLRead As MySqlDataReader
                            SQLRead = SQLcmd.ExecuteReader

                            While SQLRead.Read
                                ID = col_int(SQLRead, "ID")
                                DatumZeit = col_date(SQLRead, "DatumZeit")
                                MeldungKurz = col_Str(SQLRead, "MeldungKurz", 0)
                                MeldungLang = col_Str(SQLRead, "MeldungLang", 0)
                                ZusatzInfo = col_Str(SQLRead, "ZusatzInfo", 0)
                                AktionGrp = col_Str(SQLRead, "AktionGrp", 0)
                                Aktion = col_Str(SQLRead, "Aktion", 0)
                                Tabelle = col_Str(SQLRead, "Tabelle", 0)
                                KeyNr = col_Str(SQLRead, "KeyNr", 0)
                                GUIDLog = col_Str(SQLRead, "GUIDLog", 0)

                                NoMatch = False
                                Exit While
                            End While

                            SQLCon.Close()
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
    ''' Adds the current properties as a new row and returns True once the statement has run without
    ''' error. ID is neither written nor read back, so it keeps its prior value after the insert.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.Insert "
        Dim bErg As Boolean = False

        Try
            If dbProjekt.IsMySQL Then
                bErg = InsertMySQL()
            Else
                bErg = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
    Private Function InsertAccess() As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.InsertAccess "
        Dim bErg As Boolean = False

        Try
            Dim SQLCon As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(SQLCon) Then
                Using SQLCon

                    ' OleDb binds the ? markers by position, not by the @names given below, so the
                    ' parameters must be added in exactly this column order: DatumZeit through
                    ' cmdPars_AddDate first, GUIDLog last.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([DatumZeit], [MeldungKurz], [MeldungLang], [ZusatzInfo], [AktionGrp], [Aktion], [Tabelle], [KeyNr], [GUIDLog]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using SQLcmd As OleDbCommand = New OleDbCommand(sSQL, SQLCon)
                        Call cmdPars_AddDate(SQLcmd, "DatumZeit", DatumZeit)
                        SQLcmd.Parameters.Add("@MeldungKurz", OleDbType.VarChar).Value = MeldungKurz
                        SQLcmd.Parameters.Add("@MeldungLang", OleDbType.VarChar).Value = MeldungLang
                        SQLcmd.Parameters.Add("@ZusatzInfo", OleDbType.VarChar).Value = ZusatzInfo
                        ' The three message fields are passed as they are, while these five go
                        ' through c_left with 50, or 36 for GUIDLog, in both backends and in
                        ' Update too.
                        SQLcmd.Parameters.Add("@AktionGrp", OleDbType.VarChar).Value = c_left(AktionGrp, 50)
                        SQLcmd.Parameters.Add("@Aktion", OleDbType.VarChar).Value = c_left(Aktion, 50)
                        SQLcmd.Parameters.Add("@Tabelle", OleDbType.VarChar).Value = c_left(Tabelle, 50)
                        SQLcmd.Parameters.Add("@KeyNr", OleDbType.VarChar).Value = c_left(KeyNr, 50)
                        SQLcmd.Parameters.Add("@GUIDLog", OleDbType.VarChar).Value = c_left(GUIDLog, 36)
                        Try
                            SQLCon.Open()
                            ' ExecuteScalar runs the statement and its return value is discarded;
                            ' success is judged only by the absence of an exception.
                            SQLcmd.ExecuteScalar()
                            SQLCon.Close()
                            bErg = True
                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so any other state converts to a
                            ' nonzero Integer and thus to True, and the connection is closed
                            ' before the error is reported.
                            If CInt(SQLCon.State) Then SQLCon.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using

            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
    ''' <summary>
    ''' MySQL twin of InsertAccess; the column list and the c_left limits must match it.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.InsertMySQL "
        Dim bErg As Boolean = False

        Try
            Dim SQLCon As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(SQLCon) Then
                Using SQLCon

                    ' Here parameters are matched by their @names, so their order need not follow
                    ' the column list, but each name must appear in the SQL text.
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`DatumZeit`, `MeldungKurz`, `MeldungLang`, `ZusatzInfo`, `AktionGrp`, `Aktion`, `Tabelle`, `KeyNr`, `GUIDLog`) VALUES (@DatumZeit, @MeldungKurz, @MeldungLang, @ZusatzInfo, @AktionGrp, @Aktion, @Tabelle, @KeyNr, @GUIDLog)"
                    Using SQLcmd As MySqlCommand = New MySqlCommand(sSQL, SQLCon)
                        Call cmdPars_AddDate(SQLcmd, "DatumZeit", DatumZeit)
                        SQLcmd.Parameters.AddWithValue("@MeldungKurz", MeldungKurz)
                        SQLcmd.Parameters.AddWithValue("@MeldungLang", MeldungLang)
                        SQLcmd.Parameters.AddWithValue("@ZusatzInfo", ZusatzInfo)
                        SQLcmd.Parameters.AddWithValue("@AktionGrp", c_left(AktionGrp, 50))
                        SQLcmd.Parameters.AddWithValue("@Aktion", c_left(Aktion, 50))
                        SQLcmd.Parameters.AddWithValue("@Tabelle", c_left(Tabelle, 50))
                        SQLcmd.Parameters.AddWithValue("@KeyNr", c_left(KeyNr, 50))
                        SQLcmd.Parameters.AddWithValue("@GUIDLog", c_left(GUIDLog, 36))
                        Try
                            SQLCon.Open()
                            SQLcmd.ExecuteScalar()
                            SQLCon.Close()
                            bErg = True
                        Catch ex As Exception
                            If CInt(SQLCon.State) Then SQLCon.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using

            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
    ''' <summary>
    ''' Writes every non-key property to the row whose ID equals the current ID, so read or set ID
    ''' first; with the default ID of 0, the WHERE clause targets ID 0.
    ''' </summary>
    Public Function Update() As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.Update "
        Dim bErg As Boolean = False

        Try

            If dbProjekt.IsMySQL Then
                bErg = UpdateMySQL()
            Else
                bErg = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
    ''' <summary>
    ''' Calling this directly runs the OleDb path regardless of dbProjekt.IsMySQL.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.Update "
        Dim bErg As Boolean = False

        Try
            Dim SQLCon As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(SQLCon) Then
                Using SQLCon

                    ' ID is placed into the SQL text rather than passed as a parameter, so the
                    ' nine ? markers are only the SET values, still bound by position in the order
                    ' added below.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " _
                                        & " [DatumZeit] = ?, [MeldungKurz] = ?, [MeldungLang] = ?, [ZusatzInfo] = ?, [AktionGrp] = ?, [Aktion] = ?, [Tabelle] = ?, [KeyNr] = ?, [GUIDLog] = ? " _
                                        & " WHERE ID = " & ID

                    Using SQLcmd As OleDbCommand = New OleDbCommand(sSQL, SQLCon)
                        Call cmdPars_AddDate(SQLcmd, "DatumZeit", DatumZeit)
                        SQLcmd.Parameters.Add("@MeldungKurz", OleDbType.VarChar).Value = MeldungKurz
                        SQLcmd.Parameters.Add("@MeldungLang", OleDbType.VarChar).Value = MeldungLang
                        SQLcmd.Parameters.Add("@ZusatzInfo", OleDbType.VarChar).Value = ZusatzInfo
                        SQLcmd.Parameters.Add("@AktionGrp", OleDbType.VarChar).Value = c_left(AktionGrp, 50)
                        SQLcmd.Parameters.Add("@Aktion", OleDbType.VarChar).Value = c_left(Aktion, 50)
                        SQLcmd.Parameters.Add("@Tabelle", OleDbType.VarChar).Value = c_left(Tabelle, 50)
                        SQLcmd.Parameters.Add("@KeyNr", OleDbType.VarChar).Value = c_left(KeyNr, 50)
                        SQLcmd.Parameters.Add("@GUIDLog", OleDbType.VarChar).Value = c_left(GUIDLog, 36)

                        Try
                            SQLCon.Open()
                            SQLcmd.ExecuteScalar()
                            SQLCon.Close()
                            ' True means the statement ran, not that a row changed: with an ID
                            ' that matches no row, the UPDATE still succeeds and this returns
                            ' True.
                            bErg = True
                        Catch ex As Exception
                            If CInt(SQLCon.State) Then SQLCon.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using

            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
    ''' <summary>
    ''' MySQL twin of UpdateAccess, with the same WHERE on the current ID and the same
    ''' True-without-row-check result.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.Update "
        Dim bErg As Boolean = False

        Try
            Dim SQLCon As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(SQLCon) Then
                Using SQLCon

                    Dim sSQL As String = "UPDATE " & TableName & " SET " _
                                        & " `DatumZeit`=@DatumZeit, `MeldungKurz`=@MeldungKurz, `MeldungLang`=@MeldungLang, `ZusatzInfo`=@ZusatzInfo, `AktionGrp`=@AktionGrp, `Aktion`=@Aktion, `Tabelle`=@Tabelle, `KeyNr`=@KeyNr, `GUIDLog`=@GUIDLog " _
                                        & " WHERE ID = " & ID

                    Using SQLcmd As MySqlCommand = New MySqlCommand(sSQL, SQLCon)
                        Call cmdPars_AddDate(SQLcmd, "DatumZeit", DatumZeit)
                        SQLcmd.Parameters.AddWithValue("@MeldungKurz", MeldungKurz)
                        SQLcmd.Parameters.AddWithValue("@MeldungLang", MeldungLang)
                        SQLcmd.Parameters.AddWithValue("@ZusatzInfo", ZusatzInfo)
                        SQLcmd.Parameters.AddWithValue("@AktionGrp", c_left(AktionGrp, 50))
                        SQLcmd.Parameters.AddWithValue("@Aktion", c_left(Aktion, 50))
                        SQLcmd.Parameters.AddWithValue("@Tabelle", c_left(Tabelle, 50))
                        SQLcmd.Parameters.AddWithValue("@KeyNr", c_left(KeyNr, 50))
                        SQLcmd.Parameters.AddWithValue("@GUIDLog", c_left(GUIDLog, 36))

                        Try
                            SQLCon.Open()
                            SQLcmd.ExecuteScalar()
                            SQLCon.Close()
                            bErg = True
                        Catch ex As Exception
                            If CInt(SQLCon.State) Then SQLCon.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using

            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
    ''' <summary>
    ''' Deletes all rows matching sFilter and returns True when the statement ran, however many rows
    ''' went. Unlike ReadByFilter, no * to % replacement is done, so wildcards must already be
    ''' written as %.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.DeleteByFilter "
        Dim bErg As Boolean = False

        Try
            If dbProjekt.IsMySQL Then
                bErg = DeleteByFilterMySQL(sFilter)
            Else
                bErg = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.DeleteByFilterMySQL "
        Dim bErg As Boolean = False

        Try
            Dim SQLCon As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(SQLCon) Then
                Using SQLCon
                    ' sFilter follows "where" unconditionally, so an empty filter leaves the
                    ' statement ending in "where ", which the database rejects; nothing is deleted
                    ' and False is returned.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using SQLcmd As OleDbCommand = New OleDbCommand(sSQL, SQLCon)
                        Try
                            SQLCon.Open()
                            SQLcmd.ExecuteScalar()
                            SQLCon.Close()
                            bErg = True
                        Catch ex As Exception
                            If CInt(SQLCon.State) Then SQLCon.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
    ''' <summary>
    ''' MySQL twin of DeleteByFilterAccess, with the same raw filter and the same empty-filter
    ''' outcome.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim xFuncName As String = "Function Tab_ws_LogErr_Base.DeleteByFilterAccess "
        Dim bErg As Boolean = False

        Try
            Dim SQLCon As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(SQLCon) Then
                Using SQLCon
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using SQLcmd As MySqlCommand = New MySqlCommand(sSQL, SQLCon)
                        Try
                            SQLCon.Open()
                            SQLcmd.ExecuteScalar()
                            SQLCon.Close()
                            bErg = True
                        Catch ex As Exception
                            If CInt(SQLCon.State) Then SQLCon.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bErg
    End Function
End Class
