' Sends pending records from the local database to the Android mobile app web service. Exp reads
' unsent spool entries in order of creation and passes each to an upload routine chosen by its
' Belegart. It stamps Gesendet on success, saves the entry in every case, and then sends changed
' work-time reports. For an order, Exp_Auftrag builds one JObject in which each Exp_AuftragU_*
' helper adds a named array, then writes the JSON to a temp file and posts it. Option Compare Text
' makes every string comparison here case-insensitive, including Select Case and Like.
Option Compare Text
Imports System.IO
Imports System.Net.Http.Headers
Imports Google.Apis.Calendar.v3.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports SytaRel.WsAndroid

Partial Module modExport

    ''' <summary>
    ''' Runs one export pass guarded by cEinst.StatusExportGestartet. Before each dispatch it sets
    ''' the cEinst log fields and MobilSpool_Item / MobilSpool_ID to the current spool entry, and it
    ''' clears the log fields after the pass whether or not the pass ran.
    ''' </summary>
    Public Function Exp() As Boolean
        Dim sFunc As String = "Function Export.Exp "
        Dim retVal As Boolean = False
        Try
            ' The flag makes a second call during a running pass do nothing. It is cleared at the
            ' end of the pass, or in the Catch block when an exception escapes the pass.
            If cEinst.StatusExportGestartet = False Then
                cEinst.StatusExportGestartet = True
                ' Selects Android entries that are unsent and carry no send error. A failed upload
                ' stores text in Sendefehler and saves it, so that entry drops out of later passes
                ' until the error text is cleared.
                Dim filter As String = "Gesendet IS NULL AND MobilApp = 'Android' AND ((Sendefehler IS NULL) OR Sendefehler = '') "
                ' The list is sorted by Erstellt, so entries are uploaded oldest first.
                Dim sl As New Tab_MobilSpoolList(filter, "Erstellt")
                Dim ok As Boolean = False
                For Each item As Tab_MobilSpool In sl.Items
                    ok = False
                    cEinst.logAktion = "Export"
                    cEinst.logTabelle = item.Belegart
                    cEinst.logKey = item.BelegNr
                    cEinst.logMitarbNr = item.MitarbNr
                    MobilSpool_Item = item : MobilSpool_ID = item.ID
                    ' A Belegart that is not listed, and also BuO_Auftrag, leaves ok False. Such
                    ' an entry is saved without Gesendet and without Sendefehler, so it is
                    ' selected again on the next pass.
                    Select Case item.Belegart
                        Case "Auftrag", "WaBericht"
                            ok = Exp_Auftrag(item)
                        Case "BuO_Auftrag"
                        Case "DokumentDateien", "Dokument"
                            ok = Exp_DokumentDatei(item)
                        Case "ME", "Formeln", "BelegPosAufschlag", "AuftragListe", "ProjektListe"
                            ok = WS_Stammdaten_Upload(item.Belegart, "", "")
                        Case "Maschinen", "DokumentDateien_APP"
                            ok = WS_Stammdaten_Upload(item.Belegart, item.TabFilter, "")
                        Case "Mitarb"
                            ok = WS_Stammdaten_Upload(item.Belegart, item.TabFilter, item.MitarbListe)
                        Case "MitarbMobilAndroid"
                            Dim result As String = ""
                            ' result comes back holding text that becomes the entry's Sendefehler
                            ' when the upload fails.
                            ok = WS_Upload_MitarbMobilAndroid(result)
                            If ok = True Then
                                SQLite_WriteHis($"Export {item.Belegart} erfolgreich")
                            Else
                                item.Sendefehler = result
                            End If
                            ' The licence count is fetched after every MitarbMobilAndroid upload,
                            ' whether or not the upload succeeded.
                            If WS_GetAnzLiz() = True Then
                                SQLite_WriteHis($"Lizenzen erfolgreich abgerufen")
                            End If
                        Case "MobAndroidEinst"
                            ok = WS_Upload_MobAndroidEinst()
                            If ok = True Then
                                SQLite_WriteHis($"Export {item.Belegart} erfolgreich")
                            End If
                        Case "Sachbearbeiter", "af_user", "MitarbBuero", "Lohnart", "Kostenstellen"
                            ok = WS_Stammdaten_Upload(item.Belegart, item.TabFilter, "")
                        Case "Mitarb_BuO"
                            ok = Buo_WS_Stammdaten_MitarbBuero_Upload(item.Belegart, item.TabFilter, "")
                        Case "StatusAbarbeitung"
                            ok = WS_Upload_Status()
                            If ok = True Then
                                SQLite_WriteHis($"Export {item.Belegart} erfolgreich")
                            End If
                    End Select
                    ' Both branches call Update so that a Sendefehler set by the upload routine is
                    ' saved even when Gesendet stays empty.
                    If ok = True Then
                        item.Gesendet = Now
                        item.Update()
                    Else
                        item.Update()
                    End If
                Next
                'Export Arbeitszeitbericht
                Exp_Arbeitszeit()

                ' The flag is cleared only after both the spool entries and the work-time reports
                ' have been handled.
                cEinst.StatusExportGestartet = False
            End If
        Catch ex As Exception
            cEinst.StatusExportGestartet = False
            msgError(ex, "")
        End Try
        ' Reset even when the guard skipped the pass or an exception was caught, so no stale
        ' context is left for later log writes.
        cEinst.logAktion = ""
        cEinst.logTabelle = ""
        cEinst.logKey = ""
        cEinst.logMitarbNr = 0
        Return retVal
    End Function
    ''' <summary>
    ''' Does nothing and returns False unless the ZeitPlus setting is on. Otherwise it sends every
    ''' change flagged ZuSenden, oldest zeitpunkt first. Exp_ArbeitszeitU catches its own
    ''' exceptions, so one failing change does not stop the others.
    ''' </summary>
    Public Function Exp_Arbeitszeit() As Boolean
        Dim sFunc As String = "Function Export.Exp_Arbeitszeit "
        Dim retVal As Boolean = False
        Try
            If cEinst.AndroidEinst_ZeitPlus = True Then
                Dim filter As String = "ZuSenden = 1"
                Dim ArbChanged As Tab_Arbeitsbericht_ChangedList = New Tab_Arbeitsbericht_ChangedList(filter, "zeitpunkt")
                For Each change As Tab_Arbeitsbericht_Changed In ArbChanged.Items

                    Exp_ArbeitszeitU(change)

                Next
                retVal = True
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Builds a dataset for one change, serializes it once, and posts the same JSON once for each
    ''' employee number in MitarbeiterListe. The change is marked as sent only when every post
    ''' reports ws.OK.
    ''' </summary>
    Private Function Exp_ArbeitszeitU(ByVal change As Tab_Arbeitsbericht_Changed) As Boolean
        Dim sFunc As String = "Function Export.Exp_ArbeitszeitU "
        Dim retVal As Boolean = False
        Try
            Dim ds As New DataSet("Arbeitszeit")
            Dim json = ""
            ' When addDT returns True but added no table (report missing and change not deleted),
            ' an empty dataset is still serialized and posted.
            If Exp_ArbeitszeitU_addDT(ds, change) = True Then
                json = JsonConvert.SerializeObject(ds, Formatting.Indented) ' Newtonsoft.
                ' For example, "12;;7" splits into "12", "" and "7". Entries that convert to 0 are
                ' skipped, so two posts are made.
                Dim mitarbListe() As String = Split(change.MitarbeiterListe, ";")
                Dim allSent As Boolean = True
                For Each mit In mitarbListe
                    Dim mitNr As Integer = c_int(mit)
                    If mitNr <> 0 Then
                        Dim ws As New WsAndroid
                        ' The timestamp down to milliseconds names the temp file and also serves
                        ' as the identifier passed to putArbeitszeit and to the log.
                        Dim GUID As String = "ZM" & Format(Now, "yyMMdd_HHmmss_fff")
                        ws.TempFile = cEinst.PathTemp & "\Arbeitszeit_" & GUID & ".json"
                        File.WriteAllText(ws.TempFile, json)

                        ' Delivery is judged by ws.OK through allSent. The result of this call is
                        ' replaced below whenever no exception occurs.
                        retVal = ws.putArbeitszeit(GUID, mitNr, json)
                        If ws.OK = False Then allSent = False
                        ' The log receives the raw list entry converted with CInt, not the c_int
                        ' value used for the post.
                        cWSLog.WriteLog("Export", "Arbeitszeit", GUID, CInt(mit),
                                    "", ws.TempFile, 0, ws.LastErr, "")
                    End If
                Next
                ' This runs only when the dataset was built and every send succeeded. Otherwise
                ' the change keeps ZuSenden and is picked up again next time.
                If allSent = True Then
                    change.ZuSenden = False
                    change.SendeDat = Now
                    change.Update()
                End If

            End If
            retVal = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Looks up the work-time report by the change's GUID and adds a one-row Arbeitszeit table to
    ''' ds. Returns False only when an exception occurs. A missing report that is not marked deleted
    ''' gives True with no table added.
    ''' </summary>
    Public Function Exp_ArbeitszeitU_addDT(ds As DataSet,
                       ByVal change As Tab_Arbeitsbericht_Changed) As Boolean
        Dim sFunc As String = "Function Export.Exp_ArbeitszeitU "
        Dim retVal As Boolean = False
        Try
            Dim zb As New Tab_Arbeitsbericht(change.GUID)
            Dim dt As Mob_ArbeitszeitDT = New Mob_ArbeitszeitDT
            If zb.NoMatch = False Then
                ' AuftragNr joins the Belegart-dependent prefix with the number. The date and time
                ' fields combine the report date with its from, to and pause times through
                ' c_DateAdd.
                Dim mob As Mob_Arbeitszeit = New Mob_Arbeitszeit With {
                    .ArbeitszeitGUID = zb.GUID,
                    .MitarbNr = CStr(zb.MitarbeiterNr),
                    .VonDatumZeit = c_DateAdd(zb.Datum, zb.vonZeit),
                    .BisDatumZeit = c_DateAdd(zb.Datum, zb.bisZeit),
                    .Pause = c_DateAdd(zb.Datum, zb.Pause),
                    .Stunden = zb.Stunden,
                    .Arbeiten = plaintext(zb.Arbeiten),
                    .LohnartNr = zb.LohnartNr,
                    .AuftragNr = c_BelegNrPrefix(zb.Belegart) & CStr(zb.BelegNr),
                    .MitarbText = Mitarb_getMitarbText(zb.MitarbeiterNr),
                    .ProjektBez = Tab_Projekt.GetBez(zb.ProjektID),
                    .Kostenstelle = zb.Kostenstelle,
                    .UpdateDatumZeit = change.Zeitpunkt,
                    .Deleted = change.Deleted
                }
                ' dt.dt is added to the DataSet only after its single row is in place. A fresh
                ' Mob_ArbeitszeitDT per call keeps the table from already belonging to another
                ' DataSet.
                dt.AddRow(mob)

                ds.Tables.Add(dt.dt)
                retVal = True
            Else
                ' When the report no longer exists but the change is a deletion, only the GUID and
                ' Deleted flag are sent, so the row can still be matched by GUID.
                If change.Deleted = True Then
                    Dim mob As Mob_Arbeitszeit = New Mob_Arbeitszeit
                    mob.ArbeitszeitGUID = change.GUID
                    mob.Deleted = change.Deleted
                    dt.AddRow(mob)
                    ds.Tables.Add(dt.dt)
                End If
                retVal = True
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Sends either a cancellation or the full order for one spool entry. Returns True only when
    ''' the web service call reports ws.OK, and stores ws.LastErr in Sendefehler on failure. If the
    ''' order is not found, it returns False without Sendefehler, so Exp retries it on the next
    ''' pass.
    ''' </summary>
    Public Function Exp_Auftrag(ByVal spool As Tab_MobilSpool) As Boolean
        Dim sFunc As String = "Function Export.Exp_Auftrag " & spool.BelegNr
        Dim retVal As Boolean = False
        Try
            Dim ws As New WsAndroid
            ' A cancellation sends only Belegart, number and employee. No order data is read.
            If spool.KzStorno = True Then
                retVal = ws.putAuftragStorno(spool.Belegart, CInt(spool.BelegNr), spool.MitarbNr)
                If ws.OK Then
                    retVal = True
                Else
                    spool.Sendefehler = ws.LastErr
                End If
            Else

                ' BelegNr is text. A value that CInt cannot convert throws and ends in the Catch
                ' block with False.
                Dim auftrag As New Tab_Auftrag(spool.Belegart, CInt(spool.BelegNr))
                Dim okAuftrag As Boolean = False
                If auftrag.NoMatch = False Then okAuftrag = True

                If okAuftrag = True Then
                    Dim kdn As New Tab_Kdn(auftrag.KundenNr)
                    Dim kdnObj As New Tab_KdnObj(auftrag.KundenNr, auftrag.Objekt)
                    Dim Jobj As JObject = New JObject
                    ' The remaining sections are added only if the header array was built. If it
                    ' was not, nothing is posted and False is returned.
                    If Exp_AuftragU(Jobj, auftrag, kdn, kdnObj) = True Then
                        ' Customer, site, equipment, titles, positions, material, work time and
                        ' document history are included only for orders editable on the mobile
                        ' device. Status history, appointments and additional data are always
                        ' included.
                        If auftrag.isMobilEditable = True Then
                            Exp_AuftragU_Kdn(Jobj, auftrag.KundenNr)
                            Exp_AuftragU_KdnObj(Jobj, CStr(auftrag.KundenNr), auftrag.Objekt)
                            Exp_AuftragU_Anlage(Jobj, CStr(auftrag.KundenNr), auftrag.Objekt, auftrag.AnlID)
                            Exp_AuftragU_Titel(Jobj, auftrag)
                            Exp_AuftragU_Pos(Jobj, auftrag)
                            ' Material positions are added only when the MaterialEinsatz setting
                            ' is on.
                            If cEinst.AndroidEinst_MaterialEinsatz = True Then
                                Exp_AuftragU_PosMat(Jobj, auftrag)
                            End If
                            Exp_AuftragU_Arbeitszeit(Jobj, auftrag.Belegart, auftrag.Nr)
                            Exp_AuftragU_BelegHis(Jobj, auftrag)
                        End If
                        Exp_AuftragU_StatusHis(Jobj, auftrag)
                        Exp_AuftragU_Termin(Jobj, auftrag)
                        Exp_AuftragU_AddData(Jobj, auftrag)

                        ' JObject.ToString produces indented JSON, which is both written to the
                        ' temp file and posted.
                        Dim json As String = Jobj.ToString
                        ' Date parts are not zero-padded. Month 3 and minute 5 appear as "_3_" and
                        ' "_5_", and two exports of the same order within one second use the same
                        ' file name.
                        ws.TempFile = cEinst.PathTemp & "\Auftrag_" & spool.BelegNr & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Second & ".json"
                        File.WriteAllText(ws.TempFile, json)
                        ' Success is then taken from ws.OK, not from this return value.
                        retVal = ws.putAuftrag(auftrag.Belegart, auftrag.Nr, spool.MitarbNr, auftrag.StatusAbarbeitung, auftrag.StatusAbarbeitungU, json)
                        Dim errtxt As String = ""
                        Dim errOK As Boolean = False
                        'Belegrückmeldung wenn erfolgreich 

                        If ws.OK Then
                            retVal = True
                            If auftrag.Status Like "NU*" Then
                            Else
                                If cEinst.Mobil_BelegstatusFix = True Then
                                Else
                                End If
                            End If
                            ' A status entry is recorded for this order and employee only after a
                            ' successful post.
                            Tab_MobilStatus.Add(spool.Belegart, CLng(spool.BelegNr), spool.BelegNr, spool.MitarbNr, True, False, "")
                            SQLite_WriteHis($"Export {spool.Belegart} {spool.BelegNr} erfolgreich")
                            errtxt = "OK"
                        Else
                            spool.Sendefehler = ws.LastErr
                            errtxt = "Fehler"
                            ' errOK is True only on failure. It goes to the log together with
                            ' "Fehler" and ws.LastErr.
                            errOK = True
                        End If
                        cWSLog.WriteLog("Export", spool.Belegart, spool.BelegNr, spool.MitarbNr,
                            errtxt, ws.TempFile, errOK, ws.LastErr, "")
                    End If
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Copies the order header and selected customer and site fields into one Mob_Auftrag and adds
    ''' it to jObj as a one-element "Auftrag" array. Returns False only on an exception, which makes
    ''' Exp_Auftrag skip the send.
    ''' </summary>
    Public Function Exp_AuftragU(jObj As JObject, ByRef auftrag As Tab_Auftrag,
                            kdn As Tab_Kdn, kdnObj As Tab_KdnObj) As Boolean
        Dim sFunc As String = "Function Export.Exp_AuftragU "
        Dim retVal As Boolean = False
        Try

            Dim item As Mob_Auftrag = New Mob_Auftrag
            item.AuftragTyp = c_left(auftrag.Belegart, 1)
            item.AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr
            item.AbgeschlossenDat = auftrag.Abgeschlossen
            item.AuftragErteiltdurch = auftrag.AuftragErteiltdurch
            item.AuftragErteiltdurchTel = ""
            item.AuftragGUID = ""
            ' The setting swaps which of Vortext and Vortext2 is sent as the order text and which
            ' as the completed-work text.
            If cEinst.AndroidEinst_Vortext2AlsAuftragsText = True Then
                item.AuftragText = plaintext(auftrag.Vortext2)
                item.AuftragTextDurchgef = plaintext(auftrag.Vortext)
            Else
                item.AuftragText = plaintext(auftrag.Vortext)
                item.AuftragTextDurchgef = plaintext(auftrag.Vortext2)
            End If
            item.Nachtext = plaintext(auftrag.Nachtext)
            item.Buchungskreis = "" 'Nicht an die App senden
            item.Datum = auftrag.Datum
            item.Kategorie = auftrag.Kategorie
            item.KdnAnrede = auftrag.Anrede
            item.KdnAnsprechpartner = auftrag.Ansprechpartner
            item.KdnName1 = auftrag.Name1
            item.KdnName2 = auftrag.Name2
            item.KdnName3 = auftrag.Name3
            item.KdnNr = CStr(auftrag.KundenNr)
            item.KdnOrt = auftrag.SOrt
            item.KdnPLZ = auftrag.SPLZ
            item.KdnStrasse = auftrag.Strasse
            item.KdnSuchbegriff = auftrag.Matchcode
            item.KdnTel1 = auftrag.Tel1
            item.KzNotfall = False 'Muss hier gelesen werden
            item.MitarbNr = CStr(auftrag.MitarbNr)
            item.MitarbText = Mitarb_getMitarbText(c_int(item.MitarbNr))
            item.Montagestelle = auftrag.MontageStelle
            item.Notiz = plaintext(auftrag.Notiz)
            item.ObjAnrede = auftrag.ObjAnrede
            item.ObjAnsprechpartner = auftrag.ObjAnsprechpartner
            item.Objekt = auftrag.Objekt
            item.ObjName1 = auftrag.ObjName1
            item.ObjName2 = auftrag.ObjName2
            item.ObjName3 = auftrag.ObjName3
            item.ObjOrt = auftrag.ObjSOrt
            item.ObjPLZ = auftrag.ObjSPLZ
            item.ObjStrasse = auftrag.ObjStrasse
            item.ObjSuchbegriff = auftrag.ObjMatchcode
            item.ObjTel1 = auftrag.ObjTel1
            item.Projekt = auftrag.ProjektBez
            ' The equipment GUID is looked up only for a positive AnlID. Otherwise AnlGUID keeps
            ' its default.
            If auftrag.AnlID > 0 Then item.AnlGUID = Tab_Anlagen.GetGUID(auftrag.AnlID)
            item.RptNr = 0
            item.Sachbearbeiter = auftrag.Sachbearbeiter
            item.SachbearbeiterTel = Tab_Sachbearbeiter.GetTel_ByName(auftrag.Sachbearbeiter)
            item.Status = auftrag.StatusAbarbeitung
            item.StatusDatumZeit = auftrag.StatusDatumZeit
            item.StatusU = auftrag.StatusAbarbeitungU
            item.Wiedervorlage = auftrag.Wiedervorlage
            item.ArtikelTreeID = auftrag.ArtikelTreeID
            ' Customer data is used only when the customer record exists. In that case an order
            ' ArtikelTreeID of 0 falls back to the customer's, and the customer's Tel4 is sent as
            ' KdnMail.
            If kdn.NoMatch = False Then
                If item.ArtikelTreeID = 0 Then item.ArtikelTreeID = kdn.ArtikelTreeID
                item.KdnMail = kdn.Tel4
                item.KdnTel2 = kdn.Tel2
                item.KdnTel3 = kdn.Tel3
            End If
            ' The site's coordinates, mail and phone numbers are filled only when the site record
            ' exists.
            If kdnObj.NoMatch = False Then
                item.ObjBreitengrad = kdnObj.ObjBreitengrad
                item.ObjLaengengrad = kdnObj.ObjLaengengrad
                item.ObjMail = kdnObj.ObjTel4
                item.ObjTel2 = kdnObj.ObjTel2
                item.ObjTel3 = kdnObj.ObjTel3
            End If
            Dim jtok = JToken.FromObject(item)
            ' Wrapping the single token in a JArray gives "Auftrag" the same array shape as the
            ' other sections.
            Dim jarr As JArray = New JArray(jtok)
            jObj.Add("Auftrag", jarr)
            retVal = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Adds the order's titles, sorted by TitelNr, as the "AuftragTitel" array. Before export it
    ''' saves a new GUID for any title without one and forces KzMobilEdit on the title named "Neue
    ''' Mobilpositionen".
    ''' </summary>
    Public Function Exp_AuftragU_Titel(ByRef jObj As JObject,
                                   ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFunc As String = "Function Export.Exp_AuftragU_Titel "
        Dim retVal As Boolean = False
        Dim itemChanged As Boolean = False
        Try

            Dim filter = "Nr = " & auftrag.Nr
            Dim jarr As JArray = New JArray
            Dim jSearch As Tab_AuftragTitelList = New Tab_AuftragTitelList(auftrag.Belegart, filter, "TitelNr")

            For Each titel As Tab_AuftragTitel In jSearch.Items
                itemChanged = False
                Dim item As Mob_AuftragTitel = New Mob_AuftragTitel
                ' The generated GUID is written back to the title, so the same title keeps the
                ' same GUID on later exports.
                If titel.TitelGUID = "" Then
                    titel.TitelGUID = GUID_Create()
                    itemChanged = True
                End If
                If titel.TitelBez = "Neue Mobilpositionen" Then
                    If titel.KzMobilEdit = False Then
                        titel.KzMobilEdit = True
                        itemChanged = True
                    End If
                End If
                ' Update runs only when a GUID or the edit flag actually changed.
                If itemChanged = True Then
                    titel.Update()
                End If
                item.TitelID = CStr(titel.TiteliD)
                item.ParentID = CStr(titel.ParentID)
                item.TitelGUID = titel.TitelGUID
                item.AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr
                item.Titelart = titel.Titelart
                item.TitelNr = titel.TitelNr
                item.TitelBez = titel.TitelBez
                item.TitelText = titel.TitelText
                item.KzMobilEdit = titel.KzMobilEdit
                item.TitelStatusAbarbeitung = titel.TitelStatusAbarbeitung
                item.TitelZusWerte = titel.ZusWerte

                Dim jo As JToken = JToken.FromObject(item)
                jarr.Add(jo)
            Next
            jObj.Add("AuftragTitel", jarr)
            retVal = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Adds three arrays to jObj: "AuftragPos", "AuftragPosAufschlag" and "AuftragAufmass". All
    ''' three are added even when empty. Positions are collected title by title, followed by
    ''' placeholders for deleted positions.
    ''' </summary>
    Public Function Exp_AuftragU_Pos(ByRef jObj As JObject,
                                   ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFunc As String = "Function Export.Exp_AuftragU_Pos "
        Dim retVal As Boolean = False
        Try
            Dim filter As String = "Nr = " & auftrag.Nr
            Dim jTitel As Tab_AuftragTitelList = New Tab_AuftragTitelList(auftrag.Belegart, filter, "")
            Dim jarr As JArray = New JArray
            Dim jarrPosAufschlag As JArray = New JArray
            Dim jarrPosAufmass As JArray = New JArray
            For Each titel As Tab_AuftragTitel In jTitel.Items
                ' Only top-level positions (ParentID null or 0) are read, and Kostenart 94 is
                ' excluded. Within each title they are sorted by PosNrInt.
                filter = "(TitelID = " & titel.TiteliD & ") AND (ParentID IS NULL OR ParentID = 0)  AND (Kostenart <> 94 OR Kostenart IS NULL)" 'Preise x/1000 nicht an die APP uebertragen
                Dim jPosList As Tab_AuftragPosList = New Tab_AuftragPosList(auftrag.Belegart, filter, "PosNrInt")
                For Each pos As Tab_AuftragPos In jPosList.Items
                    ' Under Option Compare Text, "Zuschl" and "Summe" are excluded regardless of
                    ' letter case.
                    If pos.PosArt <> "Zuschl" And pos.PosArt <> "Summe" Then
                        Dim item As Mob_AuftragPos = New Mob_AuftragPos
                        ' A missing position GUID is created and saved at once, so the app and
                        ' later exports see a stable identifier.
                        If pos.posGUID = "" Then
                            pos.posGUID = GUID_Create()
                            pos.Update()
                        End If
                        item.TitelID = CStr(pos.TiteliD)
                        item.PosIDFirma = pos.PosiD
                        item.PosNrInt = pos.PosNrInt
                        item.PosNr = pos.PosNr
                        item.PosArt = pos.PosArt
                        item.IdentNr = pos.IdentNr
                        item.Kurztext = plaintext(pos.Text)
                        item.Langtext = plaintext(pos.TextSpeicher)
                        item.VPE = pos.VPE
                        item.pME = pos.pME
                        item.Menge = pos.Menge
                        item.EK = pos.EK
                        item.Aufschlag = pos.Aufschlag
                        item.VK = pos.VK
                        item.PosGUID = pos.posGUID
                        ' Every exported position is sent locked.
                        item.KzGesperrt = True
                        item.AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr
                        item.FormelID = pos.FormelID
                        item.a = pos.A
                        item.b = pos.B
                        item.c = pos.C
                        item.d = pos.D
                        item.Zeile = pos.Zeile
                        item.WerkzeugNr = pos.WerkzeugNr
                        Dim jo As JObject = JObject.FromObject(item)
                        ' The serialized property pME is renamed to ME in the JSON object before
                        ' further processing.
                        JObj_RenameToken(jo, "pME", "ME")
                        ' Exp_AuftragU_UPos receives the position's JSON object and both side
                        ' arrays before the object is added to jarr.
                        Exp_AuftragU_UPos(jo, jarrPosAufschlag, jarrPosAufmass, pos, auftrag)
                        jarr.Add(jo)
                        ' Surcharge and measurement rows for this position are appended to their
                        ' side arrays after the position itself.
                        Exp_AuftragU_PosAufschlag(jarrPosAufschlag, auftrag.Belegart, item)
                        Exp_AuftragU_Aufmass(jarrPosAufmass, auftrag.Belegart, item)
                    End If
                Next
            Next
            'Lösch-Positionen abrufen
            Dim jDel As Tab_AuftragPos_DeletedList = New Tab_AuftragPos_DeletedList(auftrag.Belegart, "BelegNr = " & auftrag.Nr & " and (ParentID IS NULL OR ParentID = 0)", "")
            ' Each deleted top-level position is sent as a Text position marked "<gelöscht>". It
            ' carries its GUID and uses its Bemerkungen as Kurztext, so it can be matched to the
            ' position already on the device.
            For Each del As Tab_AuftragPos_Deleted In jDel.Items
                Dim item As Mob_AuftragPos = New Mob_AuftragPos
                item.IdentNr = "<gelöscht>"
                item.PosArt = "Text"
                item.PosGUID = del.posGUID
                item.Kurztext = del.Bemerkungen
                item.AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr
                Dim jtok = JToken.FromObject(item)
                jarr.Add(jtok)
            Next

            jObj.Add("AuftragPos", jarr)
            jObj.Add("AuftragPosAufschlag", jarrPosAufschlag)
            jObj.Add("AuftragAufmass", jarrPosAufmass)

            retVal = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retVal
    End Function

End Module
