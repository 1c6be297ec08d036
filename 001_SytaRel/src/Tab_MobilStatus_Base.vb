Option Compare Text

''' <summary>
''' A MustInherit base class that holds one row of the table named by TableName. It loads, inserts,
''' updates and deletes that row through either OleDb or the MySQL client. The choice is made on
''' every call by dbProjekt.IsMySQL. Provider failures are passed to msgError and never rethrown, so
''' callers learn of success only from the Boolean results and NoMatch.
''' </summary>
Public MustInherit Class Tab_MobilStatus_Base

#Region "Properties"

    ''' <summary>
    ''' DB_Check_Init receives this value in both constructors. Property initializers run before the
    ''' constructor body, so the value is already set when that call happens.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Every SQL statement in the class concatenates this value unquoted. Changing it redirects all
    ''' reads, inserts, updates and deletes to another table.
    ''' </summary>
    Public Property TableName As String = "MobilStatus"
    ''' <summary>
    ''' Each read attempt sets this to True at its start and to False only once a row has been
    ''' loaded. Read and ReadByFilter return its negation. Insert, Update and DeleteByFilter leave
    ''' it unchanged.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' This value is the key used by Read and the loading constructor, and Update puts it in its
    ''' WHERE clause. Insert does not send it and reads no key back, so it keeps whatever value it
    ''' had before the insert.
    ''' </summary>
    Public Property ID As Integer = 0
    Public Property Tabelle As String = ""
    Public Property KeyID As Integer = 0
    ''' <summary>
    ''' With no initializer this holds the default Date value until a read assigns it. Insert and
    ''' Update pass it to cmdPars_AddDate as it stands.
    ''' </summary>
    Public Property Datum As Date
    Public Property MitarbNr As Integer = 0
    Public Property Status As String = ""
    Public Property Dateiname As String = ""
    Public Property Markiert As Boolean = False
    Public Property KzFehler As Boolean = False
    Public Property Fehler As String = ""
    Public Property KeyStr As String = ""
#End Region

#Region "Constructor"

    ''' <summary>
    ''' This constructor only runs DB_Check_Init, leaving every data property at its default. It
    ''' prepares an object that is filled in by hand before Insert.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' This constructor loads the row whose ID equals _ID. Errors go to msgError instead of being
    ''' thrown, so a caller must test NoMatch to know whether a row was found.
    ''' </summary>
    Public Sub New(_ID As Integer)
        Dim sP As String = "Sub Tab_MobilStatus_Base.new "
        Try
            DB_Check_Init(DBGrp)

            ' ID is assigned before the read. For example, New(42) with no row 42 leaves ID = 42,
            ' NoMatch = True and all other properties at their defaults.
            ID = _ID
            ' The integer is concatenated as digits, giving a filter such as "ID = 42".
            Dim sFilter As String = "ID = " & ID
            Call ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

#End Region

#Region "READ"

    ''' <summary>
    ''' This method reads into an existing instance. The properties are not reset first, so when no
    ''' row matches, only ID changes and the other values from the earlier read stay in place.
    ''' </summary>
    Public Function Read(_ID As Integer) As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.Read "
        Try
            ID = _ID
            Dim sFilter As String = "ID = " & ID
            Call ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter is raw SQL inserted after WHERE, and sOrderBy goes after ORDER BY when it is not
    ''' empty. Only the first returned row is loaded, so sOrderBy decides which match wins. For
    ''' example, filter "Tabelle = 'X'" with order "Datum DESC" loads the latest entry.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.ReadByFilter " & sFilter
        Try
            If dbProjekt.IsMySQL Then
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
        Dim sP As String = "Function Tab_MobilStatus_Base.ReadByFilterAccess " & sFilter
        Try
            ' Setting this before the connection is requested means a missing connection or a
            ' failing query still reports no match.
            NoMatch = True
            Using conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
                ' If getConnOleDB returns Nothing, no query runs and NoMatch stays True.
                If Not IsNothing(conn) Then
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    ' Len is used as a Boolean here, so any non-zero length counts as True. An
                    ' empty filter adds no WHERE clause, and the first row of the whole table is
                    ' loaded.
                    If Len(sFilter) Then
                        ' Every asterisk is replaced, including those inside quoted values. For
                        ' example, "Status LIKE 'Fehl*'" becomes "Status LIKE 'Fehl%'".
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If

                    Using sqlComm As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            ' The connection is opened inside the inner Try, so a failure to open
                            ' is reported through msgError and leaves NoMatch True.
                            conn.Open()
                            Dim rdr As OleDb.OleDbDataReader = sqlComm.ExecuteReader()
                            ' Exit While ends the loop after the first row, so at most one row is
                            ' ever copied into the properties.
                            While rdr.Read()

                                ID = col_int(rdr, "ID")
                                Tabelle = col_Str(rdr, "Tabelle", 0)
                                KeyID = col_int(rdr, "KeyID")
                                Datum = col_date(rdr, "Datum")
                                MitarbNr = col_int(rdr, "MitarbNr")
                                Status = col_Str(rdr, "Status", 0)
                                Dateiname = col_Str(rdr, "Dateiname", 0)
                                Markiert = col_bool(rdr, "Markiert")
                                KzFehler = col_bool(rdr, "KzFehler")
                                Fehler = col_Str(rdr, "Fehler", 0)
                                KeyStr = col_Str(rdr, "KeyStr", 0)

                                ' This flag is cleared only after all eleven columns have been
                                ' assigned. If a col_ call throws partway through, some properties
                                ' are already overwritten while NoMatch remains True.
                                NoMatch = False
                                Exit While
                            End While
                            ' This is reached only on success. On an exception, disposal by the
                            ' Using block releases the connection.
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
    ''' This mirrors ReadByFilterAccess step for step: the same SQL building, the same asterisk
    ''' replacement and the same first-row-only loading, but through the MySQL client types.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.Read "
        Try
            NoMatch = True
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If

                    Using sqlComm As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim rdr As MySql.Data.MySqlClient.MySqlDataReader = sqlComm.ExecuteReader()
                            ' As in the Access path, only the first row is taken.
                            While rdr.Read()

                                ID = col_int(rdr, "ID")
                                Tabelle = col_Str(rdr, "Tabelle", 0)
                                KeyID = col_int(rdr, "KeyID")
                                Datum = col_date(rdr, "Datum")
                                MitarbNr = col_int(rdr, "MitarbNr")
                                Status = col_Str(rdr, "Status", 0)
                                Dateiname = col_Str(rdr, "Dateiname", 0)
                                Markiert = col_bool(rdr, "Markiert")
                                KzFehler = col_bool(rdr, "KzFehler")
                                Fehler = col_Str(rdr, "Fehler", 0)
                                KeyStr = col_Str(rdr, "KeyStr", 0)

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

#End Region

#Region "Insert"

    ''' <summary>
    ''' This returns True only when the provider-specific insert ran its command without an
    ''' exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.Insert "
        Dim bOK As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bOK = InsertMySQL()
            Else
                bOK = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' OleDb binds "?" placeholders by position, not by name. The order of the Parameters calls
    ''' below must therefore match the column list exactly, and the "@" names have no effect on
    ''' binding.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.InsertAccess "
        Dim bOK As Boolean = False
        Try
            Using conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
                If Not IsNothing(conn) Then
                    ' ID is absent from the column list, so the row's key is not taken from this
                    ' object.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([Tabelle], [KeyID], [Datum], [MitarbNr], [Status], [Dateiname], [Markiert], [KzFehler], [Fehler], [KeyStr]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using sqlComm As New OleDb.OleDbCommand(sSQL, conn)

                        ' Tabelle is passed through c_left with 100, and Status and KeyStr with
                        ' 50. Dateiname and Fehler are sent unchanged.
                        sqlComm.Parameters.Add("@Tabelle", OleDb.OleDbType.VarChar).Value = c_left(Tabelle, 100)
                        sqlComm.Parameters.Add("@KeyID", OleDb.OleDbType.Integer).Value = KeyID
                        ' The statement has ten placeholders and nine are added explicitly, so
                        ' this call must supply the third one. Moving it would shift every later
                        ' value into the wrong column.
                        cmdPars_AddDate(sqlComm, "Datum", Datum)
                        sqlComm.Parameters.Add("@MitarbNr", OleDb.OleDbType.Integer).Value = MitarbNr
                        sqlComm.Parameters.Add("@Status", OleDb.OleDbType.VarChar).Value = c_left(Status, 50)
                        sqlComm.Parameters.Add("@Dateiname", OleDb.OleDbType.VarChar).Value = Dateiname
                        sqlComm.Parameters.Add("@Markiert", OleDb.OleDbType.Boolean).Value = Markiert
                        sqlComm.Parameters.Add("@KzFehler", OleDb.OleDbType.Boolean).Value = KzFehler
                        sqlComm.Parameters.Add("@Fehler", OleDb.OleDbType.VarChar).Value = Fehler
                        sqlComm.Parameters.Add("@KeyStr", OleDb.OleDbType.VarChar).Value = c_left(KeyStr, 50)
                        Try
                            conn.Open()
                            ' The statement returns no result set, and the return value is
                            ' discarded. Success means only that no exception was raised.
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            ' A State other than 0 (Closed) means the connection is still open, so
                            ' it is closed before the error is reported.
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function InsertMySQL() As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.InsertMySQL "
        Dim bOK As Boolean = False
        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`Tabelle`, `KeyID`, `Datum`, `MitarbNr`, `Status`, `Dateiname`, `Markiert`, `KzFehler`, `Fehler`, `KeyStr`) VALUES (@Tabelle, @KeyID, @Datum, @MitarbNr, @Status, @Dateiname, @Markiert, @KzFehler, @Fehler, @KeyStr)"
                    Using sqlComm As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        sqlComm.Parameters.AddWithValue("@Tabelle", c_left(Tabelle, 100))
                        sqlComm.Parameters.AddWithValue("@KeyID", KeyID)
                        cmdPars_AddDate(sqlComm, "Datum", Datum)
                        sqlComm.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        sqlComm.Parameters.AddWithValue("@Status", c_left(Status, 50))
                        sqlComm.Parameters.AddWithValue("@Dateiname", Dateiname)
                        ' AddWithValue infers each provider type from the .NET value, here Boolean
                        ' for both flags.
                        sqlComm.Parameters.AddWithValue("@Markiert", Markiert)
                        sqlComm.Parameters.AddWithValue("@KzFehler", KzFehler)
                        sqlComm.Parameters.AddWithValue("@Fehler", Fehler)
                        sqlComm.Parameters.AddWithValue("@KeyStr", c_left(KeyStr, 50))

                        Try
                            conn.Open()
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' This writes all ten data columns to the row whose ID equals the current ID, so ID must be
    ''' loaded or set first. The affected-row count is never checked, so an ID with no row still
    ''' returns True.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.Update "
        Dim bOK As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bOK = UpdateMySQL()
            Else
                bOK = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Unlike the other provider-specific methods, this one is Public. Callers can reach the OleDb
    ''' path directly without the IsMySQL dispatch.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.Update "
        Dim bOK As Boolean = False
        Try
            Using conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
                If Not IsNothing(conn) Then
                    ' ID is concatenated into the WHERE clause, while the ten SET values bind by
                    ' position in the same order as in the insert.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & " [Tabelle] = ?, [KeyID] = ?, [Datum] = ?, [MitarbNr] = ?, [Status] = ?, [Dateiname] = ?, [Markiert] = ?, [KzFehler] = ?, [Fehler] = ?, [KeyStr] = ? " & " WHERE ID = " & ID
                    Using sqlComm As New OleDb.OleDbCommand(sSQL, conn)

                        sqlComm.Parameters.Add("@Tabelle", OleDb.OleDbType.VarChar).Value = c_left(Tabelle, 100)
                        sqlComm.Parameters.Add("@KeyID", OleDb.OleDbType.Integer).Value = KeyID
                        ' The Datum parameter sits in the third position, matching the third "?"
                        ' in the SET list.
                        cmdPars_AddDate(sqlComm, "Datum", Datum)
                        sqlComm.Parameters.Add("@MitarbNr", OleDb.OleDbType.Integer).Value = MitarbNr
                        sqlComm.Parameters.Add("@Status", OleDb.OleDbType.VarChar).Value = c_left(Status, 50)
                        sqlComm.Parameters.Add("@Dateiname", OleDb.OleDbType.VarChar).Value = Dateiname
                        sqlComm.Parameters.Add("@Markiert", OleDb.OleDbType.Boolean).Value = Markiert
                        sqlComm.Parameters.Add("@KzFehler", OleDb.OleDbType.Boolean).Value = KzFehler
                        sqlComm.Parameters.Add("@Fehler", OleDb.OleDbType.VarChar).Value = Fehler
                        sqlComm.Parameters.Add("@KeyStr", OleDb.OleDbType.VarChar).Value = c_left(KeyStr, 50)
                        Try
                            conn.Open()
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.Update "
        Dim bOK As Boolean = False
        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    ' The WHERE clause is concatenated from ID here as well. The SET values bind
                    ' by name, so the parameter order below is free.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & " `Tabelle`=@Tabelle, `KeyID`=@KeyID, `Datum`=@Datum, `MitarbNr`=@MitarbNr, `Status`=@Status, `Dateiname`=@Dateiname, `Markiert`=@Markiert, `KzFehler`=@KzFehler, `Fehler`=@Fehler, `KeyStr`=@KeyStr " & " WHERE ID = " & ID
                    Using sqlComm As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        sqlComm.Parameters.AddWithValue("@Tabelle", c_left(Tabelle, 100))
                        sqlComm.Parameters.AddWithValue("@KeyID", KeyID)
                        cmdPars_AddDate(sqlComm, "Datum", Datum)
                        sqlComm.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        sqlComm.Parameters.AddWithValue("@Status", c_left(Status, 50))
                        sqlComm.Parameters.AddWithValue("@Dateiname", Dateiname)
                        sqlComm.Parameters.AddWithValue("@Markiert", Markiert)
                        sqlComm.Parameters.AddWithValue("@KzFehler", KzFehler)
                        sqlComm.Parameters.AddWithValue("@Fehler", Fehler)
                        sqlComm.Parameters.AddWithValue("@KeyStr", c_left(KeyStr, 50))
                        Try
                            conn.Open()
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' This deletes every row matching sFilter, whose text goes directly after WHERE. The result is
    ''' True whenever the command ran without an exception, even when no row matched.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.DeleteByFilter "
        Dim bOK As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bOK = DeleteByFilterMySQL(sFilter)
            Else
                bOK = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.DeleteByFilterMySQL "
        Dim bOK As Boolean = False
        Try
            Using conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
                If Not IsNothing(conn) Then
                    ' Unlike the reads, there is no asterisk replacement and no check for an empty
                    ' filter. An empty sFilter leaves the statement ending in "where ", which
                    ' fails and returns False.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using sqlComm As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            ' The deleted-row count is discarded, so the caller cannot tell how
                            ' many rows were removed.
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' This is the MySQL counterpart of DeleteByFilterAccess, with the same unmodified filter text
    ''' and the same success rule.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sP As String = "Function Tab_MobilStatus_Base.DeleteByFilterAccess "
        Dim bOK As Boolean = False
        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using sqlComm As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            sqlComm.ExecuteScalar()
                            conn.Close()
                            bOK = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

#End Region

End Class
