' Option Compare Text makes string comparisons in this module case-insensitive. The functions turn
' local master data (wage types, cost centres, orders, projects, surcharges, formulas, machines)
' into single multi-row SQLite-style "INSERT OR IGNORE" statements, and upload employee-to-office
' assignments to the transfer web service. Each builder walks a list, escapes text through
' c_SQLValue and appends every record as another VALUES group to one statement. Failures are
' passed to MobilStatus_SetSendefehler and msgError rather than rethrown. The office upload
' deletes the server's office data first, then posts one batch per office, and marks the spool
' entry MobilSpool_ID as sent only if every step succeeded.
Option Compare Text

Imports System.Data.SqlClient
Imports System.ServiceModel
Imports SytaRel.TransferService
Imports MySql.Data.MySqlClient
Imports Google.Apis.Calendar.v3.Data
Imports SytaRel.OAuth2Agent


Partial Module modExport

    ''' <summary>
    ''' Spool entry that the office upload marks as sent at the end of a fully successful run; none
    ''' of these functions assigns it.
    ''' </summary>
    Dim MobilSpool_ID As Integer


#Region "Stammdaten exportieren"

    ''' <summary>
    ''' Builds one statement covering every wage type that matches sFilter. With two records the
    ''' result looks like INSERT OR IGNORE INTO Lohnarten (...) VALUES ('10','Text',0,1),
    ''' ('11','Text',1,0). An empty list returns "". After an exception the rows appended before the
    ''' failure are still returned.
    ''' </summary>
    Private Function WS_Stammdaten_Upload_SQL_Lohnarten(sFilter As String) As String
        Dim sSQL As String = ""

        Try

            Dim sTable As String = "Lohnarten"
            Dim sFields As String = "LohnartNr, LohnartText, KzNotStd, KzIntern"
            Dim sValues As String
            Dim ltListe As New Tab_LohnartenList(sFilter, "")

            For Each lt_Satz As Tab_Lohnarten In ltListe.Items
                Dim nStd As Integer
                Dim nIntern As Integer
                ' KzNotStd is stored inverted: a record with KzStd True is sent as 0, and one with
                ' KzStd False as 1.
                If lt_Satz.KzStd Then
                    nStd = 0
                Else
                    nStd = 1
                End If
                ' KzIntern maps directly: True becomes 1 and False becomes 0. Both flags go into
                ' the statement unquoted, as numeric literals.
                If lt_Satz.KzIntern Then
                    nIntern = 1
                Else
                    nIntern = 0
                End If
                sValues = "'" + c_SQLValue(lt_Satz.LohnartNr) + "','" + c_SQLValue(lt_Satz.Bez) + "'," & nStd & "," & nIntern
                ' The first row opens the statement and each later row adds ", (...)", so the
                ' whole list becomes a single insert. OR IGNORE lets the receiving database skip
                ' rows that collide with existing keys instead of failing the batch.
                If sSQL = "" Then
                    sSQL = "INSERT OR IGNORE INTO " + sTable + "  (" + sFields + ")  VALUES (" + sValues + ")"
                Else
                    sSQL = sSQL + ", (" + sValues + ")"
                End If

            Next

        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)

            msgError(ex)
        End Try

        Return sSQL

    End Function

    ''' <summary>
    ''' Same build pattern for cost centres: two quoted, escaped text columns per row, and "" when
    ''' the filtered list is empty.
    ''' </summary>
    Private Function WS_Stammdaten_Upload_SQL_Kostenstellen(sFilter As String) As String
        Dim sSQL As String = ""

        Try

            Dim sTable As String = "Kostenstellen"
            Dim sFields As String = "Kostenstelle, Beschreibung"
            Dim sValues As String
            Dim ksListe As New Tab_KostenstellenList(sFilter, "")

            For Each ks_Satz As Tab_Kostenstellen In ksListe.Items
                sValues = "'" + c_SQLValue(ks_Satz.Kostenstelle) + "', '" + c_SQLValue(ks_Satz.Beschreibung) + "'"
                If sSQL = "" Then
                    sSQL = "INSERT OR IGNORE INTO " + sTable + "  (" + sFields + ")  VALUES (" + sValues + ")"
                Else
                    sSQL = sSQL + ", (" + sValues + ")"
                End If
            Next

        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
            msgError(ex)
        End Try

        Return sSQL

    End Function

    ''' <summary>
    ''' Fills AuftragListe from two sources sharing one statement: orders of type "Auftrag" prefixed
    ''' with A, and those of type "WaBericht" prefixed with W. For example, number 123 from each
    ''' becomes 'A123' and 'W123', so both can coexist in the AuftragNr column.
    ''' </summary>
    Private Function WS_Stammdaten_Upload_SQL_AuftragListe(sfilter As String) As String

        Dim sSQL As String = ""

        Try

            Dim sTable As String = "AuftragListe"
            Dim sFields As String = "AuftragNr, ProjektBez, Zeile1, Zeile2"
            Dim sValues As String
            Dim sAdresse1 As String = ""
            Dim sAdresse2 As String = ""
            Dim aufListe As New Tab_AuftragList("Auftrag", sfilter, "")

            For Each auf_Satz As Tab_Auftrag In aufListe.Items
                ' Zeile1 holds the customer address and Zeile2 the object address, each assembled
                ' by plain concatenation of name, street, postal code and place. Both are escaped
                ' before insertion, while the numeric Nr is concatenated directly after the
                ' prefix.
                sAdresse1 = auf_Satz.Name1 + "," + auf_Satz.Strasse + " " + auf_Satz.SPLZ + auf_Satz.SOrt
                sAdresse2 = auf_Satz.ObjName1 + "," + auf_Satz.ObjStrasse + " " + auf_Satz.ObjSPLZ + auf_Satz.ObjSOrt
                sValues = "'A" & auf_Satz.Nr & "','" + c_SQLValue(auf_Satz.ProjektBez) + "', '" + c_SQLValue(sAdresse1) + "', '" + c_SQLValue(sAdresse2) + "'"
                If sSQL = "" Then
                    sSQL = "INSERT OR IGNORE INTO " + sTable + "  (" + sFields + ")  VALUES (" + sValues + ")"
                Else
                    sSQL = sSQL + ", (" + sValues + ")"
                End If
            Next

            ' The second list continues appending to the same sSQL. The statement is started here
            ' only when the first list produced no rows.
            Dim waListe As New Tab_AuftragList("WaBericht", sfilter, "")

            For Each auf_Satz As Tab_Auftrag In waListe.Items
                sAdresse1 = auf_Satz.Name1 + "," + auf_Satz.Strasse + " " + auf_Satz.SPLZ + auf_Satz.SOrt
                sAdresse2 = auf_Satz.ObjName1 + "," + auf_Satz.ObjStrasse + " " + auf_Satz.ObjSPLZ + auf_Satz.ObjSOrt
                sValues = "'W" & auf_Satz.Nr & "','" + c_SQLValue(auf_Satz.ProjektBez) + "', '" + c_SQLValue(sAdresse1) + "', '" + c_SQLValue(sAdresse2) + "'"
                If sSQL = "" Then
                    sSQL = "INSERT OR IGNORE INTO " + sTable + "  (" + sFields + ")  VALUES (" + sValues + ")"
                Else
                    sSQL = sSQL + ", (" + sValues + ")"
                End If
            Next
        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
            msgError(ex)
        End Try

        Return sSQL

    End Function

    ''' <summary>
    ''' Exports every project on the mobile list, using an empty filter, so no caller filter
    ''' applies. Each entry's project is loaded by ProjektID, and entries whose project is not found
    ''' add no row.
    ''' </summary>
    Private Function WS_Stammdaten_Upload_SQL_ProjektListe() As String

        Dim sSQL As String = ""

        Try

            Dim sTable As String = "ProjektListe"
            Dim sFields As String = "Projekt, Suchwort, Zeile1, Zeile2"
            Dim sValues As String
            Dim sAdresse1 As String = ""
            Dim sAdresse2 As String = ""
            Dim sFilter As String = ""

            Dim ProjektList As New Tab_ProjektMobilList(sFilter, "")

            For Each ProjektMobil As Tab_ProjektMobil In ProjektList.Items
                Dim projekt As New Tab_Projekt(ProjektMobil.ProjektID)
                If projekt.NoMatch = False Then
                    ' The address lines are built step by step with str_sTrenners: name with
                    ' street, then the postal code, then the place, with ", " or " " passed as the
                    ' separator at each step.
                    sAdresse1 = str_sTrenners(projekt.Name1, ", ", projekt.Strasse)
                    sAdresse1 = str_sTrenners(sAdresse1, ", ", projekt.SPLZ)
                    sAdresse1 = str_sTrenners(sAdresse1, " ", projekt.SOrt)
                    sAdresse2 = str_sTrenners(projekt.ObjName1, ", ", projekt.ObjStrasse)
                    sAdresse2 = str_sTrenners(sAdresse2, ", ", projekt.ObjSPLZ)
                    sAdresse2 = str_sTrenners(sAdresse2, " ", projekt.ObjSOrt)
                    sValues = "'" + c_SQLValue(projekt.Bez) + "','" + c_SQLValue(projekt.Suchwort) + "', '" + c_SQLValue(sAdresse1) + "', '" + c_SQLValue(sAdresse2) + "'"
                    If sSQL = "" Then
                        sSQL = "INSERT OR IGNORE INTO " + sTable + "  (" + sFields + ")  VALUES (" + sValues + ")"
                    Else
                        sSQL = sSQL + ", (" + sValues + ")"
                    End If
                End If
                ' ZuSenden is cleared and saved for every mobile entry while the statement is
                ' being built, including entries whose project was not found. This happens before
                ' the returned SQL is uploaded anywhere.
                ProjektMobil.ZuSenden = False
                ProjektMobil.Update()
            Next

        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
            msgError(ex)
        End Try

        Return sSQL

    End Function

    ''' <summary>
    ''' Exports all surcharge records, without a filter, as number, text and a numeric rate.
    ''' </summary>
    Private Function WS_Stammdaten_Upload_SQL_BelegPosAufschlag() As String
        Dim sSQL As String = ""

        Try

            Dim sTable As String = "BelegPosAufschlag"
            Dim sFields As String = "Nr, Text, Aufschlagsatz"
            Dim sValues As String
            Dim List As New Tab_BelegPosAufschlagList()

            For Each Satz As Tab_BelegPosAufschlag In List.Items
                ' The rate is turned into text and commas are replaced by dots, so a decimal
                ' written as 12,5 under a comma-decimal culture becomes the SQL literal 12.5.
                ' Because it is inserted unquoted, the value must be a valid number.
                Dim nAufschlagsatz As String = c_str(Satz.Aufschlagsatz).Replace(",", ".")
                sValues = "'" + c_SQLValue(Satz.Nr) + "','" + c_SQLValue(Satz.Text) + "'," + nAufschlagsatz
                If sSQL = "" Then
                    sSQL = "INSERT OR IGNORE INTO " + sTable + "  (" + sFields + ")  VALUES (" + sValues + ")"
                Else
                    sSQL = sSQL + ", (" + sValues + ")"
                End If
            Next


        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
            msgError(ex)
        End Try

        Return sSQL

    End Function

    ''' <summary>
    ''' Exports all formulas. The value list must keep exactly the order of the 17 names in sFields.
    ''' </summary>
    Private Function WS_Stammdaten_Upload_SQL_Formeln() As String
        Dim sSQL As String = ""

        Try

            Dim sTable As String = "Formeln"
            Dim sFields As String = "ID, Formelname, Formel, NameA, NameB, NameC, NameD, Nachkommastellen, EPMulti, NKA, NKB, NKC, NKD, LenA, LenB, LenC, LenD"
            Dim sValues As String
            Dim List As New Tab_FormelnList()

            For Each Satz As Tab_Formeln In List.Items
                ' ID, Nachkommastellen and the NK and Len values are concatenated unquoted as
                ' numbers. Formelname, Formel, the four names and EPMulti are escaped and quoted
                ' as text.
                sValues = "" _
                    & Satz.ID & ",'" _
                    & c_SQLValue(Satz.Formelname) & "','" _
                    & c_SQLValue(Satz.Formel) & "','" _
                    & c_SQLValue(Satz.NameA) & "','" _
                    & c_SQLValue(Satz.NameB) & "','" _
                    & c_SQLValue(Satz.NameC) & "','" _
                    & c_SQLValue(Satz.NameD) & "'," _
                    & Satz.Nachkommastellen & ",'" _
                    & c_SQLValue(Satz.EPMulti) & "'," _
                    & Satz.NKA & "," _
                    & Satz.NKB & "," _
                    & Satz.NKC & "," _
                    & Satz.NKD & "," _
                    & Satz.LenA & "," _
                    & Satz.LenB & "," _
                    & Satz.LenC & "," _
                    & Satz.LenD

                If sSQL = "" Then
                    sSQL = "INSERT OR IGNORE INTO " + sTable + "  (" + sFields + ")  VALUES (" + sValues + ")"
                Else
                    sSQL = sSQL + ", (" + sValues + ")"
                End If
            Next

        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)

            msgError(ex)
        End Try

        Return sSQL

    End Function

    ''' <summary>
    ''' Exports all machines. All five columns, including GrpNr, are written as quoted, escaped
    ''' text.
    ''' </summary>
    Private Function WS_Stammdaten_Upload_SQL_Maschinen() As String
        Dim sSQL As String = ""

        Try

            Dim sTable As String = "Maschinen"
            Dim sFields As String = "Nr, Maschine, Beschreibung, GrpNr, Kategorie"
            Dim sValues As String
            Dim List As New Tab_MaschinenList()

            For Each Satz As Tab_Maschinen In List.Items
                sValues = "'" + c_SQLValue(Satz.Nr) +
                    "','" + c_SQLValue(Satz.Maschine) +
                    "','" + c_SQLValue(Satz.Beschreibung) +
                    "','" + c_SQLValue(Satz.GrpNr) +
                    "','" + c_SQLValue(Satz.Kategorie) +
                   "'"
                If sSQL = "" Then
                    sSQL = "INSERT OR IGNORE INTO " + sTable + "  (" + sFields + ")  VALUES (" + sValues + ")"
                Else
                    sSQL = sSQL + ", (" + sValues + ")"
                End If
            Next

        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
            msgError(ex)
        End Try

        Return sSQL

    End Function

    ''' <summary>
    ''' Entry point for the employee/office export. It converts the filter with c_MySQLFilter, then
    ''' picks the SQL or the Json variant depending on the standard value AndroidEinst_ExpStammSQL.
    ''' The result is False if either the variant or the setting lookup throws.
    ''' </summary>
    Private Function Buo_WS_Stammdaten_MitarbBuero_Upload(ByVal Table As String, ByVal Filter As String, ByVal MitarbList As String) As Boolean
        Dim bReturn As Boolean = False

        Try

            Filter = c_MySQLFilter(Filter)

            If c_bool(Tab_Stdrdwerte.GetWert("AndroidEinst_ExpStammSQL")) Then
                bReturn = BuO_WS_Stammdaten_MitarbBuero_Upload_SQL(Table, Filter, MitarbList)
            Else
                bReturn = BuO_WS_Stammdaten_MitarbBuero_Upload_Json(Table, Filter, MitarbList)
            End If

        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
            msgError(ex)
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Uploads employees grouped by office. The server's office data is deleted first. Then, for
    ''' each office row, matching employees are read from the MySQL address database and posted as
    ''' one SQL batch. The result is True only when the delete and every per-office step succeed.
    ''' </summary>
    Private Function BuO_WS_Stammdaten_MitarbBuero_Upload_SQL(ByVal Table As String, ByVal Filter As String, ByVal MitarbList As String) As Boolean
        Dim bReturn As Boolean = False

        Try

            'Verbindung zur Datenbank herstellen
            Dim strConn As String
            strConn = cEinst.GetConnStr(cEinst.MySQL_DB_Adressen)
            Dim MyConn As New MySqlConnection(strConn)
            Dim sSQLsel As String = ""

            Dim dtResult As New DataTable

            ' All office rows are read without a filter. If no table comes back, the plain
            ' "Mitarb" upload is used instead and the function returns True whatever that upload
            ' returned.
            dtResult = Tab_MitarbBuero.GetDataTable("")

            If IsNothing(dtResult) Then
                If WS_Stammdaten_Upload("Mitarb", Filter, MitarbList) Then
                    SQLite_WriteHis("Export Mitarb erfolgreich")
                End If
                Return True
            End If

            Dim bcontinue As Boolean
            bcontinue = True
            ' The delete request carries no data, filter or table and sets AlleMitarbeiter to
            ' True.
            Dim ws As TransferServiceClient = New TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim req As StammRequest = New StammRequest
            req.FirmaPW = cEinst.Ws_Firma_PW
            req.FirmaNr = cEinst.Ws_Firma_User
            req.Daten = ""
            req.Filter = ""
            req.MitarbeiterNr = ""
            req.AlleMitarbeiter = True
            req.Tabelle = "" 'Wird nicht verwendet
            Dim resp As StammResponse = New StammResponse

            'req.MitarbeiterNr darf hier nicht gesetzt werden. Wenn die Tenant bergleich True ergibt, dann werden die eingespielten Daten nicht kopiert, was aber benötigt wird für Zeiterfassung bzw. Aufwand / Spesenerfassung
            Try
                ws.Open()
                resp = ws.DeleteStammMitarbBueros(req)
                ws.Close()
            Catch ex As Exception
                ' On failure the channel is aborted rather than closed, because Close on a faulted
                ' WCF channel throws again.
                ws.Abort()
                MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
                msgError(ex)
                bcontinue = False
            End Try

            ' A response with ErrorNr 99 counts as failure and its ErrorText is reported. Any
            ' other number lets the export continue. When the call itself threw, resp is never
            ' checked.
            If bcontinue AndAlso resp.ErrorNr <> 99 Then
                bcontinue = True
            ElseIf bcontinue Then
                MobilStatus_SetSendefehler(resp.ErrorText)

                msgError(resp.ErrorText)
                bcontinue = False
            End If

            If bcontinue Then

                ' Each office gets a fresh DataSet and a fresh connection. The Using block
                ' disposes that connection at the end of the iteration.
                For Each MitarbBuroZeile As DataRow In dtResult.Rows
                    Dim DataSet As New DataSet
                    DataSet.Clear()
                    MyConn = New MySqlConnection(strConn)
                    Using MyConn
                        Dim sBueroNr As String = ""
                        If Not IsDBNull(MitarbBuroZeile("Buero")) Then sBueroNr = MitarbBuroZeile("Buero").ToString()

                        ' The office number is passed as the @Buero parameter. Filter, already
                        ' converted by c_MySQLFilter, is appended to the WHERE clause as literal
                        ' SQL text.
                        sSQLsel = "SELECT Nr, Matchcode, Buero FROM mitarb WHERE Buero = @Buero"

                        '***** über SQL
                        If Filter <> "" Then
                            sSQLsel = sSQLsel + " AND " + Filter
                        End If

                        Dim dtMitarbeiter As New DataTable
                        Using cmdMitarb As New MySqlCommand(sSQLsel, MyConn)
                            cmdMitarb.Parameters.AddWithValue("@Buero", sBueroNr)
                            Try
                                MyConn.Open()
                                Dim adapter As New MySql.Data.MySqlClient.MySqlDataAdapter(cmdMitarb)
                                adapter.Fill(dtMitarbeiter)
                                adapter.Dispose()
                                MyConn.Close()
                                ' The employee table is named "Mitarb|<office>", the same key sent
                                ' later as Tabelle.
                                dtMitarbeiter.TableName = "Mitarb" + "|" + sBueroNr
                                If DataSet.Tables.Contains("Mitarb" + "|" + sBueroNr) Then DataSet.Tables.Remove("Mitarb" + "|" + sBueroNr)
                                DataSet.Tables.Add(dtMitarbeiter)

                                ' Offices without matching employees send nothing and do not
                                ' affect the result.
                                If dtMitarbeiter.Rows.Count > 0 Then
                                    Dim sSQL = ""
                                    For Each MitarbZeile As DataRow In dtMitarbeiter.Rows
                                        Dim sMitarbNR As String
                                        Dim sMatchcode As String
                                        Dim sMitarbText As String = ""
                                        Dim sBuero1 As String = ""
                                        If IsDBNull(MitarbZeile("Nr")) Then
                                            sMitarbNR = ""
                                        Else
                                            sMitarbNR = MitarbZeile("Nr").ToString()
                                        End If

                                        ' Parentheses are removed from Matchcode, and the cleaned
                                        ' value becomes MitarbText. A null Nr or Buero is sent as
                                        ' an empty string.
                                        sMatchcode = c_str(MitarbZeile("Matchcode"))
                                        sMatchcode = Replace(sMatchcode, "(", "")
                                        sMatchcode = Replace(sMatchcode, ")", "")
                                        sMitarbText = sMatchcode

                                        If IsDBNull(MitarbZeile("Buero")) Then
                                            sBuero1 = ""
                                        Else
                                            sBuero1 = MitarbZeile("Buero").ToString()
                                        End If
                                        ' Builds the same multi-row INSERT OR IGNORE pattern as
                                        ' the builders above, here for the Mitarbeiter table: one
                                        ' statement per office.
                                        If sSQL = "" Then
                                            sSQL = "INSERT OR IGNORE INTO Mitarbeiter  (MitarbNr, MitarbText, Buero)  VALUES ('" + c_SQLValue(sMitarbNR) + "','" + c_SQLValue(sMitarbText) + "','" + c_SQLValue(sBuero1) + "')"
                                        Else
                                            sSQL = sSQL + ", ('" + c_SQLValue(sMitarbNR) + "','" + c_SQLValue(sMitarbText) + "','" + c_SQLValue(sBuero1) + "')"
                                        End If
                                    Next

                                    Dim ws_post As TransferServiceClient = New TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
                                    Dim req_post As StammRequest = New StammRequest
                                    req_post.FirmaPW = cEinst.Ws_Firma_PW
                                    req_post.FirmaNr = cEinst.Ws_Firma_User
                                    req_post.Daten = sSQL
                                    ' Tabelle identifies the office batch, and KzSQL marks Daten
                                    ' as an SQL statement. MitarbeiterNr forwards the caller's
                                    ' list, and an empty list switches AlleMitarbeiter to True.
                                    req_post.Tabelle = "Mitarb|" + sBueroNr
                                    req_post.MitarbeiterNr = MitarbList
                                    req_post.Filter = Filter
                                    req_post.KzSQL = True

                                    If MitarbList = "" Then
                                        req_post.AlleMitarbeiter = True
                                    Else
                                        req_post.AlleMitarbeiter = False
                                    End If

                                    Dim resp_post As StammResponse = New StammResponse
                                    Dim bPostOk As Boolean = True

                                    Try
                                        ws_post.Open()
                                        resp_post = ws_post.StammFromFirmaToServer(req_post)
                                        ws_post.Close()
                                    Catch ex As Exception
                                        ws_post.Abort()
                                        MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
                                        msgError(ex)
                                        ' A failed post clears bcontinue, but the loop still
                                        ' processes the remaining offices. The final result is
                                        ' then False and the spool entry stays unsent.
                                        bcontinue = False
                                        bPostOk = False
                                    End Try

                                    If bPostOk AndAlso resp_post.ErrorNr <> 99 Then
                                        ' A successful post is logged with the office number
                                        ' written on both sides of the separator.
                                        cWSLog.WriteLog("Export", sBueroNr + "|" + sBueroNr, 0, 0, "Function WS_Stammdaten_MitarbBuero_Upload_SQL", "", 0)
                                    ElseIf bPostOk Then
                                        MobilStatus_SetSendefehler(resp_post.ErrorText)
                                        msgError(resp_post.ErrorText)
                                        bcontinue = False
                                    End If

                                End If
                            Catch ex As Exception
                                ' Any error while reading or posting closes an open connection
                                ' before reporting. Disposal still follows through the Using
                                ' block.
                                If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
                                MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
                                msgError(ex)
                                bcontinue = False
                            End Try
                        End Using
                    End Using
                Next
            End If

            ' The spool entry is marked as sent only when the delete and all per-office posts
            ' succeeded.
            If bcontinue Then
                'Status auf gesendet setzen
                Call Tab_MobilSpool.SetGesendetNow(MobilSpool_ID)
            End If

            ' bcontinue carries the overall outcome. If an exception reaches the outer handler,
            ' bReturn stays False.
            bReturn = bcontinue

        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message + " " + ex.StackTrace)
            msgError(ex)
        End Try

        Return bReturn

    End Function


#End Region


End Module
