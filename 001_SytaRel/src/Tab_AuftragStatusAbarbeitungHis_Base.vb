Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
''' <summary>
''' Base class for one row of a status history table. It holds the row's columns as properties and
''' reads, inserts, updates or deletes that row in either an Access database through OleDb or a
''' MySQL database. Each call picks the back end from dbBeleg.IsMySQL. Init must run first because
''' every operation uses dbBeleg and TableName, and both constructors call it.
''' </summary>
Public MustInherit Class Tab_AuftragStatusAbarbeitungHis_Base


    Public Property Belegart As String = ""
    Public Property dbBeleg As DB
    ''' <summary>
    ''' Suffix appended to Belegart to form TableName, so "Auftrag" gives the table
    ''' "AuftragStatusAbarbeitungHis".
    ''' </summary>
    Public Property Zus As String = "StatusAbarbeitungHis"
    Public Property DBGrp As String = ""
    Public Property TableName As String = ""
    ''' <summary>
    ''' Set True at the start of each read and set False once a row is loaded; Read and ReadByFilter
    ''' return its negation.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False
    ''' <summary>
    ''' Key of the row. Read and Update find the row by it, and Insert writes it exactly as given,
    ''' so the caller must set it before calling Insert.
    ''' </summary>
    Public Property GUID As String = ""
    Public Property Nr As Int32 = 0
    Public Property Status As String = ""
    Public Property StatusU As String = ""
    Public Property StatusDatumZeit As Date
    Public Property Sachbearbeiter As String = ""
    Public Property StatusBemerkungen As String = ""
    Public Property Wiedervorlage As Date
    Public Property Kategorie As String = ""


    ''' <summary>
    ''' Builds an empty record bound to the table for sBelegart; no database read happens here.
    ''' </summary>
    Sub New(sBelegart As String)
        Init(sBelegart)
    End Sub
    ''' <summary>
    ''' Binds to the table and loads the row with key _GUID at once; afterwards NoMatch tells
    ''' whether that row was found.
    ''' </summary>
    Sub New(sBelegart As String, _GUID As String)
        Dim Source As String = "Sub Tab_AuftragStatusAbarbeitungHis_Base.new " & _GUID
        Try
            Init(sBelegart)
            GUID = _GUID
            Read(GUID)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the database group and the connection from the document type. Under Option Compare
    ''' Text the Select Case ignores case, so "auftrag" also matches. Any other value leaves DBGrp
    ''' empty and dbBeleg unset, so later calls raise on dbBeleg.IsMySQL and end in msgError.
    ''' </summary>
    Sub Init(sBelegart As String)
        Dim Source As String = "Sub Tab_Auftrag_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            TableName = Belegart & Zus
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    ' The group check runs before the global connection object is copied, so
                    ' dbBeleg receives whatever state DB_Check_Init leaves behind.
                    Call modDB.DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    Call modDB.DB_Check_Init(DBGrp)
                    dbBeleg = dbWartung
            End Select
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Function Read(_GUID As String) As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.Read " & _GUID
        Try
            GUID = _GUID
            ' The key is placed inside a quoted literal, so single quotes are doubled; for
            ' example, ab'c becomes 'ab''c'. MySQL also treats backslash as an escape character in
            ' string literals, so backslashes are doubled for that back end only.
            Dim sGuid As String = Replace(GUID, "'", "''")
            If dbBeleg.IsMySQL = True Then sGuid = Replace(sGuid, "\", "\\")
            Dim sFilter = "GUID = '" & sGuid & "'"
            ' The flag stays set for this one ReadByFilter call only. ReadByFilter catches its own
            ' errors, so the reset on the next line still runs.
            bExactKey = True
            ReadByFilter(sFilter, "")
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter is a raw SQL condition placed after WHERE, and sOrderBy is placed after ORDER BY.
    ''' Both go into the text unchanged apart from the * to % swap, so callers must quote their own
    ''' values. Returns True when at least one row matched; only the first row is loaded.
    ''' </summary>
    Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.ReadByFilter " & sFilter
        Try
            If dbBeleg.IsMySQL = True Then
                Call Me.ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call Me.ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.ReadByFilterAccess " & sFilter
        Try
            ' Reset before connecting so that a failed connection or an empty result reports no
            ' match. The properties themselves are not cleared and keep the previous record's
            ' values when nothing is found.
            NoMatch = True
            Using cn = dbBeleg.getConnOleDB
                ' If getConnOleDB returns Nothing, the query is skipped and NoMatch stays True.
                If Not IsNothing(cn) Then
                    Dim sql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' Lets callers write * as a LIKE wildcard. The swap hits every * in the
                        ' filter, quoted text included; for example, Status LIKE 'Off*' becomes
                        ' Status LIKE 'Off%'.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sql += " WHERE " & sFilter
                    End If
                    ' When several rows match, this order decides which one is loaded, since the
                    ' loop stops after the first row.
                    If Len(sOrderBy) Then sql += " ORDER BY " & sOrderBy
                    Using cmd As New OleDbCommand(sql, cn)
                        Try
                            cn.Open()
                            Dim dr As OleDbDataReader = cmd.ExecuteReader
                            Do While dr.Read()
                                GUID = col_Str(dr, "GUID", 0)
                                Nr = col_int(dr, "Nr")
                                Status = col_Str(dr, "Status", 0)
                                StatusU = col_Str(dr, "StatusU", 0)
                                StatusDatumZeit = col_date(dr, "StatusDatumZeit")
                                Sachbearbeiter = col_Str(dr, "Sachbearbeiter", 0)
                                StatusBemerkungen = col_Str(dr, "StatusBemerkungen", 0)
                                Wiedervorlage = col_date(dr, "Wiedervorlage")
                                Kategorie = col_Str(dr, "Kategorie", 0)
                                NoMatch = False

                                ' Only the first row is taken; any later rows are left unread.
                                Exit Do
                            Loop
                            cn.Close()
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
    ''' Same steps as ReadByFilterAccess but with the MySQL connection, command and reader types.
    ''' Keep the two in step when columns change.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.Read " & Me._GUID
        Try
            NoMatch = True
            Using cn = dbBeleg.getConnMySQL
                If Not IsNothing(cn) Then
                    Dim sql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sql += " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sql += " ORDER BY " & sOrderBy
                    Using cmd As New MySqlCommand(sql, cn)
                        Try
                            cn.Open()
                            Dim dr As MySqlDataReader = cmd.ExecuteReader
                            Do While dr.Read()
                                GUID = col_Str(dr, "GUID", 0)
                                Nr = col_int(dr, "Nr")
                                Status = col_Str(dr, "Status", 0)
                                StatusU = col_Str(dr, "StatusU", 0)
                                StatusDatumZeit = col_date(dr, "StatusDatumZeit")
                                Sachbearbeiter = col_Str(dr, "Sachbearbeiter", 0)
                                StatusBemerkungen = col_Str(dr, "StatusBemerkungen", 0)
                                Wiedervorlage = col_date(dr, "Wiedervorlage")
                                Kategorie = col_Str(dr, "Kategorie", 0)
                                NoMatch = False

                                Exit Do
                            Loop
                            cn.Close()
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
    ''' Writes the current property values as a new row in TableName. Returns True only when the
    ''' statement ran without an exception.
    ''' </summary>
    Function Insert() As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.Insert "
        Dim result As Boolean = False
        Try
            If dbBeleg.IsMySQL = True Then
                result = Me.InsertMySQL
            Else
                result = Me.InsertAccess
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

    Private Function InsertAccess() As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.InsertAccess "
        Dim result As Boolean = False
        Try
            Using cn = dbBeleg.getConnOleDB
                If Not IsNothing(cn) Then
                    ' OleDb binds ? placeholders by position, not by name, so the parameters below
                    ' must be added in exactly this column order.
                    Dim sql As String = "INSERT INTO " & TableName &
                               " ([GUID], [Nr], [Status], [StatusU], [StatusDatumZeit], [Sachbearbeiter], [StatusBemerkungen], [Wiedervorlage], [Kategorie]) " &
                               "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using cmd As New OleDbCommand(sql, cn)
                        ' Text values pass through c_left with 36, 50 and 20 as limits;
                        ' StatusBemerkungen is passed without a limit.
                        cmd.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)
                        cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
                        cmd.Parameters.Add("@Status", OleDbType.VarChar).Value = c_left(Status, 50)
                        cmd.Parameters.Add("@StatusU", OleDbType.VarChar).Value = c_left(StatusU, 50)
                        ' cmdPars_AddDate is called in the date column's own slot so that the
                        ' positional order stays intact.
                        cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                        cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 20)
                        cmd.Parameters.Add("@StatusBemerkungen", OleDbType.VarChar).Value = StatusBemerkungen
                        cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                        cmd.Parameters.Add("@Kategorie", OleDbType.VarChar).Value = c_left(Kategorie, 50)
                        Try
                            cn.Open()
                            ' ExecuteScalar only runs the statement here; its return value is not
                            ' used.
                            cmd.ExecuteScalar()
                            cn.Close()
                            result = True
                        Catch ex As Exception
                            ' State 0 is ConnectionState.Closed, so the connection is closed here
                            ' only if it was opened before the error is reported.
                            If Not cn.State = 0 Then cn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

    Private Function InsertMySQL() As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.InsertMySQL "
        Dim result As Boolean = False
        Try
            Using cn = dbBeleg.getConnMySQL
                If Not IsNothing(cn) Then
                    ' MySQL binds the @ names, so order does not matter for correctness; the
                    ' parameters are still added in the same order as the Access version.
                    Dim sql As String = "INSERT INTO " & TableName &
                                        " (`GUID`, `Nr`, `Status`, `StatusU`, `StatusDatumZeit`, `Sachbearbeiter`, `StatusBemerkungen`, `Wiedervorlage`, `Kategorie`) " &
                                        "VALUES (@GUID, @Nr, @Status, @StatusU, @StatusDatumZeit, @Sachbearbeiter, @StatusBemerkungen, @Wiedervorlage, @Kategorie)"
                    Using cmd As New MySqlCommand(sql, cn)
                        cmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                        cmd.Parameters.AddWithValue("@Nr", Nr)
                        cmd.Parameters.AddWithValue("@Status", c_left(Status, 50))
                        cmd.Parameters.AddWithValue("@StatusU", c_left(StatusU, 50))
                        cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                        cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 20))
                        cmd.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
                        cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                        cmd.Parameters.AddWithValue("@Kategorie", c_left(Kategorie, 50))
                        Try
                            cn.Open()
                            cmd.ExecuteScalar()
                            cn.Close()
                            result = True
                        Catch ex As Exception
                            If Not cn.State = 0 Then cn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Overwrites every non-key column of the row whose GUID equals the GUID property. An UPDATE
    ''' that matches no row does not raise, so it still returns True.
    ''' </summary>
    Function Update() As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.Update "
        Dim result As Boolean = False
        Try
            If dbBeleg.IsMySQL = True Then
                result = Me.UpdateMySQL
            Else
                result = Me.UpdateAccess
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

    Function UpdateAccess() As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.Update "
        Dim result As Boolean = False
        Try
            Using cn = dbBeleg.getConnOleDB
                If Not IsNothing(cn) Then
                    ' Eight SET placeholders come first and the key placeholder comes last, so
                    ' nine parameters must be added in that same order.
                    Dim sql As String = "UPDATE " & TableName &
                                          " SET " &
                                          " [Nr] = ?, [Status] = ?, [StatusU] = ?, [StatusDatumZeit] = ?, [Sachbearbeiter] = ?, [StatusBemerkungen] = ?, [Wiedervorlage] = ?, [Kategorie] = ? " &
                                          " WHERE " &
                                          "[GUID] = ?"
                    Using cmd As New OleDbCommand(sql, cn)
                        cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
                        cmd.Parameters.Add("@Status", OleDbType.VarChar).Value = c_left(Status, 50)
                        cmd.Parameters.Add("@StatusU", OleDbType.VarChar).Value = c_left(StatusU, 50)
                        cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                        cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 20)
                        cmd.Parameters.Add("@StatusBemerkungen", OleDbType.VarChar).Value = StatusBemerkungen
                        cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                        cmd.Parameters.Add("@Kategorie", OleDbType.VarChar).Value = c_left(Kategorie, 50)

                        ' GUID is added last because its ? sits last, in the WHERE clause; adding
                        ' it earlier would bind the key into the Nr slot.
                        cmd.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)

                        Try
                            cn.Open()
                            cmd.ExecuteScalar()
                            cn.Close()
                            result = True
                        Catch ex As Exception
                            If Not cn.State = 0 Then cn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.Update "
        Dim result As Boolean = False
        Try
            Using cn = dbBeleg.getConnMySQL
                If Not IsNothing(cn) Then
                    Dim sql As String = "UPDATE " & TableName &
                                        " SET " &
                                        " `Nr`=@Nr, `Status`=@Status, `StatusU`=@StatusU, `StatusDatumZeit`=@StatusDatumZeit, `Sachbearbeiter`=@Sachbearbeiter, `StatusBemerkungen`=@StatusBemerkungen, `Wiedervorlage`=@Wiedervorlage, `Kategorie`=@Kategorie " &
                                        " WHERE GUID = @GUID"
                    Using cmd As New MySqlCommand(sql, cn)
                        cmd.Parameters.AddWithValue("@Nr", Nr)
                        cmd.Parameters.AddWithValue("@Status", c_left(Status, 50))
                        cmd.Parameters.AddWithValue("@StatusU", c_left(StatusU, 50))
                        cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                        cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 20))
                        cmd.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
                        cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                        cmd.Parameters.AddWithValue("@Kategorie", c_left(Kategorie, 50))

                        ' Named binding makes position irrelevant here; GUID is added last to
                        ' mirror the Access version.
                        cmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))

                        Try
                            cn.Open()
                            cmd.ExecuteScalar()
                            cn.Close()
                            result = True
                        Catch ex As Exception
                            If Not cn.State = 0 Then cn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' sFilter is placed after WHERE as given. Unlike ReadByFilter, no * to % swap happens, so
    ''' wildcards must be written as %. An empty filter leaves "where " with nothing after it, which
    ''' the database rejects, so the call reports the error and returns False without deleting
    ''' anything.
    ''' </summary>
    Function DeleteByFilter(sFilter As String) As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.DeleteByFilter "
        Dim result As Boolean = False
        Try
            If dbBeleg.IsMySQL = True Then
                result = Me.DeleteByFilterMySQL(sFilter)
            Else
                result = Me.DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.DeleteByFilterMySQL "
        Dim result As Boolean = False
        Try
            Using cn = dbBeleg.getConnOleDB
                If Not IsNothing(cn) Then
                    ' Removes every row matching the filter, not only the row held in the
                    ' properties.
                    Dim sql As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As New OleDbCommand(sql, cn)
                        Try
                            cn.Open()
                            cmd.ExecuteScalar()
                            cn.Close()
                            result = True
                        Catch ex As Exception
                            If Not cn.State = 0 Then cn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim Source As String = "Function Tab_AuftragStatusAbarbeitungHis.DeleteByFilterAccess "
        Dim result As Boolean = False
        Try
            Using cn = dbBeleg.getConnMySQL
                If Not IsNothing(cn) Then
                    ' Builds the same statement as the Access variant for the MySQL connection;
                    ' again no wildcard translation is applied to sFilter.
                    Dim sql As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As New MySqlCommand(sql, cn)
                        Try
                            cn.Open()
                            cmd.ExecuteScalar()
                            cn.Close()
                            result = True
                        Catch ex As Exception
                            If Not cn.State = 0 Then cn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function

End Class
'GUID, Nr, Status, StatusU, StatusDatumZeit, Sachbearbeiter, StatusBemerkungen, Wiedervorlage, Kategorie
