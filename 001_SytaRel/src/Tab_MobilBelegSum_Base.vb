' Represents one MobilBelegSum row identified by Belegart and Nr. It reads, inserts, updates and
' deletes that row through MySQL or OleDb, chosen on each call by dbProjekt.IsMySQL. Reads fill
' the public Belegart and Nr from the first matching row and remember that row's key in
' _KeyBelegart and _KeyNr; Insert and Update refresh the remembered key after success. Update uses
' the remembered key in its WHERE clause, so the key fields can be changed and written back onto
' the same row. Errors go to msgError and surface only as False results or NoMatch.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_MobilBelegSum_Base

    Public Property DBGrp As String = "PROJEKT"
    Public Property TableName As String = "MobilBelegSum"
    ''' <summary>
    ''' True after a read that found no row. Every read sets it to True first, so it reflects only
    ''' the latest read.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    Public Property Belegart As String = ""
    Public Property Nr As Integer = 0

    ''' <summary>
    ''' Key of the row this object was last read from or written to. Nothing means no such row is
    ''' known, and Update then uses the current Belegart and Nr as its WHERE key.
    ''' </summary>
    Private _KeyBelegart As String = Nothing
    Private _KeyNr As Integer = 0

    Public Sub New()
        '0-Nothing
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Sets the key properties and reads that exact row. Check NoMatch afterwards: a missing row
    ''' raises no error and leaves the given values in place.
    ''' </summary>
    Public Sub New(_Belegart As String, _Nr As Integer)
        Const cFun As String = "Sub Tab_MobilBelegSum_Base.new "
        Try
            DB_Check_Init(DBGrp)
            Belegart = _Belegart
            Nr = _Nr
            ' Nr is an Integer, so it is appended without quotes. Example: Belegart AB and Nr 7
            ' give the filter Belegart = 'AB' and Nr = 7.
            Dim sFilter As String = "Belegart = '" & SQL_Literal(Belegart, dbProjekt) & "' and Nr = " & Nr
            ' Set only around this call, so a * in Belegart stays literal. ReadByFilter catches
            ' its own errors, so the reset two lines below is always reached.
            bExactKey = True
            ReadByFilter(sFilter, "")
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the row exists. On no match, Belegart and Nr keep the requested values and
    ''' the remembered key is cleared, so a following Insert would write exactly this key.
    ''' </summary>
    Public Function Read(_Belegart As String, _Nr As Integer) As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.Read "
        Try
            Belegart = _Belegart
            Nr = _Nr
            Dim sFilter As String = "Belegart = '" & SQL_Literal(Belegart, dbProjekt) & "' and Nr = " & Nr
            bExactKey = True
            ReadByFilter(sFilter, "")
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Returns True when at least one row matched. Only the first row, in sOrderBy order, is
    ''' loaded; any further matching rows are ignored.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim cFun As String = "Function Tab_MobilBelegSum_Base.ReadByFilter " & sFilter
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
        Dim cFun As String = "Function Tab_MobilBelegSum_Base.ReadByFilterAccess " & sFilter
        Try
            ' Reset before connecting, so a missing connection or a failed query reports no match
            ' and leaves no stale key for Update.
            NoMatch = True
            _KeyBelegart = Nothing
            Using conn As OleDbConnection = dbProjekt.getConnOleDB()
                If Not IsNothing(conn) Then
                    ' SELECT * is read by column name below, so extra columns in the table do not
                    ' matter.
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' Every *, including one inside a quoted value, becomes %, but not in the
                        ' key of Read and New, so a Belegart containing * is looked up as given.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        ' For example, the filter Belegart LIKE 'A*' is sent as Belegart LIKE
                        ' 'A%'.
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL &= " ORDER BY " & sOrderBy
                    End If
                    Using command As OleDbCommand = New OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim DR As OleDbDataReader = command.ExecuteReader()
                            ' Only the first row is used, because Exit While stops after it. The
                            ' key is captured from the values just loaded, so Update can still
                            ' find this row after Belegart or Nr are changed.
                            While DR.Read()
                                Belegart = col_Str(DR, "Belegart", 0)
                                Nr = col_int(DR, "Nr")
                                _KeyBelegart = Belegart
                                _KeyNr = Nr
                                NoMatch = False
                                Exit While
                            End While
                            ' If reading throws, this Close is skipped, but the enclosing Using
                            ' still disposes the connection.
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Same steps as ReadByFilterAccess, using a MySqlConnection and MySqlDataReader; the filter
    ''' and order text must suit MySQL.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.Read "
        Try
            NoMatch = True
            _KeyBelegart = Nothing
            Using conn As MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL &= " ORDER BY " & sOrderBy
                    End If
                    Using command As MySqlCommand = New MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim DR As MySqlDataReader = command.ExecuteReader()
                            While DR.Read()
                                Belegart = col_Str(DR, "Belegart", 0)
                                Nr = col_int(DR, "Nr")
                                _KeyBelegart = Belegart
                                _KeyNr = Nr
                                NoMatch = False
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Inserts the current Belegart and Nr as a new row. It returns True only when the statement
    ''' ran without an exception; any database error, such as a rejected duplicate, is reported by
    ''' msgError and gives False.
    ''' </summary>
    Public Function Insert() As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.Insert "
        Dim bRet As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRet = InsertMySQL()
            Else
                bRet = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function InsertAccess() As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.InsertAccess "
        Dim bRet As Boolean = False
        Try
            Using conn As OleDbConnection = dbProjekt.getConnOleDB()
                If Not IsNothing(conn) Then
                    Dim SQL As String = "INSERT INTO " & TableName & " " &
                                        "([Belegart], [Nr]) " &
                                        "VALUES (?, ?)"
                    ' OleDb binds ? placeholders by position, not by name, so the parameters must
                    ' be added in the same order as the columns. The @ names are only labels.
                    Using command As OleDbCommand = New OleDbCommand(SQL, conn)
                        ' The c_left(Belegart, 50) value is written here and also stored as the
                        ' remembered key below, so the key matches what the row holds.
                        command.Parameters.Add("@Belegart", OleDbType.VarChar).Value = c_left(Belegart, 50)
                        command.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bRet = True
                            _KeyBelegart = c_left(Belegart, 50)
                            _KeyNr = Nr
                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so this closes the connection in any
                            ' other state before the error is reported.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function InsertMySQL() As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.InsertMySQL "
        Dim bRet As Boolean = False
        Try
            Using conn As MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim SQL As String = "INSERT INTO " & TableName & " " &
                                        "(`Belegart`, `Nr`) " &
                                        "VALUES (@Belegart, @Nr)"
                    Using command As MySqlCommand = New MySqlCommand(SQL, conn)
                        ' MySqlCommand binds parameters by their @ names, so their order here is
                        ' not significant, unlike in the OleDb version.
                        command.Parameters.AddWithValue("@Belegart", c_left(Belegart, 50))
                        command.Parameters.AddWithValue("@Nr", Nr)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bRet = True
                            _KeyBelegart = c_left(Belegart, 50)
                            _KeyNr = Nr
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function


    ''' <summary>
    ''' Writes Belegart and Nr onto the row found by the remembered key. Example: after Read("A", 5)
    ''' finds the row and Nr is set to 6, the statement sets Nr = 6 WHERE Belegart = 'A' and Nr = 5,
    ''' and the key becomes A/6. True means the statement ran without error, not that a row was
    ''' changed.
    ''' </summary>
    Public Function Update() As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.Update "
        Dim bRet As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRet = UpdateMySQL()
            Else
                bRet = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Public Function UpdateAccess() As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.Update "
        Dim bRet As Boolean = False
        Try
            Using conn As OleDbConnection = dbProjekt.getConnOleDB()
                If Not IsNothing(conn) Then
                    Dim SQL As String = "UPDATE " & TableName & " SET " &
                                        " [Belegart] = ?, [Nr] = ? " &
                                        " WHERE Belegart = ? and Nr = ?"

                    Using command As OleDbCommand = New OleDbCommand(SQL, conn)
                        command.Parameters.Add("@Belegart", OleDbType.VarChar).Value = c_left(Belegart, 50)
                        command.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
                        ' With no remembered key (_KeyBelegart is Nothing), the WHERE values fall
                        ' back to the current Belegart, or "" if it is Nothing, and the current
                        ' Nr. The update then targets the row whose key equals the present values.
                        command.Parameters.Add("@wBelegart", OleDbType.VarChar).Value = If(_KeyBelegart, If(Belegart, ""))
                        command.Parameters.Add("@wNr", OleDbType.Integer).Value = If(_KeyBelegart Is Nothing, Nr, _KeyNr)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bRet = True
                            ' Refreshing the remembered key keeps a second Update aimed at the row
                            ' just changed.
                            _KeyBelegart = c_left(Belegart, 50)
                            _KeyNr = Nr
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function UpdateMySQL() As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.Update "
        Dim bRet As Boolean = False
        Try
            Using conn As MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim SQL As String = "UPDATE " & TableName & " SET " &
                                        " `Belegart`=@Belegart, `Nr`=@Nr " &
                                        " WHERE Belegart = @wBelegart and Nr = @wNr"

                    Using command As MySqlCommand = New MySqlCommand(SQL, conn)
                        command.Parameters.AddWithValue("@Belegart", c_left(Belegart, 50))
                        command.Parameters.AddWithValue("@Nr", Nr)
                        command.Parameters.AddWithValue("@wBelegart", If(_KeyBelegart, If(Belegart, "")))
                        command.Parameters.AddWithValue("@wNr", If(_KeyBelegart Is Nothing, Nr, _KeyNr))
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bRet = True
                            _KeyBelegart = c_left(Belegart, 50)
                            _KeyNr = Nr
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function


    ''' <summary>
    ''' Deletes every row matching sFilter, used as raw SQL text without the * to % replacement; the
    ''' object's properties and remembered key are left unchanged. An empty filter leaves nothing
    ''' after where, so the statement fails, msgError reports it and False is returned.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.DeleteByFilter "
        Dim bRet As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRet = DeleteByFilterMySQL(sFilter)
            Else
                bRet = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.DeleteByFilterMySQL "
        Dim bRet As Boolean = False
        Try
            Using conn As OleDbConnection = dbProjekt.getConnOleDB()
                If Not IsNothing(conn) Then
                    Dim SQL As String = "Delete from " & TableName & " where " & sFilter
                    Using command As OleDbCommand = New OleDbCommand(SQL, conn)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bRet = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Const cFun As String = "Function Tab_MobilBelegSum_Base.DeleteByFilterAccess "
        Dim bRet As Boolean = False
        Try
            Using conn As MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim SQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using command As MySqlCommand = New MySqlCommand(SQL, conn)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            bRet = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function


End Class
