''' <summary>
''' Holds one row of the LogU table in properties and moves it to and from the database. Each public
''' operation (read, insert, update, delete) checks dbDaten.IsMySQL and hands off to an OleDb
''' variant or a MySQL variant, which build the same statement in that provider's quoting and
''' parameter style. NoMatch is the state they share: the read paths set it True before querying,
''' and ReadData clears it only when a row was actually read, so callers test NoMatch or the Boolean
''' result. Exceptions are caught and passed to msgError rather than rethrown, so failures show up
''' only as False results. The constructors call DB_Check_Init for DBGrp before any database access.
''' </summary>
Public MustInherit Class Tab_LogU_Base
    ''' <summary>
    ''' DBGrp names the connection group handed to DB_Check_Init, and TableName is concatenated into
    ''' every SQL string below, so changing it retargets all statements.
    ''' </summary>
    Public Property DBGrp As String = "DATEN"
    Public Property TableName As String = "LogU"
    ''' <summary>
    ''' Starts False, so a newly built object reports a match until a read runs; every read path
    ''' resets it.
    ''' </summary>
    Public Property NoMatch() As Boolean = False
    Public Property ID() As Integer = 0
    Public Property PNGUID() As String = ""
    ''' <summary>
    ''' Has no initializer, so it keeps Date's default value until it is set or read, and Insert
    ''' writes whatever it holds.
    ''' </summary>
    Public Property DatumZeit() As Date
    Public Property Nr() As Integer = 0
    Public Property LogText() As String = ""
    Public Property Funktion() As String = ""
    Public Property kzError() As Boolean = False

    ''' <summary>
    ''' Only initializes the database group; the properties stay at their defaults, which suits
    ''' building a new row before calling Insert.
    ''' </summary>
    Public Sub New()
        ' Initialisierung
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row with this primary key; afterwards NoMatch tells whether it was found, and
    ''' errors are reported through msgError instead of failing construction.
    ''' </summary>
    Public Sub New(_ID As Integer)
        Dim msgFktName As String = "Sub Tab_LogU.new "
        Try
            ' Initialisierung
            DB_Check_Init(DBGrp)
            ID = _ID
            ' The filter is built from an Integer, so it is always numeric text, e.g. _ID 42 gives
            ' "ID = 42".
            Dim sFilter = "ID = " & ID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Reloads an existing instance by key and returns True when a row was found; it relies on the
    ''' constructor already having run DB_Check_Init.
    ''' </summary>
    Function Read(_ID As Integer) As Boolean
        Dim msgFktName As String = "Function Tab_LogU.Read "
        Try
            ID = _ID
            Dim sFilter = "ID = " & ID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' sFilter is a WHERE fragment passed as text to SQL_getSelectStr, and only the first row of
    ''' the result is loaded, so when several rows match, sOrderBy decides which one lands in the
    ''' properties.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim msgFktName As String = "Function Tab_LogU.ReadByFilter " & sFilter
        Try
            If dbDaten.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ' ========================================================= Read By Filter==========================
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim msgFktName As String = "Function Tab_LogU.ReadByFilterAccess " & sFilter
        Try
            ' Set before the connection is fetched, so if getConnOleDB returns Nothing or the
            ' query throws, the result reports no match instead of leaving the flag from an
            ' earlier successful read.
            NoMatch = True
            Dim conn As OleDb.OleDbConnection = dbDaten.getConnOleDB()
            If Not IsNothing(conn) Then
                ' The Using block disposes the connection even when an exception escapes; the
                ' explicit Close only covers the normal path.
                Using conn
                    Dim sql As String = SQL_getSelectStr(TableName, sFilter, sOrderBy, "", 0, 0)
                    Using cmd As New OleDb.OleDbCommand(sql, conn)
                        Try
                            conn.Open()
                            Dim rdr As OleDb.OleDbDataReader = cmd.ExecuteReader()
                            ' ReadData advances the reader once, so at most one row is copied into
                            ' this object.
                            ReadData(rdr)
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
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim msgFktName As String = "Function Tab_LogU.Read "
        Try
            ' Same reset as the OleDb path, so a missing MySQL connection also yields False.
            NoMatch = True
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbDaten.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    Dim sql As String = SQL_getSelectStr(TableName, sFilter, sOrderBy, "", 0, 0)
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                        Try
                            conn.Open()
                            Dim rdr As MySql.Data.MySqlClient.MySqlDataReader
                            rdr = cmd.ExecuteReader()
                            ReadData(rdr)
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

    ' =========================================================Read Data==========================
    Public Function ReadData(ByVal dr As OleDb.OleDbDataReader) As Boolean
        ' Advances the reader once; when a row is there, its columns are copied by name through
        ' the col_* helpers and NoMatch is cleared, otherwise NoMatch is set. Calling it again on
        ' the same reader loads the next row.
        Dim msgFktName As String = "Function Tab_ArtikelTree.ReadData "
        Try
            If dr.Read Then
                ID = col_int(dr, "ID")
                PNGUID = col_Str(dr, "PNGUID", 0)
                ' Column names here must match the table exactly, because each value is looked up
                ' by name.
                DatumZeit = col_date(dr, "DatumZeit")
                Nr = col_int(dr, "Nr")
                LogText = col_Str(dr, "LogText", 0)
                Funktion = col_Str(dr, "Funktion", 0)
                kzError = col_bool(dr, "kzError")
                NoMatch = False
            Else
                NoMatch = True
            End If
        Catch ex As System.Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Mirrors the OleDb overload field for field; when a column is added or renamed, both
    ''' overloads and both insert and update variants must change together.
    ''' </summary>
    Public Function ReadData(ByVal dr As MySql.Data.MySqlClient.MySqlDataReader) As Boolean
        Dim msgFktName As String = "Function Tab_ArtikelTree.ReadData "
        Try
            If dr.Read Then
                ID = col_int(dr, "ID")
                PNGUID = col_Str(dr, "PNGUID", 0)
                DatumZeit = col_date(dr, "DatumZeit")
                Nr = col_int(dr, "Nr")
                LogText = col_Str(dr, "LogText", 0)
                Funktion = col_Str(dr, "Funktion", 0)
                kzError = col_bool(dr, "kzError")
                NoMatch = False
            Else
                NoMatch = True
            End If
        Catch ex As System.Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ' =========================================================Insert==========================
    Function Insert() As Boolean
        ' The INSERT statements leave out ID, so the database has to supply it; the ID property is
        ' not refreshed afterwards and keeps its previous value, 0 for a new object.
        Dim msgFktName As String = "Function Tab_LogU.Insert "
        Dim lret As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                lret = InsertMySQL()
            Else
                lret = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return lret
    End Function
    Private Function InsertAccess() As Boolean
        Dim msgFktName As String = "Function Tab_LogU.InsertAccess "
        Dim lret As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbDaten.getConnOleDB()
            If Not IsNothing(conn) Then
                ' Using-Blöcke stellen sicher, dass Ressourcen auch bei Fehlern freigegeben werden
                Using conn
                    ' OleDb binds ? placeholders by position, so parameters must be added in
                    ' exactly this column order; the "@" names are only labels. cmdPars_AddDate
                    ' must therefore add its one parameter as the second entry.
                    Dim sql As String = "INSERT INTO " & TableName & " ([PNGUID], [DatumZeit], [Nr], [LogText], [Funktion], [kzError]) VALUES (?, ?, ?, ?, ?, ?)"
                    Using cmd As New OleDb.OleDbCommand(sql, conn)

                        Dim par As OleDb.OleDbParameter
                        par = cmd.Parameters.Add("@PNGUID", OleDb.OleDbType.VarChar)
                        ' c_left limits the value to the column width noted beside it, so a longer
                        ' PNGUID is cut to 50 characters before it reaches the database.
                        par.Value = c_left(PNGUID, 50) ' PNGUID  ' varchar 50 bzw. bei cms 36
                        cmdPars_AddDate(cmd, "DatumZeit", DatumZeit)
                        par = cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer)
                        par.Value = Nr  ' Nr  ' int 
                        par = cmd.Parameters.Add("@LogText", OleDb.OleDbType.LongVarChar)
                        ' LogText is passed without truncation, unlike the two varchar fields.
                        par.Value = LogText  ' LogText  ' longtext max 65536 Zeichen
                        par = cmd.Parameters.Add("@Funktion", OleDb.OleDbType.VarChar)
                        par.Value = c_left(Funktion, 255) ' Funktion  ' varchar 255
                        par = cmd.Parameters.Add("@kzError", OleDb.OleDbType.Boolean)
                        par.Value = kzError  ' kzError  ' tinyint 1 bzw. booleam

                        Try
                            conn.Open()
                            ' The statement's result is ignored; success is judged only by whether
                            ' an exception is raised.
                            cmd.ExecuteScalar()
                            conn.Close()
                            lret = True
                        Catch ex As Exception
                            ' The check is needed because the failure may have happened inside
                            ' Open, leaving the connection closed already.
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
        Return lret
    End Function
    Private Function InsertMySQL() As Boolean
        Dim msgFktName As String = "Function Tab_LogU.InsertMySQL "
        Dim lret As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbDaten.getConnMySQL()
            If Not IsNothing(conn) Then
                ' Using-Blöcke stellen sicher, dass Ressourcen auch bei Fehlern freigegeben werden
                Using conn
                    ' MySQL binds the @ placeholders by name, so order matters less than for
                    ' OleDb, but every name in the SQL text must have a matching parameter;
                    ' backticks quote the column names.
                    Dim sql As String = "INSERT INTO " & TableName & " (`PNGUID`, `DatumZeit`, `Nr`, `LogText`, `Funktion`, `kzError`) VALUES (@PNGUID, @DatumZeit, @Nr, @LogText, @Funktion, @kzError)"
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)

                        cmd.Parameters.AddWithValue("@PNGUID", c_left(PNGUID, 50)) ' PNGUID
                        ' => varchar 50 bzw. bei cms 36
                        cmdPars_AddDate(cmd, "DatumZeit", DatumZeit)
                        cmd.Parameters.AddWithValue("@Nr", Nr) ' Nr  ' int 
                        cmd.Parameters.AddWithValue("@LogText", LogText) ' LogText  ' longtext max 65536 Zeichen
                        cmd.Parameters.AddWithValue("@Funktion", c_left(Funktion, 255)) ' Funktion
                        ' => varchar 255
                        cmd.Parameters.AddWithValue("@kzError", kzError) ' kzError  ' tinyint 1 bzw. booleam

                        Try
                            conn.Open()
                            ' As with OleDb, lret becomes True whenever no exception is raised,
                            ' whatever the command returns.
                            cmd.ExecuteScalar()
                            conn.Close()
                            lret = True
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
        Return lret
    End Function

    ' =========================================================Update==========================
    Function Update() As Boolean
        ' Rewrites the row whose key equals the ID property, so the instance should have been read
        ' first or have ID set.
        Dim msgFktName As String = "Function Tab_LogU.Update "
        Dim lret As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                lret = UpdateMySQL()
            Else
                lret = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return lret
    End Function
    Function UpdateAccess() As Boolean
        Dim msgFktName As String = "Function Tab_LogU.Update "
        Dim lret As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbDaten.getConnOleDB()
            If Not IsNothing(conn) Then
                ' Using-Blöcke stellen sicher, dass Ressourcen auch bei Fehlern freigegeben werden
                Using conn
                    Dim sql As String
                    ' Every column except ID is overwritten from the current properties, so a
                    ' property never loaded or assigned replaces the stored value with its
                    ' default. ID is appended as Integer text, e.g. ID 7 ends the statement with
                    ' "WHERE ID = 7".
                    sql = "UPDATE " & TableName &
                     " SET  [PNGUID] = ?" &
                     ", [DatumZeit] = ?" &
                     ", [Nr] = ?" &
                     ", [LogText] = ?" &
                     ", [Funktion] = ?" &
                     ", [kzError] = ? " &
                    " WHERE ID = " & ID
                    Using cmd As New OleDb.OleDbCommand(sql, conn)

                        Dim par As OleDb.OleDbParameter
                        par = cmd.Parameters.Add("@PNGUID", OleDb.OleDbType.VarChar)
                        par.Value = c_left(PNGUID, 50) ' PNGUID  ' varchar 50 bzw. bei cms 36
                        cmdPars_AddDate(cmd, "DatumZeit", DatumZeit)
                        par = cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer)
                        par.Value = Nr  ' Nr  ' int 
                        par = cmd.Parameters.Add("@LogText", OleDb.OleDbType.LongVarChar)
                        par.Value = LogText  ' LogText  ' longtext max 65536 Zeichen
                        par = cmd.Parameters.Add("@Funktion", OleDb.OleDbType.VarChar)
                        par.Value = c_left(Funktion, 255) ' Funktion  ' varchar 255
                        par = cmd.Parameters.Add("@kzError", OleDb.OleDbType.Boolean)
                        par.Value = kzError  ' kzError  ' tinyint 1 bzw. booleam

                        Try
                            conn.Open()
                            ' The affected row count is not checked, so an ID that matches no row
                            ' still returns True.
                            cmd.ExecuteScalar()
                            conn.Close()
                            lret = True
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
        Return lret
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim msgFktName As String = "Function Tab_LogU.Update "
        Dim lret As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbDaten.getConnMySQL()
            If Not IsNothing(conn) Then
                ' Using-Blöcke stellen sicher, dass Ressourcen auch bei Fehlern freigegeben werden
                Using conn
                    Dim sql As String
                    ' Same column list and WHERE clause as UpdateAccess; keep both in step when
                    ' columns change.
                    sql = "UPDATE " & TableName &
                     " SET  `PNGUID`=@PNGUID" &
                     ", `DatumZeit`=@DatumZeit" &
                     ", `Nr`=@Nr" &
                     ", `LogText`=@LogText" &
                     ", `Funktion`=@Funktion" &
                     ", `kzError`=@kzError " &
                    " WHERE ID = " & ID
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)

                        ' Parameter names must match the @ placeholders in the SET clause above.
                        cmd.Parameters.AddWithValue("@PNGUID", c_left(PNGUID, 50)) ' PNGUID  ' varchar 50 bzw. bei cms 36
                        cmdPars_AddDate(cmd, "DatumZeit", DatumZeit)
                        cmd.Parameters.AddWithValue("@Nr", Nr) ' Nr  ' int 
                        cmd.Parameters.AddWithValue("@LogText", LogText) ' LogText  ' longtext max 65536 Zeichen
                        cmd.Parameters.AddWithValue("@Funktion", c_left(Funktion, 255)) ' Funktion  ' varchar 255
                        cmd.Parameters.AddWithValue("@kzError", kzError) ' kzError  ' tinyint 1 bzw. booleam

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            lret = True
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
        Return lret
    End Function

    ' =========================================================Delete==========================
    Function DeleteByFilter(ByVal sFilter As String) As Boolean
        ' Deletes every row matching sFilter and leaves this object's properties untouched; True
        ' means the statement ran, not that any row was removed.
        Dim msgFktName As String = "Function Tab_LogU.DeleteByFilter "
        Dim lret As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                lret = DeleteByFilterMySQL(sFilter)
            Else
                lret = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return lret
    End Function
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim msgFktName As String = "Function Tab_LogU.DeleteByFilterMySQL "
        Dim lret As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbDaten.getConnOleDB()
            If Not IsNothing(conn) Then
                ' Using-Blöcke stellen sicher, dass Ressourcen auch bei Fehlern freigegeben werden
                Using conn
                    ' SQL_GetDelStr builds the statement from table name and filter text, so
                    ' sFilter has to be a valid WHERE fragment for the active provider.
                    Dim sql As String = SQL_GetDelStr(TableName, sFilter)
                    Using cmd As New OleDb.OleDbCommand(sql, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            lret = True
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
        Return lret
    End Function
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim msgFktName As String = "Function Tab_LogU.DeleteByFilterAccess "
        Dim lret As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbDaten.getConnMySQL
            If Not IsNothing(conn) Then
                ' Using-Blöcke stellen sicher, dass Ressourcen auch bei Fehlern freigegeben werden
                Using conn
                    ' Same statement for MySQL, so a filter written for one provider's syntax must
                    ' also work with the other if both are in use.
                    Dim sql As String = SQL_GetDelStr(TableName, sFilter)
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                        Try
                            conn.Open()
                            ' With no error, lret becomes True even when no row matched the
                            ' filter.
                            cmd.ExecuteScalar()
                            conn.Close()
                            lret = True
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
        Return lret
    End Function

End Class
