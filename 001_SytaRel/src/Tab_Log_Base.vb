' Holds one row of the Log table in memory and moves it to and from the DATEN database, which is
' either Access through OleDb or MySQL. Each public operation checks dbDaten.IsMySQL at call time
' and hands off to a backend-specific method. That method opens its own connection, runs one
' command and disposes the connection again. Reads copy the first matching row into the properties
' and set NoMatch. Insert and Update write the properties back, with Update keyed on PNGUID.
' Errors are reported through msgError and not rethrown, so callers learn of a failure only from
' the Boolean results.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' MustInherit, so only derived classes are created; every read, insert, update and delete here
''' works on the table named by TableName.
''' </summary>
Public MustInherit Class Tab_Log_Base

    ''' <summary>
    ''' Passed to DB_Check_Init in both constructors; property initializers run before the
    ''' constructor bodies, so the value is already "DATEN" there.
    ''' </summary>
    Public Property DBGrp As String = "DATEN"
    ''' <summary>
    ''' Concatenated unquoted into every SQL text built here, so it must be a plain table name that
    ''' both backends accept.
    ''' </summary>
    Public Property TableName As String = "Log"
    ''' <summary>
    ''' Set to True at the start of each filtered read and set to False only once a row has been
    ''' copied; Read and ReadByFilter return its negation.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key of the row: the keyed constructor and Read look rows up by it, and Update uses it in its
    ''' WHERE clause.
    ''' </summary>
    Public Property PNGUID As String = ""
    Public Property Version As String = ""
    Public Property Vorgang As String = ""
    ''' <summary>
    ''' A date that is never assigned holds the Visual Basic default Date value, and Insert and
    ''' Update still pass it on through cmdPars_AddDate.
    ''' </summary>
    Public Property StartDateTime As Date
    Public Property PC As String = ""
    Public Property Programmpfad As String = ""
    Public Property Datenpfad As String = ""
    Public Property PNBenutzer As String = ""
    Public Property WinBenutzer As String = ""
    Public Property EndeDateTime As Date

    ''' <summary>
    ''' Only prepares the database group; no row is read, so every field keeps its default and
    ''' NoMatch stays False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Reads at once by PNGUID; on no match NoMatch is True and the other fields keep their
    ''' defaults, and errors are only reported, so callers should check NoMatch after construction.
    ''' </summary>
    Public Sub New(_PNGUID As String)
        Dim sFunc As String = "Sub Tab_Log.new "

        Try
            DB_Check_Init(DBGrp)
            PNGUID = _PNGUID

            ' Apostrophes are doubled to keep the value inside the quoted literal: the key a'b
            ' gives the filter PNGUID = 'a''b'.
            Dim sFilter As String = "PNGUID = '" & Replace(PNGUID, "'", "''") & "'"
            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as the keyed constructor; returns True only when a row with that PNGUID was
    ''' found and fully copied.
    ''' </summary>
    Public Function Read(_PNGUID As String) As Boolean

        Dim sFunc As String = "Function Tab_Log.Read "

        Try
            PNGUID = _PNGUID

            Dim sFilter As String = "PNGUID = '" & Replace(PNGUID, "'", "''") & "'"
            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex)
        End Try

        Return (Not NoMatch)
    End Function
    ''' <summary>
    ''' sFilter and sOrderBy go as given into the SELECT text; when several rows match only the
    ''' first is loaded, so sOrderBy decides which one.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_Log.ReadByFilter " & sFilter
        Try
            ' The backend is chosen on every call, not once per object.
            If dbDaten.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        ' The helper's return value is not used; the result comes from NoMatch, which the helper
        ' and ReadData set.
        Return (Not NoMatch)
    End Function
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc As String = "Function Tab_Log.ReadByFilterAccess " & sFilter

        Try
            ' Set before the connection is fetched, so a missing connection or any failure before
            ' ReadData leaves the result False.
            NoMatch = True

            Dim DBConn As OleDbConnection = dbDaten.getConnOleDB()

            ' When getConnOleDB yields Nothing, no query runs and the read counts as no match.
            If Not IsNothing(DBConn) Then
                ' The Using block disposes the connection on every exit, including after the inner
                ' catch has handled an error.
                Using (DBConn)
                    Dim cmdText As String = SQL_getSelectStr(TableName, sFilter, sOrderBy)
                    Using cmd As New OleDbCommand(cmdText, DBConn)
                        Try
                            DBConn.Open()
                            Dim myReader As OleDbDataReader = cmd.ExecuteReader
                            ' Passing an OleDbDataReader selects the OleDb overload of ReadData.
                            ReadData(myReader)
                            DBConn.Close()

                        Catch ex As Exception
                            ' Query errors are reported here and not rethrown, so the outer catch
                            ' only sees failures from fetching the connection or building the
                            ' command.
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return (Not NoMatch)
    End Function
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc As String = "Function Tab_Log.Read "

        Try
            ' As in the Access path, a skipped or failed query leaves NoMatch True.
            NoMatch = True

            Dim DBConn As MySqlConnection = dbDaten.getConnMySQL()

            If Not IsNothing(DBConn) Then
                Using (DBConn)
                    Dim cmdText As String = SQL_getSelectStr(TableName, sFilter, sOrderBy)
                    Using cmd As New MySqlCommand(cmdText, DBConn)
                        Try
                            DBConn.Open()
                            Dim myReader As MySqlDataReader = cmd.ExecuteReader
                            ' Passing a MySqlDataReader selects the MySQL overload of ReadData.
                            ReadData(myReader)
                            DBConn.Close()

                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return (Not NoMatch)
    End Function

    ''' <summary>
    ''' Advances the reader once, so only the first row of the result is copied; if a column read
    ''' throws, NoMatch keeps its earlier value, which after ReadByFilter is True.
    ''' </summary>
    Public Function ReadData(dr As OleDbDataReader) As Boolean
        Dim sfunc As String = "Function Tab_ArtikelTree.ReadData "
        Try
            If dr.Read Then
                PNGUID = col_Str(dr, "PNGUID")
                Version = col_Str(dr, "Version")
                Vorgang = col_Str(dr, "Vorgang")
                StartDateTime = col_date(dr, "StartDateTime")
                PC = col_Str(dr, "PC")
                Programmpfad = col_Str(dr, "Programmpfad")
                Datenpfad = col_Str(dr, "Datenpfad")
                PNBenutzer = col_Str(dr, "PNBenutzer")
                WinBenutzer = col_Str(dr, "WinBenutzer")
                EndeDateTime = col_date(dr, "EndeDateTime")
                ' Reached only after all ten columns were copied, so a True result means every
                ' property comes from the same row.
                NoMatch = False
            Else
                NoMatch = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return (Not NoMatch)
    End Function
    ''' <summary>
    ''' Same column mapping as the OleDb overload; both must be changed together when columns
    ''' change.
    ''' </summary>
    Public Function ReadData(dr As MySqlDataReader) As Boolean
        Dim sfunc As String = "Function Tab_ArtikelTree.ReadData "
        Try
            If dr.Read Then
                PNGUID = col_Str(dr, "PNGUID")
                Version = col_Str(dr, "Version")
                Vorgang = col_Str(dr, "Vorgang")
                StartDateTime = col_date(dr, "StartDateTime")
                PC = col_Str(dr, "PC")
                Programmpfad = col_Str(dr, "Programmpfad")
                Datenpfad = col_Str(dr, "Datenpfad")
                PNBenutzer = col_Str(dr, "PNBenutzer")
                WinBenutzer = col_Str(dr, "WinBenutzer")
                EndeDateTime = col_date(dr, "EndeDateTime")
                NoMatch = False
            Else
                NoMatch = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return (Not NoMatch)
    End Function

    ''' <summary>
    ''' Returns True when the INSERT ran without an error; any error is reported and gives False.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFunc As String = "Function Tab_Log.Insert "
        Dim ret As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                ret = InsertMySQL()
            Else
                ret = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function
    Private Function InsertAccess() As Boolean
        Dim sFunc As String = "Function Tab_Log.InsertAccess "
        Dim ret As Boolean = False
        Try
            Dim DBConn As OleDbConnection = dbDaten.getConnOleDB

            If Not IsNothing(DBConn) Then
                Using (DBConn)

                    ' OleDb binds ? placeholders by position, not by the names given to
                    ' Parameters.Add, so the parameters below must be added in exactly this column
                    ' order.
                    Dim cmdText As String = "INSERT INTO " & TableName & " ([PNGUID], [Version], [Vorgang], [StartDateTime], [PC], [Programmpfad], [Datenpfad], [PNBenutzer], [WinBenutzer], [EndeDateTime]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using cmd As New OleDbCommand(cmdText, DBConn)

                        ' Each text value passes through c_left with a per-column length argument:
                        ' 50 here, 20 for Version and 255 for the two paths.
                        cmd.Parameters.Add("@PNGUID", OleDbType.VarChar).Value = c_left(PNGUID, 50)
                        cmd.Parameters.Add("@Version", OleDbType.VarChar).Value = c_left(Version, 20)
                        cmd.Parameters.Add("@Vorgang", OleDbType.VarChar).Value = c_left(Vorgang, 50)
                        ' Added at the fourth position to match StartDateTime in the column list;
                        ' EndeDateTime likewise comes last.
                        cmdPars_AddDate(cmd, "StartDateTime", StartDateTime)
                        cmd.Parameters.Add("@PC", OleDbType.VarChar).Value = c_left(PC, 50)
                        cmd.Parameters.Add("@Programmpfad", OleDbType.VarChar).Value = c_left(Programmpfad, 255)
                        cmd.Parameters.Add("@Datenpfad", OleDbType.VarChar).Value = c_left(Datenpfad, 255)
                        cmd.Parameters.Add("@PNBenutzer", OleDbType.VarChar).Value = c_left(PNBenutzer, 50)
                        cmd.Parameters.Add("@WinBenutzer", OleDbType.VarChar).Value = c_left(WinBenutzer, 50)
                        cmdPars_AddDate(cmd, "EndeDateTime", EndeDateTime)

                        Try
                            DBConn.Open()
                            ' ExecuteScalar only runs the statement; its return value is not used.
                            cmd.ExecuteScalar()
                            DBConn.Close()
                            ' Set only after the statement and Close succeeded, so any exception
                            ' leaves the result False.
                            ret = True

                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so this closes the connection whenever
                            ' it is not closed, for example when Open worked but the statement
                            ' failed.
                            If CInt(DBConn.State) <> 0 Then DBConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function
    Private Function InsertMySQL() As Boolean
        Dim sFunc As String = "Function Tab_Log.InsertMySQL "
        Dim ret As Boolean = False
        Try
            Dim DBConn As MySqlConnection = dbDaten.getConnMySQL

            If Not IsNothing(DBConn) Then
                Using (DBConn)

                    ' MySQL matches parameters by name, so unlike the OleDb version the order of
                    ' the calls below need not follow the column list.
                    Dim cmdText As String = "INSERT INTO " & TableName & " (`PNGUID`, `Version`, `Vorgang`, `StartDateTime`, `PC`, `Programmpfad`, `Datenpfad`, `PNBenutzer`, `WinBenutzer`, `EndeDateTime`) VALUES (@PNGUID, @Version, @Vorgang, @StartDateTime, @PC, @Programmpfad, @Datenpfad, @PNBenutzer, @WinBenutzer, @EndeDateTime)"
                    Using cmd As New MySqlCommand(cmdText, DBConn)

                        cmd.Parameters.AddWithValue("@PNGUID", c_left(PNGUID, 50))
                        cmd.Parameters.AddWithValue("@Version", c_left(Version, 20))
                        cmd.Parameters.AddWithValue("@Vorgang", c_left(Vorgang, 50))
                        cmdPars_AddDate(cmd, "StartDateTime", StartDateTime)
                        cmd.Parameters.AddWithValue("@PC", c_left(PC, 50))
                        cmd.Parameters.AddWithValue("@Programmpfad", c_left(Programmpfad, 255))
                        cmd.Parameters.AddWithValue("@Datenpfad", c_left(Datenpfad, 255))
                        cmd.Parameters.AddWithValue("@PNBenutzer", c_left(PNBenutzer, 50))
                        cmd.Parameters.AddWithValue("@WinBenutzer", c_left(WinBenutzer, 50))
                        cmdPars_AddDate(cmd, "EndeDateTime", EndeDateTime)

                        Try
                            DBConn.Open()
                            cmd.ExecuteScalar()
                            DBConn.Close()
                            ret = True

                        Catch ex As Exception
                            If CInt(DBConn.State) <> 0 Then DBConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Overwrites every column except PNGUID in the rows whose PNGUID equals the property; returns
    ''' True whenever the statement ran without error, even if no row matched.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFunc As String = "Function Tab_Log.Update "
        Dim ret As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                ret = UpdateMySQL()
            Else
                ret = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    Public Function UpdateAccess() As Boolean
        Dim sFunc As String = "Function Tab_Log.Update "

        Dim ret As Boolean = False
        Try
            Dim DBConn As OleDbConnection = dbDaten.getConnOleDB

            If Not IsNothing(DBConn) Then
                Using (DBConn)

                    ' PNGUID is the last placeholder, in the WHERE clause, so its parameter has to
                    ' be added last.
                    Dim cmdText As String = "UPDATE " & TableName _
                                            & " SET " _
                                            & " [Version] = ?, [Vorgang] = ?, [StartDateTime] = ?, [PC] = ?, [Programmpfad] = ?, [Datenpfad] = ?, [PNBenutzer] = ?, [WinBenutzer] = ?, [EndeDateTime] = ? " _
                                            & " WHERE PNGUID = ?"
                    Using cmd As New OleDb.OleDbCommand(cmdText, DBConn)

                        cmd.Parameters.Add("@Version", OleDbType.VarChar).Value = c_left(Version, 20)
                        cmd.Parameters.Add("@Vorgang", OleDbType.VarChar).Value = c_left(Vorgang, 50)
                        cmdPars_AddDate(cmd, "StartDateTime", StartDateTime)
                        cmd.Parameters.Add("@PC", OleDbType.VarChar).Value = c_left(PC, 50)
                        cmd.Parameters.Add("@Programmpfad", OleDbType.VarChar).Value = c_left(Programmpfad, 255)
                        cmd.Parameters.Add("@Datenpfad", OleDbType.VarChar).Value = c_left(Datenpfad, 255)
                        cmd.Parameters.Add("@PNBenutzer", OleDbType.VarChar).Value = c_left(PNBenutzer, 50)
                        cmd.Parameters.Add("@WinBenutzer", OleDbType.VarChar).Value = c_left(WinBenutzer, 50)
                        cmdPars_AddDate(cmd, "EndeDateTime", EndeDateTime)
                        ' Bound last to fill the WHERE placeholder, since OleDb matches parameters
                        ' by position.
                        cmd.Parameters.Add("@PNGUID", OleDbType.VarChar).Value = PNGUID

                        Try
                            DBConn.Open()
                            cmd.ExecuteScalar()
                            DBConn.Close()
                            ' True here does not mean a row was changed; the number of affected
                            ' rows is not checked.
                            ret = True

                        Catch ex As Exception
                            If CInt(DBConn.State) <> 0 Then DBConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim sFunc As String = "Function Tab_Log.Update "
        Dim ret As Boolean = False
        Try
            Dim DBConn As MySqlConnection = dbDaten.getConnMySQL

            If Not IsNothing(DBConn) Then
                Using (DBConn)
                    ' With named parameters the WHERE value could be added anywhere; it is added
                    ' last as in the OleDb version.
                    Dim cmdText As String = "UPDATE " & TableName _
                                            & " SET " _
                                            & " `Version`=@Version, `Vorgang`=@Vorgang, `StartDateTime`=@StartDateTime, `PC`=@PC, `Programmpfad`=@Programmpfad, `Datenpfad`=@Datenpfad, `PNBenutzer`=@PNBenutzer, `WinBenutzer`=@WinBenutzer, `EndeDateTime`=@EndeDateTime " _
                                            & " WHERE PNGUID = @PNGUID"
                    Using cmd As New MySqlCommand(cmdText, DBConn)

                        cmd.Parameters.AddWithValue("@Version", c_left(Version, 20))
                        cmd.Parameters.AddWithValue("@Vorgang", c_left(Vorgang, 50))
                        cmdPars_AddDate(cmd, "StartDateTime", StartDateTime)
                        cmd.Parameters.AddWithValue("@PC", c_left(PC, 50))
                        cmd.Parameters.AddWithValue("@Programmpfad", c_left(Programmpfad, 255))
                        cmd.Parameters.AddWithValue("@Datenpfad", c_left(Datenpfad, 255))
                        cmd.Parameters.AddWithValue("@PNBenutzer", c_left(PNBenutzer, 50))
                        cmd.Parameters.AddWithValue("@WinBenutzer", c_left(WinBenutzer, 50))
                        cmdPars_AddDate(cmd, "EndeDateTime", EndeDateTime)
                        cmd.Parameters.AddWithValue("@PNGUID", PNGUID)

                        Try
                            DBConn.Open()
                            cmd.ExecuteScalar()
                            DBConn.Close()
                            ret = True

                        Catch ex As Exception
                            If CInt(DBConn.State) <> 0 Then DBConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Deletes every row matching sFilter, which goes unchanged into the statement from
    ''' SQL_GetDelStr; returns True when it ran without error, whatever number of rows was removed.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_Log.DeleteByFilter "
        Dim ret As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                ret = DeleteByFilterMySQL(sFilter)
            Else
                ret = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_Log.DeleteByFilterMySQL "
        Dim ret As Boolean = False
        Try
            Dim DBConn As OleDbConnection = dbDaten.getConnOleDB

            If Not IsNothing(DBConn) Then
                Using (DBConn)
                    ' Both backends build the DELETE text through the same SQL_GetDelStr call, so
                    ' the filter must be valid SQL for either one.
                    Dim cmdText As String = SQL_GetDelStr(TableName, sFilter)
                    Using cmd As New OleDbCommand(cmdText, DBConn)

                        Try
                            DBConn.Open()
                            cmd.ExecuteScalar()
                            DBConn.Close()
                            ret = True

                        Catch ex As Exception
                            If CInt(DBConn.State) <> 0 Then DBConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_Log.DeleteByFilterAccess "
        Dim ret As Boolean = False
        Try
            Dim DBConn As MySqlConnection = dbDaten.getConnMySQL

            If Not IsNothing(DBConn) Then
                Using (DBConn)
                    Dim cmdText As String = SQL_GetDelStr(TableName, sFilter)
                    Using cmd As New MySqlCommand(cmdText, DBConn)

                        Try
                            DBConn.Open()
                            cmd.ExecuteScalar()
                            DBConn.Close()
                            ret = True

                        Catch ex As Exception
                            ' Same cleanup as in the Access path: the connection is closed unless
                            ' its state is already Closed, and the error is reported.
                            If CInt(DBConn.State) <> 0 Then DBConn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
End Class
