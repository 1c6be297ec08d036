' Maps one row of the BelegNr table onto the feld and wert properties, with feld as the key. Reads
' go through ReadByFilter, which chooses an OleDb or MySQL routine from dbBlgEinst.IsMySQL. That
' routine opens a connection, runs SELECT *, copies the first row into the properties and sets
' NoMatch. Read and the keyed constructor wrap it with an exact-key filter. Insert, Update and
' DeleteByFilter dispatch the same way and write the current property values through command
' parameters. The methods report errors through msgError and return False instead of throwing.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_BelegNr_Base

    Public Property DBGrp() As String = "BLGEINST"
    Public Property TableName() As String = "BelegNr"
    ''' <summary>
    ''' Each read sets this to True until a row has been copied. It starts False, so Read's result
    ''' only means something after a read has run.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    Public Property feld As String = ""
    Public Property wert As String = ""

    ''' <summary>
    ''' Properties keep their empty defaults until they are set or read.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' The key goes through SQL_Literal before being placed between the quotes. On a miss, feld
    ''' keeps the given key and wert stays empty, so callers must check NoMatch.
    ''' </summary>
    Public Sub New(ByVal _feld As String)
        Dim csFuncName As String = "Sub Tab_BelegNr_Base.new "
        Try
            DB_Check_Init(DBGrp)

            feld = _feld
            Dim sFilter As String = "feld = '" & SQL_Literal(feld, dbBlgEinst) & "'"
            bExactKey = True
            ReadByFilter(sFilter, "")
            ' ReadByFilter catches its own errors, so this reset is always reached and later
            ' filtered reads rewrite * again.
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Because feld is set before the query, a miss leaves the requested key in feld and the
    ''' previous wert in place. For example, after reading key A and then missing key B, feld is B
    ''' while wert still holds A's value.
    ''' </summary>
    Public Function Read(ByVal _feld As String) As Boolean

        Dim csFuncName As String = "Function Tab_BelegNr_Base.Read "

        Try
            feld = _feld
            Dim sFilter As String = "feld = '" & SQL_Literal(feld, dbBlgEinst) & "'"
            bExactKey = True
            ReadByFilter(sFilter, "")
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' Only the first returned row is copied, so sOrderBy decides which row wins when the filter
    ''' matches several.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim csFuncName As String = "Function Tab_BelegNr_Base.ReadByFilter " & sFilter
        Try
            If Not dbBlgEinst.IsMySQL Then
                ReadByFilterAccess(sFilter, sOrderBy)
            Else
                ReadByFilterMySQL(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim csFuncName As String = "Function Tab_BelegNr_Base.ReadByFilterAccess " & sFilter

        Try
            ' This is set before anything can fail, so a missing connection or a query error
            ' leaves NoMatch True and the result False.
            NoMatch = True

            Dim conn As OleDb.OleDbConnection = dbBlgEinst.getConnOleDB()
            If Not IsNothing(conn) Then
                ' The connection is disposed when this block ends, so each call works on the one
                ' getConnOleDB just returned.
                Using (conn)
                    Dim SQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Every * becomes the SQL wildcard %, so 'RE*' in a LIKE filter becomes
                        ' 'RE%'. This also rewrites any * inside quoted values, but not the key
                        ' of Read and New.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        SQL &= " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) <> 0 Then
                        SQL &= " ORDER BY " & sOrderBy
                    End If

                    Using cmd As New OleDbCommand(SQL, conn)
                        Try
                            conn.Open()
                            Dim reader As OleDbDataReader = cmd.ExecuteReader
                            ' Exit While after the first row makes this a single-record read. The
                            ' properties are overwritten only when a row exists.
                            While reader.Read()
                                feld = col_Str(reader, "feld", 0)
                                wert = col_Str(reader, "wert", 0)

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

        Return Not (NoMatch)
    End Function

    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim csFuncName As String = "Function Tab_BelegNr_Base.Read "

        Try
            ' As in the Access routine, a failure at any later step leaves NoMatch True.
            NoMatch = True

            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL()
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim SQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Same rewrite as the Access path, skipped for exact-key reads.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        SQL &= " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) <> 0 Then
                        SQL &= " ORDER BY " & sOrderBy
                    End If

                    Using cmd As New MySqlCommand(SQL, conn)
                        Try
                            conn.Open()
                            Dim reader As MySqlDataReader = cmd.ExecuteReader
                            While reader.Read()
                                feld = col_Str(reader, "feld", 0)
                                wert = col_Str(reader, "wert", 0)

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

        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' Inserts a new row from the current feld and wert. The result is True when the statement ran
    ''' without an exception.
    ''' </summary>
    Public Function Insert() As Boolean

        Dim csFuncName As String = "Function Tab_BelegNr_Base.Insert "
        Dim ret As Boolean = False

        Try
            If Not dbBlgEinst.IsMySQL Then
                ret = InsertAccess()
            Else
                ret = InsertMySQL()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function

    Private Function InsertAccess() As Boolean
        Dim csFuncName As String = "Function Tab_BelegNr_Base.InsertAccess "
        Dim ret As Boolean = False

        Try
            Dim conn As OleDb.OleDbConnection = dbBlgEinst.getConnOleDB()
            If Not IsNothing(conn) Then
                Using (conn)
                    ' OleDb binds ? marks by position, not by name, so the parameters must be
                    ' added in column order. The @ names play no part in binding.
                    Dim SQL As String = "INSERT INTO " & TableName & " ([feld], [wert]) VALUES (?, ?)"
                    Using cmd As New OleDbCommand(SQL, conn)
                        cmd.Parameters.Add("@feld", OleDbType.VarChar).Value = c_left(feld, 50)
                        cmd.Parameters.Add("@wert", OleDbType.VarChar).Value = c_left(wert, 50)
                        Try
                            conn.Open()
                            ' The INSERT runs through ExecuteScalar and its return value is
                            ' ignored, so success means only that no exception occurred.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            ' State 0 is ConnectionState.Closed, so Close is called only when Open
                            ' succeeded before the failure.
                            If conn.State <> 0 Then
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
        Return ret
    End Function

    Private Function InsertMySQL() As Boolean
        Dim csFuncName As String = "Function Tab_BelegNr_Base.InsertMySQL "
        Dim ret As Boolean = False

        Try
            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL()
            If Not IsNothing(conn) Then
                Using (conn)
                    ' MySQL binds @feld and @wert by name, so the order of the AddWithValue calls
                    ' does not matter here.
                    Dim SQL As String = "INSERT INTO " & TableName & " (`feld`, `wert`) VALUES (@feld, @wert)"
                    Using cmd As New MySqlCommand(SQL, conn)
                        cmd.Parameters.AddWithValue("@feld", c_left(feld, 50))
                        cmd.Parameters.AddWithValue("@wert", c_left(wert, 50))
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            If conn.State <> 0 Then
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
        Return ret
    End Function

    ''' <summary>
    ''' Writes wert to the row keyed by the current feld, and feld itself is never changed by an
    ''' update. True means the statement ran, not that a row matched: updating key X when no X row
    ''' exists still returns True.
    ''' </summary>
    Public Function Update() As Boolean

        Dim csFuncName As String = "Function Tab_BelegNr_Base.Update "
        Dim ret As Boolean = False

        Try
            If Not dbBlgEinst.IsMySQL Then
                ret = UpdateAccess()
            Else
                ret = UpdateMySQL()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function

    Public Function UpdateAccess() As Boolean
        Dim csFuncName As String = "Function Tab_BelegNr_Base.Update "
        Dim ret As Boolean = False

        Try
            Dim conn As OleDbConnection = dbBlgEinst.getConnOleDB()
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim SQL As String = "UPDATE " & TableName & " SET " & _
                    " [wert] = ? " &
                    " WHERE feld = ?"

                    Using cmd As New OleDbCommand(SQL, conn)
                        ' Parameters follow the order of the ? marks: wert for SET first, then
                        ' feld for WHERE.
                        cmd.Parameters.Add("@wert", OleDbType.VarChar).Value = c_left(wert, 50)
                        ' A Nothing key is sent as an empty string. Like wert, the key is cut to
                        ' 50 characters, as Insert stores it.
                        cmd.Parameters.Add("@feld", OleDbType.VarChar).Value = c_left(feld, 50)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            If conn.State <> 0 Then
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
        Return ret
    End Function


    Private Function UpdateMySQL() As Boolean
        Dim csFuncName As String = "Function Tab_BelegNr_Base.Update "
        Dim ret As Boolean = False

        Try
            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL()
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim SQL As String = "UPDATE " & TableName & " SET " & _
                    " `wert`=@wert " &
                    " WHERE feld = @feld"

                    Using cmd As New MySqlCommand(SQL, conn)
                        cmd.Parameters.AddWithValue("@wert", c_left(wert, 50))
                        ' A Nothing key is sent as an empty string. The key is cut to 50
                        ' characters, as Insert stores it.
                        cmd.Parameters.AddWithValue("@feld", c_left(feld, 50))

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            If conn.State <> 0 Then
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
        Return ret
    End Function

    ''' <summary>
    ''' Deletes every row matching sFilter, placed after WHERE as given with no * to % rewrite. An
    ''' empty filter leaves nothing after WHERE, so the command fails, msgError is called and False
    ''' is returned.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean

        Dim csFuncName As String = "Function Tab_BelegNr_Base.DeleteByFilter "
        Dim ret As Boolean = False

        Try
            If Not dbBlgEinst.IsMySQL Then
                ret = DeleteByFilterAccess(sFilter)
            Else
                ret = DeleteByFilterMySQL(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function

    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean

        Dim csFuncName As String = "Function Tab_BelegNr_Base.DeleteByFilterMySQL "
        Dim ret As Boolean = False

        Try
            Dim conn As OleDbConnection = dbBlgEinst.getConnOleDB()
            If Not IsNothing(conn) Then

                Using (conn)
                    Dim SQL As String = "Delete from " & TableName & " where " & sFilter

                    Using cmd As New OleDbCommand(SQL, conn)

                        Try
                            conn.Open()
                            ' True whenever the statement runs, including when no rows matched.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            If conn.State <> 0 Then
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
        Return ret
    End Function

    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean

        Dim csFuncName As String = "Function Tab_BelegNr_Base.DeleteByFilterAccess "
        Dim ret As Boolean = False

        Try
            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL()
            If Not IsNothing(conn) Then

                Using (conn)
                    ' Same statement as the Access routine, with the same True-on-no-exception
                    ' result.
                    Dim SQL As String = "Delete  from " & TableName & " where " & sFilter

                    Using cmd As New MySqlCommand(SQL, conn)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            If conn.State <> 0 Then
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
        Return ret
    End Function


End Class
