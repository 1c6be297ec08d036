Option Compare Text

''' <summary>
''' Holds one row of a table whose name is the document type plus the "Pos_Deleted" suffix, and
''' reads, inserts, updates and deletes that row over OleDb (Access) or MySQL. The backend is chosen
''' on every call from dbBeleg.IsMySQL. Init has to run before any data call, because it fixes
''' TableName and dbBeleg. Errors are reported through msgError and never rethrown, so callers must
''' rely on the Boolean results and NoMatch.
''' </summary>
Public MustInherit Class Tab_AuftragPos_Deleted_Base
    Public Property Belegart As String = ""
    ''' <summary>
    ''' Set only by Init, and only for the document types "Auftrag" and "WaBericht". For any other
    ''' type it stays Nothing, so every later data call fails inside its Try block and is reported
    ''' through msgError.
    ''' </summary>
    Public Property dbBeleg As DB
    ''' <summary>
    ''' Suffix appended to Belegart to form TableName.
    ''' </summary>
    Public Property Zus As String = "Pos_Deleted"
    Public Property DBGrp As String = ""
    Public Property TableName As String = ""
    ''' <summary>
    ''' Set to True at the start of each read and back to False only when a row was actually read.
    ''' Read and ReadByFilter return its negation.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Key used by the WHERE clause of Update. It is filled by a read, but Insert neither writes it
    ''' nor refreshes it.
    ''' </summary>
    Public Property ID As Integer = 0
#Region "Tabellenfelder"
    ''' <summary>
    ''' On insert and update, posGUID is passed through c_left with 36 (the length of a GUID string)
    ''' and User with 100. Bemerkungen is written at full length.
    ''' </summary>
    Public Property posGUID As String = ""
    Public Property BelegNr As Integer = 0
    Public Property User As String = ""
    Public Property Bemerkungen As String = ""
    ''' <summary>
    ''' Holds the Date default (1 January 0001) until it is set or read.
    ''' </summary>
    Public Property Zeitpunkt As Date
#End Region

    Public Sub New(ByVal sBelegart As String)
        Init(sBelegart)
    End Sub

    ''' <summary>
    ''' Loads the row with the given ID right away. A failure does not throw, so callers should
    ''' check NoMatch afterwards.
    ''' </summary>
    Public Sub New(ByVal sBelegart As String, ByVal _ID As Integer)
        Dim msg As String = "Sub Tab_AuftragPos_Deleted_Base.new " & _ID
        Try

            Init(sBelegart)
            ID = _ID
            Call Read(ID)
        Catch EX As Exception
            msgError(EX)
        End Try
    End Sub

    ''' <summary>
    ''' Derives the table name from the document type: "Auftrag" gives "AuftragPos_Deleted" and
    ''' "WaBericht" gives "WaBerichtPos_Deleted". Because of Option Compare Text, the Select Case
    ''' matches the type without regard to case.
    ''' </summary>
    Public Sub Init(ByVal sBelegart As String)
        Dim msg As String = "Sub Tab_Auftrag_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            TableName = Belegart & Zus
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    ' DB_Check_Init runs for the group first, and only then is dbBeleg taken from
                    ' the shared dbAuftrag (or dbWartung below).
                    Call DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    Call DB_Check_Init(DBGrp)
                    dbBeleg = dbWartung
                ' Any other type leaves DBGrp empty and dbBeleg unchanged.
                Case Else
            End Select
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a filter such as "ID = 42" and delegates to ReadByFilter. It returns True only if a
    ''' matching row was loaded into the properties.
    ''' </summary>
    Public Function Read(ByVal _ID As Integer) As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.Read " & _ID
        Try
            ID = _ID
            Dim sFilter As String = "ID = " & ID & ""
            Call ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter is raw SQL text placed after WHERE, and sOrderBy is raw text placed after ORDER BY.
    ''' Both are concatenated, not parameterised. An empty sFilter reads the whole table and takes
    ''' its first row.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.ReadByFilter " & sFilter
        Try
            If dbBeleg.IsMySQL Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.ReadByFilterAccess " & sFilter
        Try
            ' NoMatch is set before anything else, so a missing connection, a failed query or an
            ' empty result all report "not found". The properties keep their previous values when
            ' no row is read.
            NoMatch = True
            Dim conn As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB()
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim cmdtext As String = "SELECT * FROM " & TableName
                    ' Every asterisk becomes a percent sign, so the filter "posGUID LIKE 'ab*'" is
                    ' sent as "posGUID LIKE 'ab%'".
                    If (Len(sFilter) <> 0) Then
                        sFilter = Replace(sFilter, "*", "%")
                        cmdtext = cmdtext & " WHERE " & sFilter
                    End If
                    If (Len(sOrderBy) <> 0) Then
                        cmdtext = cmdtext & " ORDER BY " & sOrderBy
                    End If

                    Using cmd As New System.Data.OleDb.OleDbCommand(cmdtext, conn)
                        Try
                            conn.Open()

                            Dim reader As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader()
                            ' Only the first returned row is copied; Exit While stops after it.
                            ' When several rows match, sOrderBy decides which one is loaded.
                            While reader.Read()

                                ID = col_int(reader, "ID")
                                posGUID = col_Str(reader, "posGUID")
                                BelegNr = col_int(reader, "BelegNr")
                                User = col_Str(reader, "User")
                                Bemerkungen = col_Str(reader, "Bemerkungen")
                                Zeitpunkt = col_date(reader, "Zeitpunkt")
                                NoMatch = False
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function

    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.Read " & _ID
        Try
            ' Same steps as the Access read, but through a MySqlConnection: reset NoMatch, build
            ' the SELECT, translate asterisks and copy only the first row.
            NoMatch = True
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL()
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim cmdtext As String = "SELECT * FROM " & TableName
                    If (Len(sFilter) <> 0) Then
                        sFilter = Replace(sFilter, "*", "%")
                        cmdtext = cmdtext & " WHERE " & sFilter
                    End If
                    If (Len(sOrderBy) <> 0) Then
                        cmdtext = cmdtext & " ORDER BY " & sOrderBy
                    End If

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(cmdtext, conn)
                        Try
                            conn.Open()

                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                            While reader.Read()

                                ID = col_int(reader, "ID")
                                posGUID = col_Str(reader, "posGUID")
                                BelegNr = col_int(reader, "BelegNr")
                                User = col_Str(reader, "User")
                                Bemerkungen = col_Str(reader, "Bemerkungen")
                                Zeitpunkt = col_date(reader, "Zeitpunkt")
                                NoMatch = False
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch

    End Function

    ''' <summary>
    ''' Dispatches to the backend. The result is True only when the INSERT ran without an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.Insert "
        Dim result As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                result = InsertMySQL()
            Else
                result = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

    Private Function InsertAccess() As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.InsertAccess "
        Dim result As Boolean = False
        Try
            Dim conn As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB()
            If Not IsNothing(conn) Then

                Using (conn)
                    ' ID is left out of the column list, so the table supplies its value, and this
                    ' object's ID is not updated afterwards. User is bracketed so that it is read
                    ' as a column name.
                    Dim cmdtext As String = "INSERT INTO " & TableName & " ([posGUID], [BelegNr], [User], [Bemerkungen], [Zeitpunkt]) VALUES (?, ?, ?, ?, ?)"
                    Using cmd As New System.Data.OleDb.OleDbCommand(cmdtext, conn)
                        ' OleDb binds "?" placeholders by position, not by name. The order of the
                        ' Parameters.Add calls must therefore match the column list exactly.
                        cmd.Parameters.Add("@posGUID", System.Data.OleDb.OleDbType.VarChar).Value = c_left(posGUID, 36)
                        cmd.Parameters.Add("@BelegNr", System.Data.OleDb.OleDbType.Integer).Value = BelegNr
                        cmd.Parameters.Add("@User", System.Data.OleDb.OleDbType.VarChar).Value = c_left(User, 100)
                        cmd.Parameters.Add("@Bemerkungen", System.Data.OleDb.OleDbType.VarChar).Value = Bemerkungen
                        ' The date parameter has to be added fifth, so that it lines up with the
                        ' fifth placeholder for Zeitpunkt.
                        cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                        Try
                            conn.Open()
                            ' ExecuteScalar serves only to run the statement; its return value is
                            ' ignored.
                            cmd.ExecuteScalar()
                            conn.Close()
                            result = True
                        Catch ex As Exception
                            ' The connection is closed before the error is reported, and result
                            ' stays False.
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

    Private Function InsertMySQL() As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.InsertMySQL "
        Dim result As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL()
            If Not IsNothing(conn) Then

                Using (conn)
                    ' MySQL binds the named @ parameters by name. The backticks quote the column
                    ' names.
                    Dim cmdtext As String = "INSERT INTO " & TableName & " (`posGUID`, `BelegNr`, `User`, `Bemerkungen`, `Zeitpunkt`) VALUES (@posGUID, @BelegNr, @User, @Bemerkungen, @Zeitpunkt)"
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(cmdtext, conn)
                        cmd.Parameters.AddWithValue("@posGUID", c_left(posGUID, 36))
                        cmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                        cmd.Parameters.AddWithValue("@User", c_left(User, 100))
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            result = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Overwrites all five data columns of the row whose ID equals the ID property, so that
    ''' property must hold a loaded or known key. The result is True whenever the statement runs,
    ''' even when no row matches (for example while ID is still 0).
    ''' </summary>
    Public Function Update() As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.Update "
        Dim result As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                result = UpdateMySQL()
            Else
                result = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

    Public Function UpdateAccess() As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.Update "
        Dim result As Boolean = False
        Try
            Dim conn As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB()
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim cmdtext As String = "UPDATE " & TableName & " SET " &
                        " [posGUID] = ?, [BelegNr] = ?, [User] = ?, [Bemerkungen] = ?, [Zeitpunkt] = ? " &
                        " WHERE [ID] = ?"
                    Using cmd As New System.Data.OleDb.OleDbCommand(cmdtext, conn)
                        cmd.Parameters.Add("@posGUID", System.Data.OleDb.OleDbType.VarChar).Value = c_left(posGUID, 36)
                        cmd.Parameters.Add("@BelegNr", System.Data.OleDb.OleDbType.Integer).Value = BelegNr
                        cmd.Parameters.Add("@User", System.Data.OleDb.OleDbType.VarChar).Value = c_left(User, 100)
                        cmd.Parameters.Add("@Bemerkungen", System.Data.OleDb.OleDbType.VarChar).Value = Bemerkungen
                        cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)

                        ' @ID must be added last, because it fills the final "?" in the WHERE
                        ' clause.
                        cmd.Parameters.Add("@ID", System.Data.OleDb.OleDbType.Integer).Value = ID
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            result = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.Update "
        Dim result As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL()
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim cmdtext As String = "UPDATE " & TableName & " SET " &
                        " `posGUID`=@posGUID, `BelegNr`=@BelegNr, `User`=@User, `Bemerkungen`=@Bemerkungen, `Zeitpunkt`=@Zeitpunkt " &
                        " WHERE ID = @ID"
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(cmdtext, conn)
                        cmd.Parameters.AddWithValue("@posGUID", c_left(posGUID, 36))
                        cmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                        cmd.Parameters.AddWithValue("@User", c_left(User, 100))
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)

                        ' Bound by name to the @ID in the WHERE clause.
                        cmd.Parameters.AddWithValue("@ID", ID)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            result = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' sFilter is inserted as raw text after WHERE, and asterisks are not translated here as they
    ''' are for reads. An empty filter leaves "where " with nothing after it. The database rejects
    ''' that statement, the error is reported, and the result is False.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.DeleteByFilter "
        Dim result As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                result = DeleteByFilterMySQL(sFilter)
            Else
                result = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.DeleteByFilterMySQL "
        Dim result As Boolean = False
        Try
            Dim conn As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB()
            If Not IsNothing(conn) Then
                Using (conn)
                    ' Deletes every row that matches the filter, not just the loaded one.
                    Dim cmdtext As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As New System.Data.OleDb.OleDbCommand(cmdtext, conn)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            result = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim msg As String = "Function Tab_AuftragPos_Deleted.DeleteByFilterAccess "
        Dim result As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL()
            If Not IsNothing(conn) Then
                Using (conn)
                    ' Same statement as the Access variant, sent through a MySqlCommand.
                    Dim cmdtext As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(cmdtext, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            result = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then
                                conn.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

End Class
