' Maps one row of the pptAdressen table, a Ppt key with a text Value, onto this object and reads,
' inserts, updates and deletes it through dbAdressen, which is either MySQL or Access over OleDb.
' Each public operation checks dbAdressen.IsMySQL and hands off to a private variant that writes
' the SQL in that dialect: backtick or bracket quoting, and named @ or positional ? parameters.
' Reads copy the first returned row into Ppt and Value and set NoMatch, while Insert and Update
' write the current Ppt and Value, so callers set or read the properties around those calls. Key
' lookups raise bExactKey around ReadByFilter to switch off its wildcard rewrite. Errors are
' passed to msgError and end as a False result instead of being thrown.
Option Compare Text

Public MustInherit Class Tab_pptAdressen_Base

    '----- Task spezifische ------------
    Public Property DBGrp As String                  ' DB-Gruppe

    '-----------------------------------------------------------
    ' Table Definition for Table pptAdressen
    '-----------------------------------------------------------
    Public Property TableName As String = "pptAdressen"        ' Table Name
    ''' <summary>
    ''' Set to True at the start of each read variant and to False only once a row has been read, so
    ''' Read and ReadByFilter return its negation as their found flag.
    ''' </summary>
    Public Property NoMatch As Boolean = False                 ' Kein Match beim Lesen
    '
    'Felder und Variablen
    Public Property Ppt As String = ""
    ''' <summary>
    ''' Insert and Update write Value exactly as it stands, while Ppt always goes through c_left(…,
    ''' 50) first.
    ''' </summary>
    Public Property Value As String = ""
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    '---------------------------------------------------------------------------
    ' constructor
    '----------------------------------------------------------------------------
    Sub New()

        'tasl spezfisch ------------
        DBGrp = "ADRESSEN"               ' DB Gruppe

        '-- Init DB Connection
        DB_Check_Init(DBGrp)

    End Sub

    '-----------------------------------------------------------------------------
    ' constructor mit PrimaryKey Define and Check
    '------------------------------------------------------------------------------
    Sub New(ByVal _Ppt As String)

        'tasl spezfisch ------------
        DBGrp = "ADRESSEN"        ' DB Gruppe

        'Debugging + Fehlermeldung
        Dim csSub As String = "Sub Tab_pptAdressen_Base.new "       ' Subname für Messages
        ' The key is assigned before the lookup, so when no row matches, Ppt still holds the
        ' requested key, NoMatch is True and Value keeps its default, leaving the object ready for
        ' Insert.
        Try
            '-- Init DB Connection
            DB_Check_Init(DBGrp)

            'Primary key Definieren
            '--------------------------------------------------------------------------------
            Ppt = _Ppt
            ' The key is embedded as a quoted literal, so it is escaped first; for example, a key
            ' O'Neil becomes the filter Ppt = 'O''Neil'.
            Dim sFilter As String = "Ppt = '" & QuoteValue(Ppt) & "'"

            'Datensatz laden
            '-----------------------
            bExactKey = True
            ' The exact-key flag stops a * in the key from being rewritten to %, so a key such as
            ' A*1 is matched literally.
            ReadByFilter(sFilter)
            ' Reset afterwards so that filters passed directly to ReadByFilter still get the
            ' wildcard rewrite.
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    '-----------------------------------------------------------------------------------
    ' escape a value for use inside a quoted SQL literal
    '-----------------------------------------------------------------------------------
    Private Shared Function QuoteValue(ByVal sValue As String) As String
        ' Doubling each single quote keeps it inside the SQL literal on both engines, so O'Neil
        ' becomes O''Neil.
        Dim sQuoted As String = Replace(sValue, "'", "''")
        ' MySQL also treats a backslash in a string literal as an escape, so it is doubled there
        ' only; for example, a\b becomes a\\b for MySQL but stays a\b for Access.
        If dbAdressen.IsMySQL Then sQuoted = Replace(sQuoted, "\", "\\")
        Return sQuoted
    End Function

    '
    '-----------------------------------------------------------------------------------
    ' read with given  Primary keys 
    ' retu = true if found (not .NoMatch)
    '-----------------------------------------------------------------------------------
    Function Read(ByVal _Ppt As String) As Boolean
        Dim csSub As String = "Function Tab_pptAdressen_Base.Read "       ' Subname für Messages
        Try
            ' Ppt is set before the query runs, so after a miss it reflects the key that was asked
            ' for rather than the previously loaded one.
            Ppt = _Ppt
            Dim sFilter As String = "Ppt = '" & QuoteValue(Ppt) & "'"

            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try

        ' Returns the found flag from NoMatch, because ReadByFilter reports its result through
        ' that property.
        Return Not NoMatch
    End Function

    '-----------------------------------------------------------------------------------
    ' read by filter
    ' retu = true if found (not .NoMatch)
    '-----------------------------------------------------------------------------------
    Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim csSub As String = "Function Tab_pptAdressen_Base.ReadByFilter " & sFilter      ' Subname für Messages
        Try

            ' The engine variants' return values are ignored here; the result comes from NoMatch,
            ' which both variants set.
            If dbAdressen.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function

    '-----------------------------------------------------------------------------------
    ' read by filter
    ' retu = true if found (not .NoMatch)
    '-----------------------------------------------------------------------------------
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim csSub As String = "Function Tab_pptAdressen_Base.ReadByFilterAccess " & sFilter      ' Subname für Messages
        Try

            ' Marked as not found before the connection is even checked, so a missing connection
            ' or a failed query reads as a miss.
            NoMatch = True
            ' The Using block disposes whatever connection getConnOleDB returns once this read
            ' ends.
            Using Conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB
                If Not IsNothing(Conn) Then
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' in case of wildcards
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using Comm As New OleDb.OleDbCommand(sSQL, Conn)
                        Try
                            ' Opening sits inside the inner Try, so a connection failure is
                            ' reported and NoMatch stays True.
                            Conn.Open()
                            Dim DR As OleDb.OleDbDataReader = Comm.ExecuteReader()
                            ' Only the first row is used, so when a filter matches several rows,
                            ' sOrderBy decides which one loads; for example, Ppt LIKE 'A*' ordered
                            ' by Ppt DESC loads the highest matching key.
                            While DR.Read()
                                ' The columns are read by name, so the column order returned by
                                ' SELECT * does not matter.
                                Ppt = col_Str(DR, "Ppt", 0)
                                Value = col_Str(DR, "Value", 0)
                                NoMatch = False
                                Exit While
                            End While
                            Conn.Close()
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

    '-----------------------------------------------------------------------------------
    ' read by filter
    ' retu = true if found (not .NoMatch)
    '-----------------------------------------------------------------------------------
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim csSub As String = "Function Tab_pptAdressen_Base.Read "       ' Subname für Messages
        Try

            ' As in the Access read, a null connection or a failed query leaves NoMatch True and
            ' the read reports not found.
            NoMatch = True
            Using Conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
                If Not IsNothing(Conn) Then
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' in case of wildcards
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using Comm As New MySql.Data.MySqlClient.MySqlCommand(sSQL, Conn)
                        Try
                            Conn.Open()
                            Dim DR As MySql.Data.MySqlClient.MySqlDataReader = Comm.ExecuteReader()
                            ' Only the first row is copied into Ppt and Value, and the loop then
                            ' ends.
                            While DR.Read()
                                Ppt = col_Str(DR, "Ppt", 0)
                                Value = col_Str(DR, "Value", 0)
                                NoMatch = False
                                Exit While
                            End While
                            Conn.Close()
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

    '-------------------------------------------------------------------
    ' insert Record
    '-------------------------------------------------------------------
    Function Insert() As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.Insert "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            ' The result is the chosen variant's own flag, and it becomes True only after its
            ' statement has run without an exception.
            If dbAdressen.IsMySQL Then
                bReturn = InsertMySQL()
            Else
                bReturn = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try


        Return bReturn
    End Function

    '-------------------------------------------------------------------
    ' insert Record
    '-------------------------------------------------------------------
    Private Function InsertAccess() As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.InsertAccess "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            Using conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB
                If Not IsNothing(conn) Then
                    ' OleDb binds ? placeholders by position, so the order of the Parameters.Add
                    ' calls below must match the column list; the @ names are only labels.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([Ppt], [Value]) VALUES (?, ?)"
                    Using commSet As New OleDb.OleDbCommand(sSQL, conn)
                        ' Update matches on the same c_left(Ppt, 50) value, so a record written
                        ' here is found again by Update.
                        commSet.Parameters.Add("@Ppt", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Ppt, 50)
                        commSet.Parameters.Add("@Value", System.Data.OleDb.OleDbType.VarChar).Value = Value
                        Try
                            conn.Open()
                            ' The statement is run with ExecuteScalar and its result is discarded;
                            ' success is judged only by the absence of an exception.
                            commSet.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            ' The connection may have failed before it opened, so it is closed
                            ' only if it is not already closed.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    '-------------------------------------------------------------------
    ' insert Record
    '-------------------------------------------------------------------
    Private Function InsertMySQL() As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.InsertMySQL "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
                If Not IsNothing(conn) Then
                    ' MySQL binds @Ppt and @Value by name, so the order in which the parameters
                    ' are added does not matter here.
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`Ppt`, `Value`) VALUES (@Ppt, @Value)"
                    Using commSet As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        ' Derived with c_left(…, 50) exactly as in the Access insert and in both
                        ' updates, so the key stays the same across engines and operations.
                        commSet.Parameters.AddWithValue("@Ppt", c_left(Ppt, 50))
                        commSet.Parameters.AddWithValue("@Value", Value)
                        Try
                            conn.Open()
                            commSet.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    '-------------------------------------------------------------------
    ' update Record
    '-------------------------------------------------------------------
    Function Update() As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.Update "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            If dbAdressen.IsMySQL Then
                ' True means the UPDATE ran without error, not that a row changed; an unknown Ppt
                ' returns True and changes nothing.
                bReturn = UpdateMySQL()
            Else
                bReturn = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function
    '-------------------------------------------------------------------
    ' update Record
    '-------------------------------------------------------------------
    Public Function UpdateAccess() As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.Update "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            Using conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB
                If Not IsNothing(conn) Then
                    ' Placeholders are positional, so Value must be added before Ppt; swapping the
                    ' two Add calls would write the key into Value and match rows by the old
                    ' Value.
                    Dim sSQL As String = "UPDATE " & TableName & " SET  [Value] = ?  WHERE Ppt = ?"
                    Using commSet As New OleDb.OleDbCommand(sSQL, conn)
                        commSet.Parameters.Add("@Value", System.Data.OleDb.OleDbType.VarChar).Value = Value
                        ' Matches with the same c_left(Ppt, 50) form that Insert stored, so a
                        ' record written by Insert is found here.
                        commSet.Parameters.Add("@Ppt", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Ppt, 50)
                        Try
                            conn.Open()
                            commSet.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            ' Closes only a connection that actually opened before reporting the
                            ' error.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function
    '-------------------------------------------------------------------
    ' update Record
    '-------------------------------------------------------------------
    Private Function UpdateMySQL() As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.Update "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
                If Not IsNothing(conn) Then
                    ' Only Value is changed; Ppt acts purely as the key, so renaming a key means a
                    ' delete followed by an insert.
                    Dim sSQL As String = "UPDATE " & TableName & " SET  `Value`=@Value  WHERE Ppt = @Ppt"
                    Using commSet As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        commSet.Parameters.AddWithValue("@Value", Value)
                        ' Named binding makes the order of these two parameters irrelevant, unlike
                        ' in the Access variant.
                        commSet.Parameters.AddWithValue("@Ppt", c_left(Ppt, 50))
                        Try
                            conn.Open()
                            commSet.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function
    '-------------------------------------------------------------------
    ' delete Records
    '-------------------------------------------------------------------
    Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.DeleteByFilter "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            ' The filter is used exactly as written; unlike ReadByFilter, no * to % rewrite is
            ' applied here.
            If dbAdressen.IsMySQL Then
                bReturn = DeleteByFilterMySQL(sFilter)
            Else
                bReturn = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    '-------------------------------------------------------------------
    ' delete Records
    '-------------------------------------------------------------------
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.DeleteByFilterMySQL "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            Using conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB
                If Not IsNothing(conn) Then
                    ' The delete removes every row that matches sFilter, not just the loaded
                    ' record, so a key delete needs a filter such as Ppt = 'x'.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using Comm As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Comm.ExecuteScalar()
                            conn.Close()
                            ' Set after the statement runs without error, whether or not any row
                            ' matched.
                            bReturn = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function


    '-------------------------------------------------------------------
    ' delete Records
    '-------------------------------------------------------------------
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim csFunction As String = "Function Tab_pptAdressen_Base.DeleteByFilterAccess "       ' Subname für Messages
        Dim bReturn As Boolean = False     ' default = false

        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
                If Not IsNothing(conn) Then
                    ' Same statement shape as for Access, and any number of matching rows is
                    ' removed in a single call.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using Comm As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Comm.ExecuteScalar()
                            conn.Close()
                            ' As in the Access variant, this reports that the statement ran, not
                            ' how many rows were deleted.
                            bReturn = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

End Class
