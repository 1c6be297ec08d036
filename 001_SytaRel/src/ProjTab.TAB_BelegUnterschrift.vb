' Maps one row of the BelegUnterschrift table, in the PROJEKT database group, onto seven public
' properties. The GUID constructor and Read build a quoted GUID filter and pass it to
' ReadByFilter. ReadByFilter checks dbProjekt.IsMySQL and picks the OleDb or the MySQL path. Each
' read path loads at most one row and sets NoMatch. Insert and Update write every property as a
' command parameter, and DeleteByFilter runs a caller-built WHERE text. Errors go to msgError
' instead of being thrown, so callers learn the outcome only from the Boolean results and NoMatch.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_BelegUnterschrift_Base
    ''' <summary>
    ''' Both constructors pass this group to DB_Check_Init before any query runs.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    Public Property TableName As String = "BelegUnterschrift"
    ''' <summary>
    ''' Each read path sets this to True before querying and back to False only after a row is
    ''' copied, so a missing connection, an exception and an empty result all leave it True.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False
    Public Property GUID As String = ""
    Public Property Belegart As String = ""
    Public Property BelegNr As Integer = 0
    Public Property Bericht As String = ""
    ''' <summary>
    ''' Has no initializer, so it keeps the DateTime default until a read or the caller sets it.
    ''' </summary>
    Public Property DatumZeit As DateTime
    Public Property DateiName As String = ""
    Public Property DateiEndung As String = ""

    Public Sub New()
        MyBase.New()
        Call DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row with this key. If no row is found, GUID still holds the argument and the other
    ''' properties keep their defaults, with NoMatch True.
    ''' </summary>
    Public Sub New(_GUID As String)

        Dim strFktName As String = "Sub Tab_BelegUnterschrift_Base.new "

        Try
            Call DB_Check_Init(DBGrp)

            Me.GUID = _GUID
            ' Single quotes and backslashes are doubled, so O'Brien becomes GUID = 'O''Brien'.
            Dim sFilter As String = "GUID = '" & Replace(Replace(Me.GUID, "\", "\\"), "'", "''") & "'"
            ' The flag is set only around this call, so a filter passed to ReadByFilter directly
            ' still gets the asterisk-to-% rewrite.
            bExactKey = True
            Call Me.ReadByFilter(sFilter)
            bExactKey = False

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

    End Sub

    'Read one record
    Public Function Read(_GUID As String) As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.Read "

        Try

            Me.GUID = _GUID
            Dim sFilter As String = "GUID = '" & Replace(Replace(Me.GUID, "\", "\\"), "'", "''") & "'"
            bExactKey = True
            Call Me.ReadByFilter(sFilter)
            bExactKey = False

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not (Me.NoMatch)

    End Function

    ''' <summary>
    ''' sFilter is bare WHERE text and sOrderBy bare ORDER BY text, both inserted verbatim. With an
    ''' empty filter the whole table is queried and its first row is taken. The return value is the
    ''' negation of NoMatch after the chosen path has run.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.ReadByFilter " & sFilter

        Try

            ' Both backends fill the same properties, so callers never see which one answered.
            If dbProjekt.IsMySQL = True Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not (Me.NoMatch)

    End Function

    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.ReadByFilterAccess " & sFilter

        Try
            ' Set before anything else, so every early exit below reports no match.
            Me.NoMatch = True

            Dim dbConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
            ' When no connection is returned, no query runs and NoMatch stays True.
            If Not IsNothing(dbConn) Then
                Using dbConn
                    Dim sSQL As String = "SELECT " & "*" & " FROM " & Me.TableName
                    If Len(sFilter) <> 0 Then
                        ' Every asterisk in the filter becomes %, letting callers write * as a
                        ' LIKE wildcard; an asterisk inside a quoted value is changed too, but
                        ' not in the key of Read and New.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    ' The sort decides which row is kept when several match. For example, a filter
                    ' on BelegNr = 7 with DatumZeit DESC keeps the newest of those rows.
                    If Len(sOrderBy) <> 0 Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If

                    Using cmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()

                            Dim dr As OleDb.OleDbDataReader = cmd.ExecuteReader()

                            ' Exit While stops after the first row, so later matching rows are
                            ' ignored.
                            While dr.Read()
                                Me.GUID = col_Str(dr, "GUID", 0)
                                Me.Belegart = col_Str(dr, "Belegart", 0)
                                Me.BelegNr = col_int(dr, "BelegNr")
                                Me.Bericht = col_Str(dr, "Bericht", 0)
                                Me.DatumZeit = col_date(dr, "DatumZeit")
                                Me.DateiName = col_Str(dr, "DateiName", 0)
                                Me.DateiEndung = col_Str(dr, "DateiEndung", 0)
                                ' Cleared only after all seven columns are copied. If a column
                                ' read throws, the earlier properties are already overwritten
                                ' while NoMatch stays True.
                                Me.NoMatch = False
                                Exit While
                            End While

                            ' When an exception skips this Close, disposal of dbConn by the outer
                            ' Using still releases the connection.
                            dbConn.Close()

                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not (Me.NoMatch)
    End Function

    ''' <summary>
    ''' Same behaviour as the OleDb path, but uses the connection from getConnMySQL.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.Read "

        Try
            Me.NoMatch = True

            Dim dbConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    Dim sSQL As String = "SELECT " & "*" & " FROM " & Me.TableName
                    If Len(sFilter) <> 0 Then
                        ' Same asterisk rule as the OleDb path, with the key of Read and New again
                        ' exempt.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()

                            Dim dr As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()

                            ' As in the OleDb path, only the first row is copied.
                            While dr.Read()
                                Me.GUID = col_Str(dr, "GUID", 0)
                                Me.Belegart = col_Str(dr, "Belegart", 0)
                                Me.BelegNr = col_int(dr, "BelegNr")
                                Me.Bericht = col_Str(dr, "Bericht", 0)
                                Me.DatumZeit = col_date(dr, "DatumZeit")
                                Me.DateiName = col_Str(dr, "DateiName", 0)
                                Me.DateiEndung = col_Str(dr, "DateiEndung", 0)
                                Me.NoMatch = False
                                Exit While
                            End While

                            dbConn.Close()

                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not (Me.NoMatch)
    End Function

    ''' <summary>
    ''' Returns the Boolean from the backend method, which is True only when its INSERT ran without
    ''' an exception.
    ''' </summary>
    Public Function Insert() As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.Insert "
        Dim iNewNr As Boolean = False

        Try
            If dbProjekt.IsMySQL = True Then
                iNewNr = InsertMySQL()
            Else
                iNewNr = InsertAccess()
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return iNewNr

    End Function

    Private Function InsertAccess() As Boolean
        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.InsertAccess "
        Dim bOK As Boolean = False

        Try
            Dim dbConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    ' OleDb binds the ? placeholders by position, not by the @ names. The
                    ' parameters must therefore be added in the column order listed here, with the
                    ' date call between Bericht and DateiName for the fifth slot.
                    Dim sSQL As String = "INSERT INTO " & Me.TableName & " ([GUID], [Belegart], [BelegNr], [Bericht], [DatumZeit], [DateiName], [DateiEndung]) VALUES (?, ?, ?, ?, ?, ?, ?)"

                    Using cmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        ' Each text value goes through c_left with a limit per column: 36, 50,
                        ' 100, 255 and 10.
                        cmd.Parameters.Add("@GUID", OleDb.OleDbType.VarChar).Value = c_left(Me.GUID, 36)
                        cmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Me.Belegart, 50)

                        cmd.Parameters.Add("@BelegNr", OleDb.OleDbType.Integer).Value = Me.BelegNr
                        cmd.Parameters.Add("@Bericht", OleDb.OleDbType.VarChar).Value = c_left(Me.Bericht, 100)
                        cmdPars_AddDate(cmd, "DatumZeit", Me.DatumZeit)
                        cmd.Parameters.Add("@DateiName", OleDb.OleDbType.VarChar).Value = c_left(Me.DateiName, 255)
                        cmd.Parameters.Add("@DateiEndung", OleDb.OleDbType.VarChar).Value = c_left(Me.DateiEndung, 10)

                        Try
                            dbConn.Open()
                            ' ExecuteScalar runs a statement that returns no rows and its result
                            ' is discarded. Success is judged only by the absence of an exception.
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            bOK = True

                        Catch ex As Exception
                            ' The connection is closed before the error is reported, so it is not
                            ' left open during msgError.
                            If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bOK

    End Function

    Private Function InsertMySQL() As Boolean
        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.InsertMySQL "
        Dim bOK As Boolean = False

        Try
            Dim dbConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    ' Identifiers are quoted with backticks here and with brackets in the OleDb
                    ' path. The @ names bind by name, so parameter order does not matter in this
                    ' variant.
                    Dim sSQL As String = "INSERT INTO " & Me.TableName & " (`GUID`, `Belegart`, `BelegNr`, `Bericht`, `DatumZeit`, `DateiName`, `DateiEndung`) VALUES (@GUID, @Belegart, @BelegNr, @Bericht, @DatumZeit, @DateiName, @DateiEndung)"

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        ' The same c_left limits as the OleDb path keep both backends storing the
                        ' same values.
                        cmd.Parameters.AddWithValue("@GUID", c_left(Me.GUID, 36))
                        cmd.Parameters.AddWithValue("@Belegart", c_left(Me.Belegart, 50))
                        cmd.Parameters.AddWithValue("@BelegNr", Me.BelegNr)
                        cmd.Parameters.AddWithValue("@Bericht", c_left(Me.Bericht, 100))
                        cmdPars_AddDate(cmd, "DatumZeit", Me.DatumZeit)
                        cmd.Parameters.AddWithValue("@DateiName", c_left(Me.DateiName, 255))
                        cmd.Parameters.AddWithValue("@DateiEndung", c_left(Me.DateiEndung, 10))

                        Try
                            dbConn.Open()
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            bOK = True

                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bOK

    End Function

    ''' <summary>
    ''' Returns True when the backend UPDATE ran without an exception. Zero affected rows also
    ''' counts as success.
    ''' </summary>
    Public Function Update() As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.Update "
        Dim bOK As Boolean = False

        Try
            If dbProjekt.IsMySQL = True Then
                bOK = UpdateMySQL()
            Else
                bOK = UpdateAccess()
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bOK

    End Function

    ''' <summary>
    ''' Unlike the other backend methods it has default access, so a direct call skips the IsMySQL
    ''' check and always goes through OleDb.
    ''' </summary>
    Function UpdateAccess() As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.Update "
        Dim bOK As Boolean = False

        Try
            Dim dbConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    ' The WHERE clause matches the current GUID, which is also written to the GUID
                    ' column. After Read("A"), setting GUID to "B" makes Update target the row
                    ' keyed 'B' and leaves 'A' untouched; if no 'B' exists it still returns True.
                    Dim sSQL As String = "UPDATE " & Me.TableName & " SET " & " [GUID] = ?, [Belegart] = ?, [BelegNr] = ?, [Bericht] = ?, [DatumZeit] = ?, [DateiName] = ?, [DateiEndung] = ? " & " WHERE GUID = '" & Replace(Replace(Me.GUID, "\", "\\"), "'", "''") & "'"

                    Using cmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        ' The key is a literal in the WHERE text, so exactly seven positional
                        ' parameters fill the seven SET placeholders, in this order.
                        cmd.Parameters.Add("@GUID", OleDb.OleDbType.VarChar).Value = c_left(Me.GUID, 36)
                        cmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Me.Belegart, 50)
                        cmd.Parameters.Add("@BelegNr", OleDb.OleDbType.Integer).Value = Me.BelegNr
                        cmd.Parameters.Add("@Bericht", OleDb.OleDbType.VarChar).Value = c_left(Me.Bericht, 100)
                        cmdPars_AddDate(cmd, "DatumZeit", Me.DatumZeit)
                        cmd.Parameters.Add("@DateiName", OleDb.OleDbType.VarChar).Value = c_left(Me.DateiName, 255)
                        cmd.Parameters.Add("@DateiEndung", OleDb.OleDbType.VarChar).Value = c_left(Me.DateiEndung, 10)

                        Try
                            dbConn.Open()
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            bOK = True

                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bOK
    End Function

    Private Function UpdateMySQL() As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.Update "
        Dim bOK As Boolean = False

        Try
            Dim dbConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    ' Same key rule as the OleDb update: the row is located by the current value
                    ' of GUID.
                    Dim sSQL As String = "UPDATE " & Me.TableName & " SET " & " `GUID`=@GUID, `Belegart`=@Belegart, `BelegNr`=@BelegNr, `Bericht`=@Bericht, `DatumZeit`=@DatumZeit, `DateiName`=@DateiName, `DateiEndung`=@DateiEndung " & " WHERE GUID = '" & Replace(Replace(Me.GUID, "\", "\\"), "'", "''") & "'"

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        cmd.Parameters.AddWithValue("@GUID", c_left(Me.GUID, 36))
                        cmd.Parameters.AddWithValue("@Belegart", c_left(Me.Belegart, 50))
                        cmd.Parameters.AddWithValue("@BelegNr", Me.BelegNr)
                        cmd.Parameters.AddWithValue("@Bericht", c_left(Me.Bericht, 100))
                        cmdPars_AddDate(cmd, "DatumZeit", Me.DatumZeit)
                        cmd.Parameters.AddWithValue("@DateiName", c_left(Me.DateiName, 255))
                        cmd.Parameters.AddWithValue("@DateiEndung", c_left(Me.DateiEndung, 10))

                        Try
                            dbConn.Open()
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            bOK = True

                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bOK
    End Function

    ''' <summary>
    ''' sFilter follows WHERE unchanged, without the asterisk rewrite that reads apply. An empty
    ''' filter leaves a bare WHERE, which fails, is reported, and gives False.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.DeleteByFilter "
        Dim bOK As Boolean = False

        Try
            If dbProjekt.IsMySQL Then
                bOK = DeleteByFilterMySQL(sFilter)
            Else
                bOK = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bOK
    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.DeleteByFilterMySQL "
        Dim bOK As Boolean = False

        Try
            Dim dbConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    ' The filter is appended as written, so callers must quote and escape any
                    ' values themselves, as Read does.
                    Dim sSQL As String = "Delete from " & Me.TableName & " where " & sFilter

                    Using cmd As New OleDb.OleDbCommand(sSQL, dbConn)

                        Try
                            dbConn.Open()
                            ' Success means no exception, so a filter that matches nothing still
                            ' returns True.
                            cmd.ExecuteScalar()
                            dbConn.Close()

                            bOK = True

                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bOK
    End Function

    ''' <summary>
    ''' The MySQL twin of the OleDb delete, with the same verbatim filter and the same success rule.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean

        Dim strFktName As String = "Function Tab_BelegUnterschrift_Base.DeleteByFilterAccess "
        Dim bOK As Boolean = False

        Try
            Dim dbConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    ' As in the OleDb path, no check is made on sFilter before it is appended.
                    Dim sSQL As String = "Delete  from " & Me.TableName & " where " & sFilter

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)

                        Try
                            dbConn.Open()
                            ' The deleted-row count from the statement is not read; only an
                            ' exception turns the result to False.
                            cmd.ExecuteScalar()
                            dbConn.Close()

                            bOK = True

                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bOK
    End Function

End Class
