' Holds one Stdrdwerte row, keyed by feld with typ and Wert, and reads, inserts, updates and
' deletes it on MySQL or through OleDb (Access), choosing by dbDaten.IsMySQL on every call. Read
' and New(_feld) build an equality filter on feld and go through ReadByFilter, which loads only
' the first matching row into the properties and sets NoMatch. Insert and Update write the current
' property values as bound parameters, with Update keyed by feld, while DeleteByFilter sends a raw
' WHERE text. Each operation opens and closes its own connection and reports errors through
' msgError as a False result rather than throwing.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_Stdrdwerte_Base

    ''' <summary>
    ''' Initialized before the constructor bodies run, so DB_Check_Init receives this value.
    ''' </summary>
    Property DBGrp As String = "DATEN"
    ''' <summary>
    ''' Used in every statement built below. All column lists there assume that feld, typ and Wert
    ''' exist in this table.
    ''' </summary>
    Property TableName As String = "Stdrdwerte"

    ''' <summary>
    ''' Set to True at the start of every read and to False only when a row was copied in, so a
    ''' failed query or a missing connection also counts as no match. Read and ReadByFilter return
    ''' its negation.
    ''' </summary>
    Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False
    ''' <summary>
    ''' The key of the record: Read filters on it and Update's WHERE matches it. After a Read that
    ''' finds nothing, feld keeps the requested key while typ and Wert keep their earlier values.
    ''' </summary>
    Property feld As String = ""
    Property typ As String = ""
    Property Wert As String = ""

    ''' <summary>
    ''' Unlike the other constructor, this one does not catch errors from DB_Check_Init, so they
    ''' reach the caller.
    ''' </summary>
    Sub New()
        modDB.DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Loads the row for _feld during construction. Check NoMatch afterwards, because a missing row
    ''' leaves typ and Wert at their empty defaults while feld already holds _feld.
    ''' </summary>
    Sub New(_feld As String)
        Dim sFunc As String = "Sub Tab_Stdrdwerte_Base.new "
        Try
            modDB.DB_Check_Init(DBGrp)
            feld = _feld
            ' The key goes through SQL_Literal before it is placed between quotes, so key ABC
            ' gives the filter feld = 'ABC'.
            Dim sFilter As String = "feld = '" & SQL_Literal(feld, dbDaten) & "'"

            ' The reset after the call matters: if the flag stayed True, later ReadByFilter calls
            ' would stop turning * into %.
            bExactKey = True
            Me.ReadByFilter(sFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Sets feld to _feld before reading, even when nothing matches, and returns True only when a
    ''' row was found and loaded.
    ''' </summary>
    Function Read(_feld As String) As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.Read "
        Try
            feld = _feld
            Dim sFilter As String = "feld = '" & SQL_Literal(feld, dbDaten) & "'"

            bExactKey = True
            Me.ReadByFilter(sFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Only the first row returned is used. When the filter matches several rows, sOrderBy decides
    ''' which one loads; for example, "typ" picks the row whose typ comes first in sort order.
    ''' </summary>
    Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.ReadByFilter " & sFilter
        Try
            If dbDaten.IsMySQL Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before any connection work, so every path that fails to read a row ends with
            ' NoMatch True.
            NoMatch = True    'Modifie
            Using conn As OleDbConnection = dbDaten.getConnOleDB()
                If Not IsNothing(conn) Then
                    ' Selects all columns, but only feld, typ and Wert are copied below.
                    Dim statement As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' Every '*' becomes '%', so feld LIKE 'A*' runs as feld LIKE 'A%'. An
                        ' asterisk inside a value is turned into a wildcard too, but not in the
                        ' key of Read and New.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        statement = statement & " WHERE " & sFilter

                    End If
                    If Len(sOrderBy) Then
                        statement = statement + " ORDER BY " + sOrderBy
                    End If
                    Using command As New OleDbCommand(statement, conn)
                        Try
                            conn.Open()
                            Dim reader As OleDbDataReader = command.ExecuteReader()
                            ' Exit While stops after the first row; any further rows are ignored.
                            ' NoMatch turns False only inside this loop, that is, only when a row
                            ' really was read.
                            While reader.Read
                                feld = col_Str(reader, "feld", 0)  'Modifie    'Modifie
                                typ = col_Str(reader, "typ", 0)  'Modifie    'Modifie
                                Wert = col_Str(reader, "Wert", 0)  'Modifie    'Modifie
                                NoMatch = False 'Modifie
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
    ''' Same steps as ReadByFilterAccess over a MySqlConnection, including the * to % replacement
    ''' outside exact-key reads and the use of the first row only.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.Read "
        Try
            NoMatch = True    'Modifie
            Using conn As MySqlConnection = dbDaten.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim statement As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        statement = statement & " WHERE " & sFilter

                    End If
                    If Len(sOrderBy) Then
                        statement = statement + " ORDER BY " + sOrderBy
                    End If
                    Using command As New MySqlCommand(statement, conn)
                        Try
                            conn.Open()
                            Dim reader As MySqlDataReader = command.ExecuteReader()
                            While reader.Read
                                feld = col_Str(reader, "feld", 0)  'Modifie    'Modifie
                                typ = col_Str(reader, "typ", 0)  'Modifie    'Modifie
                                Wert = col_Str(reader, "Wert", 0)  'Modifie    'Modifie
                                NoMatch = False 'Modifie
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
    ''' Writes the current feld, typ and Wert as a new row. It does not look for an existing feld
    ''' first, so whether a duplicate key is accepted depends on the table itself.
    ''' </summary>
    Function Insert() As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.Insert "
        Dim Antw As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                Antw = InsertMySQL()
            Else
                Antw = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    Private Function InsertAccess() As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.InsertAccess "
        Dim Antw As Boolean = False
        Try
            Using conn As OleDbConnection = dbDaten.getConnOleDB()
                If Not IsNothing(conn) Then
                    Dim statement As String
                    ' OleDb binds ? placeholders by position, not by name, so the three
                    ' Parameters.Add calls must stay in the column order feld, typ, Wert.
                    statement = "INSERT INTO " & TableName &
                            " ([feld], [typ], [Wert])" &
                            " VALUES (?, ?, ?)"
                    Using command As New OleDbCommand(statement, conn)
                        ' Values pass through c_left with lengths 50, 50 and 250; Update uses the
                        ' same lengths.
                        command.Parameters.Add("@feld", OleDbType.VarChar).Value = c_left(feld, 50)
                        command.Parameters.Add("@typ", OleDbType.VarChar).Value = c_left(typ, 50)
                        command.Parameters.Add("@Wert", OleDbType.VarChar).Value = c_left(Wert, 250)
                        Try
                            conn.Open()
                            ' The result of ExecuteScalar is not used. True means only that the
                            ' statement ran without an exception.
                            command.ExecuteScalar()
                            conn.Close()
                            Antw = True
                        Catch ex As Exception
                            ' Closes the connection before reporting, because the Close above is
                            ' skipped when Open or the insert throws.
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    Private Function InsertMySQL() As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.InsertMySQL "
        Dim Antw As Boolean = False
        Try
            Using conn As MySqlConnection = dbDaten.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim statement As String
                    ' MySqlCommand binds by the @ names, so the order of the AddWithValue calls
                    ' below does not matter here.
                    statement = "INSERT INTO " & TableName &
                            " (`feld`, `typ`, `Wert`)" &
                            " VALUES (@feld, @typ, @Wert)"
                    Using command As New MySqlCommand(statement, conn)
                        command.Parameters.AddWithValue("@feld", c_left(feld, 50))
                        command.Parameters.AddWithValue("@typ", c_left(typ, 50))
                        command.Parameters.AddWithValue("@Wert", c_left(Wert, 250))
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            Antw = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function

    ''' <summary>
    ''' Rewrites typ and Wert of the row whose feld equals the current feld; feld itself cannot be
    ''' changed this way. True means only that the statement ran, even when no row had that key, so
    ''' a new key needs Insert.
    ''' </summary>
    Function Update() As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.Update "
        Dim Antw As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                Antw = UpdateMySQL()
            Else
                Antw = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    Function UpdateAccess() As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.Update "
        Dim Antw As Boolean = False
        Try
            Using conn As OleDbConnection = dbDaten.getConnOleDB()
                If Not IsNothing(conn) Then
                    Dim statement As String
                    ' The placeholders come in the order typ, Wert, then feld in the WHERE. Since
                    ' OleDb binds by position, the parameters below are added in exactly that
                    ' order.
                    statement = "UPDATE " & TableName &
                           " SET " &
                            " [typ] = ?, [Wert] = ? " &
                            " WHERE feld = ?"
                    Using command As New OleDbCommand(statement, conn)
                        command.Parameters.Add("@typ", OleDbType.VarChar).Value = c_left(typ, 50)
                        command.Parameters.Add("@Wert", OleDbType.VarChar).Value = c_left(Wert, 250)
                        ' feld gets the 50-character cut Insert applies. Nothing becomes an empty
                        ' key.
                        command.Parameters.Add("@feld", OleDbType.VarChar).Value = c_left(feld, 50)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            Antw = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.Update "
        Dim Antw As Boolean = False
        Try
            Using conn As MySqlConnection = dbDaten.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim statement As String
                    statement = "UPDATE " & TableName &
                           " SET " &
                            " `typ`=@typ, `Wert`=@Wert " &
                            " WHERE feld = @feld"
                    Using command As New MySqlCommand(statement, conn)
                        command.Parameters.AddWithValue("@typ", c_left(typ, 50))
                        command.Parameters.AddWithValue("@Wert", c_left(Wert, 250))
                        command.Parameters.AddWithValue("@feld", c_left(feld, 50))
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            Antw = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function

    ''' <summary>
    ''' sFilter is raw SQL for after WHERE, with no * to % replacement; "feld = 'X'" deletes that
    ''' row. An empty filter leaves a bare WHERE, so the statement fails and the result is False.
    ''' </summary>
    Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.DeleteByFilter "
        Dim Antw As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                Antw = DeleteByFilterMySQL(sFilter)
            Else
                Antw = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean 'Deletes
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.DeleteByFilterMySQL "
        Dim Antw As Boolean = False
        Try
            Using conn As OleDbConnection = dbDaten.getConnOleDB()
                If Not IsNothing(conn) Then
                    Dim statement As String
                    statement = "Delete from " & TableName &
                        " where " & sFilter
                    Using command As New OleDbCommand(statement, conn)
                        Try
                            conn.Open()
                            ' As with Insert, success means no exception was thrown. The number of
                            ' deleted rows is not checked, so a filter that matches nothing still
                            ' returns True.
                            command.ExecuteScalar()
                            conn.Close()
                            Antw = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    ''' <summary>
    ''' MySQL counterpart of DeleteByFilterAccess, taking the same raw filter text.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean 'Deletes
        Dim sFunc As String = "Function Tab_Stdrdwerte_Base.DeleteByFilterAccess "
        Dim Antw As Boolean = False
        Try
            Using conn As MySqlConnection = dbDaten.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim statement As String
                    statement = "Delete  from " & TableName &
                        " where " & sFilter
                    Using command As New MySqlCommand(statement, conn)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            Antw = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function


End Class
