' Maps one row of the KalenderTermineMitarbeiter table, identified by the pair KalID and
' MitarbeiterNr, onto an object, and reads, inserts, updates and deletes that row on MySQL or on
' an OleDb (Access) database. Each public operation checks dbAdressen.IsMySQL and hands off to a
' MySQL or Access variant; the two differ in provider classes, identifier quoting and parameter
' syntax. Reads copy the first matching row into KalID and MitarbeiterNr and record the outcome in
' NoMatch, and writes take their values from those same two properties. Each database variant
' fetches a connection from dbAdressen, runs one statement, disposes the connection and reports
' exceptions through msgError instead of throwing.
Option Compare Text

Imports MySql.Data.MySQLClient
Imports System.Data.OleDb

''' <summary>
''' MustInherit: Tab_KalenderTermineMitarbeiter only forwards its constructors here, and the list
''' class creates one instance per fetched row.
''' </summary>
Public MustInherit Class Tab_KalenderTermineMitarbeiter_Base

    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors before any database access.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Spliced into every statement text, so changing it redirects all reads and writes of this
    ''' class.
    ''' </summary>
    Public Property TableName As String = "KalenderTermineMitarbeiter"
    ''' <summary>
    ''' False until a read runs; each read sets it True first and clears it only when a row arrives,
    ''' so a missing connection or failed query also reads as no match.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Together with MitarbeiterNr this forms the key used by the keyed constructor, Read, Insert
    ''' and the WHERE clause of Update.
    ''' </summary>
    Public Property KalID As Integer = 0
    Public Property MitarbeiterNr As Integer = 0

    ''' <summary>
    ''' Only prepares the database group and has no Try, so an exception from DB_Check_Init reaches
    ''' the caller, unlike in the keyed constructor.
    ''' </summary>
    Public Sub New()

        DB_Check_Init(DBGrp)

    End Sub
    ''' <summary>
    ''' Looks up the row with the given key; on a miss the properties keep the passed values and
    ''' NoMatch is True, so the object can then be written with Insert.
    ''' </summary>
    Public Sub New(_KalID As Integer, _MitarbeiterNr As Integer)


        Dim sSub = "Sub Tab_KalenderTermineMitarbeiter_Base.new "
        Try

            DB_Check_Init(DBGrp)

            KalID = _KalID
            MitarbeiterNr = _MitarbeiterNr

            Dim sFilter = "KalID = " & KalID & " and MitarbeiterNr = " & MitarbeiterNr

            ' The Boolean result is ignored here; NoMatch carries the outcome to the caller.
            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Same lookup as the keyed constructor but returning the outcome; only a found row overwrites
    ''' the properties, so on a miss they still hold the requested key.
    ''' </summary>
    Public Function Read(_KalID As Integer, _MitarbeiterNr As Integer) As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.Read "

        Try

            KalID = _KalID
            MitarbeiterNr = _MitarbeiterNr

            Dim sFilter = "KalID = " & KalID & " and MitarbeiterNr = " & MitarbeiterNr

            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        ' Taken from NoMatch after the Try, so a result is returned even if an exception was
        ' reported, normally False because the read variants set NoMatch True before querying.
        Read = Not NoMatch

    End Function
    ''' <summary>
    ''' sFilter is a raw SQL condition and sOrderBy a raw ORDER BY list; the variants' return values
    ''' are ignored and the result is derived from NoMatch.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.ReadByFilter " & sFilter

        Try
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

    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.ReadByFilterAccess " & sFilter
        Dim SQL As String
        Try

            ' Set before connecting so every early exit, including a missing connection or a
            ' failed query, reports no match.
            NoMatch = True

            Dim conn As OleDbConnection = dbAdressen.getConnOleDB()

            If Not IsNothing(conn) Then
                ' Using disposes the connection obtained from dbAdressen when the block ends, also
                ' on error, so this method owns it for the duration of the call.
                Using conn

                    SQL = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Every asterisk in the filter becomes a percent sign, so KalID LIKE '1*'
                        ' is sent as KalID LIKE '1%'; an asterisk used as multiplication would be
                        ' altered as well.
                        sFilter = Replace(sFilter, "*", "%")
                        SQL = SQL & " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) <> 0 Then
                        SQL = SQL & " ORDER BY " & sOrderBy
                    End If

                    Using sqlComm As New OleDbCommand(SQL, conn)

                        Try

                            conn.Open()
                            Dim rd As OleDbDataReader

                            rd = sqlComm.ExecuteReader()

                            ' Only the first row is used because Exit While stops after copying
                            ' it, so with several matches sOrderBy decides which one is loaded.
                            While rd.Read()

                                KalID = col_int(rd, "KalID")
                                MitarbeiterNr = col_int(rd, "MitarbeiterNr")

                                NoMatch = False
                                Exit While
                            End While
                            ' Reached only on success; after an exception the enclosing Using
                            ' still disposes the connection.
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
    ''' Mirrors ReadByFilterAccess with MySqlConnection and MySqlCommand; the filter, wildcard and
    ''' first-row handling are identical, so both need the same changes.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.Read "
        Dim SQL As String
        Try

            NoMatch = True

            Dim conn As MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then
                Using conn

                    SQL = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        sFilter = Replace(sFilter, "*", "%")
                        SQL = SQL & " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) <> 0 Then
                        SQL = SQL & " ORDER BY " & sOrderBy
                    End If

                    Using sqlComm As New MySqlCommand(SQL, conn)

                        Try

                            conn.Open()
                            Dim rd As MySqlDataReader

                            rd = sqlComm.ExecuteReader()

                            ' As in the Access variant, only the first returned row is copied
                            ' before the loop exits.
                            While rd.Read()

                                KalID = col_int(rd, "KalID")
                                MitarbeiterNr = col_int(rd, "MitarbeiterNr")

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
    ''' Adds a row from the current KalID and MitarbeiterNr; True means only that the statement ran
    ''' without an exception. If the table rejects a duplicate key, the error is reported through
    ''' msgError and False is returned.
    ''' </summary>
    Public Function Insert() As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.Insert "

        Insert = False
        Try
            If dbAdressen.IsMySQL Then
                Insert = InsertMySQL()
            Else
                Insert = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    Private Function InsertAccess() As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.InsertAccess "

        InsertAccess = False
        Try

            Dim conn As OleDbConnection = dbAdressen.getConnOleDB()

            If Not IsNothing(conn) Then
                Using conn
                    ' OleDb binds ? placeholders by position and ignores parameter names, so the
                    ' two Add calls must stay in the column order of this INSERT.
                    Dim SQL = "INSERT INTO " & TableName & " " &
                                  "([KalID], [MitarbeiterNr]) VALUES (?, ?)"

                    Using sqlComm As New OleDbCommand(SQL, conn)
                        With sqlComm.Parameters
                            .Add("@KalID", OleDbType.Integer).Value = KalID
                            .Add("@MitarbeiterNr", OleDbType.Integer).Value = MitarbeiterNr
                        End With

                        Try

                            conn.Open()
                            ' ExecuteScalar only runs the statement here; its return value is
                            ' discarded.
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            InsertAccess = True

                        Catch ex As Exception
                            ' Closes only when the failure came after Open, so the connection is
                            ' closed before the error is reported and is then disposed by Using.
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

    End Function

    Private Function InsertMySQL() As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.InsertMySQL "

        InsertMySQL = False
        Try

            Dim conn As MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then
                Using conn
                    ' MySQL binds @KalID and @MitarbeiterNr by name, so here the order of the
                    ' AddWithValue calls does not matter.
                    Dim SQL = "INSERT INTO " & TableName & " " &
                                  "(`KalID`, `MitarbeiterNr`) VALUES (@KalID, @MitarbeiterNr)"

                    Using sqlComm As New MySqlCommand(SQL, conn)
                        With sqlComm.Parameters
                            .AddWithValue("@KalID", KalID)
                            .AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                        End With

                        Try

                            conn.Open()
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            InsertMySQL = True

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

    End Function
    ''' <summary>
    ''' Because SET and WHERE both read the current properties, for KalID = 7 and MitarbeiterNr = 3
    ''' the Access text is UPDATE KalenderTermineMitarbeiter SET [KalID] = ?, [MitarbeiterNr] = ?
    ''' WHERE KalID = 7 and MitarbeiterNr = 3, with parameters 7 and 3. The matched row is written
    ''' back with its own values. Changing the properties first selects a different row rather than
    ''' moving the old row to a new key.
    ''' </summary>
    Public Function Update() As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.Update "

        Update = False
        Try
            If dbAdressen.IsMySQL Then
                Update = UpdateMySQL()
            Else
                Update = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' Public, unlike the other variants, so it can be called directly without the IsMySQL check.
    ''' </summary>
    Public Function UpdateAccess() As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.Update "

        UpdateAccess = False
        Try

            Dim conn As OleDbConnection = dbAdressen.getConnOleDB()

            If Not IsNothing(conn) Then

                Using conn
                    ' The WHERE values are concatenated as integer text, while the SET values go
                    ' through positional parameters in column order.
                    Dim SQL = "UPDATE " & TableName & " SET " &
                              " [KalID] = ?, [MitarbeiterNr] = ? " &
                              " WHERE KalID = " & KalID & " and MitarbeiterNr = " & MitarbeiterNr

                    Using sqlComm As New OleDbCommand(SQL, conn)
                        With sqlComm.Parameters
                            .Add("@KalID", OleDbType.Integer).Value = KalID
                            .Add("@MitarbeiterNr", OleDbType.Integer).Value = MitarbeiterNr
                        End With

                        Try

                            conn.Open()
                            ' No affected-row count is checked, so True is returned even when no
                            ' row has the key.
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            UpdateAccess = True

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

    End Function
    Private Function UpdateMySQL() As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.Update "

        UpdateMySQL = False
        Try

            Dim conn As MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then

                Using conn
                    ' Named parameters in SET and literal integers in WHERE, matching
                    ' UpdateAccess.
                    Dim SQL = "UPDATE " & TableName & " SET " &
                              " `KalID`=@KalID, `MitarbeiterNr`=@MitarbeiterNr " &
                              " WHERE KalID = " & KalID & " and MitarbeiterNr = " & MitarbeiterNr

                    Using sqlComm As New MySqlCommand(SQL, conn)
                        With sqlComm.Parameters
                            .AddWithValue("@KalID", KalID)
                            .AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                        End With

                        Try

                            conn.Open()
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            UpdateMySQL = True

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

    End Function
    ''' <summary>
    ''' Deletes every row matching the raw condition sFilter, independent of this object's
    ''' properties; for example, KalID = 12 removes all rows with that KalID whatever their
    ''' MitarbeiterNr.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.DeleteByFilter "

        DeleteByFilter = False
        Try
            If dbAdressen.IsMySQL Then
                DeleteByFilter = DeleteByFilterMySQL(sFilter)
            Else
                DeleteByFilter = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.DeleteByFilterMySQL "

        DeleteByFilterAccess = False
        Try

            Dim conn As OleDbConnection = dbAdressen.getConnOleDB()

            If Not IsNothing(conn) Then

                Using conn
                    ' The filter is appended unchanged, without the asterisk conversion the reads
                    ' apply; an empty filter leaves the text ending in where, which the database
                    ' rejects, so False is returned after msgError.
                    Dim SQL = "Delete" &
                                " from " & TableName & " where " & sFilter

                    Using sqlComm As New OleDbCommand(SQL, conn)

                        Try

                            conn.Open()
                            ' Success means only that no exception occurred, so deleting zero rows
                            ' still returns True.
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            DeleteByFilterAccess = True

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

    End Function

    ''' <summary>
    ''' MySQL counterpart of DeleteByFilterAccess, building the same statement text.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiter_Base.DeleteByFilterAccess "

        DeleteByFilterMySQL = False
        Try

            Dim conn As MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then

                Using conn
                    Dim SQL = "Delete " &
                                " from " & TableName & " where " & sFilter

                    Using sqlComm As New MySqlCommand(SQL, conn)

                        Try

                            conn.Open()
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            DeleteByFilterMySQL = True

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

    End Function
End Class
