' Imports work from the mobile app into the office database. ImportDo starts two background
' workers: one imports pending orders and time sheets from the transfer web service, the other
' imports documents. Each order is fetched as JSON and routed to the regular order import, the
' import used when IsBuO_BA is set, or the standalone time import. These write titles, positions,
' materials, surcharges, measurements, times, status history and equipment, matched by GUID so a
' resent item updates instead of duplicating. Handled items are acknowledged to the server and
' logged through the shared cEinst.log* fields. Option Compare Text makes string =, <, Like and
' Select Case here case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO
Imports Newtonsoft.Json
Imports System.Text

Module modImport
    ''' <summary>
    ''' Count of titles on the order being imported; ImpAuftrag_U refreshes it at the start of every
    ''' order.
    ''' </summary>
    Private mTitelCount As Long
    ''' <summary>
    ''' Title that ImpAuftrag_CheckTitel prefers for positions without an editable title;
    ''' ImpAuftrag_U resets it to 0 for every order, so the first-title or new-title lookup runs
    ''' instead.
    ''' </summary>
    Private mNeuePos_TitelID As Long

    ''' <summary>
    ''' Win32 call, ANSI variant, that writes the remote share name of a mapped drive such as "Z:"
    ''' into lpszRemoteName and returns 0 on success; cbRemoteName gives the buffer size in
    ''' characters.
    ''' </summary>
    Public Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" _
 (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, _
 ByRef cbRemoteName As Integer) As Integer

    ''' <summary>
    ''' Module-level, so one worker instance serves every ImportDo call and IsBusy keeps a second
    ''' order import from starting while one runs.
    ''' </summary>
    Private WithEvents bgwImpAuftrag As New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
    ''' <summary>
    ''' Same arrangement for the document import; both workers may run at the same time.
    ''' </summary>
    Private WithEvents bgwImpDok As New BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}

    ''' <summary>
    ''' True means the order import may be started; ImpAuf_List sets it False and the worker's
    ''' RunWorkerCompleted handler sets it True again.
    ''' </summary>
    Public ImportRunningAuftrag As Boolean = True
    ''' <summary>
    ''' Same flag for the document import, cleared in ImpDok_List and reset in the document worker's
    ''' completion handler.
    ''' </summary>
    Public ImportRunningDok As Boolean = True

    ''' <summary>
    ''' Lists the documents waiting on the server for this company, downloads each one, stores it
    ''' through ImpDokument and confirms pickup only when storing succeeded, so a failed document
    ''' stays on the server and is offered again next run. StatusImpDokGestartet keeps overlapping
    ''' runs out. ImpDokument_Check runs afterward to retry documents that could not be matched to
    ''' an order.
    ''' </summary>
    Public Sub ImpDok_List()
        Try

            ' When a run is already marked as started the download is skipped, but the retry pass
            ' at the end still runs.
            If cEinst.StatusImpDokGestartet = False Then

                cEinst.StatusImpDokGestartet = True

                cEinst.logAktion = "Import"
                cEinst.logTabelle = "DokumentDateien"

                ImportRunningDok = False

                ' The list request carries only the company credentials: empty DateiNr and
                ' employee 0 ask for every pending document of the company.
                Dim ChannelF As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
                Dim reqDok As New TransferService.DokumentRequest
                reqDok.DateiNr = ""
                reqDok.Daten = ""
                reqDok.FirmaNr = cEinst.Ws_Firma_User
                reqDok.PW = cEinst.Ws_Firma_PW
                reqDok.MitarbeiterNr = 0
                Dim respDoks As New TransferService.Firma_DokumenteListeResponse
                Try
                    ' A channel that failed cannot be closed normally, hence Abort in the handler.
                    ' Without the list the sub exits here, skipping the reset of
                    ' StatusImpDokGestartet and the retry pass; the worker's completion handler
                    ' then resets the flag.
                    ChannelF.Open()
                    respDoks = ChannelF.GetDokumenteFirma(reqDok)
                    ChannelF.Close()
                Catch ex As Exception
                    ChannelF.Abort()
                    msgError(ex)
                    Exit Sub
                End Try
                ' ErrorNr 0 means the server accepted the request; otherwise its ErrorText is
                ' shown and nothing is imported.
                If respDoks.ErrorNr = 0 Then
                    If Not IsNothing(respDoks.List) Then
                        If respDoks.List.Length > 0 Then
                            ' Each list entry carries only the file number and the employee; the
                            ' content is downloaded one document at a time.
                            For Each item In respDoks.List
                                Dim respDokNr As String = item.DateiNr
                                Dim respMitarbNr As String = item.MitarbNr

                                Dim request As New TransferService.DokumentRequest
                                request.DateiNr = respDokNr
                                ' These log fields are read by Base64ToFile and the logging
                                ' helpers deeper in the call, so they are set before ImpDokument
                                ' runs.
                                cEinst.logKey = respDokNr
                                cEinst.logTabelle = "DokumentDateien"
                                cEinst.logAktion = "Import"

                                request.FirmaNr = cEinst.Ws_Firma_User
                                request.PW = cEinst.Ws_Firma_PW
                                request.MitarbeiterNr = respMitarbNr
                                Dim resp As New TransferService.DokumentResponse
                                ' A download failure is swallowed here: resp stays the empty
                                ' response created above, its Daten is Nothing, and the document
                                ' is skipped without confirmation, so it is offered again.
                                Dim Channel As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
                                Try
                                    Channel.Open()
                                    resp = Channel.DokumentFromServerToFirma(request)
                                    Channel.Close()
                                Catch ex As Exception
                                    Channel.Abort()
                                End Try

                                ' Kept for the log entries written while this document is stored.
                                cEinst.logMitarbNr = resp.MitarbeiterNr

                                If resp.Daten IsNot Nothing Then
                                    If resp.Daten <> "" Then

                                        Dim bDokError As Boolean = False
                                        Try

                                            ' The payload is a JSON-serialized DataSet;
                                            ' Mob_DokumentDatei reads the document fields from it.
                                            Dim dsMob As DataSet = JsonConvert.DeserializeObject(Of DataSet)(resp.Daten)

                                            Dim sAuftragMobNr As String = resp.AuftragNr
                                            Dim errMsg As String = ""

                                            If ImpDokument(dsMob, errMsg) Then

                                                Call Tab_MobilStatus.Add("DokumentDateien", 0, respDokNr, resp.MitarbeiterNr)
                                                Call Tab_MobilStatusBelege.Add("DokumentDateien", 0, resp.MitarbeiterNr, "Mobil importiert", 0)

                                                Call SQLite_WriteHis("Import DokumentDateien " & respDokNr & " erfolgreich")

                                                ' The DataSet goes to a temp JSON file only so the
                                                ' log entry can reference it. WriteAllText replaces
                                                ' the indented text just appended, so the file holds
                                                ' the compact form, and it is deleted right after
                                                ' logging.
                                                Dim str As String = JsonConvert.SerializeObject(dsMob, Formatting.Indented)
                                                ' Time parts are not zero-padded: document 17 stored
                                                ' at 9:05:03 gives
                                                ' DokumentDatei17_<year>_<month>_<day>_9_5_3.json in
                                                ' PathTemp.
                                                Dim sFile As String = cEinst.PathTemp & "\DokumentDatei" & respDokNr & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"

                                                File.AppendAllText(sFile, str)
                                                File.WriteAllText(sFile, JsonConvert.SerializeObject(dsMob))
                                                Call cWSLog.WriteLog("Import", "DokumentDateien", respDokNr, cEinst.logMitarbNr, "OK", sFile)

                                                Call File_Delete(sFile)

                                            Else
                                                bDokError = True
                                                ' A failed store is recorded with the error text
                                                ' from ImpDokument, and bDokError keeps the pickup
                                                ' confirmation below from being sent.
                                                Call Tab_MobilStatus.Add("DokumentDateien", 0, respDokNr, resp.MitarbeiterNr, False, bDokError, errMsg)
                                            End If
                                        Catch ex As Exception

                                            ' An exception in this block leaves bDokError False,
                                            ' so the confirmation below is still sent for this
                                            ' document.
                                            msgError(ex)

                                        End Try

                                        ' Confirmation removes the document from the server's
                                        ' pending list; it is only reached for documents whose
                                        ' data was non-empty.
                                        If bDokError = False Then
                                            Dim resp1 As New TransferService.DokumentResponse
                                            Dim Channel1 As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
                                            Try
                                                Channel1.Open()
                                                resp1 = Channel1.SetFirmaDokumentAbgeholtOK(request)
                                                Channel1.Close()
                                            Catch ex As Exception
                                                Channel1.Abort()
                                                msgError(ex)
                                            End Try
                                        End If

                                    End If
                                End If

                            Next

                        End If
                    End If
                Else
                    Call msgError(respDoks.ErrorText)
                End If

                ' Reset for the normal end of a run; the log fields are cleared so later log
                ' entries do not carry this document's key.
                cEinst.StatusImpDokGestartet = False

                cEinst.logAktion = ""
                cEinst.logKey = ""
                cEinst.logTabelle = ""
                cEinst.logMitarbNr = 0

            End If

            ' Runs whether or not this call downloaded anything, so unmatched documents are
            ' retried on every cycle.
            ImpDokument_Check()

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Turns one document DataSet into a DokumentDateien row keyed by the file GUID and writes the
    ''' file to the document store. Returns True only when the file was written and Insert or Update
    ''' reported success. sRetErrorMsg is set only when writing the file failed; a DataSet that
    ''' Mob_DokumentDatei cannot read returns False with an empty message.
    ''' </summary>
    Private Function ImpDokument(ByRef dsMob As DataSet, ByRef sRetErrorMsg As String) As Boolean
        Dim bRet As Boolean = False
        Try
            Dim mobDok As New Mob_DokumentDatei(dsMob)
            If mobDok.FillOK Then
                ' The constructor looks the document up by its GUID; NoMatch below decides between
                ' insert and update, so resending a document updates its row.
                Dim dok As New Tab_DokumentDateien(mobDok.DateiGUID)
                dok.Belegart = mobDok.Belegart
                dok.BelegNr = mobDok.BelegNr
                ' A document made before its order had an office number carries only the mobile
                ' order number, starting with M; it is resolved to the office number here.
                If dok.BelegNr = 0 Then
                    If mobDok.AuftragNr Like "M*" Then
                        dok.BelegNr = c_lng(Tab_Auftrag.GetNr_byMAuftragNr(dok.Belegart, mobDok.AuftragNr))
                        ' If no office order exists yet, the document is parked under group 'App
                        ' Fehler Zuordnung' with the mobile number in Suchwort1 and retry count 1
                        ' in Suchwort2, the form ImpDokument_Check selects. Example: mobile number
                        ' M5-2-9 gives Beschreibung 'App Fehler Zuordnung M5-2-9 1'.
                        If dok.BelegNr = 0 Then
                            dok.Grp = "App Fehler Zuordnung"
                            dok.Suchwort1 = mobDok.AuftragNr
                            dok.Suchwort2 = 1
                            dok.Beschreibung = dok.Grp & " " & mobDok.AuftragNr & " " & dok.Suchwort2
                        End If
                    End If
                End If

                ' Customer, object, project and employee are copied from the matched order; for an
                ' unresolved document BelegNr is 0 at this point.
                Dim auftragInfo As New hwAuftragInfo(mobDok.Belegart, dok.BelegNr)

                dok.DatumZeit = mobDok.DatumZeit
                dok.DateiEndung = mobDok.DateiEndung
                ' File_CleanName is applied only to the description; the file name is kept as the
                ' device sent it.
                dok.DateiBez = File_CleanName(mobDok.DateiBez)
                dok.DateiKByte = mobDok.DateiKByte

                ' Documents are attached to the customer of their order, address type 'Kdn'.
                dok.Adressart = "Kdn"
                dok.AdressNr = auftragInfo.KundenNr
                dok.ObjID = auftragInfo.ObjID
                dok.Objekt = auftragInfo.Objekt
                dok.ProjektID = auftragInfo.ProjektID
                dok.MitarbNr = auftragInfo.MitarbNr

                ' Only the file-name part of the device path is kept; the folder is rebuilt from
                ' the document date.
                Dim OrgName As String = Path.GetFileName(mobDok.DateiName)

                ' Files are filed by year and month-day: a document dated the 5th of March is
                ' written under Dok<year>\03-05\ with its original name, and DateiName stores that
                ' relative path.
                Dim strPath1 As String = "Dok" & dok.DatumZeit.Year & "\"
                Dim strPath2 As String = Format(dok.DatumZeit, "MM-dd") & "\"
                dok.DateiName = strPath1 & strPath2 & OrgName

                ' The row is saved only after the file has been written, so a failed write leaves
                ' no new row pointing at a missing file.
                If Base64ToFile(mobDok.Daten, OrgName, strPath1 & strPath2) Then
                    If dok.NoMatch Then
                        bRet = dok.Insert()
                    Else
                        bRet = dok.Update()
                    End If

                    ' Signed-report PDFs, recognised by a description starting with 'Unterschrift'
                    ' (case-insensitive), are also registered as a signature for the order.
                    If dok.DateiBez Like "Unterschrift*" And strVergleich(dok.DateiEndung, "PDF") Then

                        ImpDokument_Unterschrift(dok)

                    End If
                Else
                    sRetErrorMsg = "Das Dokument '" & dok.DateiBez & "' zu " & dok.Belegart & " " & dok.BelegNr & " konnte nicht gespeichert werden (evtl. Berechtigung prüfen)"
                End If

            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Retries the order lookup for documents parked by ImpDokument. Suchwort2 holds a counter
    ''' compared as text: values 1, 2 and 3 are selected, each failed attempt adds 1 and appends the
    ''' new count to Beschreibung, so a document starting at 1 is retried on three runs and leaves
    ''' the selection when it reaches 4. A match replaces the counter with 'Korrigiert'.
    ''' </summary>
    Private Function ImpDokument_Check() As Boolean
        Dim bRet As Boolean = False
        Try

            Dim sWhere As String = "Grp = 'App Fehler Zuordnung' and Suchwort2 > '0' and Suchwort2 <= '3' and Suchwort1 like 'M%'"
            Dim li As New Tab_DokumentDateienList(sWhere, "")

            For Each dd In li.Items

                ' BelegNr is overwritten even when the lookup returns 0.
                dd.BelegNr = Tab_Auftrag.GetNr_byMAuftragNr(dd.Belegart, dd.Suchwort1)
                If dd.BelegNr > 0 Then
                    dd.Suchwort2 = "Korrigiert"
                Else
                    dd.Suchwort2 = c_int(dd.Suchwort2) + 1
                    dd.Beschreibung = dd.Beschreibung & " " & dd.Suchwort2
                End If

                ' Customer, object, project and employee are refreshed only when the order is
                ' found; the row is saved either way so the counter change persists.
                Dim auftragInfo As New hwAuftragInfo(dd.Belegart, dd.BelegNr)

                If Not auftragInfo.NoMatch Then
                    dd.AdressNr = auftragInfo.KundenNr
                    dd.ObjID = auftragInfo.ObjID
                    dd.Objekt = auftragInfo.Objekt
                    dd.ProjektID = auftragInfo.ProjektID
                    dd.MitarbNr = auftragInfo.MitarbNr
                End If

                dd.Update()

            Next

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Creates or updates the signature entry for the document's order, pointing at the same stored
    ''' file, so the signed report appears with the order.
    ''' </summary>
    Private Function ImpDokument_Unterschrift(ByVal mobDok As Tab_DokumentDateien) As Boolean
        Dim bRet As Boolean = False
        Try

            ' Keyed by the document's DateiNr, so re-importing the same PDF updates the existing
            ' signature entry.
            Dim buo As New Tab_BelegUnterschrift(mobDok.DateiNr)
            buo.Belegart = mobDok.Belegart
            buo.BelegNr = mobDok.BelegNr
            buo.Bericht = "Android Mobilbericht"
            buo.DatumZeit = mobDok.DatumZeit
            buo.DateiName = mobDok.DateiName
            buo.DateiEndung = mobDok.DateiEndung
            If buo.NoMatch Then
                buo.Insert()
            Else
                buo.Update()
            End If

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Decodes base64string and writes it as sFile under Dokumente\PfadZweig, in the data share
    ''' when UNC_PathDaten is set and below PathBriefe otherwise, creating the folder when missing.
    ''' Errors from folder creation, decoding or writing are shown through msgError and not
    ''' rethrown. The result is decided afterward by whether the target file exists, and both
    ''' outcomes go to the web-service log with the current cEinst.log* values.
    ''' </summary>
    Public Function Base64ToFile(ByVal base64string As String, ByVal sFile As String, PfadZweig As String) As Boolean
        Dim bRet As Boolean = False
        Try

            Dim sPathI As String = ""

            If cEinst.UNC_PathDaten <> "" Then
                ' Everything on the share happens inside this Using block; its disposal at End
                ' Using runs even when an exception escapes.
                Using NetworkShareAccesser.Access(cEinst)
                    sPathI = Path.Combine(cEinst.UNC_PathDaten, "Dokumente\", PfadZweig)
                    If Not Directory.Exists(sPathI) Then
                        Try
                            Directory.CreateDirectory(sPathI)
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End If
                    Try

                        ' An invalid base64 string throws FormatException here, caught below, so
                        ' no file is written and the existence check sets the result.
                        Dim bytes As Byte() = Convert.FromBase64String(base64string)
                        File.WriteAllBytes(Path.Combine(sPathI, sFile), bytes)

                    Catch ex As Exception
                        msgError(ex)
                    End Try

                End Using
            Else
                ' Without a data share the files go below the folder configured in PathBriefe.
                sPathI = Path.Combine(cEinst.PathBriefe, "Dokumente\", PfadZweig)
                If Not Directory.Exists(sPathI) Then
                    Try
                        Directory.CreateDirectory(sPathI)
                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End If
                Try

                    Dim bytes As Byte() = Convert.FromBase64String(base64string)
                    File.WriteAllBytes(Path.Combine(sPathI, sFile), bytes)

                Catch ex As Exception
                    msgError(ex)
                End Try

            End If

            ' Existence, not the write call, sets the result, so a file already present at this
            ' path also counts as written.
            If File_isExist(Path.Combine(sPathI, sFile)) Then
                bRet = True
                Dim sTxt As String = "OK: Datei " & Path.Combine(sPathI, sFile) & " erfolgreich geschrieben werden!"
                Call cWSLog.WriteLog("Import Datei", cEinst.logTabelle, cEinst.logKey, cEinst.logMitarbNr, sTxt)
            Else
                bRet = False
                Dim sTxt As String = "Fehler: Datei " & Path.Combine(sPathI, sFile) & " konnte nicht geschrieben werden! Function modImport.Base64ToFile()"
                Call cWSLog.WriteLog("Import Datei", cEinst.logTabelle, cEinst.logKey, cEinst.logMitarbNr, sTxt)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Translates a path on a mapped network drive into its UNC form. A path already starting with
    ''' \\ is returned unchanged; local drives, unknown drive letters and failed lookups give an
    ''' empty string.
    ''' </summary>
    Private Function GetUNCPath(ByVal sFilePath As String) As String

        ' Variante 3: DriveInfo-Klasse benutzen (mit dem .NET-Framework gibt es
        ' ab Version 2.0 die Klasse System.IO.DriveInfo sowie ab 3.0 auch die
        ' Klasse System.IO.DirectoryInfo)
        Dim drive As System.IO.DriveInfo() = System.IO.DriveInfo.GetDrives()

        ' wenn Dateipfad mit \\ beginnt,
        ' ist er schon auf dem UNC-Pfad, muss nicht mehr übersetzt werden.
        ' Pfad zurückgeben, fertig.
        If sFilePath.StartsWith("\\") Then
            Return sFilePath
        End If

        Dim Aufrufergebnis As Integer
        Dim myDriveInfo As DriveInfo
        Dim myDriveType As Integer
        Dim Laufwerk As String
        Dim Erg As String
        Dim Server As New System.Text.StringBuilder
        Dim c As Char
        Dim i As Integer
        Dim s As Integer

        ' 2. Werte Initialisieren
        Erg = Space(160)
        GetUNCPath = ""

        'hole Laufwerk und Speicherort
        Laufwerk = sFilePath.Substring(0, 3)

        ' Laufwerkstyp feststellen
        For Each myDriveInfo In drive
            If myDriveInfo.Name = Laufwerk Then
                myDriveType = myDriveInfo.DriveType
                Exit For
            End If
        Next

        ' myDriveType stays 0 (DriveType.Unknown) when no drive matches, so such paths end in the
        ' empty-string branch.
        If myDriveType = DriveType.Network Then

            'Unc eines Mapped Drive anhand des Laufwerks raussuchen
            Aufrufergebnis = WNetGetConnection(sFilePath.Substring(0, 2), Erg, Erg.Length)

            ' 0 is success; any other value is a Win32 error code.
            If Aufrufergebnis = 0 Then     'wenn noch nicht disconnectet
                'ERG in String umwandeln
                Erg = Erg.Trim
                s = Erg.Length - 1

                For i = 0 To s
                    c = Erg.Chars(i)

                    'Zeichen berücksichtigen
                    s = Asc(c)

                    If s > 0 Then
                        Server.Append(c)
                    Else
                        Exit For
                    End If
                Next

                ' The rest of the original path after drive letter and colon is appended: for
                ' Z:\Daten\a.pdf, the share path followed by \Daten\a.pdf.
                Server.Append(sFilePath.Substring(2))
                GetUNCPath = Server.ToString
            Else
                GetUNCPath = ""
            End If
        Else
            GetUNCPath = ""
        End If

    End Function

    ''' <summary>
    ''' Each worker is started only while its flag is True and it is not busy. The flag goes False
    ''' when a run starts and back to True in RunWorkerCompleted.
    ''' </summary>
    Public Sub ImportDo()

        If ImportRunningAuftrag And Not bgwImpAuftrag.IsBusy Then
            bgwImpAuftrag.RunWorkerAsync()
        End If

        If ImportRunningDok And Not bgwImpDok.IsBusy Then
            bgwImpDok.RunWorkerAsync()
        End If

    End Sub

    ''' <summary>
    ''' Lists the orders and time sheets waiting on the server for this company and imports each
    ''' entry through ImpAuf_ListItem, one after another. StatusImpAufGestartet keeps overlapping
    ''' runs out. Unlike ImpDok_List, a failed list request does not leave the sub: the error is
    ''' shown and the response object created beforehand is evaluated.
    ''' </summary>
    Public Sub ImpAuf_List()
        Try
            If cEinst.StatusImpAufGestartet = False Then
                cEinst.StatusImpAufGestartet = True
                cEinst.logAktion = "Import"

                ImportRunningAuftrag = False


                ' The list request carries only company credentials; each entry's content is
                ' downloaded separately in ImpAuf_ListItem.
                Dim ChannelF As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
                Dim reqAuft As New TransferService.AuftragRequest
                reqAuft.AuftragNr = ""
                reqAuft.Daten = ""
                reqAuft.FirmaNr = cEinst.Ws_Firma_User
                reqAuft.PW = cEinst.Ws_Firma_PW
                reqAuft.MitarbeiterNr = 0
                Dim respAuftraege As New TransferService.Firma_AuftragsListeResponse
                Try
                    ChannelF.Open()
                    respAuftraege = ChannelF.GetAuftraegeFirma(reqAuft)
                    ChannelF.Close()
                Catch ex As Exception
                    ChannelF.Abort()
                    msgError(ex)
                End Try
                If respAuftraege.ErrorNr = 0 Then
                    If Not IsNothing(respAuftraege.List) Then

                        If respAuftraege.List.Length > 0 Then

                            ' Entries are handled independently; ImpAuf_ListItem catches its own
                            ' errors, so one bad entry does not stop the rest.
                            For Each item In respAuftraege.List

                                ImpAuf_ListItem(item)

                            Next

                        End If
                    End If

                Else
                    Call msgError(respAuftraege.ErrorText)
                End If

                ' Reset for the normal end of a run; the worker's completion handler resets it
                ' again.
                cEinst.StatusImpAufGestartet = False
            End If
            ' The log fields are cleared even when this call skipped the import because a run was
            ' already marked as started.
            cEinst.logAktion = ""
            cEinst.logTabelle = ""
            cEinst.logKey = ""
            cEinst.logMitarbNr = 0
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads one entry's JSON through WsAndroid.getAuftrag and routes it by the name of the
    ''' first JSON property: 'Auftrag' goes to an order import, 'Arbeitszeit' to the standalone time
    ''' import, anything else is ignored. ws.TempFile is passed to the order import for its log
    ''' entries and deleted afterward.
    ''' </summary>
    Private Sub ImpAuf_ListItem(ByVal respAuftrag As TransferService.AuftragList)
        Try
            Dim respAuftragNr As String = respAuftrag.Nr
            Dim respMitarbNr As Integer = c_int(respAuftrag.MitarbNr)

            Dim ws As New WsAndroid
            Dim sJson As String = ws.getAuftrag(respAuftragNr, respMitarbNr)

            Dim jObj As Newtonsoft.Json.Linq.JObject
            ' JObject.Parse throws on invalid JSON; the Catch below reports it and nothing is
            ' acknowledged, so the entry stays on the server.
            jObj = Newtonsoft.Json.Linq.JObject.Parse(sJson)
            If jObj IsNot Nothing Then
                ' The first property name tells which kind of record the server sent.
                Dim sDatensatzTyp As String = jObj.Properties.First.Name
                If sDatensatzTyp = "Auftrag" Then

                    Dim Auftrag As Newtonsoft.Json.Linq.JToken = jObj.GetValue("Auftrag")
                    ' The 'Auftrag' value is an array; only its first element describes the
                    ' header, while positions, times and the other sections are read from the
                    ' whole object later.
                    Dim Auf As Newtonsoft.Json.Linq.JToken = Auftrag.First

                    ' Mob_Auftrag reads the header; FillOK False skips the import, but the temp
                    ' file is still deleted below.
                    Dim mob As New Mob_Auftrag(Auf)

                    If mob.FillOK Then

                        ' In this mode the JSON is loaded as a DataSet and handled by
                        ' ImpBuO_Auftrag instead of the regular order import.
                        If cEinst.IsBuO_BA Or cEinst.IsBuO_BA Then
                            Call ImpBuO_Auftrag(JsonConvert.DeserializeObject(Of DataSet)(sJson), mob, respMitarbNr, respAuftragNr, ws.TempFile)
                        Else

                            ' These cases match case-insensitively. Types 'A', 'M' and empty are
                            ' imported as Auftrag, 'W' as WaBericht; any other type is skipped
                            ' without acknowledgement, so the server keeps offering it.
                            Select Case mob.AuftragTyp
                                Case "A", "M", ""

                                    Call ImpAuftrag(jObj, mob, respMitarbNr, respAuftragNr, "Auftrag", ws.TempFile)

                                Case "W"

                                    Call ImpAuftrag(jObj, mob, respMitarbNr, respAuftragNr, "WaBericht", ws.TempFile)

                            End Select

                        End If

                    End If

                    ' Deleted after the import whatever its outcome; log entries written during
                    ' the import keep only the path.
                    File_Delete(ws.TempFile)

                ElseIf sDatensatzTyp = "Arbeitszeit" Then

                    ImpArbeitszeit(jObj, respAuftragNr, respMitarbNr)

                End If

            End If

            cEinst.logKey = ""
            cEinst.logTabelle = ""
            cEinst.logMitarbNr = 0

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Imports time entries sent without an order. For each entry it derives the referenced
    ''' document from the entry's order code, fills missing project, customer and cost center from
    ''' that document or from the project named in the entry, then soft-deletes or upserts the time
    ''' record and writes change notices. After the loop the server is acknowledged whatever the
    ''' individual entries' outcome; an entry that fails FillOK is skipped.
    ''' </summary>
    Private Function ImpArbeitszeit(ByRef jObj As Newtonsoft.Json.Linq.JObject, ByVal wsAuftragNr As String, wsMitarbNr As String) As Boolean
        Dim bRet As Boolean = False
        Try

            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "Arbeitszeit", "VonDatumZeit")
            If jArr IsNot Nothing Then
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                    Dim mobZeit As New Mob_Arbeitszeit(jObj1)
                    Dim auftrag As New Tab_Auftrag
                    If mobZeit.FillOK Then
                        Dim sBelegart As String = ""
                        Dim lBelegNr As Integer = 0
                        Dim lKundenNr As Integer = 0
                        Dim lProjektID As Integer = 0

                        Dim sKostenstelle As String = mobZeit.Kostenstelle
                        Dim projektZeit As New Tab_Projekt
                        ' The project is looked up by its description; ProjektID stays 0 when none
                        ' matches, letting the order's project fill in below.
                        projektZeit.Read_ByBez(mobZeit.ProjektBez)
                        lProjektID = projektZeit.ProjektID

                        ' The order code is a type letter plus number: 'A1234' means Auftrag 1234
                        ' and 'W56' means WaBericht 56. A single character is too short, and any
                        ' other letter leaves sBelegart empty so no order is read.
                        If Len(mobZeit.AuftragNr) > 1 Then
                            If Left(mobZeit.AuftragNr, 1) = "A" Then sBelegart = "Auftrag"
                            If Left(mobZeit.AuftragNr, 1) = "W" Then sBelegart = "WaBericht"
                            ' Mid from position 2 drops the type letter before conversion.
                            lBelegNr = c_lng(Mid(mobZeit.AuftragNr, 2))
                            If Len(sBelegart) > 0 And lBelegNr > 0 Then
                                auftrag.Init(sBelegart)
                                auftrag.Read(lBelegNr)
                                If Not auftrag.NoMatch Then
                                    lKundenNr = auftrag.KundenNr
                                    If lProjektID = 0 Then
                                        lProjektID = auftrag.ProjektID
                                    End If
                                    ' Cost center priority is the device value, then the order's,
                                    ' then the project's (below); the customer comes from the
                                    ' order first and the project second.
                                    If Len(sKostenstelle) = 0 Then
                                        sKostenstelle = auftrag.Kostenstelle
                                    End If
                                End If
                            End If
                        End If

                        If Len(sKostenstelle) = 0 Then
                            sKostenstelle = projektZeit.Kostenstelle
                        End If
                        If lKundenNr = 0 Then
                            lKundenNr = projektZeit.KundenNr
                        End If

                        ' auftrag is passed even when no order was read; the upsert only copies
                        ' hours into order positions when auftrag found a record.
                        If mobZeit.Deleted Then
                            Call ImpArbeitszeitU_Delete(mobZeit, auftrag, sBelegart, lBelegNr)
                        Else
                            Call ImpArbeitszeitU(mobZeit, auftrag, lProjektID, sBelegart, lBelegNr, lKundenNr, sKostenstelle)
                        End If

                        ' Runs for deletions as well, so other employees' devices also learn about
                        ' removed entries.
                        Call ImpArbeitszeitU_AddChanged(mobZeit, sBelegart, lBelegNr, wsMitarbNr, False)

                    End If
                Next

                ' A new service instance is used for the acknowledgement because the one that
                ' downloaded the entry belongs to ImpAuf_ListItem.
                Dim ws As New WsAndroid
                Call ws.putAuftragOK(wsAuftragNr, wsMitarbNr)

                bRet = True

            End If

        Catch ex As Exception
            msgError(ex)
            Return bRet
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as ImpArbeitszeit, but reading the entries from the rows of a DataTable
    ''' instead of JSON objects; a Nothing table is skipped without acknowledging the server.
    ''' </summary>
    Private Function ImpArbeitszeit_2026_08(ByRef dtArbeitszeit As DataTable, ByVal wsAuftragNr As String, wsMitarbNr As String)
        Dim bRet As Boolean = False
        Try
            If dtArbeitszeit IsNot Nothing Then
                For Each item As DataRow In dtArbeitszeit.Rows
                    Dim mobZeit As New Mob_Arbeitszeit(item)
                    Dim auftrag As New Tab_Auftrag
                    If mobZeit.FillOK Then
                        Dim sBelegart As String = ""
                        Dim lBelegNr As Integer = 0
                        Dim lKundenNr As Integer = 0
                        Dim lProjektID As Integer = 0

                        Dim sKostenstelle As String = mobZeit.Kostenstelle
                        Dim projektZeit As New Tab_Projekt
                        projektZeit.Read_ByBez(mobZeit.ProjektBez)
                        lProjektID = projektZeit.ProjektID

                        If Len(mobZeit.AuftragNr) > 1 Then
                            If Left(mobZeit.AuftragNr, 1) = "A" Then sBelegart = "Auftrag"
                            If Left(mobZeit.AuftragNr, 1) = "W" Then sBelegart = "WaBericht"
                            lBelegNr = c_lng(Mid(mobZeit.AuftragNr, 2))
                            If Len(sBelegart) > 0 And lBelegNr > 0 Then
                                auftrag.Init(sBelegart)
                                auftrag.Read(lBelegNr)
                                If Not auftrag.NoMatch Then
                                    lKundenNr = auftrag.KundenNr
                                    If lProjektID = 0 Then
                                        lProjektID = auftrag.ProjektID
                                    End If
                                    If Len(sKostenstelle) = 0 Then
                                        sKostenstelle = auftrag.Kostenstelle
                                    End If
                                End If
                            End If
                        End If

                        If Len(sKostenstelle) = 0 Then
                            sKostenstelle = projektZeit.Kostenstelle
                        End If
                        If lKundenNr = 0 Then
                            lKundenNr = projektZeit.KundenNr
                        End If

                        If mobZeit.Deleted Then
                            Call ImpArbeitszeitU_Delete(mobZeit, auftrag, sBelegart, lBelegNr)
                        Else
                            Call ImpArbeitszeitU(mobZeit, auftrag, lProjektID, sBelegart, lBelegNr, lKundenNr, sKostenstelle)
                        End If

                        Call ImpArbeitszeitU_AddChanged(mobZeit, sBelegart, lBelegNr, wsMitarbNr, False)

                    End If
                Next

                Dim ws As New WsAndroid
                Call ws.putAuftragOK(wsAuftragNr, wsMitarbNr)

                bRet = True

            End If

        Catch ex As Exception
            msgError(ex)
            Return bRet
        End Try
    End Function
    ''' <summary>
    ''' Creates or updates the time record identified by the device's GUID and prices it from wage
    ''' group table 99 for the employee's group (1 if none). For a per-hour wage type (KzStd) the
    ''' base rate is marked up through r_VK when a surcharge rate exists. For other types a rate
    ''' means a share of the base, e.g. EK1 40 with rate 25 gives 40 × 25 / 100 = 10, and no rate
    ''' means the type's fixed amount DMGesamt.
    ''' </summary>
    Private Function ImpArbeitszeitU(ByVal mobZeit As Mob_Arbeitszeit, ByVal auftrag As Tab_Auftrag, lProjektID As Integer, sBelegart As String, lBelegNr As Integer, lKundenNr As Integer, ByVal sKostenstelle As String)
        Dim bRet As Boolean = False
        Try
            Dim zeit As New Tab_Arbeitsbericht(mobZeit.ArbeitszeitGUID)
            zeit.Belegart = sBelegart
            zeit.BelegNr = lBelegNr
            zeit.ProjektID = lProjektID
            zeit.KundenNr = lKundenNr

            ' With this setting the device's cost center is stored as sent, even when empty,
            ' bypassing the fallbacks computed by the caller.
            If cEinst.AndroidEinst_ZeitPlusMitKost Then
                zeit.Kostenstelle = mobZeit.Kostenstelle
            Else
                zeit.Kostenstelle = sKostenstelle
            End If

            zeit.MitarbeiterNr = c_lng(mobZeit.MitarbNr)
            zeit.Arbeiten = mobZeit.Arbeiten
            zeit.Datum = c_DateOnly(mobZeit.VonDatumZeit)
            zeit.vonZeit = c_Time(mobZeit.VonDatumZeit)
            zeit.bisZeit = c_Time(mobZeit.BisDatumZeit)
            zeit.Stunden = mobZeit.Stunden
            zeit.Pause = c_Time(mobZeit.Pause)
            zeit.LohnartNr = mobZeit.LohnartNr
            ' The employee's wage group selects the row of table 99; group 0 is treated as 1 so a
            ' row is still looked up.
            zeit.LohnGrp = Tab_Mitarb.GetLohnGrp(zeit.MitarbeiterNr)
            If zeit.LohnGrp = 0 Then zeit.LohnGrp = 1

            Dim lohnart As Tab_Lohnarten = Tab_Lohnarten.New_ByLohnartNr(zeit.LohnartNr)
            Dim lohn99 As New Tab_LohnGrp(99, zeit.LohnGrp)

            ' KzProduktiv comes from the wage type or from the cost center depending on the
            ' settings; with neither setting it is left unchanged.
            If cEinst.Arbeitsbericht_KzProduktivAusLohnarten Then
                zeit.KzProduktiv = lohnart.KzProduktiv
            ElseIf cEinst.Arbeitsbericht_KzProduktivAusKoST Then
                zeit.KzProduktiv = Tab_Kostenstellen.GetKzProduktiv(zeit.Kostenstelle)
            End If

            If lohnart.KzStd Then
                If lohnart.Aufschlagsatz <> 0 Then
                    zeit.LohnProStd = r_VK(lohn99.EK1, lohnart.Aufschlagsatz)
                    If cEinst.EKLohnNurLohnkosten Then
                        zeit.EKLohn = r_VK(lohn99.EK2, lohnart.Aufschlagsatz)
                    Else
                        zeit.EKLohn = r_VK(lohn99.EKLohnProStd, lohnart.Aufschlagsatz)
                    End If
                Else
                    zeit.LohnProStd = lohn99.EK1
                    If cEinst.EKLohnNurLohnkosten Then
                        zeit.EKLohn = lohn99.EK2
                    Else
                        zeit.EKLohn = lohn99.EKLohnProStd
                    End If
                End If
            Else
                If lohnart.Aufschlagsatz <> 0 Then
                    zeit.LohnProStd = lohn99.EK1 * lohnart.Aufschlagsatz / 100
                    If cEinst.EKLohnNurLohnkosten Then
                        zeit.EKLohn = lohn99.EK2 * lohnart.Aufschlagsatz / 100
                    Else
                        zeit.EKLohn = lohn99.EKLohnProStd * lohnart.Aufschlagsatz / 100
                    End If
                Else
                    ' A percentage-free, non-hourly wage type uses the same fixed amount for the
                    ' charged rate and the cost rate.
                    zeit.LohnProStd = lohnart.DMGesamt
                    zeit.EKLohn = lohnart.DMGesamt
                End If
            End If

            ' With this setting the wage group's extra text is added to the work description.
            If cEinst.ArbeitstundenMitLohnGrpText Then
                zeit.Arbeiten = str_sNLs(zeit.Arbeiten, lohn99.PosZusText)
            End If

            ' Totals are rate times hours rounded to 2 places: LohnProStd 10 and 7.5 hours give
            ' LohnProStdGes 75.00.
            zeit.LohnProStdGes = runden(zeit.LohnProStd * zeit.Stunden, 2)
            zeit.DMGesamt = runden(zeit.EKLohn * zeit.Stunden, 2)

            ' Hours are copied into an order position only for a found order. The first import
            ' creates the position and marks the time as taken over; later imports refresh the
            ' position stored in PosID instead of adding another.
            If Not auftrag.NoMatch Then

                If zeit.Kzuebernommen = False Then

                    Dim nPosID As Integer = ImpAuftrag_Arbeitszeit_Copy2Pos(lohn99, zeit, auftrag)
                    ' A zero result, when copying is not allowed and the entry had no position,
                    ' leaves Kzuebernommen False, so the next import tries again.
                    If nPosID <> 0 Then
                        zeit.PosID = nPosID
                        zeit.Kzuebernommen = True
                    End If

                ElseIf zeit.PosID > 0 Then

                    Dim nPosIDAkt As Integer = ImpAuftrag_Arbeitszeit_Copy2Pos(lohn99, zeit, auftrag)
                    ' Copy2Pos returns the existing PosID when it decides not to copy, so an
                    ' earlier link is kept.
                    If nPosIDAkt <> 0 Then zeit.PosID = nPosIDAkt

                End If

            End If

            ' NoMatch comes from the GUID lookup in the constructor; new records are inserted,
            ' known ones overwritten with the device values.
            If zeit.NoMatch Then
                zeit.Insert()
            Else
                zeit.Update()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Soft-deletes a time record: the date moves back 100 years and the order, project, customer
    ''' and title numbers are negated, e.g. BelegNr 123 becomes -123, so the record no longer refers
    ''' to them while the numbers stay readable by sign. BelegNr is taken from the caller's
    ''' iBelegNr. The text gets a 'Gelöscht' line with the current time. An unknown GUID changes
    ''' nothing.
    ''' </summary>
    Private Function ImpArbeitszeitU_Delete(ByVal mobZeit As Mob_Arbeitszeit, ByVal auftrag As Tab_Auftrag, sBelegart As String, iBelegNr As Integer)
        Dim bRet As Boolean = False
        Try

            Dim zeit As New Tab_Arbeitsbericht(mobZeit.ArbeitszeitGUID)
            If Not zeit.NoMatch Then
                zeit.Datum = zeit.Datum.AddYears(-100)
                zeit.BelegNr = iBelegNr * -1
                zeit.ProjektID = zeit.ProjektID * -1
                zeit.KundenNr = zeit.KundenNr * -1
                zeit.TitelID = zeit.TitelID * -1
                zeit.Arbeiten = str_sNLs("Gelöscht " & Date.Now.ToString, zeit.Arbeiten)
                zeit.Update()
            End If

        Catch ex As Exception
            msgError(ex)
            Return bRet
        End Try
    End Function
    ''' <summary>
    ''' Records a change notice for a time entry so other employees' devices can receive it, when
    ''' AndroidEinst_ZeitPlus is on. A notice is written when other employees are linked to the
    ''' document or the entry belongs to someone other than the sender. The entry's owner is added
    ''' to the recipient list if missing: list '3;7' and owner 5 test ';3;7;' against '*;5;*', fail,
    ''' and the list is rebuilt with 5.
    ''' </summary>
    Private Function ImpArbeitszeitU_AddChanged(mobZeit As Mob_Arbeitszeit, sBelegart As String, iBelegNr As Integer, wsMitarbNr As String, bBelegImport As Boolean)
        Dim bRet As Boolean = False

        Try

            If cEinst.AndroidEinst_ZeitPlus Then

                Dim BelegMitarbListeStr As String = List_MobilStatusBeleg_GrpMitarb.getMitarbListeStr(sBelegart, iBelegNr, wsMitarbNr)
                If Len(BelegMitarbListeStr) > 0 Or mobZeit.MitarbNr <> wsMitarbNr Then
                    ' The constructor looks up an existing notice by the entry GUID; an existing
                    ' one is overwritten, so only the latest change per entry is kept.
                    Dim zc As New Tab_Arbeitsbericht_Changed(mobZeit.ArbeitszeitGUID)
                    zc.Deleted = mobZeit.Deleted
                    zc.User = wsMitarbNr
                    zc.Bemerkungen = sBelegart & " " & iBelegNr & " von Mitarbeiter " & wsMitarbNr
                    zc.Zeitpunkt = Date.Now

                    If Not (";" & BelegMitarbListeStr & ";") Like "*;" & mobZeit.MitarbNr & ";*" Then
                        zc.MitarbeiterListe = str_sTrenners(BelegMitarbListeStr, ";", mobZeit.MitarbNr)
                    Else
                        zc.MitarbeiterListe = BelegMitarbListeStr
                    End If
                    ' A non-empty recipient list schedules sending one minute from now with the
                    ' send date cleared; an empty list marks the notice as not to be sent.
                    If Len(zc.MitarbeiterListe) > 0 Then
                        zc.ZuSenden = True
                        zc.SendenAb = Date.Now.AddMinutes(1)
                        zc.SendeDat = GetNulldate()
                    Else
                        zc.ZuSenden = False
                        zc.SendenAb = GetNulldate()
                    End If

                    If zc.NoMatch Then
                        zc.GUID = mobZeit.ArbeitszeitGUID
                        zc.Insert()
                    Else
                        zc.Update()
                    End If

                End If
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Imports one regular order or maintenance report. First it decides whether the record may be
    ''' written: a missing mobile order number stops the import, and a billed document already
    ''' copied into an invoice is rejected, logged and acknowledged so the server stops sending it.
    ''' ImpAuftrag_U then writes the header and, only if that succeeds, the sub-sections follow in a
    ''' fixed order, the status is set, the server is acknowledged and other employees on the order
    ''' get it queued.
    ''' </summary>
    Private Function ImpAuftrag(ByRef jObj As Newtonsoft.Json.Linq.JObject, ByRef mobAuftrag As Mob_Auftrag, iRespMitarbNr As Integer, sRespAuftragNr As String, sBelegart As String, sTempFile As String) As Boolean
        Dim bRet As Boolean
        Dim errMsg As String = ""
        Try
            Dim bAuftrgOK As Boolean = False
            Dim auftrag As New Tab_Auftrag(sBelegart)

            ' Log fields are set for this order so every helper below logs under the same key,
            ' table and employee.
            cEinst.logKey = mobAuftrag.Nr
            cEinst.logTabelle = sBelegart
            cEinst.logMitarbNr = iRespMitarbNr

            ' Only entries with a mobile order number are imported; without one, an entry whose
            ' server number has the form M…-…-… is acknowledged so it is not offered again, and
            ' any other is left on the server.
            If c_len(mobAuftrag.AuftragNr) > 0 Then
                bAuftrgOK = True
            Else
                If sRespAuftragNr Like "M*-*-*" Then
                    Dim ws As New WsAndroid
                    Call ws.putAuftragOK(sRespAuftragNr, iRespMitarbNr)
                End If
            End If


            If bAuftrgOK Then

                ' Without an office number, an order whose Kategorie equals the mobile-format
                ' number is searched, with quotes doubled for the SQL literal; without such a
                ' number the order counts as new.
                If mobAuftrag.Nr = 0 Then
                    If mobAuftrag.AuftragNr Like "M*-*-*" Then
                        auftrag.ReadByFilter("Kategorie = '" & Replace(mobAuftrag.AuftragNr, "'", "''") & "'", "")
                    Else
                        auftrag.NoMatch = True
                    End If
                Else
                    auftrag.Read(mobAuftrag.Nr)
                End If

                ' A billed document may still be updated as long as it has not been copied into an
                ' invoice.
                If auftrag.isStatusBerechnet Then
                    If Not Tab_BelegCopy.BelegIsCopy2Rechnung(sBelegart, auftrag.Nr) Then
                        bAuftrgOK = True
                    Else
                        bAuftrgOK = False
                        errMsg = auftrag.TableName & " " & auftrag.Nr & " kann nicht importiert werden, er ist bereits in eine Rechnung kopiert wurden!"
                        Call Tab_AuftragStatusAbarbeitungHis.Add(sBelegart, auftrag.Nr, errMsg)
                        Call Tab_MobilStatus.Add(sBelegart, auftrag.Nr, c_str(auftrag.Nr), iRespMitarbNr, False, True, errMsg)
                        Call Tab_MobilStatusBelege.Add(sBelegart, auftrag.Nr, iRespMitarbNr, "Mobil importiert", 0, errMsg)
                        Call SQLite_WriteHis(errMsg)

                        Call cWSLog.WriteLog("Import", sBelegart, auftrag.Nr, cEinst.logMitarbNr, errMsg, sTempFile)

                        Dim ws As New WsAndroid
                        Call ws.putAuftragOK(sRespAuftragNr, iRespMitarbNr)

                    End If
                End If

            End If

            If bAuftrgOK Then

                ' Equipment is imported before the header because ImpAuftrag_U resolves the
                ' order's AnlID from the equipment GUID.
                ImpAuftrag_Anlagen(jObj)
                ' Everything below needs the saved header: titles, positions and times refer to
                ' auftrag.Nr, which for a new order exists only after ImpAuftrag_U.
                If ImpAuftrag_U(mobAuftrag, auftrag) Then

                    ImpAuftrag_NotizAufgabe(mobAuftrag, auftrag)

                    ' Titles first, since the position import checks each position's title for
                    ' mobile editing; positions before surcharges and measurements, which locate
                    ' their position by GUID.
                    ImpAuftrag_Titel(jObj, auftrag)
                    ImpAuftrag_Pos(jObj, auftrag)

                    If cEinst.AndroidEinst_MaterialEinsatz Then
                        ImpAuftrag_PosMat(jObj, auftrag)
                    End If

                    ImpAuftrag_PosAufschlag(jObj, auftrag)
                    ImpAuftrag_Aufmass(jObj, auftrag)

                    ' Time entries come after positions because copying hours to the order adds
                    ' positions under a title.
                    ImpAuftrag_Arbeitszeit(jObj, auftrag, iRespMitarbNr)
                    ImpAuftrag_StatusHis(jObj, sBelegart, auftrag.Nr)
                    ImpAuftrag_AnlagenMesswerte(jObj)
                    ' Last, so the completion date and measurements from this import are available
                    ' for the maintenance date.
                    ImpAuftrag_AnlagenSetLetzteWartung(auftrag)

                    ' Totals and mobile status rows are written only after all sub-sections are
                    ' in.
                    Call Tab_MobilBelegSum.add(auftrag.Nr, sBelegart)
                    Call Tab_MobilStatus.Add(sBelegart, auftrag.Nr, c_str(auftrag.Nr), iRespMitarbNr)
                    Call Tab_MobilStatusBelege.Add(sBelegart, auftrag.Nr, iRespMitarbNr, "Mobil importiert", 0, mobAuftrag.Notiz)

                    ' Orders with an 'NU…' status, or when Mobil_BelegstatusFix is set, keep their
                    ' office status; otherwise it becomes 'Mobil importiert'.
                    If auftrag.Status Like "NU*" Then

                    Else
                        If cEinst.Mobil_BelegstatusFix Then

                        Else
                            auftrag.Status = "Mobil importiert"
                            auftrag.Update()
                        End If
                    End If

                    Call SQLite_WriteHis("Import " & sBelegart & " " & auftrag.Nr & " erfolgreich")

                    Call cWSLog.WriteLog("Import", sBelegart, auftrag.Nr, cEinst.logMitarbNr, "OK", sTempFile)

                    Dim ws As New WsAndroid
                    ' Acknowledged under the number it was fetched with and, if different, under
                    ' type plus office number, e.g. 'A1234', so both entries leave the server's
                    ' queue.
                    Call ws.putAuftragOK(sRespAuftragNr, iRespMitarbNr)

                    Dim AuftrgNrs As String = mobAuftrag.AuftragTyp & auftrag.Nr
                    If sRespAuftragNr <> AuftrgNrs Then
                        Call ws.putAuftragOK(AuftrgNrs, iRespMitarbNr)
                    End If

                    ' Other employees on this document who use the app get it queued so their
                    ' devices receive the imported state.
                    Call ImpAuftrag_AddSpoolAndereMitarb(sBelegart, auftrag.Nr, iRespMitarbNr)

                End If


            End If

        Catch ex As Exception
            msgError(ex)

        End Try
    End Function

    ''' <summary>
    ''' Import path used when IsBuO_BA is set. The stored work status guards against overwriting:
    ''' records at '07' or beyond, and '06' records receiving a device update with '05', are
    ''' rejected with a history entry, a log line and an acknowledgement. Otherwise the header is
    ''' updated and positions, materials, times, status history and measurements follow from the
    ''' DataSet tables, after which totals are recalculated and the server is acknowledged.
    ''' </summary>
    Private Sub ImpBuO_Auftrag(ds As DataSet, mobAuftrag As Mob_Auftrag, lRespMitarbNr As Long, sRespAuftragNr As String, sTempFile As String)
        Try

            Dim bOK As Boolean = True

            ' Looked up by the order number from the device; this path has no mapping from mobile
            ' numbers.
            Dim buo_auftrag As New Tab_BuO_Auftrag(mobAuftrag.Nr)

            ' Status codes are two-digit strings compared as text: '05' and '06' pass, '07' and
            ' '10' do not.
            If buo_auftrag.StatusAbarbeitung < "07" Then
                bOK = True
            Else

                bOK = False
                Dim sTxt As String = "Aufträge (" & buo_auftrag.Nr & ") ab Status '07', können nicht überschrieben werden"
                Call Tab_BuO_AuftragStatusHistorie.Add(buo_auftrag.Nr, "", "", "Mobil Import", sTxt)
                Call SQLite_WriteHis(sTxt)
                Call cWSLog.WriteLog("Import", buo_auftrag.Belegart, buo_auftrag.Nr, cEinst.logMitarbNr, sTxt, , 1)

                Dim ws As New WsAndroid
                Call ws.putAuftragOK(sRespAuftragNr, lRespMitarbNr)
                Call Tab_MobilStatus.Add(buo_auftrag.Belegart, mobAuftrag.Nr, c_str(mobAuftrag.Nr), lRespMitarbNr, False, True, sTxt)
            End If

            If bOK Then

                ' Contains is used, so codes carrying extra text around '05' or '06' still match.
                If mobAuftrag.Status.Contains("05") And buo_auftrag.StatusAbarbeitung.Contains("06") Then

                    bOK = False
                    Dim sTxt As String = "Aufträge (" & buo_auftrag.Nr & ") mit Status '06', können durch Mobilaufträge mit Status '05' nicht überschrieben werden"
                    Call Tab_BuO_AuftragStatusHistorie.Add(buo_auftrag.Nr, "", "", "Mobil Import", sTxt)
                    Call SQLite_WriteHis(sTxt)
                    Call cWSLog.WriteLog("Import", buo_auftrag.Belegart, buo_auftrag.Nr, cEinst.logMitarbNr, sTxt, , 1)

                    Dim ws As New WsAndroid
                    Call ws.putAuftragOK(sRespAuftragNr, lRespMitarbNr)
                    Call Tab_MobilStatus.Add(buo_auftrag.Belegart, mobAuftrag.Nr, c_str(mobAuftrag.Nr), lRespMitarbNr, False, True, sTxt)

                End If
            End If

            If bOK Then

                ' ImpBuO_Auftrag_U saves only existing records; for an unknown order number
                ' nothing further is imported and no acknowledgement is sent.
                If ImpBuO_Auftrag_U(mobAuftrag, buo_auftrag) Then

                    ImpBuO_Auftrag_Pos(ds, buo_auftrag)
                    ImpBuO_Auftrag_PosMat(ds, buo_auftrag)

                    ' Passing the table directly: Tables("Arbeitszeit") is Nothing when the JSON
                    ' had no such section, which the called function skips.
                    ImpBuO_Auftrag_Arbeitszeit(ds.Tables("Arbeitszeit"), buo_auftrag)
                    ImpBuO_Auftrag_StatusHis(ds, buo_auftrag.Nr)
                    ImpAuftrag_AnlagenMesswerte_2026_08(ds.Tables("AnlagenMesswerte"))

                    ' Totals are recomputed after all positions and materials are written.
                    Call Tab_BuO_Auftrag.Sum(buo_auftrag)

                    Call Tab_MobilStatus.Add(buo_auftrag.Belegart, buo_auftrag.Nr, c_str(buo_auftrag.Nr), lRespMitarbNr)
                    Call Tab_MobilStatusBelege.Add(buo_auftrag.Belegart, buo_auftrag.Nr, lRespMitarbNr, "Mobil importiert", 0)

                    Call Tab_BuO_Auftrag.SetStatus_Gesendet(buo_auftrag.Nr, buo_auftrag.Belegart, "Mobil importiert")

                    Call SQLite_WriteHis("Import " & buo_auftrag.Belegart & " " & buo_auftrag.Nr & " erfolgreich")

                    Call cWSLog.WriteLog("Import", buo_auftrag.Belegart, buo_auftrag.Nr, cEinst.logMitarbNr, "OK", sTempFile)

                    Dim ws As New WsAndroid
                    Call ws.putAuftragOK(sRespAuftragNr, lRespMitarbNr)

                End If

            End If

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Copies status, texts, follow-up date and end date from the device onto an existing record
    ''' and saves it. Returns the Update result, or False when the record does not exist, since this
    ''' mode never inserts.
    ''' </summary>
    Private Function ImpBuO_Auftrag_U(ByRef mobAuftrag As Mob_Auftrag, ByVal buo_auftrag As Tab_BuO_Auftrag) As Boolean
        Dim bRet As Boolean = False
        Dim errMsg As String = ""
        Try
            Dim ic As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

            Dim bNeuerDatensatz As Boolean = False
            Dim zwAdrNrNen As String = ""
            Dim bAdrNrKz As Boolean = False
            Dim zwAdrNrTx As String = ""

            buo_auftrag.Bemerkungen = mobAuftrag.AuftragTextDurchgef

            ' With BuO_WVNotAutoOverwrite the follow-up date and clerk are filled only while the
            ' stored date is unset (before 1900); otherwise the clerk is always taken and the date
            ' only when the device sends one after 1900.
            If cEinst.BuO_WVNotAutoOverwrite Then
                If buo_auftrag.Wiedervorlage < c_Date("1900-01-01") Then
                    buo_auftrag.Wiedervorlage = mobAuftrag.Wiedervorlage
                    buo_auftrag.Sachbearbeiter = mobAuftrag.Sachbearbeiter
                End If
            Else
                buo_auftrag.Sachbearbeiter = mobAuftrag.Sachbearbeiter
                If mobAuftrag.Wiedervorlage > c_Date("1900-01-01") Then
                    buo_auftrag.Wiedervorlage = mobAuftrag.Wiedervorlage
                End If
            End If

            buo_auftrag.StatusAbarbeitung = mobAuftrag.Status
            buo_auftrag.Status = mobAuftrag.StatusU
            buo_auftrag.StatusDatumZeit = mobAuftrag.StatusDatumZeit
            ' The device note is combined with the existing remarks through str_sNLs instead of
            ' replacing them.
            buo_auftrag.StatusBemerkungen = str_sNLs(buo_auftrag.StatusBemerkungen, mobAuftrag.Notiz)
            buo_auftrag.TerminEnde = mobAuftrag.AbgeschlossenDat

            ' Past status '06' the job counts as finished: an unset end date becomes today.
            If mobAuftrag.Status > "06" Then
                If buo_auftrag.TerminEnde < c_Date("1900-01-01") Then
                    buo_auftrag.TerminEnde = Date.Today
                End If
            End If

            ' Past status '05' the scheduled date and time are cleared.
            If mobAuftrag.Status > "05" Then
                buo_auftrag.PlanDatum = Nothing
                buo_auftrag.PlanZeit = Nothing
            End If


            ' 'NU…' mobile statuses are kept; every other record is marked as imported.
            If buo_auftrag.MobilStatus Like "NU*" Then
            Else
                buo_auftrag.MobilStatus = "Mobil Importiert"
            End If

            If buo_auftrag.NoMatch Then

            Else
                bRet = buo_auftrag.Update()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Imports rows of the 'AuftragPos' table; a missing or empty table counts as success, and a
    ''' failing row is reported and makes the result False without stopping the others.
    ''' </summary>
    Private Function ImpBuO_Auftrag_Pos(ByRef dsAuftrag As DataSet, ByRef buo_auftrag As Tab_BuO_Auftrag) As Boolean
        Dim sFun As String = "Function ImpBuO_Auftrag_Pos"
        Dim bRet As Boolean = False
        Try
            Dim dt As DataTable = dsAuftrag.Tables("AuftragPos")
            If DT_HasRows(dt) Then
                bRet = True
                For Each rw As DataRow In dt.Rows
                    Try
                        Dim mob As New Mob_AuftragPos(rw)
                        If mob.FillOK Then
                            ImpBuO_Auftrag_PosU(mob, buo_auftrag)
                        End If
                    Catch ex As Exception
                        msgError(ex)
                        bRet = False
                    End Try
                Next
            Else
                bRet = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Matches a position by order number and GUID. New positions take text, unit and price from
    ''' the device, with VPE 0 treated as 1 and a zero price replaced by the article's VK2. Existing
    ''' positions only get the new quantity and total at their stored price: VK 12.5 and Menge 4
    ''' give PosVK 50.
    ''' </summary>
    Private Function ImpBuO_Auftrag_PosU(ByRef mobPos As Mob_AuftragPos, ByRef buo_auftrag As Tab_BuO_Auftrag)
        Dim sFun As String = "Function ImpBuO_Auftrag_PosU"
        Dim sAuftragsArt As String = ""
        Try
            Dim pos As New Tab_BuO_AuftragPos
            pos.Read_ByPosGUID(buo_auftrag.Nr, mobPos.PosGUID)

            If pos.NoMatch Then

                pos.posGUID = mobPos.PosGUID
                pos.Nr = buo_auftrag.Nr
                pos.IdentNr = mobPos.IdentNr
                pos.pME = mobPos.pME
                pos.Text = mobPos.Kurztext
                pos.TextSpeicher = mobPos.Langtext
                pos.VPE = mobPos.VPE
                If pos.VPE = 0 Then pos.VPE = 1
                pos.Menge = mobPos.Menge
                pos.VK = mobPos.VK
                If pos.VK = 0 And c_len(pos.IdentNr) > 0 Then
                    Dim art As New Tab_Artikel(pos.IdentNr)
                    If Not art.NoMatch Then
                        pos.VK = art.VK2
                    End If
                End If

                pos.PosVK = runden(pos.VK * pos.Menge)
                pos.PE = 1
                pos.SchadenLfdNr = 1

                pos.Insert()

            Else
                pos.Menge = mobPos.Menge
                pos.PosVK = runden(pos.VK * pos.Menge)
                pos.Update()
            End If


        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same table handling as ImpBuO_Auftrag_Pos for the 'AuftragPosMat' material rows.
    ''' </summary>
    Private Function ImpBuO_Auftrag_PosMat(ByRef dsAuftrag As DataSet, ByRef buo_auftrag As Tab_BuO_Auftrag) As Boolean
        Dim sFun As String = "Function ImpBuO_Auftrag_PosMat"
        Dim bRet As Boolean = False
        Try
            Dim dt As DataTable = dsAuftrag.Tables("AuftragPosMat")
            If DT_HasRows(dt) Then
                bRet = True
                For Each rw As DataRow In dt.Rows
                    Try
                        Dim mob As New Mob_AuftragPosMat(rw)
                        If mob.FillOK Then
                            ImpBuO_Auftrag_PosMatU(mob, buo_auftrag)
                        End If
                    Catch ex As Exception
                        msgError(ex)
                        bRet = False
                    End Try
                Next
            Else
                bRet = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Same rules as ImpBuO_Auftrag_PosU for material rows: purchase price EK from the device,
    ''' falling back to the article's EK, and for existing rows only quantity and total change.
    ''' </summary>
    Private Function ImpBuO_Auftrag_PosMatU(ByRef mobPosMat As Mob_AuftragPosMat, ByRef buo_auftrag As Tab_BuO_Auftrag)
        Dim sFun As String = "Function ImpBuO_Auftrag_PosMatU"
        Dim sAuftragsArt As String = ""
        Try


            Dim pos As New Tab_BuO_AuftragPosMat
            pos.Read_ByPosGUID(buo_auftrag.Nr, mobPosMat.PosGUID)

            If pos.NoMatch Then

                pos.posGUID = mobPosMat.PosGUID
                pos.Nr = buo_auftrag.Nr
                pos.IdentNr = mobPosMat.IdentNr
                pos.pME = mobPosMat.pME
                pos.Text = mobPosMat.Kurztext
                pos.TextSpeicher = mobPosMat.Langtext
                pos.VPE = mobPosMat.VPE
                If pos.VPE = 0 Then pos.VPE = 1
                pos.Menge = mobPosMat.Menge
                pos.EKMat = mobPosMat.EK
                If pos.EKMat = 0 And c_len(pos.IdentNr) > 0 Then
                    Dim art As New Tab_Artikel(pos.IdentNr)
                    If Not art.NoMatch Then
                        pos.EKMat = art.EK
                    End If
                End If
                pos.PosEKMat = runden(pos.EKMat * pos.Menge)
                pos.PosArt = "Normal"
                pos.SchadenLfdNr = 1
                pos.PE = 1

                pos.Insert()

            Else
                pos.Menge = mobPosMat.Menge
                pos.PosEKMat = runden(pos.EKMat * pos.Menge)
                pos.Update()
            End If

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inserts time entries not yet known by GUID, priced the same way as ImpArbeitszeitU. Entries
    ''' already imported are left untouched, so later edits on the device to the same entry do not
    ''' arrive through this path. Project is 0; cost center and customer come from the order.
    ''' Returns True in every case.
    ''' </summary>
    Private Function ImpBuO_Auftrag_Arbeitszeit(ByRef dtArbeitszeit As DataTable, ByRef auftrag As Tab_BuO_Auftrag)
        Dim bRet As Boolean = False
        Try

            If dtArbeitszeit IsNot Nothing Then
                For Each item As DataRow In dtArbeitszeit.Rows
                    Dim mobArbeitszeit As New Mob_Arbeitszeit(item)
                    If mobArbeitszeit.FillOK Then
                        ' The constructor looks up by GUID; only unknown entries are built and
                        ' inserted.
                        Dim ztAndereMitarb As New Tab_Arbeitsbericht(mobArbeitszeit.ArbeitszeitGUID)
                        If ztAndereMitarb.NoMatch Then
                            ztAndereMitarb.Belegart = auftrag.Belegart
                            ztAndereMitarb.BelegNr = auftrag.Nr
                            ztAndereMitarb.ProjektID = 0
                            ztAndereMitarb.KundenNr = auftrag.KundenNr
                            ztAndereMitarb.Kostenstelle = auftrag.Kostenstelle
                            ztAndereMitarb.MitarbeiterNr = c_lng(mobArbeitszeit.MitarbNr)
                            ztAndereMitarb.Arbeiten = plaintext_2HTMLFormat(mobArbeitszeit.Arbeiten)
                            ztAndereMitarb.Datum = mobArbeitszeit.VonDatumZeit
                            ztAndereMitarb.vonZeit = mobArbeitszeit.VonDatumZeit
                            ztAndereMitarb.bisZeit = mobArbeitszeit.BisDatumZeit
                            ztAndereMitarb.Stunden = mobArbeitszeit.Stunden
                            ztAndereMitarb.Pause = mobArbeitszeit.Pause
                            ztAndereMitarb.LohnartNr = mobArbeitszeit.LohnartNr
                            ' Productivity is taken from the order's cost center here, not from
                            ' the wage type.
                            ztAndereMitarb.KzProduktiv = Tab_Kostenstellen.GetKzProduktiv(auftrag.Kostenstelle)
                            ztAndereMitarb.LohnGrp = Tab_Mitarb.GetLohnGrp(ztAndereMitarb.MitarbeiterNr)
                            If ztAndereMitarb.LohnGrp = 0 Then ztAndereMitarb.LohnGrp = 1
                            Dim lohnart As Tab_Lohnarten = Tab_Lohnarten.New_ByLohnartNr(ztAndereMitarb.LohnartNr)
                            Dim lohn99 As New Tab_LohnGrp(99, ztAndereMitarb.LohnGrp)
                            If lohnart.KzStd Then
                                If lohnart.Aufschlagsatz <> 0 Then
                                    ztAndereMitarb.LohnProStd = r_VK(lohn99.EK1, lohnart.Aufschlagsatz)
                                    If cEinst.EKLohnNurLohnkosten Then
                                        ztAndereMitarb.EKLohn = r_VK(lohn99.EK2, lohnart.Aufschlagsatz)
                                    Else
                                        ztAndereMitarb.EKLohn = r_VK(lohn99.EKLohnProStd, lohnart.Aufschlagsatz)
                                    End If
                                Else
                                    ztAndereMitarb.LohnProStd = lohn99.EK1
                                    If cEinst.EKLohnNurLohnkosten Then
                                        ztAndereMitarb.EKLohn = lohn99.EK2
                                    Else
                                        ztAndereMitarb.EKLohn = lohn99.EKLohnProStd
                                    End If
                                End If
                            Else
                                If lohnart.Aufschlagsatz <> 0 Then
                                    ztAndereMitarb.LohnProStd = lohn99.EK1 * lohnart.Aufschlagsatz / 100
                                    If cEinst.EKLohnNurLohnkosten Then
                                        ztAndereMitarb.EKLohn = lohn99.EK2 * lohnart.Aufschlagsatz / 100
                                    Else
                                        ztAndereMitarb.EKLohn = lohn99.EKLohnProStd * lohnart.Aufschlagsatz / 100
                                    End If
                                Else
                                    ztAndereMitarb.LohnProStd = lohnart.DMGesamt
                                    ztAndereMitarb.EKLohn = lohnart.DMGesamt
                                End If
                            End If

                            If cEinst.ArbeitstundenMitLohnGrpText Then
                                ztAndereMitarb.Arbeiten = str_sNLs(ztAndereMitarb.Arbeiten, lohn99.PosZusText)
                            End If

                            ztAndereMitarb.LohnProStdGes = runden(ztAndereMitarb.LohnProStd * ztAndereMitarb.Stunden, 2)
                            ztAndereMitarb.DMGesamt = runden(ztAndereMitarb.EKLohn * ztAndereMitarb.Stunden, 2)

                            ztAndereMitarb.Insert()

                        End If

                    End If
                Next
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Imports the status history rows from a copy of the table's default view; an empty table
    ''' counts as success and a failing row makes the result False.
    ''' </summary>
    Private Function ImpBuO_Auftrag_StatusHis(ByRef dsAuftrag As DataSet, auftragNr As Long) As Boolean
        Dim sFun As String = "Function ImpBuO_Auftrag_Pos"
        Dim bRet As Boolean = False
        Try
            Dim dt As DataTable = dsAuftrag.Tables("AuftragStatusHis")
            If DT_HasRows(dt) Then
                Dim dv As DataView = dt.DefaultView
                Dim dt2 As DataTable = dv.ToTable()

                bRet = True
                For Each rw As DataRow In dt2.Rows
                    Try
                        Dim mob As New Mob_AuftragStatusHis(rw)
                        If mob.FillOK Then
                            ImpBuO_Auftrag_StatusHisU(mob, auftragNr)
                        End If
                    Catch ex As Exception
                        msgError(ex)
                        bRet = False
                    End Try
                Next
            Else
                bRet = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Inserts a history entry unless one with the same order, status and timestamp exists;
    ''' existing entries are never changed, so resending the same history adds nothing.
    ''' </summary>
    Private Function ImpBuO_Auftrag_StatusHisU(ByRef mobStatusHis As Mob_AuftragStatusHis, auftragNr As Long)
        Dim sFun As String = "Function ImpBuO_Auftrag_StatusHisU"
        Dim StatusHis_vor As String = ""

        Try

            Dim buo_AuftragStatusHistorie As New Tab_BuO_AuftragStatusHistorie()
            buo_AuftragStatusHistorie.Read(auftragNr, mobStatusHis.Status, mobStatusHis.StatusDatumZeit)
            If buo_AuftragStatusHistorie.NoMatch Then

                buo_AuftragStatusHistorie.Nr = auftragNr
                buo_AuftragStatusHistorie.StatusAbarbeitung = mobStatusHis.Status
                buo_AuftragStatusHistorie.Status = mobStatusHis.StatusU
                buo_AuftragStatusHistorie.StatusDatumZeit = mobStatusHis.StatusDatumZeit
                buo_AuftragStatusHistorie.Sachbearbeiter = mobStatusHis.Sachbearbeiter
                buo_AuftragStatusHistorie.StatusBemerkungen = mobStatusHis.StatusBemerkungen
                buo_AuftragStatusHistorie.Wiedervorlage = mobStatusHis.Wiedervorlage
                buo_AuftragStatusHistorie.Stoerungsart = mobStatusHis.Kategorie

                buo_AuftragStatusHistorie.Insert()
            Else
                'Nicht updaten
            End If

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tells the transfer service that the order sent under AuftragNrOld now has the office number
    ''' AuftragTyp &amp; AuftragNr. Type 'B' is never reported. Errors are shown through msgError
    ''' but not returned to the caller.
    ''' </summary>
    Private Function setNewAuftragNrToServer(ByVal AuftragTyp As String, ByVal AuftragNr As String, AuftragNrOld As String, ByVal Mit_Nr As String)

        Try

            If AuftragTyp <> "B" Then

                Dim ChannelF As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
                Dim reqAuft As New TransferService.AuftragNrChangeRequest
                reqAuft.AuftragNrNew = AuftragTyp & AuftragNr
                reqAuft.AuftragNrOld = AuftragNrOld
                reqAuft.FirmaNr = cEinst.Ws_Firma_User
                reqAuft.PW = cEinst.Ws_Firma_PW
                reqAuft.MitarbeiterNr = Mit_Nr
                Dim respAuftragNrChange As New TransferService.AuftragNrChangeResponse
                Try
                    ChannelF.Open()
                    respAuftragNrChange = ChannelF.SetNewAuftragNrFromFirma(reqAuft)
                    ChannelF.Close()
                Catch ex As Exception
                    ChannelF.Abort()
                    msgError(ex)
                End Try
                If respAuftragNrChange.ErrorNr <> 0 Then
                    msgError(respAuftragNrChange.ErrorText)
                End If

            End If

        Catch ex As Exception
            msgError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Writes the order header from the device. Address and object data are taken only for new
    ''' orders or those still carrying a temporary mobile number; status, texts and dates are always
    ''' taken. An order number starting with M is matched to an existing office order or given a new
    ''' number, and setNewAuftragNrToServer reports it. New orders get calculation defaults from the
    ''' settings. Returns the Update result, or the re-read result after Insert.
    ''' </summary>
    Private Function ImpAuftrag_U(ByRef mobAuftrag As Mob_Auftrag, ByVal auftrag As Tab_Auftrag) As Boolean
        Dim bRet As Boolean = False
        Dim errMsg As String = ""
        Try

            Dim ic As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
            Dim bNeuerDatensatz As Boolean = False
            Dim zwAdrNrNen As String = ""
            Dim bAdrNrKz As Boolean = False
            Dim zwAdrNrTx As String = ""

            ' Module state used by ImpAuftrag_CheckTitel; reset so nothing carries over from the
            ' previous order.
            mNeuePos_TitelID = 0
            mTitelCount = Tab_AuftragTitel.GetCount(auftrag.Belegart, auftrag.Nr)


            ' NrTempMobil marks an order still known under a temporary mobile number; while set,
            ' its addresses are refreshed from the device like a new order's.
            If auftrag.NoMatch Or c_len(auftrag.NrTempMobil) > 0 Then

                auftrag.KundenNr = c_lng(mobAuftrag.KdnNr)
                auftrag.Matchcode = mobAuftrag.KdnSuchbegriff       ' An
                auftrag.Anrede = mobAuftrag.KdnAnrede               ' An
                auftrag.Name1 = mobAuftrag.KdnName1                 ' An
                auftrag.Name2 = mobAuftrag.KdnName2                 ' An
                auftrag.Name3 = mobAuftrag.KdnName3                 ' An
                auftrag.Strasse = mobAuftrag.KdnStrasse             ' An
                auftrag.SPLZ = mobAuftrag.KdnPLZ                    ' An
                auftrag.SOrt = mobAuftrag.KdnOrt                    ' An
                auftrag.Ansprechpartner = mobAuftrag.KdnAnsprechpartner
                auftrag.Tel1 = mobAuftrag.KdnTel1                   ' An
                auftrag.Objekt = mobAuftrag.Objekt                  ' An
                auftrag.ObjMatchcode = mobAuftrag.ObjSuchbegriff    ' An
                auftrag.ObjName1 = mobAuftrag.ObjName1              ' An
                auftrag.ObjName2 = mobAuftrag.ObjName2              ' An
                auftrag.ObjName3 = mobAuftrag.ObjName3              ' An
                auftrag.ObjStrasse = mobAuftrag.ObjStrasse           ' An
                auftrag.ObjSOrt = mobAuftrag.ObjOrt                  ' An
                auftrag.ObjSPLZ = mobAuftrag.ObjPLZ                    ' An
                auftrag.ObjSOrt = mobAuftrag.ObjOrt                  ' An
                auftrag.ObjAnsprechpartner = mobAuftrag.ObjAnsprechpartner ' An
                auftrag.ObjTel1 = mobAuftrag.ObjTel1
                auftrag.MontageStelle = mobAuftrag.Montagestelle
                ' The object ID is resolved from customer number and object name after both are
                ' set.
                auftrag.ObjID = Tab_KdnObj.GetObjID(auftrag.KundenNr, auftrag.Objekt)

                ' Price list and discount group come from the customer master so article prices
                ' can be calculated for new positions.
                If auftrag.KundenNr > 0 Then
                    Dim adr As New Tab_Kdn(auftrag.KundenNr)
                    If Not adr.NoMatch Then
                        auftrag.PreislisteNr = adr.PreislisteNr
                        auftrag.RabattHptGrp = adr.RabattHptGrp
                    End If
                End If
            End If


            ' The stored note is compared as plain text with LF breaks like the device's. If the
            ' device note already appears in it, nothing changes; otherwise it is added. An empty
            ' device note gives the pattern '**', which always matches, so nothing is added.
            Dim respNotiz As String = plaintext(auftrag.Notiz)
            respNotiz = Replace(respNotiz, vbCrLf, vbLf)
            Dim mobNotiz As String = mobAuftrag.Notiz
            If respNotiz Like "*" & mobNotiz & "*" Then

            Else

                auftrag.Notiz = plaintext_2HTMLFormat(str_sNLs(respNotiz, mobNotiz))

            End If

            If auftrag.Status Like "NU*" Then

            Else
                If cEinst.Mobil_BelegstatusFix Then

                Else
                    auftrag.Status = "Mobil Importiert"
                End If
            End If

            auftrag.StatusAbarbeitung = mobAuftrag.Status
            auftrag.StatusAbarbeitungU = mobAuftrag.StatusU
            auftrag.StatusDatumZeit = mobAuftrag.StatusDatumZeit
            auftrag.Wiedervorlage = mobAuftrag.Wiedervorlage


            ' The setting swaps which device text lands in Vortext and which in Vortext2.
            If cEinst.AndroidEinst_Vortext2AlsAuftragsText Then
                auftrag.Vortext2 = plaintext_2HTMLFormat(mobAuftrag.AuftragText)
                auftrag.Vortext = plaintext_2HTMLFormat(mobAuftrag.AuftragTextDurchgef)
            Else
                auftrag.Vortext = plaintext_2HTMLFormat(mobAuftrag.AuftragText)
                auftrag.Vortext2 = plaintext_2HTMLFormat(mobAuftrag.AuftragTextDurchgef)
            End If

            auftrag.Nachtext = plaintext_2HTMLFormat(mobAuftrag.Nachtext)
            auftrag.LastUpdateMobil = Now
            ' The device sends the equipment GUID; ImpAuftrag_Anlagen has already run, so
            ' equipment new in this import is found.
            auftrag.AnlID = Tab_Anlagen.GetAnlID(mobAuftrag.AnlGUID)
            auftrag.Abgeschlossen = mobAuftrag.AbgeschlossenDat
            auftrag.MitarbNr = c_int(mobAuftrag.MitarbNr)
            auftrag.Datum = mobAuftrag.Datum
            auftrag.Kategorie = mobAuftrag.Kategorie
            auftrag.Sachbearbeiter = mobAuftrag.Sachbearbeiter
            auftrag.AuftragErteiltdurch = mobAuftrag.AuftragErteiltdurch


            auftrag.NrTempMobil = mobAuftrag.NrTempMobil


            Dim kzNewNrOK As Boolean = False

            ' A number starting with M is looked up again here: if an office order is tied to it,
            ' that record is updated, otherwise a new number from Tab_BelegNr makes the record an
            ' insert.
            If mobAuftrag.AuftragNr Like "M*" Then

                Dim auftragExists As Long = Tab_Auftrag.GetNr_byMAuftragNr(auftrag.Belegart, mobAuftrag.AuftragNr)

                kzNewNrOK = True
                If auftragExists <> 0 Then

                    auftrag.NoMatch = False
                    auftrag.Nr = auftragExists
                Else
                    auftrag.NoMatch = True
                    auftrag.Nr = Tab_BelegNr.NeueNr(auftrag.Belegart)

                End If

            End If

            ' ProjektID 0 becomes 1; new records then get 1 for Auftrag and 2 for WaBericht
            ' regardless.
            If auftrag.ProjektID = 0 Then auftrag.ProjektID = 1
            If auftrag.NoMatch Then

                auftrag.ProjektID = 1
                If auftrag.Belegart = "Auftrag" Then
                    auftrag.Belegtext = "Auftrag"
                Else
                    auftrag.Belegtext = "Wartungsbericht"
                    auftrag.ProjektID = 2
                End If

                ' Calculation defaults for new orders come from the global settings.
                auftrag.CuNotierung = cEinst.CuNotierung
                auftrag.KzCuAufschlag = cEinst.KzCuAufschlag
                auftrag.AufschlagMat = cEinst.AufschlagMat
                auftrag.LohnHptGrp = cEinst.LohnHptGrp
                auftrag.LohnGrp = cEinst.LohnGrp
                auftrag.Flag = cEinst.Flag
                auftrag.AufschlagMasch = cEinst.AufschlagMasch
                auftrag.AufschlagFremd = cEinst.AufschlagFremd
                auftrag.AutoNumStep = cEinst.AutoNumStep
                auftrag.KzAutoNum = cEinst.KzAutoNum
                auftrag.MwSt = cEinst.MWSt
                auftrag.StdME = cEinst.StdME
                auftrag.ErloesGrp = cEinst.ErloesGrp
                auftrag.KzListenpreis = cEinst.KzListenpreis
                auftrag.Zahlziel = cEinst.ZahlZiel
                auftrag.SkontoTage = cEinst.SkontoTage
                auftrag.Skontosatz = cEinst.SkontoSatz
                auftrag.SkontoTage2 = cEinst.SkontoTage2
                auftrag.Skontosatz2 = cEinst.SkontoSatz2
                auftrag.SkontoTage3 = cEinst.SkontoTage3
                auftrag.Skontosatz3 = cEinst.SkontoSatz3

                bRet = auftrag.Insert()
                ' Re-reading loads the stored record so later steps see database-filled fields;
                ' its result becomes the return value.
                bRet = auftrag.Read(auftrag.Nr)
            Else

                bRet = auftrag.Update()
            End If

            If kzNewNrOK Then
                ' The server learns the office number as "A" plus Nr ("W" for a WaBericht), for
                ' example "A1234", in place of the mobile number it was sent under.
                Call setNewAuftragNrToServer(If(auftrag.Belegart = "WaBericht", "W", "A"), CStr(auftrag.Nr), mobAuftrag.AuftragNr, mobAuftrag.MitarbNr)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Turns a device note into an open calendar task for the employee set in
    ''' Mobil_NotizMitarbeiterNr. An open task for the same document with the same status text and
    ''' note blocks a duplicate. Example subject: 'Auftrag 1234 - 05'.
    ''' </summary>
    Private Function ImpAuftrag_NotizAufgabe(ByRef mobAuftrag As Mob_Auftrag, ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFun As String = "Function ImpAuftrag_NotizAufgabe"
        Dim bRet As Boolean = False
        Try

            Dim iAufgabeMitarbNr As Long = cEinst.Mobil_NotizMitarbeiterNr

            ' No task without a configured employee (value above 0) or without a note.
            If iAufgabeMitarbNr > 0 And c_len(mobAuftrag.Notiz) > 0 Then

                Dim t_Suchbegriff As String = auftrag.Belegart & " " & auftrag.Nr & " - " & mobAuftrag.Status
                Dim t_Beschreibung As String = mobAuftrag.StatusU & vbCrLf & mobAuftrag.Notiz

                Dim ktl As New Tab_KalenderTermine
                Dim sWhere As String = "Belegart = '" & auftrag.Belegart & "' and BelegNr = " & auftrag.Nr & " and KzAufgabe <> 0 and KzErledigt = 0 and Beschreibung = '" & Replace(t_Beschreibung, "'", "''") & "'"
                ktl.ReadByFilter(sWhere)
                If ktl.NoMatch Then


                    ktl.Suchbegriff = t_Suchbegriff
                    ktl.Beschreibung = t_Beschreibung
                    ktl.MitarbeiterNr = iAufgabeMitarbNr
                    ktl.Belegart = auftrag.Belegart
                    ktl.BelegNr = auftrag.Nr
                    ktl.ProjektID = auftrag.ProjektID
                    ktl.Adressart = "Kdn"
                    ktl.AdressMatchcode = auftrag.Matchcode
                    ktl.AdressNr = auftrag.KundenNr
                    ktl.KzAufgabe = True

                    ' Start, end and report time are all the moment of import.
                    Dim dt As Date = Date.Now
                    ktl.VonDatum = c_DateOnly(dt)
                    ktl.BisDatum = c_DateOnly(dt)
                    ktl.VonZeit = c_time_hhnn(dt)
                    ktl.BisZeit = c_time_hhnn(dt)
                    ktl.MeldeDatum = c_DateOnly(dt)
                    ktl.MeldeZeit = c_time_hhnn(dt)
                    ktl.MeldeDatumZeit = dt

                    ktl.Insert()

                End If
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Imports titles from the 'AuftragTitel' section; a missing section counts as success.
    ''' </summary>
    Private Function ImpAuftrag_Titel(jObj As Newtonsoft.Json.Linq.JObject, ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFun As String = "Function ImpAuftragTitel"
        Dim bret As Boolean = False

        Try


            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "AuftragTitel", "TitelNr")
            If jArr IsNot Nothing Then
                bret = True
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Dim jObj1 As Newtonsoft.Json.Linq.JObject = item

                    Dim mob As New Mob_AuftragTitel(jObj1)
                    If mob.FillOK Then
                        Call ImpAuftrag_TitelU(mob, auftrag)
                    End If
                Next
            Else
                bret = True
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return bret
    End Function
    ''' <summary>
    ''' Titles are matched by order number and GUID. New titles are inserted as editable on the
    ''' device (KzMobilEdit); for existing ones only the work status is taken, so office changes to
    ''' number, name and text survive.
    ''' </summary>
    Private Function ImpAuftrag_TitelU(ByRef mobTitel As Mob_AuftragTitel, ByRef auftrag As Tab_Auftrag)
        Dim sFun As String = "Function ImpAuftragTitelU"
        Dim titel_vor As String = ""
        Try

            Dim bNewDS As Boolean = True
            Dim bisMobilEdit As Boolean = False
            Dim akt As New Tab_AuftragTitel(auftrag.Belegart)

            Dim bNeuerDatensatz As Boolean = False

            ' Quotes in the GUID are doubled for the SQL literal.
            akt.ReadByFilter("Nr = " & auftrag.Nr & " and TitelGUID = '" & Replace(mobTitel.TitelGUID, "'", "''") & "'", "")
            If akt.NoMatch Then
                akt.TitelGUID = mobTitel.TitelGUID
                akt.Nr = auftrag.Nr
                akt.TitelNr = mobTitel.TitelNr
                akt.TitelBez = mobTitel.TitelBez
                akt.Titelart = ""
                akt.TitelText = mobTitel.TitelText
                akt.TitelStatusAbarbeitung = mobTitel.TitelStatusAbarbeitung
                akt.KzMobilEdit = True
                akt.Insert()

            Else
                akt.TitelStatusAbarbeitung = mobTitel.TitelStatusAbarbeitung
                akt.Update()
            End If

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Imports positions. The title check runs only when the title ID differs from the previous
    ''' position's or is empty, so consecutive positions share one lookup. A position without title
    ''' ID is imported with bisMobilEdit False; one whose title isMobilEdit rejects is skipped. The
    ''' value passed on as bTitelVorhanden is bisMobilEdit: True keeps the device's title, False
    ''' puts the position under the fallback title from ImpAuftrag_CheckTitel.
    ''' </summary>
    Private Function ImpAuftrag_Pos(ByRef jObj As Newtonsoft.Json.Linq.JObject, ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFun As String = "Function ImpAuftragPos"
        Dim bRet As Boolean = False
        Dim bTitelVorhanden As Boolean = False
        Dim bisMobilEdit As Boolean
        Try
            ' Wage group from the order's main group and group, used for new or recalculated
            ' positions.
            Dim lohnGrp99 As New Tab_LohnGrp(auftrag.LohnHptGrp, auftrag.LohnGrp)

            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "AuftragPos", "PosNrInt")
            If jArr IsNot Nothing Then
                bRet = True
                Dim sTitelID_vorher As String = ""
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Try

                        Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                        Dim mobPos As New Mob_AuftragPos(jObj1)
                        item = jObj1
                        If mobPos.FillOK Then

                            If sTitelID_vorher <> mobPos.TitelID Or mobPos.TitelID = "" Then

                                sTitelID_vorher = mobPos.TitelID

                                If mobPos.TitelID = "" Then

                                    bTitelVorhanden = True
                                    bisMobilEdit = False

                                ElseIf Tab_AuftragTitel.isMobilEdit(auftrag.Belegart, auftrag.Nr, mobPos.TitelGUID, c_int(mobPos.TitelID), bisMobilEdit, auftrag.IsProjekt) Then

                                    bTitelVorhanden = True

                                Else
                                    bTitelVorhanden = False
                                End If
                            End If

                            If bTitelVorhanden Then

                                ' '<gelöscht>' in IdentNr is the device's deletion marker.
                                If mobPos.IdentNr = "<gelöscht>" Then
                                    Call ImpAuftrag_PosU_Deleted(mobPos, auftrag)
                                Else
                                    Call ImpAuftrag_PosU(jObj1, mobPos, auftrag, lohnGrp99, bisMobilEdit)
                                    item = jObj1
                                End If

                            End If
                        End If
                    Catch ex As Exception
                        msgError(ex)
                        bRet = False
                    End Try

                Next
            Else
                bRet = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Upserts one position by GUID. New positions, and existing ones whose text is empty or whose
    ''' article changed, are recalculated from device and article prices; otherwise the office
    ''' prices stay and only texts, quantity and measurements are taken. 'Zuschl' and 'Summe' rows
    ''' are never updated. Sub-positions are imported under the saved position.
    ''' </summary>
    Private Function ImpAuftrag_PosU(ByRef jPos As Newtonsoft.Json.Linq.JObject, ByRef mobPos As Mob_AuftragPos, ByRef auftrag As Tab_Auftrag, lohnGrp As Tab_LohnGrp, bTitelVorhanden As Boolean) As Integer
        Dim sFun As String = "Function ImpAuftragPosU"
        Dim pos_vor As String = ""
        Dim lReturnPosID As Integer
        Try

            Dim bNeuerDatensatz As Boolean = True
            Dim bKalkNeu As Boolean = False
            Dim posNew As New Tab_AuftragPos(auftrag.Belegart)
            Dim bNewPos As Boolean = False

            posNew.posGUID = mobPos.PosGUID
            posNew.PosiD = Tab_AuftragPos.GetPosIDByGUID(auftrag.Belegart, auftrag.Nr, posNew.posGUID, posNew.TiteliD)
            ' A position counts as existing only when the GUID lookup yields both a position and a
            ' title ID and the row can be read.
            If posNew.PosiD <> 0 And posNew.TiteliD <> 0 Then
                posNew.Read(posNew.TiteliD, posNew.PosiD)
                If posNew.NoMatch Then
                    bNewPos = True
                Else
                    bNewPos = False
                End If
            Else
                bNewPos = True
            End If

            ' The flag passed in decides whether the device's title ID is used or the fallback
            ' title.
            If bTitelVorhanden Then
                posNew.TiteliD = mobPos.TitelID
            Else
                posNew.TiteliD = ImpAuftrag_CheckTitel(auftrag)
            End If


            If bNewPos Then
                bKalkNeu = True
                posNew.KzKalk = True

                ' New positions are numbered at the end of their title with step AutoNumStep.
                posNew.PosNrInt = Tab_AuftragPos.NeuePosNrInt(auftrag.Belegart, posNew.TiteliD)
                posNew.PosNr = Tab_AuftragPos.NeuePosNr(auftrag.Belegart, posNew.TiteliD, 3, auftrag.AutoNumStep)

            Else
                ' The article comparison ignores case, so a change of case alone does not trigger
                ' recalculation.
                If posNew.Text = "" Then bKalkNeu = True
                If posNew.IdentNr <> mobPos.IdentNr Then bKalkNeu = True
            End If


            posNew.PosArt = mobPos.PosArt
            If posNew.PosArt = "" Then posNew.PosArt = "Normal"

            ' IdentNr is cut to 20 characters.
            posNew.IdentNr = c_left(mobPos.IdentNr, 20)
            ' Device texts are plain text and converted to the HTML format stored in the office.
            posNew.Text = plaintext_2HTMLFormat(mobPos.Kurztext)
            posNew.TextSpeicher = plaintext_2HTMLFormat(mobPos.Langtext)
            posNew.Menge = mobPos.Menge
            posNew.FormelID = mobPos.FormelID
            posNew.A = mobPos.a
            posNew.B = mobPos.b
            posNew.C = mobPos.c
            posNew.D = mobPos.d
            posNew.Zeile = mobPos.Zeile
            posNew.VPE = mobPos.VPE
            If posNew.VPE = 0 Then posNew.VPE = 1
            posNew.pME = mobPos.pME

            If bKalkNeu Then
                posNew.EK = mobPos.EK
                posNew.VK = mobPos.VK
                ' Device EK and VK are the starting point; for an article found in the master data
                ' ImpAuftrag_PosU_ArtikelDaten replaces them with calculated prices.
                posNew.Aufschlag = r_Zuschlsatz(posNew.EK, posNew.VK)
                posNew.EKMat = posNew.EK
                posNew.VKMat = posNew.VK
                posNew.AufschlagMat = posNew.Aufschlag
                posNew.AufschlagFremd = auftrag.AufschlagFremd
                posNew.AufschlagMasch = auftrag.AufschlagMasch
                posNew.LohnGrp = lohnGrp.LohnGrp
                posNew.LohnProStd = lohnGrp.EKLohnProStd
                posNew.AufschlagLohn = lohnGrp.AufschlagLohnProStd

                If c_len(posNew.IdentNr) > 0 Then
                    ImpAuftrag_PosU_ArtikelDaten(posNew, auftrag, lohnGrp)
                End If

                ' The amount eligible under KzPos35a is the whole selling price for flagged
                ' positions and the labor part otherwise; PosBetrag35a is that amount times
                ' quantity passed to r_VK with the order's VAT rate.
                If posNew.KzPos35a Then
                    posNew.Betrag35a = posNew.VK
                Else
                    posNew.Betrag35a = posNew.VKLohn
                End If

                posNew.PosBetrag35a = r_VK(posNew.Betrag35a * posNew.Menge, auftrag.MwSt)

            End If

            ' List prices default to the material price so later surcharge calculations have a
            ' base.
            If posNew.VKListe = 0 Then posNew.VKListe = posNew.VKMat
            If posNew.VKListe2 = 0 Then posNew.VKListe2 = posNew.VKListe
            ' Called after VKMat and the list prices are final, so its derived values use the
            ' final figures.
            posNew.onUpdate_VKMat(auftrag.MwSt, True)

            If bNewPos Then
                lReturnPosID = posNew.Insert()
            Else
                If posNew.PosArt <> "Zuschl" And posNew.PosArt <> "Summe" Then
                    posNew.Update()
                    lReturnPosID = posNew.PosiD
                End If
            End If

            ' lReturnPosID stays 0 for skipped 'Zuschl' and 'Summe' rows, so their sub-positions
            ' are not imported.
            If lReturnPosID <> 0 Then
                Dim iUPos As Integer = ImpAuftrag_PosU_UPos(lReturnPosID, posNew.TiteliD, jPos, auftrag, lohnGrp)

                ' A position that received sub-positions is no longer calculated itself; KzKalk is
                ' cleared.
                If iUPos > 0 And posNew.KzKalk Then
                    posNew.KzKalk = False
                    posNew.Update()
                End If

            End If

        Catch ex As Exception
            msgError(ex)
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Imports the sub-positions nested in a position's 'auftragUPos' array under iParentID and
    ''' returns how many were written, deletions not counted; a failing entry is reported and
    ''' skipped.
    ''' </summary>
    Private Function ImpAuftrag_PosU_UPos(ByVal iParentID As Integer, iTitelID As Integer, ByRef jPos As Newtonsoft.Json.Linq.JObject, ByRef auftrag As Tab_Auftrag, lohnGrp As Tab_LohnGrp) As Integer
        Dim sFun As String = "Function ImpAuftragPos"
        Dim iCount As Integer = 0
        Dim bRet As Boolean = False
        Try

            Dim jArrUPos As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jPos, "auftragUPos", "PosNrInt")
            If jArrUPos IsNot Nothing Then
                Dim sTitelID_vorher As String = ""
                For Each item As Newtonsoft.Json.Linq.JToken In jArrUPos

                    Try

                        Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                        Dim mobUPos As New Mob_AuftragUPos(jObj1)
                        item = jObj1
                        If mobUPos.FillOK Then


                            If mobUPos.IdentNr = "GPQGRIP15" Then
                                System.Diagnostics.Debug.Print("Stop")
                            End If

                            If mobUPos.IdentNr = "<gelöscht>" Then
                                Call ImpAuftrag_PosU_UPos_Deleted(mobUPos, auftrag)
                            Else

                                ImpAuftrag_PosU_UPosU(iParentID, iTitelID, mobUPos, auftrag, lohnGrp)

                                iCount = iCount + 1
                            End If

                        End If

                    Catch ex As Exception
                        msgError(ex)
                    End Try

                Next
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return iCount
    End Function
    ''' <summary>
    ''' Same upsert and recalculation rules as ImpAuftrag_PosU, but parent and title always come
    ''' from the calling position and new rows are numbered within the parent.
    ''' </summary>
    Private Function ImpAuftrag_PosU_UPosU(ByVal iParentID As Integer, iTitelID As Integer, ByRef mobUPos As Mob_AuftragUPos, ByRef auftrag As Tab_Auftrag, lohnGrp As Tab_LohnGrp)
        Dim sFun As String = "Function ImpAuftragPosU"
        Dim pos_vor As String = ""
        Try

            Dim bNeuerDatensatz As Boolean = True
            Dim bKalkNeu As Boolean = False
            Dim posNew As New Tab_AuftragPos(auftrag.Belegart)
            Dim bNewPos As Boolean = False

            posNew.posGUID = mobUPos.PosGUID
            posNew.PosiD = Tab_AuftragPos.GetPosIDByGUID(auftrag.Belegart, auftrag.Nr, posNew.posGUID, posNew.TiteliD)
            If posNew.PosiD <> 0 And posNew.TiteliD <> 0 Then
                posNew.Read(posNew.TiteliD, posNew.PosiD)
                If posNew.NoMatch Then
                    bNewPos = True
                Else
                    bNewPos = False
                End If
            Else
                bNewPos = True
            End If


            ' Parent and title are always overwritten, so a sub-position moved on the device
            ' follows its new parent.
            posNew.ParentID = iParentID
            posNew.TiteliD = iTitelID

            If bNewPos Then
                bKalkNeu = True
                posNew.KzKalk = True

                posNew.PosNrInt = Tab_AuftragPos.NeueUPosNrInt(auftrag.Belegart, iParentID)
                posNew.PosNr = Tab_AuftragPos.NeueUPosNr(auftrag.Belegart, iParentID, 3, auftrag.AutoNumStep)

            Else
                If posNew.Text = "" Then bKalkNeu = True
                If posNew.IdentNr <> mobUPos.IdentNr Then bKalkNeu = True
            End If


            posNew.PosArt = mobUPos.PosArt
            If posNew.PosArt = "" Then posNew.PosArt = "Normal"

            posNew.IdentNr = c_left(mobUPos.IdentNr, 20)
            posNew.Text = plaintext_2HTMLFormat(mobUPos.Kurztext)
            posNew.TextSpeicher = plaintext_2HTMLFormat(mobUPos.Langtext)
            posNew.Menge = mobUPos.Menge
            posNew.FormelID = mobUPos.FormelID
            posNew.A = mobUPos.a
            posNew.B = mobUPos.b
            posNew.C = mobUPos.c
            posNew.D = mobUPos.d
            posNew.Zeile = mobUPos.Zeile
            posNew.VPE = mobUPos.VPE
            If posNew.VPE = 0 Then posNew.VPE = 1
            posNew.pME = mobUPos.pME

            If bKalkNeu Then
                posNew.EK = mobUPos.EK
                posNew.VK = mobUPos.VK
                posNew.Aufschlag = r_Zuschlsatz(posNew.EK, posNew.VK)
                posNew.EKMat = posNew.EK
                posNew.VKMat = posNew.VK
                posNew.AufschlagMat = posNew.Aufschlag
                posNew.AufschlagFremd = auftrag.AufschlagFremd
                posNew.AufschlagMasch = auftrag.AufschlagMasch
                posNew.LohnGrp = lohnGrp.LohnGrp
                posNew.LohnProStd = lohnGrp.EKLohnProStd
                posNew.AufschlagLohn = lohnGrp.AufschlagLohnProStd

                If c_len(posNew.IdentNr) > 0 Then
                    ImpAuftrag_PosU_ArtikelDaten(posNew, auftrag, lohnGrp)
                End If

                If posNew.KzPos35a Then
                    posNew.Betrag35a = posNew.VK
                Else
                    posNew.Betrag35a = posNew.VKLohn
                End If

                posNew.PosBetrag35a = r_VK(posNew.Betrag35a * posNew.Menge, auftrag.MwSt)

            End If

            If posNew.VKListe = 0 Then posNew.VKListe = posNew.VKMat
            If posNew.VKListe2 = 0 Then posNew.VKListe2 = posNew.VKListe
            posNew.onUpdate_VKMat(auftrag.MwSt, True)

            If bNewPos Then
                posNew.Insert()
            Else
                If posNew.PosArt <> "Zuschl" And posNew.PosArt <> "Summe" Then
                    posNew.Update()
                End If
            End If

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Imports material bookings; an entry whose IdentNr is '&lt;gelöscht&gt;' deletes the booking
    ''' with that order number and GUID, the others are upserted.
    ''' </summary>
    Private Function ImpAuftrag_PosMat(ByRef jObj As Newtonsoft.Json.Linq.JObject, ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFun As String = "Function ImpAuftragPos"
        Dim bRet As Boolean = False
        Try

            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "AuftragPosMat", "PosNrInt")
            If jArr IsNot Nothing Then
                bRet = True
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Try
                        Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                        Dim mobPos As New Mob_AuftragPosMat(jObj1)
                        item = jObj1
                        If mobPos.FillOK Then

                            If mobPos.IdentNr = "<gelöscht>" Then
                                Dim delP As New Tab_AuftragLagerBuchung
                                delP.DeleteByFilter("BelegNr = " & auftrag.Nr & " and GUID = '" & Replace(mobPos.PosGUID, "'", "''") & "'")
                            Else

                                Call ImpAuftrag_PosMatU(mobPos, auftrag)
                            End If
                        End If
                    Catch ex As Exception
                        msgError(ex)
                        bRet = False
                    End Try

                Next
            Else
                bRet = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' The article's purchase price wins; the device's EK is used only when the article price is 0.
    ''' New and existing bookings receive the same fields.
    ''' </summary>
    Private Function ImpAuftrag_PosMatU(ByRef mobPos As Mob_AuftragPosMat, ByRef auftrag As Tab_Auftrag)
        Dim sFun As String = "Function ImpAuftragPosU"
        Dim pos_vor As String = ""
        Try

            Dim bNeuerDatensatz As Boolean = True
            Dim bKalkNeu As Boolean = False
            Dim LagerBuchung As New Tab_AuftragLagerBuchung
            Dim bNewPos As Boolean = False

            ' Matched by order number and GUID, with quotes doubled for the SQL literal.
            LagerBuchung.ReadByFilter("BelegNr = " & auftrag.Nr & " and GUID = '" & Replace(mobPos.PosGUID, "'", "''") & "'", "")

            Dim art As New Tab_Artikel(mobPos.IdentNr)

            If LagerBuchung.NoMatch Then

                LagerBuchung.GUID = mobPos.PosGUID
                LagerBuchung.BelegNr = auftrag.Nr
                LagerBuchung.IdentNr = mobPos.IdentNr
                LagerBuchung.Menge = mobPos.Menge
                LagerBuchung.EK = art.EK
                If LagerBuchung.EK = 0 Then LagerBuchung.EK = mobPos.EK

                LagerBuchung.Text = mobPos.Kurztext
                LagerBuchung.TextSpeicher = mobPos.Langtext
                LagerBuchung.KzText = False

                LagerBuchung.pME = mobPos.pME
                LagerBuchung.VPE = mobPos.VPE
                LagerBuchung.Insert()

            Else
                LagerBuchung.GUID = mobPos.PosGUID
                LagerBuchung.IdentNr = mobPos.IdentNr
                LagerBuchung.Menge = mobPos.Menge
                LagerBuchung.EK = art.EK
                If LagerBuchung.EK = 0 Then LagerBuchung.EK = mobPos.EK

                LagerBuchung.Text = mobPos.Kurztext
                LagerBuchung.TextSpeicher = mobPos.Langtext
                LagerBuchung.KzText = False

                LagerBuchung.pME = mobPos.pME
                LagerBuchung.VPE = mobPos.VPE
                LagerBuchung.Update()
            End If

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes the position with the given GUID and its direct sub-positions, then records the GUID
    ''' in the deleted-positions table once per order, with the device text and the order's
    ''' employee. Exceptions are swallowed and give False.
    ''' </summary>
    Public Function ImpAuftrag_PosU_Deleted(ByRef mobPos As Mob_AuftragPos, ByRef auftrag As Tab_Auftrag) As Boolean
        '### er wird beim Import anhang der guid identifiziert und darüber gelöscht ####

        Dim bret As Boolean = False
        Try
            Dim posDel As New Tab_AuftragPos(auftrag.Belegart)
            If posDel.Read_ByGUID(mobPos.PosGUID) Then
                posDel.DeleteByFilter("PosID = " & posDel.PosiD)
                posDel.DeleteByFilter("ParentID = " & posDel.PosiD)
            End If

            Dim posTestDel As New Tab_AuftragPos_Deleted(auftrag.Belegart)
            ' Read returns False when no entry exists yet, so each deleted GUID is recorded once
            ' per order.
            If Not posTestDel.Read(mobPos.PosGUID, auftrag.Nr) Then
                posTestDel.posGUID = mobPos.PosGUID
                posTestDel.BelegNr = auftrag.Nr
                posTestDel.Zeitpunkt = Date.Now
                posTestDel.Bemerkungen = str_sNLs("Import from APP", mobPos.Kurztext)
                posTestDel.User = auftrag.MitarbNr
                posTestDel.Insert()
            End If

            bret = True

        Catch ex As Exception

        End Try
        Return bret
    End Function
    ''' <summary>
    ''' Counterpart of ImpAuftrag_PosU_Deleted for sub-positions, with the same steps.
    ''' </summary>
    Public Function ImpAuftrag_PosU_UPos_Deleted(ByRef mobUPos As Mob_AuftragUPos, ByRef auftrag As Tab_Auftrag) As Boolean
        '### er wird beim Import anhang der guid identifiziert und darüber gelöscht ####

        Dim bret As Boolean = False
        Try
            Dim posDel As New Tab_AuftragPos(auftrag.Belegart)
            If posDel.Read_ByGUID(mobUPos.PosGUID) Then
                posDel.DeleteByFilter("PosID = " & posDel.PosiD)
                posDel.DeleteByFilter("ParentID = " & posDel.PosiD)
            End If

            Dim posTestDel As New Tab_AuftragPos_Deleted(auftrag.Belegart)
            If Not posTestDel.Read(mobUPos.PosGUID, auftrag.Nr) Then
                posTestDel.posGUID = mobUPos.PosGUID
                posTestDel.BelegNr = auftrag.Nr
                posTestDel.Zeitpunkt = Date.Now
                posTestDel.Bemerkungen = str_sNLs("Import from APP", mobUPos.Kurztext)
                posTestDel.User = auftrag.MitarbNr
                posTestDel.Insert()
            End If

            bret = True

        Catch ex As Exception

        End Try
        Return bret
    End Function


    ''' <summary>
    ''' Rebuilds position surcharges. Rows arrive grouped by position GUID: when the GUID changes,
    ''' the previous position is closed by setting VKListe2 to VKListe plus the summed surcharge
    ''' amounts and deriving VKMat after the customer discount, and the next position's old
    ''' surcharge rows are deleted before new ones are inserted. Example: VKListe 100 with amounts
    ''' 10 and 5 gives VKListe2 115.
    ''' </summary>
    Private Function ImpAuftrag_PosAufschlag(ByRef jObj As Newtonsoft.Json.Linq.JObject, ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFun As String = "Function ImpAuftrag_PosAufschlag"
        Dim bRet As Boolean = False
        Try
            Dim sposGUID_vorher As String = ""
            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "AuftragPosAufschlag", "PosGUID")
            If jArr IsNot Nothing Then

                Dim pos As New Tab_AuftragPos(auftrag.Belegart)
                Dim sumAufschlag As Double = 0
                bRet = True
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Try
                        Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                        Dim mob As New Mob_AuftragPosAufschlag(jObj1)
                        item = jObj1
                        If mob.FillOK Then
                            '######################## übertragen muss der Titel auch Mobiländerbar sein
                            If Tab_AuftragPos.IsTitelMobilEdit(auftrag.Belegart, auftrag.Nr, mob.PosGUID, auftrag.IsProjekt) Then

                                If sposGUID_vorher <> mob.PosGUID Then

                                    ' Inside the loop the previous position is closed only when
                                    ' its sum is non-zero; the last position is closed after the
                                    ' loop in every case.
                                    If Not sumAufschlag = 0 And Not pos.NoMatch Then
                                        pos.VKListe2 = pos.VKListe + sumAufschlag
                                        pos.VKMat = r_Brutto2Netto(pos.VKListe2, pos.KdnRabatt)
                                        pos.onUpdate_VKMat(auftrag.MwSt, False)
                                        pos.Update()
                                        sumAufschlag = 0
                                    End If

                                    sposGUID_vorher = mob.PosGUID
                                    ' pos is reused for each position; an unknown GUID leaves
                                    ' NoMatch True and that position's rows are skipped.
                                    pos.Read_ByGUID(sposGUID_vorher)
                                    If Not pos.NoMatch Then
                                        Dim posUT As New Tab_AuftragPosAufschlag(auftrag.Belegart)
                                        ' A GUID that reappears later in the list deletes the rows
                                        ' inserted for it earlier, so a position's surcharges must
                                        ' arrive together.
                                        posUT.Delete_ByPosID(pos.PosiD)
                                    End If
                                End If

                                If Not pos.NoMatch Then
                                    Call ImpAuftrag_PosAufschlagU(mob, pos, sumAufschlag)
                                End If

                            End If
                        End If
                    Catch ex As Exception
                        msgError(ex)
                        bRet = False
                    End Try

                Next

                If Not pos.NoMatch Then
                    pos.VKListe2 = pos.VKListe + sumAufschlag
                    pos.VKMat = r_Brutto2Netto(pos.VKListe2, pos.KdnRabatt)
                    pos.onUpdate_VKMat(auftrag.MwSt, False)
                    pos.Update()
                    sumAufschlag = 0
                End If

            Else
                bRet = True
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Inserts one surcharge row, computing its amount from the position's VKListe and rate with
    ''' r_Aufschlag, and adds the amount to the caller's running sum.
    ''' </summary>
    Private Function ImpAuftrag_PosAufschlagU(ByRef mob As Mob_AuftragPosAufschlag, ByRef pos As Tab_AuftragPos, ByRef sumAufschlag As Double)
        Dim sFun As String = "Function ImpAuftrag_PosAufschlagU"
        Dim Zuschl_vor As String = ""
        Try
            Dim bNeuerDatensatz As Boolean = False
            Dim akt As New Tab_AuftragPosAufschlag(pos.Belegart)

            Dim akt_posGuid = pos.posGUID
            akt.PosID = pos.PosiD
            akt.AufschlagNr = mob.AufschlagNr
            akt.Text = mob.Text
            akt.Aufschlagsatz = mob.Aufschlagsatz
            akt.Aufschlag = r_Aufschlag(pos.VKListe, akt.Aufschlagsatz)
            sumAufschlag = sumAufschlag + akt.Aufschlag

            akt.Insert()

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds measurement rows the same way as surcharges: grouped by position GUID, old rows
    ''' deleted on first sight of a GUID, and each position's Menge set to the sum of its Ergebnis
    ''' values with KzAufm set. Example: results 2.5 and 4 give Menge 6.5. The line counter is not
    ''' reset per position, so a second position continues numbering where the first stopped.
    ''' </summary>
    Private Function ImpAuftrag_Aufmass(ByRef jObj As Newtonsoft.Json.Linq.JObject, ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFun As String = "Function ImpAuftrag_Aufmass"
        Dim bRet As Boolean = False
        Try
            Dim sposGUID_vorher As String = ""
            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "AuftragAufmass", "PosGUID")
            If jArr IsNot Nothing Then

                Dim pos As New Tab_AuftragPos(auftrag.Belegart)
                Dim summeErgebnis As Double = 0
                Dim iZeilenNr As Integer = 0
                bRet = True
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Try
                        Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                        Dim mob As New Mob_AuftragAufmass(jObj1)
                        item = jObj1
                        If mob.FillOK Then

                            If Tab_AuftragPos.IsTitelMobilEdit(auftrag.Belegart, auftrag.Nr, mob.PosGUID, auftrag.IsProjekt) Then

                                If sposGUID_vorher <> mob.PosGUID Then

                                    If Not pos.NoMatch Then
                                        pos.KzAufm = True
                                        pos.Menge = summeErgebnis
                                        pos.Update()
                                        summeErgebnis = 0
                                    End If

                                    sposGUID_vorher = mob.PosGUID
                                    pos.Read_ByGUID(sposGUID_vorher)
                                    If Not pos.NoMatch Then
                                        Dim mobUT As New Tab_AuftragAufmass(auftrag.Belegart)
                                        mobUT.Delete_ByPosID(pos.PosiD)
                                    End If
                                End If

                                If Not pos.NoMatch Then
                                    iZeilenNr = iZeilenNr + 1
                                    Call ImpAuftrag_AufmassU(mob, pos, summeErgebnis, iZeilenNr)
                                End If

                            End If
                        End If
                    Catch ex As Exception
                        msgError(ex)
                        bRet = False
                    End Try

                Next

                If Not pos.NoMatch Then
                    pos.KzAufm = True
                    pos.Menge = summeErgebnis
                    pos.Update()
                End If

            Else
                bRet = True
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Inserts one measurement line with the given line number and adds its Ergebnis to the
    ''' caller's sum.
    ''' </summary>
    Private Function ImpAuftrag_AufmassU(ByRef mob As Mob_AuftragAufmass, ByRef pos As Tab_AuftragPos, ByRef sumMenge As Double, ByRef iZeilenNr As Integer)
        Dim sFun As String = "Function ImpAuftrag_AufmassU"
        Dim Aufmass_vor As String = ""
        Try
            Dim bNeuerDatensatz As Boolean = False
            Dim akt As New Tab_AuftragAufmass(pos.Belegart)

            Dim akt_posGuid = pos.posGUID
            akt.PosID = pos.PosiD
            akt.Ort = mob.Ort
            akt.ZeilenNr = iZeilenNr
            akt.Ergebnis = mob.Ergebnis
            akt.a = mob.a
            akt.b = mob.b
            akt.c = mob.c
            akt.d = mob.d
            akt.WerkzeugNr = mob.WerkzeugNr
            akt.FormelID = mob.FormelID
            akt.Zeile = mob.Zeile
            sumMenge = sumMenge + akt.Ergebnis

            akt.Insert()

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills article-derived fields and recalculates prices. Material price follows one of two
    ''' rules: for a fixed-price article or list-price order, the article's VK2 plus copper
    ''' surcharge, reduced by the customer's discount rules or replaced by a price-list price;
    ''' otherwise the order's material markup on the purchase price. Labor, machine and external
    ''' costs are added, and EK and VK become the sums of the four parts.
    ''' </summary>
    Private Function ImpAuftrag_PosU_ArtikelDaten(ByRef Pos As Tab_AuftragPos, ByRef auftrag As Tab_Auftrag, lohnGrp As Tab_LohnGrp)
        Dim sFun As String = "Function ImpAuftrag_PosU_ArtikelPreise"
        Try


            Dim bListenpreis As Boolean = auftrag.KzListenpreis

            Dim art As New Tab_Artikel(Pos.IdentNr)

            If Not art.NoMatch Then
                Pos.LfKennz = art.LfKennz
                Pos.ArtikelNr = art.ArtikelNr
                Pos.BildID = art.BildID
                Pos.BildSize = art.BildSize
                If Pos.BildSize = 0 Then Pos.BildSize = 4
                Dim aufCu As Double = 0
                Dim vkCu As Double = 0
                ' The copper surcharge applies only to articles with a copper weight; it is added
                ' to EKMat under both pricing rules.
                If art.CuGewicht > 0 Then 'Berechnung des Kupferpreis-Aufschlages je Tabelle, wenn vorhanden die entsp. Kupfergewicht-Spalte
                    aufCu = r_CuAufschlag(auftrag.CuNotierung, art.CuBasis, art.CuGewicht, art.CuRel, art.PE, art.VPE)
                    vkCu = aufCu
                End If

                Dim bListenpreisBrutto As Boolean = False
                If art.KzFestpreis Or bListenpreis Then bListenpreisBrutto = True

                Pos.KzCuAufschlag = auftrag.KzCuAufschlag
                Pos.KzPos35a = art.Kz35a

                Pos.EKohneCU = art.EK
                Pos.EKMat = art.EK + aufCu

                If bListenpreisBrutto Then

                    If Not aufCu = 0 Then
                        If Pos.KzCuAufschlag Then
                            vkCu = r_VK(aufCu, art.Aufschlag)
                        End If
                        ' With KzCuAufschlag the copper amount is marked up by the article's own
                        ' markup before being added.
                        Pos.VKMat = art.VK2 + vkCu
                    Else
                        Pos.VKMat = art.VK2
                    End If

                    ' Discount group first; the price list is used only when no discount group is
                    ' set.
                    If c_len(auftrag.RabattHptGrp) > 0 Then

                        Dim VKRabattsatz_ToDo As Double = 0


                        Dim rabatt As New Tab_RabattKdn(auftrag.RabattHptGrp)
                        If Not rabatt.NoMatch Then
                            ' Supplier-based groups use the row for the article's supplier code: a
                            ' sale discount rate reduces the list price, otherwise a markup rate
                            ' is applied to the purchase price.
                            If rabatt.KzLfBezogen Then
                                If Len(Pos.LfKennz) > 0 Then
                                    Dim rabattLf As New Tab_RabattKdnLF
                                    rabattLf.Read(auftrag.RabattHptGrp, Pos.LfKennz)
                                    If Not rabattLf.NoMatch Then
                                        If rabattLf.VKRabattsatz <> 0 Then
                                            Pos.VKMat = r_Brutto2Netto(Pos.VKMat, rabattLf.VKRabattsatz)
                                        ElseIf rabattLf.EKAufschlagsatz <> 0 Then
                                            Pos.VKMat = r_VK(Pos.EKMat, rabattLf.EKAufschlagsatz)
                                        End If
                                    End If

                                End If

                            Else
                                Dim rabattU As New Tab_RabattKdnU(auftrag.RabattHptGrp, Pos.LfKennz, art.RG)
                                If Not rabattU.NoMatch Then
                                    Pos.KdnRabatt = rabattU.KdnRabatt
                                    Pos.VKMat = r_Brutto2Netto(Pos.VKMat, rabattU.KdnRabatt)
                                End If
                            End If
                        End If

                    ElseIf auftrag.PreislisteNr > 0 Then

                        Dim preis As New Tab_PreislistePos(auftrag.PreislisteNr, Pos.IdentNr)
                        If Not preis.NoMatch Then
                            Pos.VKMat = preis.VK
                        End If

                    End If

                    ' The material markup rate is recomputed from the final EKMat and VKMat.
                    Pos.AufschlagMat = r_Zuschlsatz(Pos.EKMat, Pos.VKMat)

                Else
                    'Aufschlag aus Position übernehmen
                    If Pos.KzCuAufschlag Then
                        Pos.AufschlagMat = auftrag.AufschlagMat
                        Pos.VKMat = r_VK(Pos.EKMat, Pos.AufschlagMat)
                    Else
                        ' Without KzCuAufschlag the copper part is added after the markup, so it
                        ' is passed on at cost.
                        Pos.VKMat = r_VK(Pos.EKohneCU, auftrag.AufschlagMat) + aufCu
                        ' runden neu setzen
                        Pos.AufschlagMat = r_Zuschlsatz(Pos.EKMat, Pos.VKMat, Pos.AufschlagMat)
                    End If
                End If

                ' With this setting the article's wage group, if any, replaces the order's for
                ' this call only; labor cost is rate × minutes / 60, e.g. 48 per hour and 15
                ' minutes give 12.
                If cEinst.AndroidEinst_ArtikelMinKalk Then
                    If art.LohnGrp <> 0 Then
                        Dim lohn As New Tab_LohnGrp(auftrag.LohnHptGrp, art.LohnGrp)
                        If Not lohn.NoMatch Then lohnGrp = lohn
                    End If
                    Pos.LohnGrp = lohnGrp.LohnGrp
                    Pos.LohnProStd = lohnGrp.EKLohnProStd
                    Pos.AufschlagLohn = lohnGrp.AufschlagLohnProStd
                    Pos.LohnMin = art.LohnMin
                    ' LohnMin 0 keeps the labor values already on the position.
                    If Not Pos.LohnMin = 0 Then
                        Pos.EKLohn = runden(Pos.LohnProStd * Pos.LohnMin / 60)
                        Pos.VKLohn = r_VK(Pos.EKLohn, Pos.AufschlagLohn)
                    End If
                End If


                ' Machine and external costs are marked up with the order's rates.
                Pos.WerkzeugNr = art.WerkzeugNr
                Pos.MaschNr = art.MaschNr
                Pos.MaschMin = art.MaschMin
                Pos.EKMaschProStd = art.EKMaschProStd
                Pos.EKMasch = art.EKMasch
                Pos.AufschlagMasch = auftrag.AufschlagMasch
                Pos.VKMasch = r_VK(Pos.EKMasch, Pos.AufschlagMasch)
                Pos.EKFremd = art.EKFremd
                Pos.AufschlagFremd = auftrag.AufschlagFremd
                Pos.VKFremd = r_VK(Pos.EKFremd, Pos.AufschlagFremd)

                If art.CuGewicht > 0 Then
                    Pos.CuRel = art.CuRel
                    Pos.CuBasis = art.CuBasis
                    Pos.CuGewicht = art.CuGewicht
                End If

                ' Example: EKMat 20 and EKLohn 12 with no external or machine cost give EK 32.
                Pos.EK = runden(Pos.EKMat + Pos.EKLohn + Pos.EKFremd + Pos.EKMasch)
                Pos.VK = runden(Pos.VKMat + Pos.VKLohn + Pos.VKFremd + Pos.VKMasch)
                Pos.Aufschlag = r_Zuschlsatz(Pos.EK, Pos.VK, Pos.Aufschlag)
                If Pos.KzPos35a Then
                    Pos.Betrag35a = Pos.VK
                Else
                    Pos.Betrag35a = Pos.VKLohn + Pos.VKMasch
                End If
                Pos.PosBetrag35a = r_VK(Pos.Betrag35a * Pos.Menge, auftrag.MwSt)

                ' VKListe holds the material price as the base for later surcharges.
                Pos.VKListe = Pos.VKMat


            End If

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the title for positions without an editable title: for project orders the title named
    ''' 'Neue Mobilpositionen', otherwise mNeuePos_TitelID when set or the order's first title. When
    ''' none exists a title with that name is created through Create999.
    ''' </summary>
    Private Function ImpAuftrag_CheckTitel(ByVal auftrag As Tab_Auftrag) As Long
        Dim sFun As String = "Function ImpAuftragPosU_CheckTitel"
        Dim iTitelID As Long = 0
        Try



            If auftrag.IsProjekt Then
                iTitelID = Tab_AuftragTitel.GetTitelID_ByTitelBez(auftrag.Belegart, auftrag.Nr, "Neue Mobilpositionen")
            Else
                If mNeuePos_TitelID <> 0 Then
                    iTitelID = mNeuePos_TitelID
                Else
                    iTitelID = Tab_AuftragTitel.GetFirstTitelID(auftrag.Belegart, auftrag.Nr)
                End If
            End If

            If iTitelID = 0 Then
                iTitelID = Tab_AuftragTitel.Create999(auftrag.Belegart, auftrag.Nr, "Neue Mobilpositionen")
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return iTitelID
    End Function

    ''' <summary>
    ''' Queues the imported document for every other employee on it who uses the app, so their
    ''' devices receive the change; the 1900 value in Gesendet marks an entry as not yet sent.
    ''' </summary>
    Private Function ImpAuftrag_AddSpoolAndereMitarb(ByVal sBelegart As String, lBelegNr As Long, lRespMitArNr As Long) As Long
        Dim sfun As String = "Function ImpAuftrag_AddSpoolAndereMitarb " & sBelegart & lBelegNr
        Dim bOK As Boolean = False
        Try
            Dim liAndDone As New List_MobilStatusBeleg_GrpMitarb(sBelegart, lBelegNr)
            For Each AndMitarbItem In liAndDone.items
                ' The sender is left out, and employees without the app get no entry.
                If AndMitarbItem.hatAndroid And AndMitarbItem.MitarbeiterNr <> lRespMitArNr Then
                    Dim mobilSpool As New Tab_MobilSpool

                    mobilSpool.Belegart = sBelegart
                    mobilSpool.BelegNr = lBelegNr
                    mobilSpool.MitarbNr = AndMitarbItem.MitarbeiterNr
                    mobilSpool.Erstellt = Now
                    mobilSpool.Gesendet = c_Date("1900-01-01")
                    mobilSpool.Funktion = "Mobil"
                    mobilSpool.MobilApp = "Android"
                    mobilSpool.Insert()
                End If
            Next

        Catch ex As Exception
            msgError(ex)
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Imports the status history; failing rows are reported and make the result False.
    ''' </summary>
    Private Function ImpAuftrag_StatusHis(ByRef jObj As Newtonsoft.Json.Linq.JObject, Belegart As String, auftragNr As Long) As Boolean
        Dim sFun As String = "Function ImpAuftrag_StatusHis"
        Dim bRet As Boolean = False
        Try
            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "AuftragStatusHis", "StatusDatumZeit")
            If jArr IsNot Nothing Then
                bRet = True
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Try
                        Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                        Dim mob As New Mob_AuftragStatusHis(jObj1)
                        item = jObj1
                        If mob.FillOK Then
                            Call ImpAuftrag_StatusHisU(mob, Belegart, auftragNr)
                        End If
                    Catch ex As Exception
                        msgError(ex)
                        bRet = False
                    End Try

                Next
            Else
                bRet = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Entries are matched by GUID and only inserted, never updated.
    ''' </summary>
    Private Function ImpAuftrag_StatusHisU(ByRef mobStatusHis As Mob_AuftragStatusHis, belegart As String, auftragNr As Long)
        Dim sFun As String = "Function ImpAuftrag_StatusHisU"
        Dim StatusHis_vor As String = ""

        Try
            Dim akt As New Tab_AuftragStatusAbarbeitungHis(belegart)
            akt.Read(mobStatusHis.GUID)
            If akt.NoMatch Then

                akt.Nr = auftragNr
                akt.Status = mobStatusHis.Status
                akt.StatusU = mobStatusHis.StatusU
                akt.StatusDatumZeit = mobStatusHis.StatusDatumZeit
                akt.Sachbearbeiter = mobStatusHis.Sachbearbeiter
                ' LF line breaks from the device are converted to CRLF; CRLF already there stays
                ' CRLF instead of becoming CR CR LF.
                akt.StatusBemerkungen = Replace(Replace(mobStatusHis.StatusBemerkungen, vbCrLf, vbLf), vbLf, vbCrLf)
                akt.Wiedervorlage = mobStatusHis.Wiedervorlage
                akt.Kategorie = mobStatusHis.Kategorie

                akt.Insert()
            End If

        Catch ex As Exception
            msgError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Imports the order's time entries using its project, customer, cost center and number instead
    ''' of deriving them per entry. No acknowledgement is sent here because ImpAuftrag acknowledges
    ''' the whole order. Returns True in every case.
    ''' </summary>
    Private Function ImpAuftrag_Arbeitszeit(ByRef jObj As Newtonsoft.Json.Linq.JObject, ByRef auftrag As Tab_Auftrag, wsMitarbNr As Integer) As Boolean
        Dim bRet As Boolean = False
        Try

            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "Arbeitszeit", "VonDatumZeit")
            If jArr IsNot Nothing Then
                bRet = True
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                    Dim mobZeit As New Mob_Arbeitszeit(jObj1)
                    item = jObj1
                    If mobZeit.FillOK Then

                        If mobZeit.Deleted Then
                            Call ImpArbeitszeitU_Delete(mobZeit, auftrag, auftrag.Belegart, auftrag.Nr)
                        Else
                            Call ImpArbeitszeitU(mobZeit, auftrag, auftrag.ProjektID, auftrag.Belegart, auftrag.Nr, auftrag.KundenNr, auftrag.Kostenstelle)

                        End If

                        Call ImpArbeitszeitU_AddChanged(mobZeit, auftrag.Belegart, auftrag.Nr, wsMitarbNr, True)

                    End If
                Next
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Decides whether a time entry becomes a labor position on the order and, if so, builds and
    ''' saves it. Returns the new or updated position ID, or the entry's existing PosID when nothing
    ''' is copied. Copying needs non-zero hours, the setting for the document kind, an order not yet
    ''' billed and a wage type not flagged internal.
    ''' </summary>
    Private Function ImpAuftrag_Arbeitszeit_Copy2Pos(lohn99 As Tab_LohnGrp, arbeit As Tab_Arbeitsbericht, auftrag As Tab_Auftrag) As Integer
        Dim lPosID As Integer = arbeit.PosID
        Try

            Dim bCpyOK As Boolean = False

            If arbeit.Stunden <> 0 Then
                ' ProjektID below 10 counts as a plain order and 10 and above as a project order,
                ' each with its own setting.
                If auftrag.Belegart = "Auftrag" And auftrag.ProjektID < 10 Then
                    If cEinst.AndroidEinst_ZeitenCopy2Pos Then
                        bCpyOK = True
                    End If
                ElseIf auftrag.Belegart = "Auftrag" And auftrag.ProjektID >= 10 Then
                    If cEinst.AndroidEinst_ZeitenCopy2PosProjekt Then
                        bCpyOK = True
                    End If
                ElseIf auftrag.Belegart = "WaBericht" Then
                    If cEinst.AndroidEinst_ZeitenCopy2PosWartung Then
                        bCpyOK = True
                    End If
                End If
            End If

            If bCpyOK Then
                If auftrag.isStatusBerechnet Then
                    bCpyOK = False
                End If
            End If

            Dim lohnart As Tab_Lohnarten = Tab_Lohnarten.New_ByLohnartNr(arbeit.LohnartNr)
            If bCpyOK Then
                If lohnart.KzIntern Then bCpyOK = False
            End If

            If bCpyOK Then

                Dim sArbeitMitarbeiter As String = ""
                ' Copied labor goes under the same fallback title as positions without an editable
                ' title.
                Dim lTitelID As Long = ImpAuftrag_CheckTitel(auftrag)

                ' Selling wage group: table 99's LohnGrpVK when set, else the entry's group. Main
                ' group: the order's, then the customer's; if neither, main group 99 with the
                ' entry's own group.
                Dim LohnGrp As Integer = arbeit.LohnGrp
                If Not lohn99.NoMatch Then
                    If lohn99.LohnGrpVK > 0 Then
                        LohnGrp = lohn99.LohnGrpVK
                    End If
                End If

                Dim lHptGrp As Integer = auftrag.LohnHptGrp
                If lHptGrp = 0 Then
                    lHptGrp = Tab_Kdn.GetLohnHptGrp(auftrag.KundenNr)
                End If
                If lHptGrp = 0 Then
                    lHptGrp = 99
                    LohnGrp = arbeit.LohnGrp
                End If

                Dim lohn As New Tab_LohnGrp(lHptGrp, LohnGrp)

                Dim expPosLohn As New tmpPosLohn

                expPosLohn.LohnGrp = LohnGrp
                ' One position unit is one hour, so Menge is the hours and the prices are hourly
                ' rates.
                expPosLohn.LohnMin = 60
                expPosLohn.VKLohn = lohn.VKLohnProStd
                ' With EKLohnNurLohnkosten the cost side is EK2 and the markup is recomputed from
                ' EK2 to the selling rate.
                If cEinst.EKLohnNurLohnkosten Then
                    expPosLohn.EKLohn = lohn.EK2
                    expPosLohn.AufschlagLohn = r_Zuschlsatz(lohn.EK2, lohn.VKLohnProStd, lohn.AufschlagLohnProStd)
                Else
                    expPosLohn.EKLohn = lohn.EKLohnProStd
                    expPosLohn.AufschlagLohn = lohn.AufschlagLohnProStd
                End If

                ' Wage type surcharges: hourly types are marked up through r_VK, others through
                ' r_Aufschlag, and types without a rate use the fixed amount.
                If lohnart.KzStd Then
                    If lohnart.Aufschlagsatz <> 0 Then
                        expPosLohn.VKLohn = r_VK(expPosLohn.VKLohn, lohnart.Aufschlagsatz)
                        expPosLohn.EKLohn = r_VK(expPosLohn.EKLohn, lohnart.Aufschlagsatz)
                    End If
                Else
                    If lohnart.Aufschlagsatz <> 0 Then
                        expPosLohn.VKLohn = r_Aufschlag(expPosLohn.VKLohn, lohnart.Aufschlagsatz)
                        expPosLohn.EKLohn = r_Aufschlag(expPosLohn.EKLohn, lohnart.Aufschlagsatz)
                    Else
                        expPosLohn.VKLohn = lohnart.DMGesamt
                        expPosLohn.EKLohn = lohnart.DMGesamt
                    End If
                End If

                ' A missing cost rate falls back to the selling rate.
                If expPosLohn.EKLohn = 0 Then expPosLohn.EKLohn = expPosLohn.VKLohn

                If cEinst.MobilZeitenRunden25 Then
                    expPosLohn.Menge = rundenStd25(arbeit.Stunden)
                Else
                    expPosLohn.Menge = arbeit.Stunden
                End If

                ' Position text starts with the work description, then optionally the employee
                ' name and the wage type name.
                expPosLohn.Text = arbeit.Arbeiten

                If Not cEinst.Arbeitstunden2BelegOhneMitarbname Then
                    sArbeitMitarbeiter = Tab_Mitarb.GetName1(arbeit.MitarbeiterNr)
                    expPosLohn.Text = str_sNLs(expPosLohn.Text, sArbeitMitarbeiter)
                End If

                ' The wage type name is added when it differs from the default wage type or when
                ' the setting asks for it.
                If arbeit.LohnartNr <> cEinst.LohnartNr Or cEinst.ArbeitstundenMitLohnartText Then
                    expPosLohn.Text = str_sNLs(expPosLohn.Text, lohnart.Bez)
                End If

                ' The time span is shown only when not disabled and enabled by
                ' ArbeitstundenMitUhrzeit; example text '08:00-12:30 Uhr', with weekday and date
                ' in front unless dates are turned off. Arbeitstunden2BelegDatumUnten puts that
                ' line after the text instead of before.
                Dim bArbeitstundenMitUhrzeit As Boolean = Not cEinst.Arbeitstunden2BelegOhneUhrzeit
                If bArbeitstundenMitUhrzeit Then bArbeitstundenMitUhrzeit = cEinst.ArbeitstundenMitUhrzeit
                Dim sUZT As String = ""
                If bArbeitstundenMitUhrzeit Then
                    Dim vz As TimeSpan = arbeit.vonZeit.TimeOfDay
                    Dim bz As TimeSpan = arbeit.bisZeit.TimeOfDay
                    If cEinst.Arbeitstunden2BelegOhneDatum Then
                        sUZT = vz.ToString("hh\:mm") & "-" & bz.ToString("hh\:mm") & " Uhr"
                    Else
                        sUZT = Format(arbeit.Datum, "ddd dd.MM.yyyy") & " " & vz.ToString("hh\:mm") & "-" & bz.ToString("hh\:mm") & " Uhr"
                    End If
                    If cEinst.Arbeitstunden2BelegDatumUnten Then
                        expPosLohn.Text = str_sNLs(expPosLohn.Text, sUZT)
                    Else
                        expPosLohn.Text = str_sNLs(sUZT, expPosLohn.Text)
                    End If
                Else
                    If Not cEinst.Arbeitstunden2BelegOhneDatum Then
                        sUZT = Format(arbeit.Datum, "ddd dd.MM.yyyy")
                        If cEinst.Arbeitstunden2BelegDatumUnten Then
                            expPosLohn.Text = str_sNLs(expPosLohn.Text, sUZT)
                        Else
                            expPosLohn.Text = str_sLeers(sUZT, expPosLohn.Text)
                        End If
                    End If
                End If

                lPosID = ImpAuftrag_Arbeitszeit_Copy2PosU(expPosLohn, auftrag, lTitelID, lPosID)

            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return lPosID
    End Function

    ''' <summary>
    ''' Updates the existing labor position when iPosID is found under lTitelID; otherwise inserts a
    ''' new one at the end of that title with a new GUID. Returns the position ID. The lookup is
    ''' limited to the current fallback title, so a position under another title is not found and a
    ''' new one is created.
    ''' </summary>
    Private Function ImpAuftrag_Arbeitszeit_Copy2PosU(tmp As tmpPosLohn, auftrag As Tab_Auftrag, lTitelID As Long, iPosID As Integer) As Integer
        Try
            Dim pos As New Tab_AuftragPos(auftrag.Belegart)

            Dim PosMitArbeitszeit As Boolean = False
            If iPosID <> 0 Then
                pos.ReadByFilter("TitelId = " & lTitelID & " and PosID  = " & iPosID, "")
                If Not pos.NoMatch Then
                    PosMitArbeitszeit = True
                End If
            End If


            pos.Kostenart = 94
            pos.pME = "Std"
            pos.LohnGrp = tmp.LohnGrp
            pos.LohnProStd = tmp.EKLohn
            pos.LohnMin = tmp.LohnMin
            pos.VKLohn = tmp.VKLohn
            pos.VK = tmp.VKLohn
            pos.VKinclMwSt = r_VK(tmp.VKLohn, auftrag.MwSt)
            pos.EKLohn = tmp.EKLohn
            pos.EK = tmp.EKLohn
            pos.AufschlagLohn = tmp.AufschlagLohn
            pos.Aufschlag = tmp.AufschlagLohn
            pos.AufschlagMat = auftrag.AufschlagMat
            pos.AufschlagFremd = auftrag.AufschlagFremd
            pos.AufschlagMasch = auftrag.AufschlagMasch
            pos.Menge = tmp.Menge
            pos.VPE = 1
            pos.KzKalk = True
            pos.PosArt = "Normal"

            pos.Text = tmp.Text

            ' Labor positions are flagged KzPos35a with the labor price as the eligible amount;
            ' PosBetrag35a rounds the price to 2 places before multiplying by the hours.
            pos.Betrag35a = pos.VKLohn
            pos.PosBetrag35a = r_VK(runden(runden(pos.VKLohn, 2) * pos.Menge), auftrag.MwSt)
            pos.KzPos35a = True

            If PosMitArbeitszeit Then
                pos.Update()
            Else
                pos.TiteliD = lTitelID
                pos.PosNr = Tab_AuftragPos.NeuePosNr(auftrag.Belegart, lTitelID, 3, 1)
                pos.PosNrInt = Tab_AuftragPos.NeuePosNrInt(auftrag.Belegart, lTitelID)
                pos.ParentID = 0
                pos.posGUID = GUID_Create()
                iPosID = pos.Insert()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return iPosID
    End Function


    ''' <summary>
    ''' Imports the equipment records from the 'Anlagen' section; returns True unless an exception
    ''' occurs.
    ''' </summary>
    Private Function ImpAuftrag_Anlagen(ByRef jObj As Newtonsoft.Json.Linq.JObject) As Boolean
        Dim Fun As String = "Function modImport.ImpAuftrag_Anlagen"
        Dim bRet As Boolean = False
        Try
            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "Anlagen", "")
            If jArr IsNot Nothing Then
                bRet = True
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                    Dim mob As New Mob_Anlagen(jObj1)
                    item = jObj1
                    If mob.FillOK Then
                        ImpAuftrag_AnlagenU(mob)
                    End If
                Next
            End If
            bRet = True



        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Upserts equipment by GUID, but only when a customer object is found: first by customer
    ''' number and object name, else the first readable object among the customer's object
    ''' addresses. New equipment gets its type by name, the object and the GUID; existing equipment
    ''' keeps type and object and takes only notes and the numbered values 1 to AnlCount.
    ''' </summary>
    Private Function ImpAuftrag_AnlagenU(ByRef mob As Mob_Anlagen) As Boolean
        Dim Fun As String = "Function modImport.ImpAuftrag_AnlagenU"
        Dim bRet As Boolean = False
        Try
            Dim obj As New Tab_KdnObj(mob.AnlKdnNr, mob.AnlObjekt)

            If obj.NoMatch Then
                Dim li As New Tab_KdnObjAdressenList("KundenNr = " & mob.AnlKdnNr, "")
                For Each item In li.Items
                    obj.ReadByFilter("ObjID = " & item.ObjID, "")
                    If Not obj.NoMatch Then Exit For
                Next
            End If

            Dim bObjIDExists As Boolean
            If Not obj.NoMatch Then bObjIDExists = True


            'ObjID muss existieren!
            Dim anlType As New Tab_AnlagenTypen

            If bObjIDExists Then

                '#### Anlagen
                anlType.ReadByAnlTypeBez(mob.AnlTypeBez)

            End If


            If bObjIDExists Then

                Dim anl As New Tab_Anlagen()
                anl.ReadByGUID(mob.AnlGUID)

                anl.Hinweis = mob.AnlHinweis
                anl.Spezielles = mob.AnlSpezielles

                Dim mobAnlCount As Integer = mob.AnlCount
                For iCount As Integer = 1 To mobAnlCount
                    anl.Anl(iCount) = mob.Anl(iCount)
                Next

                If anl.NoMatch Then
                    anl.AnlTypeID = anlType.AnlTypeID
                    anl.ObjID = obj.ObjID
                    anl.GUID = mob.AnlGUID
                    anl.Insert()
                Else
                    anl.Update()
                End If

            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return True
    End Function
    Private Function ImpAuftrag_AnlagenMesswerte(ByRef jObj As Newtonsoft.Json.Linq.JObject) As Boolean
        Dim Fun As String = "Function modImport.ImpAuftrag_AnlagenMesswerte"
        Dim bRet As Boolean = False
        Try
            Dim jArr As Newtonsoft.Json.Linq.JArray = JObj_GetArray(jObj, "AnlagenMesswerte", "MesswDatum")
            If jArr IsNot Nothing Then
                bRet = True
                For Each item As Newtonsoft.Json.Linq.JToken In jArr
                    Dim jObj1 As Newtonsoft.Json.Linq.JObject = item
                    Dim mob As New Mob_AnlagenMesswerte(jObj1)
                    item = jObj1
                    If mob.FillOK Then
                        ImpAuftrag_AnlagenMesswerteU(mob)
                    End If
                Next
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' DataTable counterpart of ImpAuftrag_AnlagenMesswerte, called from the IsBuO_BA path; each
    ''' row is handled the same way.
    ''' </summary>
    Private Function ImpAuftrag_AnlagenMesswerte_2026_08(ByRef dtAnlagenMesswerte As DataTable)
        Dim Fun As String = "Function modImport.ImpAuftrag_AnlagenMesswerte"
        Dim bRet As Boolean = False
        Try
            If dtAnlagenMesswerte IsNot Nothing Then
                For Each item As DataRow In dtAnlagenMesswerte.Rows
                    Dim mob As New Mob_AnlagenMesswerte(item)
                    If mob.FillOK Then
                        ImpAuftrag_AnlagenMesswerteU(mob)
                    End If
                Next
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Upserts a measurement set by GUID for equipment found by its GUID; sets without known
    ''' equipment are skipped. Values 1 to MesswCount are copied by index.
    ''' </summary>
    Private Function ImpAuftrag_AnlagenMesswerteU(ByRef mob As Mob_AnlagenMesswerte)
        Dim Fun As String = "Function modImport.ImpAuftrag_AnlagenMesswerteU"
        Dim bRet As Boolean = False
        Try

            Dim anl As New Tab_Anlagen()
            anl.ReadByGUID(mob.MesswAnlGUID)

            Dim bAnlageExists As Boolean
            If Not anl.NoMatch Then bAnlageExists = True

            If bAnlageExists Then

                Dim messw As New Tab_AnlagenMesswerte()
                messw.Read(mob.MesswGUID)
                messw.AnlID = anl.AnlID
                messw.Datum = mob.MesswDatum
                messw.MitarbeiterNr = CInt(mob.MesswMitarbeiterNr)
                messw.Bemerkung = mob.MesswBemerkung


                For iCount As Object = 1 To mob.MesswCount
                    messw.Messw(iCount) = mob.Messw(iCount)
                Next

                If messw.NoMatch Then
                    messw.GUID = mob.MesswGUID
                    messw.Insert()
                Else
                    messw.Update()
                End If

            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sets the equipment's last service date. RegelLetzteWartung picks the date: 0 the order's
    ''' completion date, 1 the completion date for maintenance reports only, 2 the latest
    ''' measurement date if any, 3 none. The date is written only when later than the year-2000
    ''' cut-off, which rules 1 and 3 use to suppress the update.
    ''' </summary>
    Private Function ImpAuftrag_AnlagenSetLetzteWartung(auftrag As Tab_Auftrag)
        Dim Fun As String = "Function modImport.ImpAuftrag_AnlagenMesswerte"
        Dim bRet As Boolean = False
        Try

            Dim kzOK As Boolean = False

            Dim datWartung As Date = auftrag.Abgeschlossen

            If auftrag.AnlID <> 0 Then
                Select Case cEinst.RegelLetzteWartung
                    Case 0
                    Case 1
                        If auftrag.Belegart <> "WaBericht" Then
                            datWartung = c_Date("2000-01-01")
                        End If
                    Case 2
                        Dim messw As New Tab_AnlagenMesswerte
                        messw.ReadLast(auftrag.AnlID)
                        If Not messw.NoMatch Then
                            datWartung = messw.Datum
                        End If
                    Case 3
                        datWartung = c_Date("2000-01-01")
                End Select

                If datWartung > c_Date("2000-01-01") Then
                    Dim anl As New Tab_Anlagen(auftrag.AnlID)
                    If Not anl.NoMatch Then
                        anl.LetzteWartung = datWartung

                        anl.Update()

                    End If
                End If
            End If


        Catch ex As Exception
            msgError(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs on a worker thread; ImpAuf_List catches its own errors, and this handler catches
    ''' anything that escapes.
    ''' </summary>
    Private Sub bgwImpAuftrag_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwImpAuftrag.DoWork
        Try
            ImpAuf_List()
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs after DoWork ends, including after an early exit, so both flags are reset here; this is
    ''' what lets ImportDo start the next run.
    ''' </summary>
    Private Sub bgwImpAuftrag_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwImpAuftrag.RunWorkerCompleted
        Try
            cEinst.StatusImpAufGestartet = False
            ImportRunningAuftrag = True
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    Private Sub bgwImpDok_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwImpDok.DoWork
        Try
            ImpDok_List()
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resets the document flags, including after ImpDok_List left early when the list request
    ''' failed.
    ''' </summary>
    Private Sub bgwImpDok_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwImpDok.RunWorkerCompleted
        Try
            cEinst.StatusImpDokGestartet = False
            ImportRunningDok = True
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

End Module
