Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Maps rows of the Maschinen table onto the five public fields, so the object holds one record at
''' a time. Each public operation checks dbMaterial.IsMySQL on every call and hands off to an OleDb
''' or a MySQL variant that builds the same SQL. Reads overwrite the fields and set NoMatch. Insert,
''' Update and Delete send the current fields or a filter and report only whether the statement ran
''' without an exception. Being MustInherit, it is used through a derived class.
''' </summary>
Public MustInherit Class Tab_Maschinen_Base
    ''' <summary>
    ''' Passed to modDB.DB_Check_Init by both constructors; the queries themselves always take their
    ''' connection from dbMaterial, not from this value.
    ''' </summary>
    Public Property DBGrp As String
    ''' <summary>
    ''' Concatenated unquoted into every SELECT, INSERT, UPDATE and DELETE, so a derived class that
    ''' changes it redirects all of them.
    ''' </summary>
    Public Property TableName As String
    ''' <summary>
    ''' Each read sets this to True first and clears it only when a row is actually read, so a null
    ''' connection or a failed query also leaves it True. Insert, Update and Delete never change it.
    ''' </summary>
    Public Property NoMatch As Boolean
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False
    ''' <summary>
    ''' The record key: Update and Read locate the row by it, and on write it passes through c_left
    ''' with 20.
    ''' </summary>
    Public Property Nr As String
    Public Property GrpNr As String
    Public Property Maschine As String
    ''' <summary>
    ''' Unlike the other text fields, written to the database without going through c_left.
    ''' </summary>
    Public Property Beschreibung As String
    Public Property Kategorie As String


    ''' <summary>
    ''' Builds an empty record without querying; NoMatch starts False, so a fresh object reports a
    ''' match until a read has run.
    ''' </summary>
    Public Sub New()
        DBGrp = "MATERIAL"
        TableName = "Maschinen"
        NoMatch = False
        Nr = ""
        GrpNr = ""
        Maschine = ""
        Beschreibung = ""
        Kategorie = ""
        ' Runs before any query this object can issue.
        modDB.DB_Check_Init(DBGrp)
    End Sub


    ''' <summary>
    ''' Loads the record with key _Nr, doing the same steps as Read. Errors are passed to msgError
    ''' instead of being thrown, so callers must check NoMatch to know whether the row exists.
    ''' </summary>
    Public Sub New(_Nr As String)
        DBGrp = "MATERIAL"
        TableName = "Maschinen"
        NoMatch = False
        Nr = ""
        GrpNr = ""
        Maschine = ""
        Beschreibung = ""
        Kategorie = ""

        Dim CONST_MODUL As String = "Sub Tab_Maschinen_Base.new "
        Try
            modDB.DB_Check_Init(DBGrp)

            Nr = _Nr
            ' Single quotes are doubled so the key stays one SQL literal; for example A'1 becomes
            ' the filter Nr = 'A''1'.
            Dim sFilter As String = "Nr = '" & Replace(Nr, "'", "''") & "'"
            ' Set only around this call, so the * to % rewrite in the backend read leaves a
            ' literal * in a key untouched. ReadByFilter catches its own errors, so the reset
            ' below is always reached.
            bExactKey = True
            Me.ReadByFilter(sFilter, "")
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Loads the row whose Nr equals _Nr and returns True if one was found. Nr is assigned before
    ''' the query, so after a miss Nr holds the requested key while the other fields keep their
    ''' previous values.
    ''' </summary>
    Public Function Read(_Nr As String) As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.Read "
        Try
            Nr = _Nr
            Dim sFilter As String = "Nr = '" & Replace(Nr, "'", "''") & "'"
            bExactKey = True
            Me.ReadByFilter(sFilter, "")
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' Derived from NoMatch rather than from ReadByFilter's result, so an exception caught
        ' above still yields False, because the backend read set NoMatch to True before it failed.
        Read = (NoMatch = False)
    End Function


    ''' <summary>
    ''' sFilter is raw SQL placed after WHERE, and sOrderBy is raw SQL placed after ORDER BY. An
    ''' empty filter reads the whole table. Only the first returned row is loaded, so the order
    ''' decides which match wins. Example: a filter of Maschine LIKE 'Dreh*' with order Nr runs
    ''' SELECT * FROM Maschinen WHERE Maschine LIKE 'Dreh%' ORDER BY Nr and loads the lowest Nr.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.ReadByFilter " & sFilter
        Try
            ' The backend is chosen again on every call, so switching dbMaterial takes effect
            ' without rebuilding this object.
            If dbMaterial.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ReadByFilter = (NoMatch = False)
    End Function


    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.ReadByFilterAccess " & sFilter
        Try

            ' Preset so that every path that does not reach a row, including a null connection and
            ' an exception, ends as "no match".
            NoMatch = True
            Dim conn As OleDbConnection = dbMaterial.getConnOleDB()
            ' With no connection nothing is queried and nothing is reported; the method just
            ' returns False.
            If IsNothing(conn) = False Then
                Using conn
                    Dim sCmd As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' Replace with start 1 and count -1 turns every * into %, including a *
                        ' inside a quoted literal in the filter.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", 1, -1, vbTextCompare)
                        sCmd = sCmd & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sCmd = sCmd & " ORDER BY " & sOrderBy
                    Using cmd As New OleDbCommand(sCmd, conn)
                        Try
                            conn.Open()
                            Dim reader As OleDbDataReader = cmd.ExecuteReader()
                            ' Takes only the first row: all five fields are filled from it,
                            ' NoMatch is cleared, and the loop exits at once.
                            While (reader.Read())
                                Nr = col_Str(reader, "Nr", 0)
                                GrpNr = col_Str(reader, "GrpNr", 0)
                                Maschine = col_Str(reader, "Maschine", 0)
                                Beschreibung = col_Str(reader, "Beschreibung", 0)
                                Kategorie = col_Str(reader, "Kategorie", 0)
                                NoMatch = False
                                Exit While
                            End While
                            ' Reached only on success; when an exception skips it, the Using
                            ' blocks still dispose the reader's command and the connection.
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
        ReadByFilterAccess = (NoMatch = False)
    End Function

    ''' <summary>
    ''' The MySQL counterpart of ReadByFilterAccess, with the same filter rewrite, first-row-only
    ''' loading and NoMatch handling.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.Read "
        Try

            NoMatch = True
            Dim conn As MySqlConnection = dbMaterial.getConnMySQL()
            If IsNothing(conn) = False Then
                Using conn
                    Dim sCmd As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' Same wildcard rewrite as the OleDb path, so one filter string works on
                        ' both backends.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", 1, -1, vbTextCompare)
                        sCmd = sCmd & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sCmd = sCmd & " ORDER BY " & sOrderBy
                    Using cmd As New MySqlCommand(sCmd, conn)
                        Try
                            conn.Open()
                            Dim reader As MySqlDataReader = cmd.ExecuteReader()
                            While (reader.Read())
                                Nr = col_Str(reader, "Nr", 0)
                                GrpNr = col_Str(reader, "GrpNr", 0)
                                Maschine = col_Str(reader, "Maschine", 0)
                                Beschreibung = col_Str(reader, "Beschreibung", 0)
                                Kategorie = col_Str(reader, "Kategorie", 0)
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
        ReadByFilterMySQL = (NoMatch = False)
    End Function

    ''' <summary>
    ''' Writes the current fields as a new row on the active backend. It returns True only if the
    ''' statement ran without an exception. If the database rejects the row, the error goes to
    ''' msgError and False is returned.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.Insert "
        Dim bOK As Boolean = False
        Try
            If dbMaterial.IsMySQL Then
                bOK = InsertMySQL()
            Else
                bOK = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Insert = bOK
    End Function

    Private Function InsertAccess() As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.InsertAccess "
        Dim bOK As Boolean = False
        Try
            Dim conn As OleDbConnection = dbMaterial.getConnOleDB()
            If IsNothing(conn) = False Then
                Using conn
                    ' OleDb binds ? placeholders by position, not by name, so the order of the Add
                    ' calls below must match the column list.
                    Dim sCmd As String = "INSERT INTO " & TableName & " ([Nr], [GrpNr], [Maschine], [Beschreibung], [Kategorie]) VALUES (?, ?, ?, ?, ?)"
                    Using cmd As New OleDbCommand(sCmd, conn)
                        ' Each value except Beschreibung passes through c_left with 20 or 50
                        ' before it is sent.
                        cmd.Parameters.Add("@Nr", OleDbType.VarChar).Value = c_left(Nr, 20)
                        cmd.Parameters.Add("@GrpNr", OleDbType.VarChar).Value = c_left(GrpNr, 20)
                        cmd.Parameters.Add("@Maschine", OleDbType.VarChar).Value = c_left(Maschine, 50)
                        cmd.Parameters.Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
                        cmd.Parameters.Add("@Kategorie", OleDbType.VarChar).Value = c_left(Kategorie, 20)
                        Try
                            conn.Open()
                            ' ExecuteScalar runs the statement and its result is discarded;
                            ' success here only means no exception was raised.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so any other state counts as True and
                            ' the connection is closed before the error is reported.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        InsertAccess = bOK
    End Function

    Private Function InsertMySQL() As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.InsertMySQL "
        Dim bOK As Boolean = False
        Try
            Dim conn As MySqlConnection = dbMaterial.getConnMySQL()
            If IsNothing(conn) = False Then
                Using conn
                    ' MySQL binds @ parameters by name and quotes column names with backticks
                    ' instead of brackets.
                    Dim sCmd As String = "INSERT INTO " & TableName & " (`Nr`, `GrpNr`, `Maschine`, `Beschreibung`, `Kategorie`) VALUES (@Nr, @GrpNr, @Maschine, @Beschreibung, @Kategorie)"
                    Using cmd As New MySqlCommand(sCmd, conn)
                        cmd.Parameters.AddWithValue("@Nr", c_left(Nr, 20))
                        cmd.Parameters.AddWithValue("@GrpNr", c_left(GrpNr, 20))
                        cmd.Parameters.AddWithValue("@Maschine", c_left(Maschine, 50))
                        cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmd.Parameters.AddWithValue("@Kategorie", c_left(Kategorie, 20))
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        InsertMySQL = bOK
    End Function


    ''' <summary>
    ''' Writes GrpNr, Maschine, Beschreibung and Kategorie to the row whose Nr matches the current
    ''' Nr. The affected row count is not checked, so True is returned even when no row has that
    ''' key.
    ''' </summary>
    Public Function Update() As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.Update "
        Dim bOK As Boolean = False
        Try
            If dbMaterial.IsMySQL Then
                bOK = UpdateMySQL()
            Else
                bOK = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Update = bOK
    End Function
    Public Function UpdateAccess() As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.Update "
        Dim bOK As Boolean = False
        Try

            Dim conn As OleDbConnection = dbMaterial.getConnOleDB()
            If IsNothing(conn) = False Then
                Using conn
                    ' The key is only in WHERE, never in SET, so assigning a new Nr and calling
                    ' Update targets a different row instead of renaming one.
                    Dim sCmd As String = "UPDATE " & TableName & " SET  [GrpNr] = ?, [Maschine] = ?, [Beschreibung] = ?, [Kategorie] = ?  WHERE Nr = ?"
                    Using cmd As New OleDbCommand(sCmd, conn)
                        cmd.Parameters.Add("@GrpNr", OleDbType.VarChar).Value = c_left(GrpNr, 20)
                        cmd.Parameters.Add("@Maschine", OleDbType.VarChar).Value = c_left(Maschine, 50)
                        cmd.Parameters.Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
                        cmd.Parameters.Add("@Kategorie", OleDbType.VarChar).Value = c_left(Kategorie, 20)
                        ' Added last because the WHERE placeholder is the last ? in the statement.
                        cmd.Parameters.Add("@Nr", OleDbType.VarChar).Value = c_left(Nr, 20)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        UpdateAccess = bOK
    End Function


    ''' <summary>
    ''' The MySQL counterpart of UpdateAccess; parameters are bound by name here, so their order
    ''' does not matter.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.Update "
        Dim bOK As Boolean = False
        Try

            Dim conn As MySqlConnection = dbMaterial.getConnMySQL()
            If IsNothing(conn) = False Then
                Using conn
                    Dim sCmd As String = "UPDATE " & TableName & " SET  `GrpNr`=@GrpNr, `Maschine`=@Maschine, `Beschreibung`=@Beschreibung, `Kategorie`=@Kategorie  WHERE Nr = @Nr"
                    Using cmd As New MySqlCommand(sCmd, conn)
                        cmd.Parameters.AddWithValue("@GrpNr", c_left(GrpNr, 20))
                        cmd.Parameters.AddWithValue("@Maschine", c_left(Maschine, 50))
                        cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmd.Parameters.AddWithValue("@Kategorie", c_left(Kategorie, 20))
                        cmd.Parameters.AddWithValue("@Nr", c_left(Nr, 20))
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        UpdateMySQL = bOK
    End Function


    ''' <summary>
    ''' Deletes every row matching sFilter, which is raw SQL placed after WHERE without the * to %
    ''' rewrite that reads apply. An empty filter leaves WHERE with no condition, which the database
    ''' rejects, so False is returned. The fields and NoMatch are not touched.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.DeleteByFilter "
        Dim bOK As Boolean = False
        Try
            If dbMaterial.IsMySQL Then
                bOK = DeleteByFilterMySQL(sFilter)
            Else
                bOK = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        DeleteByFilter = bOK
    End Function


    ''' <summary>
    ''' Builds the delete statement for the OleDb backend. True means the statement ran, not that
    ''' any row was removed.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.DeleteByFilterMySQL "
        Dim bOK As Boolean = False
        Try
            Dim conn As OleDbConnection = dbMaterial.getConnOleDB()
            If IsNothing(conn) = False Then
                Using conn
                    Dim sCmd As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As New OleDbCommand(sCmd, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        DeleteByFilterAccess = bOK
    End Function


    ''' <summary>
    ''' The MySQL counterpart of DeleteByFilterAccess, with the same return meaning.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim CONST_MODUL As String = "Function Tab_Maschinen_Base.DeleteByFilterAccess "
        Dim bOK As Boolean = False
        Try
            Dim conn As MySqlConnection = dbMaterial.getConnMySQL()
            If IsNothing(conn) = False Then
                Using conn
                    Dim sCmd As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As New MySqlCommand(sCmd, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        DeleteByFilterMySQL = bOK
    End Function

End Class
