' Gathers order and document data for mobile devices and sends documents through a web service.
' The order functions each add one table to a DataSet the caller passes in: calendar appointments,
' a one-row placeholder table, and an order history built from two MySQL queries per earlier order
' with the same customer and object. The document export reads a stored file as Base64, writes it
' as indented JSON to a temp file, sends it through WsAndroid, logs the result and deletes the
' temp file. Option Compare Text makes string comparisons such as auftragsart = ""
' case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json

Partial Module modExport
    ''' <summary>
    ''' Cleared, together with cEinst.StatusExportGestartet, in bgw_RunWorkerCompleted after the
    ''' background export has ended.
    ''' </summary>
    Public ExportRunning As Boolean

    ''' <summary>
    ''' Loads the calendar entries for the order's Belegart and number, maps each one to a
    ''' Mob_Termin and adds the resulting table to ds. Returns True only if mapping and adding both
    ''' succeed. Because the table is added at the end, an exception during mapping leaves ds
    ''' unchanged.
    ''' </summary>
    Public Function Exp_Buo_AuftragU_Termin(ByRef ds As DataSet, ByRef auftrag As Tab_BuO_Auftrag) As Boolean
        Dim fn_return As Boolean = False
        Const PROC = "Function Export.Exp_Buo_AuftragU_Termin "
        Dim sql As String
        Dim termine As Tab_KalenderTermineList
        Dim termine_dt As Mob_TerminDT
        Try
            ' The filter is built by concatenation: Belegart is quoted and the number is not. For
            ' example, Belegart X and Nr 42 give "Belegart = 'X' and BelegNr = 42".
            sql = "Belegart = '" & auftrag.Belegart & "' and BelegNr = " & auftrag.Nr

            termine = New Tab_KalenderTermineList(sql, "")
            termine_dt = New Mob_TerminDT
            For Each termin As Tab_KalenderTermine In termine.Items
                Dim termin_item As Mob_Termin = New Mob_Termin
                ' The prefix plus number is the same order key that AddData and Exp_DokumentDatei
                ' write, so the rows of the different tables refer to the same order.
                termin_item.AuftragNr = c_BelegNrPrefix(termin.Belegart) & termin.BelegNr
                termin_item.Beschreibung = termin.Beschreibung
                termin_item.BisDatumZeit = c_DateAdd(termin.BisDatum, termin.BisZeit)
                termin_item.MeldeDatumZeit = termin.MeldeDatumZeit
                termin_item.MitarbNr = CStr(termin.MitarbeiterNr)
                termin_item.MitarbText = Mitarb_getMitarbText(termin.MitarbeiterNr)
                termin_item.Ort = ""
                termin_item.Suchbegriff = termin.Suchbegriff
                termin_item.TerminGUID = termin.GUID
                termin_item.VonDatumZeit = c_DateAdd(termin.VonDatum, termin.VonZeit)
                termin_item.KzGanztaegig = False
                ' Or evaluates both operands. A bar colour of 255 or a fixed employee marks the
                ' entry as fixed. Otherwise KzFix keeps the default that Mob_Termin gives it.
                If termin.Balkenfarbe = 255 Or termin.KzMitarbeiterFix Then
                    termin_item.KzFix = True
                End If

                termine_dt.AddRow(termin_item)
            Next

            ' DataTableCollection.Add throws if ds already holds a table with the same name. The
            ' exception is caught below and the function returns False.
            ds.Tables.Add(termine_dt.dt)

            fn_return = True
        Catch ex As System.Exception
            msgError(ex, "")
        End Try

        Return fn_return
    End Function
    ''' <summary>
    ''' Adds a table named AuftragAddData that holds one fixed row, ID 1, Feld1 = "Dummy", keyed by
    ''' the prefixed order number.
    ''' </summary>
    Private Function Exp_Buo_AuftragU_AddData(ByRef ds As DataSet, ByRef auftrag As Tab_BuO_Auftrag) As Boolean
        Dim fn_return As Boolean = False
        Const PROC = "Function Export.Exp_Buo_AuftragU_AddData "
        Try
            Dim table As New DataTable
            table.Columns.Add("ID", GetType(Integer))
            table.Columns.Add("AuftragNr", GetType(String))
            table.Columns.Add("FeldName", GetType(String))
            table.Columns.Add("FeldWert", GetType(String))

            table.Rows.Add(1, c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr, "Feld1", "Dummy")

            table.TableName = "AuftragAddData"
            ds.Tables.Add(table)
            fn_return = True
        Catch ex As System.Exception
            msgError(ex, "")
        End Try

        Return fn_return
    End Function
    ''' <summary>
    ''' Adds the history table from Exp_BuO_AuftragU_BelegHis_U to ds. If that function fails it
    ''' returns Nothing, Tables.Add then throws, and this function returns False.
    ''' </summary>
    Private Function Exp_Buo_AuftragU_BelegHis(ByRef ds As DataSet, ByRef auftrag As Tab_BuO_Auftrag) As Boolean
        Dim fn_return As Boolean = False
        Const PROC = "Function Export.Exp_Buo_AuftragU_AddData "

        Try
            Dim table As New DataTable
            table = Exp_BuO_AuftragU_BelegHis_U(auftrag.KundenNr, auftrag.Objekt, auftrag.Nr)
            ds.Tables.Add(table)
            fn_return = True
        Catch ex As System.Exception
            msgError(ex, "")
        End Try

        Return fn_return
    End Function

    ''' <summary>
    ''' Finds every BuO_Auftrag row with the given customer number and object, which includes the
    ''' current order. It then loads each order's positions and writes one summary row per order,
    ''' stopping at cEinst.AndroidEinst_BuOMaxHisCount rows. Every row gets the requested AuftragNr
    ''' rather than the history order's own number. Returns Nothing after reporting any exception.
    ''' </summary>
    Public Function Exp_BuO_AuftragU_BelegHis_U(ByVal KundenNr As Long, ByVal Objekt As String, ByVal AuftragNr As Long) As DataTable

        Try

            Dim sql_connstr As String = cEinst.GetConnStr(cEinst.MySQL_DB_Auftrag)

            Dim sqlConn1 As New MySqlConnection(sql_connstr)
            Dim sqlComm1 As New MySqlCommand()

            Dim da1 As New MySqlDataAdapter

            Dim table1 As New DataTable

            ' HisID numbers the output rows 1, 2, 3 and so on in the order they are added.
            Dim tab_out As New DataTable
            tab_out.Columns.Add("HisID")
            tab_out.Columns("HisID").AutoIncrement = True
            tab_out.Columns("HisID").AutoIncrementSeed = 1

            tab_out.Columns.Add("AuftragNr")
            tab_out.Columns.Add("BelegartNr")
            tab_out.Columns.Add("KdnNr", System.Type.GetType("System.String"))
            tab_out.Columns.Add("Objekt")
            tab_out.Columns.Add("Datum", System.Type.GetType("System.DateTime"))
            tab_out.Columns.Add("MitarbNr")
            tab_out.Columns.Add("MitarbMatchcode")
            tab_out.Columns.Add("Postexte")
            tab_out.Columns.Add("AuftragText")
            tab_out.Columns.Add("AuftragTextDurchgef")
            tab_out.Columns.Add("Notiz")
            tab_out.TableName = "BelegHis"


            Using sqlConn1
                With sqlConn1
                    .Open()
                End With

                With sqlComm1
                    .Connection = sqlConn1

                    sqlComm1.CommandText = "SELECT * FROM BuO_Auftrag Where KundenNr = @KdnNr AND Objekt = @Objekt"

                    ' Customer number and object are bound as parameters. The position query below
                    ' instead embeds the number from each history row.
                    sqlComm1.Parameters.AddWithValue("@KdnNr", KundenNr)
                    sqlComm1.Parameters.AddWithValue("@Objekt", Objekt)
                    da1.SelectCommand = sqlComm1
                    da1.Fill(table1)

                    sqlConn1.Close()
                End With
            End Using

            ' The row count is checked only after a row is added, so a cap of 0 or less still
            ' yields one row. With a cap of 5 and 8 matching orders, only the first 5 rows
            ' returned by the unordered first query are used.
            Dim zaehler1 As Long = 0

            For Each o_row As DataRow In table1.Rows

                ' A new table for each order keeps da1.Fill from adding the previous order's
                ' positions to this one.
                Dim table2 As New DataTable
                table2.Clear()

                Using sqlConn1
                    With sqlConn1
                        .Open()
                    End With

                    With sqlComm1
                        .Connection = sqlConn1

                        ' DISTINCTROW is the MySQL synonym for DISTINCT. Positions are sorted by
                        ' PosiD.
                        sqlComm1.CommandText = "SELECT DISTINCTROW BuO_Auftrag.*, BuO_AuftragPos.* FROM BuO_Auftrag INNER JOIN BuO_AuftragPos ON BuO_Auftrag.Nr = BuO_AuftragPos.Nr  WHERE BuO_Auftrag.Nr = " & CInt(o_row.Item("Nr")) & " ORDER BY BuO_Auftrag.Nr, BuO_AuftragPos.PosiD "

                        da1.SelectCommand = sqlComm1
                        da1.Fill(table2)

                        sqlConn1.Close()
                    End With
                End Using

                Dim row1 As DataRow = tab_out.NewRow

                row1.Item("AuftragNr") = AuftragNr

                Dim auftragsart As String = ""
                If Not IsDBNull(o_row.Item("AuftragArt")) Then auftragsart = o_row.Item("AuftragArt").ToString
                ' An empty or null AuftragArt gives "BuO_Auftrag 17". AuftragArt W gives
                ' "BuO_Auftrag W 17".
                If auftragsart = "" Then
                    row1.Item("BelegartNr") = "BuO_Auftrag " & o_row.Item("Nr").ToString
                Else
                    row1.Item("BelegartNr") = "BuO_Auftrag " & auftragsart & " " & o_row.Item("Nr").ToString
                End If
                If Not IsDBNull(o_row.Item("KundenNr")) Then row1.Item("KdnNr") = o_row.Item("KundenNr").ToString
                If Not IsDBNull(o_row.Item("Objekt")) Then row1.Item("Objekt") = o_row.Item("Objekt").ToString
                ' The date is set as a string. The DateTime column converts it when it is
                ' assigned.
                If Not IsDBNull(o_row.Item("DatumEingang")) Then row1.Item("Datum") = o_row.Item("DatumEingang").ToString
                If Not IsDBNull(o_row.Item("MitarbNr")) Then row1.Item("MitarbNr") = o_row.Item("MitarbNr").ToString

                Dim postexte As String = ""
                For Each o_row2 As DataRow In table2.Rows
                    ' Each position becomes "Menge ME Text" followed by a blank line, for example
                    ' "2 Stk Filter" and then two line breaks.
                    postexte = postexte & o_row2.Item("Menge").ToString & " " & o_row2.Item("ME").ToString & " " & o_row2.Item("Text").ToString.Trim & vbCrLf & vbCrLf
                Next
                ' Text of 32768 characters or more goes through c_left with 32768, and a German
                ' note that further positions are omitted is appended. The stored text can
                ' therefore be somewhat longer than 32768 characters.
                If Not postexte.Length < 32768 Then
                    postexte = c_left(postexte, 32768) & vbCrLf & "... Die folgenden Positionen werden nicht mehr dargestellt ..."
                End If
                row1.Item("Postexte") = plaintext(postexte)

                Dim Bereich As String = ""
                If Not IsDBNull(o_row.Item("Bereich")) Then Bereich = o_row.Item("Bereich").ToString
                Dim Raum As String = ""
                If Not IsDBNull(o_row.Item("Raum")) Then Raum = o_row.Item("Raum").ToString
                Dim Inventar As String = ""
                If Not IsDBNull(o_row.Item("Inventar")) Then Inventar = o_row.Item("Inventar").ToString
                Dim Schaden As String = ""
                If Not IsDBNull(o_row.Item("Schaden")) Then Schaden = o_row.Item("Schaden").ToString

                ' Missing parts stay empty but their separators remain, so an order with only a
                ' Raum gives " - Raum - " and then Schaden on the next line.
                row1.Item("AuftragText") = Bereich & " - " & Raum & " - " & Inventar & vbCrLf & Schaden

                If Not IsDBNull(o_row.Item("Bemerkungen")) Then row1.Item("AuftragTextDurchgef") = plaintext(o_row.Item("Bemerkungen").ToString)

                Dim status As String = ""
                If Not IsDBNull(o_row.Item("Status")) Then status = o_row.Item("Status").ToString
                Dim status_abarb As String = ""
                If Not IsDBNull(o_row.Item("StatusAbarbeitung")) Then status_abarb = o_row.Item("StatusAbarbeitung").ToString
                Dim status_bem As String = ""
                If Not IsDBNull(o_row.Item("StatusBemerkungen")) Then status_bem = o_row.Item("StatusBemerkungen").ToString

                ' Notiz holds Status, StatusAbarbeitung and StatusBemerkungen on three lines.
                ' Missing values become empty lines.
                row1.Item("Notiz") = status & vbCrLf & status_abarb & vbCrLf & status_bem

                tab_out.Rows.Add(row1)
                zaehler1 = zaehler1 + 1
                If zaehler1 >= cEinst.AndroidEinst_BuOMaxHisCount Then
                    Exit For
                End If
            Next

            Return tab_out

        Catch ex As Exception
            msgError(ex, "")
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Looks up the document file by spool.BelegNr. If nothing is found it returns False and sets
    ''' no Sendefehler. A spool MitarbNr of -1 sends the file as "Vorlage" instead of linking it to
    ''' an order. On success the result is True. Otherwise it is whatever putDokumentDatei returned
    ''' or False.
    ''' </summary>
    Private Function Exp_DokumentDatei(ByVal spool As Tab_MobilSpool) As Boolean
        Dim fn_return As Boolean = False
        Try
            Dim DokDatei As New Tab_DokumentDateien(spool.BelegNr)
            If Not DokDatei.NoMatch Then
                Dim Mob_Dok As New Mob_DokumentDatei
                Mob_Dok.DateiGUID = DokDatei.DateiNr
                If spool.MitarbNr = -1 Then
                    Mob_Dok.AuftragNr = "Vorlage"
                Else
                    Mob_Dok.AuftragNr = c_BelegNrPrefix(DokDatei.Belegart) & DokDatei.BelegNr
                End If
                Mob_Dok.DateiBez = DokDatei.DateiBez
                Mob_Dok.DateiEndung = DokDatei.DateiEndung
                Mob_Dok.DatumZeit = DokDatei.DatumZeit
                Mob_Dok.DateiKByte = CStr(DokDatei.DateiKByte)
                ' An empty Base64 result counts as an unreadable file. The else branch stores a
                ' German error naming the file under cEinst.PathBriefe.
                Mob_Dok.Daten = ConvertFileToBase64("Dokumente\" & DokDatei.DateiName)
                Mob_Dok.DateiName = DokDatei.DateiName
                Mob_Dok.KzImage = True
                Mob_Dok.Beschreibung = DokDatei.Beschreibung
                If Len(Mob_Dok.Daten) <> 0 Then
                    Dim WsA As New WsAndroid
                    Dim auftragdokument_dt As New Mob_DokumentDateiDT
                    auftragdokument_dt.AddRow(Mob_Dok)
                    Dim ds As New DataSet("DokumentDatei")
                    ds.Tables.Add(auftragdokument_dt.dt)
                    Dim json_out As String = JsonConvert.SerializeObject(ds, Formatting.Indented)
                    ' The temp file is named after DateiGUID. It is written before the send so
                    ' that its path can be logged afterwards.
                    WsA.TempFile = cEinst.PathTemp & "\DokumentDatei_" & Mob_Dok.DateiGUID & ".json"
                    System.IO.File.WriteAllText(WsA.TempFile, json_out)

                    fn_return = WsA.putDokumentDatei(Mob_Dok, spool.MitarbNr, json_out)
                    Dim status As String = ""
                    Dim err As Boolean = False
                    ' WsA.OK decides the logged status. On failure the web service error is copied
                    ' to spool.Sendefehler.
                    If WsA.OK Then
                        fn_return = True
                        status = "OK"
                    Else
                        spool.Sendefehler = WsA.LastErr
                        status = "Fehler"
                        err = True
                    End If
                    ' The log entry records the temp file path before File_Delete removes that
                    ' file.
                    cWSLog.WriteLog("Export", "Dokument", spool.BelegNr, spool.MitarbNr, status, WsA.TempFile, err, WsA.LastErr, "")
                    File_Delete(WsA.TempFile)
                Else
                    spool.Sendefehler = "Auf das Dokument '" & DokDatei.DateiBez &
                                        "' zu " & DokDatei.Belegart &
                                        " " & DokDatei.BelegNr & " kann nicht zugegriffen werden!" & vbCrLf & vbCrLf &
                                        cEinst.PathBriefe & "Dokumente\" & DokDatei.DateiName
                End If
            End If
        Catch ex As Exception
            ' An exception skips the remaining steps. Its message and stack trace go to
            ' MobilStatus_SetSendefehler, and the function returns False.
            MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
            msgError(ex, "")
        End Try
        Return fn_return
    End Function
    ''' <summary>
    ''' Runs Exp on the worker thread. Exceptions are handled here, so RunWorkerCompleted receives
    ''' no error from e.
    ''' </summary>
    Private Sub bgw_DoWork(sender As Object, e As DoWorkEventArgs)
        Try
            Exp()
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Clears both export flags after the worker finishes, whether Exp succeeded or failed.
    ''' </summary>
    Private Sub bgw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Try
            With cEinst
                .StatusExportGestartet = False
            End With
            ExportRunning = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Module
