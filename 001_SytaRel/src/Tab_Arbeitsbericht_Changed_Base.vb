' Maps one row of the Arbeitsbericht_Changed table onto properties and reads, inserts, updates and
' deletes it over either an OleDb or a MySQL connection taken from dbArbeit. Each public operation
' checks dbArbeit.IsMySQL and hands off to a matching routine that builds the SQL in that
' backend's dialect. Reads copy the first returned row into the properties and record the outcome
' in NoMatch. Insert and Update write the current property values back, keyed by GUID. Errors are
' caught inside each routine and passed to msgError, so callers learn of failure only from the
' Boolean results and NoMatch.
Option Compare Text

Public MustInherit Class Tab_Arbeitsbericht_Changed_Base

    ''' <summary>
    ''' DBGrp is the group name handed to DB_Check_Init by both constructors. TableName is spliced
    ''' unquoted into every statement this class builds.
    ''' </summary>
    Public Property DBGrp As String = "ARBEIT"
    Public Property TableName As String = "Arbeitsbericht_Changed"
    ''' <summary>
    ''' Each backend read sets NoMatch to True first and clears it only when a row is copied in, so
    ''' after a read it tells whether the properties were loaded.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    ''' <summary>
    ''' Key used by Read, Update and the keyed constructor. Insert passes it through c_left with a
    ''' limit of 36.
    ''' </summary>
    Public Property GUID As String = ""
    Public Property Deleted As Boolean = False
    Public Property User As String = ""
    Public Property Bemerkungen As String = ""
    ''' <summary>
    ''' Zeitpunkt, SendenAb and SendeDat have no initializer, so they hold the Date default
    ''' (1/1/0001) until read or set. All three are written through cmdPars_AddDate.
    ''' </summary>
    Public Property Zeitpunkt As Date
    Public Property ZuSenden As Boolean = False
    Public Property SendenAb As Date
    Public Property SendeDat As Date
    Public Property MitarbeiterListe As String = ""


    ''' <summary>
    ''' Only prepares the database group and reads nothing. Set the properties on this empty record,
    ''' then call Insert.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row whose GUID equals _GUID. A constructor cannot return the outcome, so check
    ''' NoMatch afterwards.
    ''' </summary>
    Public Sub New(_GUID As String)

        Dim FN = "Sub Tab_Arbeitsbericht_Changed_Base.new "
        Try
            DB_Check_Init(DBGrp)
            GUID = _GUID
            ' Single quotes are doubled so the key stays one literal. For example, ab'c becomes
            ' GUID = 'ab''c'.
            Dim sFilter = "GUID = '" & Replace(GUID, "'", "''") & "'"

            ' The flag is raised only around this call. ReadByFilter catches its own exceptions,
            ' so the reset on the next line still runs.
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Same lookup as the keyed constructor, but it returns True when a row was found. On no match
    ''' GUID keeps _GUID and the other properties keep their earlier values, because nothing clears
    ''' them.
    ''' </summary>
    Public Function Read(_GUID As String) As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.Read "
        Try
            GUID = _GUID
            Dim sFilter = "GUID = '" & Replace(GUID, "'", "''") & "'"

            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False

        Catch ex As Exception
            msgError(ex)
        End Try

        Return (Not NoMatch)

    End Function


    ''' <summary>
    ''' sFilter and sOrderBy are inserted into the SQL as given, so the caller must quote and escape
    ''' any values in them. Only the first row is loaded, so sOrderBy decides which one wins when
    ''' several match. For example, filter ZuSenden = True with order Zeitpunkt DESC loads the
    ''' latest such row. The backend's return value is ignored; the result comes from NoMatch.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.ReadByFilter " & sFilter
        Try
            If dbArbeit.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        Return (Not NoMatch)

    End Function

    ''' <summary>
    ''' OleDb form of the read. It builds SELECT * with the optional WHERE and ORDER BY and copies
    ''' at most one row into the properties.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.ReadByFilterAccess " & sFilter
        Try

            ' Set before the connection check, so a missing connection also reads as no match.
            NoMatch = True
            Dim connPN As OleDb.OleDbConnection = dbArbeit.getConnOleDB()
            If IsNothing(connPN) Then Return False

            Using (connPN)
                Dim sql = "SELECT * FROM " & TableName
                ' Len of an empty filter is 0, which counts as False. The query then has no WHERE
                ' and the first row of the whole table is loaded.
                If Len(sFilter) Then
                    ' Every asterisk becomes a LIKE wildcard, including any inside quoted values
                    ' but the key of Read and New. For example, User LIKE 'Mei*' becomes User
                    ' LIKE 'Mei%'.
                    If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                    sql = sql & " WHERE " & sFilter
                End If
                If Len(sOrderBy) Then sql = sql & " ORDER BY " & sOrderBy

                Using cmd As New OleDb.OleDbCommand(sql, connPN)
                    Try
                        connPN.Open()

                        Dim dr As OleDb.OleDbDataReader = cmd.ExecuteReader()

                        ' The loop body runs at most once. Exit While after the copy stops at the
                        ' first row, so any further matches are never looked at.
                        While dr.Read()
                            GUID = col_Str(dr, "GUID")
                            Deleted = col_bool(dr, "Deleted")
                            User = col_Str(dr, "User")
                            Bemerkungen = col_Str(dr, "Bemerkungen")
                            Zeitpunkt = col_date(dr, "Zeitpunkt")
                            ZuSenden = col_bool(dr, "ZuSenden")
                            SendenAb = col_date(dr, "SendenAb")
                            SendeDat = col_date(dr, "SendeDat")
                            MitarbeiterListe = col_Str(dr, "MitarbeiterListe")

                            NoMatch = False
                            Exit While
                        End While
                        connPN.Close()

                    Catch ex As Exception
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

        Return (Not NoMatch)

    End Function
    ''' <summary>
    ''' MySQL twin of the OleDb read. It uses the same SQL building, the same wildcard rule guarded
    ''' by bExactKey and the same first-row copy, through MySqlClient types.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.Read "
        Try

            NoMatch = True
            Dim connPN As MySql.Data.MySqlClient.MySqlConnection = dbArbeit.getConnMySQL()
            If IsNothing(connPN) Then Return False

            Using (connPN)
                Dim sql = "SELECT * FROM " & TableName
                If Len(sFilter) Then
                    If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                    sql = sql & " WHERE " & sFilter
                End If
                If Len(sOrderBy) Then sql = sql & " ORDER BY " & sOrderBy

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, connPN)
                    Try
                        connPN.Open()

                        Dim dr As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()

                        While dr.Read()
                            GUID = col_Str(dr, "GUID")
                            Deleted = col_bool(dr, "Deleted")
                            User = col_Str(dr, "User")
                            Bemerkungen = col_Str(dr, "Bemerkungen")
                            Zeitpunkt = col_date(dr, "Zeitpunkt")
                            ZuSenden = col_bool(dr, "ZuSenden")
                            SendenAb = col_date(dr, "SendenAb")
                            SendeDat = col_date(dr, "SendeDat")
                            MitarbeiterListe = col_Str(dr, "MitarbeiterListe")

                            NoMatch = False
                            Exit While
                        End While
                        connPN.Close()

                    Catch ex As Exception
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

        Return (Not NoMatch)

    End Function


    ''' <summary>
    ''' Returns True only when the chosen backend routine ran the INSERT without an exception. Any
    ''' failure has already gone to msgError.
    ''' </summary>
    Public Function Insert() As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.Insert "
        Dim ret As Boolean = False

        Try
            If dbArbeit.IsMySQL Then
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

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.InsertAccess "
        Dim ret As Boolean = False
        Try

            Dim connPN As OleDb.OleDbConnection = dbArbeit.getConnOleDB()
            If IsNothing(connPN) Then Return False

            Using (connPN)

                Dim sql = "INSERT INTO " & TableName
                ' Column names are bracketed so that names such as User are read as columns. The
                ' nine ? placeholders are filled in the order the parameters are added below.
                sql = sql & " ([GUID], [Deleted], [User], [Bemerkungen], [Zeitpunkt], [ZuSenden], [SendenAb], [SendeDat], [MitarbeiterListe]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"

                Using cmd As New OleDb.OleDbCommand(sql, connPN)
                    ' OleDb binds ? placeholders by position and ignores parameter names. Each
                    ' Add, and each cmdPars_AddDate call, must therefore keep the column order of
                    ' the list above. GUID and User go through c_left with limits 36 and 100,
                    ' while Bemerkungen and MitarbeiterListe are passed in full.
                    cmd.Parameters.Add("@GUID", OleDb.OleDbType.VarChar).Value = c_left(GUID, 36)
                    cmd.Parameters.Add("@Deleted", OleDb.OleDbType.Boolean).Value = Deleted
                    cmd.Parameters.Add("@User", OleDb.OleDbType.VarChar).Value = c_left(User, 100)
                    cmd.Parameters.Add("@Bemerkungen", System.Data.OleDb.OleDbType.VarChar).Value = Bemerkungen
                    cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                    cmd.Parameters.Add("@ZuSenden", OleDb.OleDbType.Boolean).Value = ZuSenden
                    cmdPars_AddDate(cmd, "SendenAb", SendenAb)
                    cmdPars_AddDate(cmd, "SendeDat", SendeDat)
                    cmd.Parameters.Add("@MitarbeiterListe", OleDb.OleDbType.VarChar).Value = MitarbeiterListe

                    Try
                        connPN.Open()
                        ' ExecuteScalar runs the INSERT and its result is discarded. ret becomes
                        ' True only after this call and Close both succeed.
                        cmd.ExecuteScalar()
                        connPN.Close()
                        ret = True

                    Catch ex As Exception
                        ' State 0 is ConnectionState.Closed. The connection is closed only if it
                        ' was opened before the failure, and then the error is reported.
                        If Not connPN.State = 0 Then connPN.Close()
                        msgError(ex)
                    End Try

                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' MySQL version of Insert. It binds named @ parameters, so the AddWithValue order need not
    ''' follow the column list, and each parameter's type is inferred from its .NET value.
    ''' </summary>
    Private Function InsertMySQL() As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.InsertMySQL "
        Dim ret As Boolean = False
        Try

            Dim connPN As MySql.Data.MySqlClient.MySqlConnection = dbArbeit.getConnMySQL()
            If IsNothing(connPN) Then Return False

            Using (connPN)

                Dim sql = "INSERT INTO " & TableName
                sql = sql & " (`GUID`, `Deleted`, `User`, `Bemerkungen`, `Zeitpunkt`, `ZuSenden`, `SendenAb`, `SendeDat`, `MitarbeiterListe`) VALUES (@GUID, @Deleted, @User, @Bemerkungen, @Zeitpunkt, @ZuSenden, @SendenAb, @SendeDat, @MitarbeiterListe)"

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, connPN)
                    cmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                    cmd.Parameters.AddWithValue("@Deleted", Deleted)
                    cmd.Parameters.AddWithValue("@User", c_left(User, 100))
                    cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                    cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                    cmd.Parameters.AddWithValue("@ZuSenden", ZuSenden)
                    cmdPars_AddDate(cmd, "SendenAb", SendenAb)
                    cmdPars_AddDate(cmd, "SendeDat", SendeDat)
                    cmd.Parameters.AddWithValue("@MitarbeiterListe", MitarbeiterListe)

                    Try
                        connPN.Open()
                        cmd.ExecuteScalar()
                        connPN.Close()
                        ret = True

                    Catch ex As Exception
                        If Not connPN.State = 0 Then connPN.Close()
                        msgError(ex)
                    End Try

                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' True means the UPDATE ran without an exception, not that a row changed. A GUID that matches
    ''' no row still returns True.
    ''' </summary>
    Public Function Update() As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.Update "
        Dim ret As Boolean = False

        Try
            If dbArbeit.IsMySQL Then
                ret = UpdateMySQL()
            Else
                ret = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret

    End Function


    ''' <summary>
    ''' Unlike its siblings this routine is Public. Called directly it always uses OleDb, whatever
    ''' IsMySQL says.
    ''' </summary>
    Public Function UpdateAccess() As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.Update "
        Dim ret As Boolean = False

        Try

            Dim connPN As OleDb.OleDbConnection = dbArbeit.getConnOleDB()
            If IsNothing(connPN) Then Return False

            Using (connPN)

                Dim sql = "UPDATE " & TableName
                ' Every column except GUID is overwritten from the properties. Read the row first,
                ' or set every field, or default values replace the stored ones.
                sql = sql & " SET  [Deleted] = ?, [User] = ?, [Bemerkungen] = ?, [Zeitpunkt] = ?, [ZuSenden] = ?, [SendenAb] = ?, [SendeDat] = ?, [MitarbeiterListe] = ? " &
                            " WHERE GUID = ?"

                Using cmd As New OleDb.OleDbCommand(sql, connPN)
                    cmd.Parameters.Add("@Deleted", OleDb.OleDbType.Boolean).Value = Deleted
                    cmd.Parameters.Add("@User", OleDb.OleDbType.VarChar).Value = c_left(User, 100)
                    cmd.Parameters.Add("@Bemerkungen", System.Data.OleDb.OleDbType.VarChar).Value = Bemerkungen
                    cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                    cmd.Parameters.Add("@ZuSenden", OleDb.OleDbType.Boolean).Value = ZuSenden
                    cmdPars_AddDate(cmd, "SendenAb", SendenAb)
                    cmdPars_AddDate(cmd, "SendeDat", SendeDat)
                    cmd.Parameters.Add("@MitarbeiterListe", OleDb.OleDbType.VarChar).Value = MitarbeiterListe
                    ' Added last because the WHERE placeholder is the last ?. Unlike Insert, the
                    ' key is not passed through c_left here.
                    cmd.Parameters.Add("@GUID", OleDb.OleDbType.VarChar).Value = GUID

                    Try
                        connPN.Open()
                        cmd.ExecuteScalar()
                        connPN.Close()
                        ret = True

                    Catch ex As Exception
                        If Not connPN.State = 0 Then connPN.Close()
                        msgError(ex)
                    End Try

                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret

    End Function
    ''' <summary>
    ''' MySQL version of the update, with named parameters. The GUID in the WHERE clause is matched
    ''' exactly as held in the property.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean

        Dim FN = "Function Tab_Arbeitsbericht_Changed_Base.Update "
        Dim ret As Boolean = False

        Try

            Dim connPN As MySql.Data.MySqlClient.MySqlConnection = dbArbeit.getConnMySQL()
            If IsNothing(connPN) Then Return False

            Using (connPN)

                Dim sql = "UPDATE " & TableName
                sql = sql & " SET  `Deleted`=@Deleted, `User`=@User, `Bemerkungen`=@Bemerkungen, `Zeitpunkt`=@Zeitpunkt, `ZuSenden`=@ZuSenden, `SendenAb`=@SendenAb, `SendeDat`=@SendeDat, `MitarbeiterListe`=@MitarbeiterListe " &
                            " WHERE GUID = @GUID"

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, connPN)
                    cmd.Parameters.AddWithValue("@Deleted", Deleted)
                    cmd.Parameters.AddWithValue("@User", c_left(User, 100))
                    cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                    cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                    cmd.Parameters.AddWithValue("@ZuSenden", ZuSenden)
                    cmdPars_AddDate(cmd, "SendenAb", SendenAb)
                    cmdPars_AddDate(cmd, "SendeDat", SendeDat)
                    cmd.Parameters.AddWithValue("@MitarbeiterListe", MitarbeiterListe)
                    cmd.Parameters.AddWithValue("@GUID", GUID)

                    Try
                        connPN.Open()
                        cmd.ExecuteScalar()
                        connPN.Close()
                        ret = True

                    Catch ex As Exception
                        If Not connPN.State = 0 Then connPN.Close()
                        msgError(ex)
                    End Try

                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret

    End Function

    ''' <summary>
    ''' Removes every row matching sFilter and returns True even when none matched. Unlike
    ''' ReadByFilter, it does not turn * into % and does not check for an empty filter. An empty
    ''' filter leaves nothing after where, which fails; the failure goes to msgError and the result
    ''' is False.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean

        Dim FN As String = "Function Tab_Arbeitsbericht_Changed_Base.DeleteByFilter "
        Dim ret As Boolean = False
        Try

            If dbArbeit.IsMySQL Then
                ret = DeleteByFilterMySQL(sFilter)
            Else
                ret = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret

    End Function
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean

        Dim FN As String = "Function Tab_Arbeitsbericht_Changed_Base.DeleteByFilterMySQL "
        Dim ret As Boolean = False
        Try

            Dim connPN As OleDb.OleDbConnection = dbArbeit.getConnOleDB()
            If IsNothing(connPN) Then Return False

            Using (connPN)
                ' The filter text is appended as given, so its values must already be quoted and
                ' escaped by the caller.
                Dim sql As String = "Delete from " & TableName & " where " & sFilter

                Using cmd As New OleDb.OleDbCommand(sql, connPN)
                    Try
                        connPN.Open()
                        cmd.ExecuteScalar()
                        connPN.Close()
                        ret = True

                    Catch ex As Exception
                        If Not connPN.State = 0 Then connPN.Close()
                        msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' MySQL form of the delete, with the same raw filter and the same error handling as the OleDb
    ''' one.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean

        Dim FN As String = "Function Tab_Arbeitsbericht_Changed_Base.DeleteByFilterAccess "
        Dim ret As Boolean = False
        Try

            Dim connPN As MySql.Data.MySqlClient.MySqlConnection = dbArbeit.getConnMySQL()
            If IsNothing(connPN) Then Return False

            Using (connPN)
                Dim sql As String = "Delete  from " & TableName & " where " & sFilter

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, connPN)
                    Try
                        connPN.Open()
                        cmd.ExecuteScalar()
                        connPN.Close()
                        ret = True

                    Catch ex As Exception
                        If Not connPN.State = 0 Then connPN.Close()
                        msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function



End Class
