' Keeps local calendar appointments and the eTermin calendars in step in both directions over
' signed REST calls. The shared entry points build one instance, whose constructor loads keys,
' base URL and sync settings. They then walk every employee whose sync is active: new or changed
' local appointments go out by POST or PUT, locally deleted ones by DELETE, and remote
' appointments are read back either by a date window or by a stored sync token. Imported
' appointments are inserted, updated or marked deleted in the local calendar through the
' Appointm2Termin methods. The column eTerminSyncMaster steers the flow: export picks rows where
' it is Null, remote deletion picks 'D', and the code sets it to "PN" after exporting and
' "eTermin" after importing. Option Compare Text makes every string comparison here, including =,
' < and Like, case-insensitive.
Option Compare Text

Imports System.Text.Json
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports SytaRel.eTermin

''' <summary>
''' Each instance carries the settings read in its constructor, and all methods share them through
''' the fields below, so REST calls only work on an instance created through New.
''' </summary>
Public Class Cmd19_eTermin

    ''' <summary>
    ''' Decrypted with KriptKey in the constructor and sent unchanged in the publickey header of
    ''' every request.
    ''' </summary>
    Private _publicKey As String = ""
    ''' <summary>
    ''' Decrypted the same way; it serves only as the HMAC-SHA256 key that signs each request's
    ''' random salt and is never put into a header itself.
    ''' </summary>
    Private _privateKey As String = ""
    ''' <summary>
    ''' Prefix of every request URL; action name and query text are appended directly, so it must
    ''' already end with the separator the API path needs.
    ''' </summary>
    Private _BasisUrl As String = ""
    Private _SyncInterval As Integer = 0
    Private _SyncAktiv As Boolean = False
    ''' <summary>
    ''' Look-back in days for the export and deletion filters; the constructor raises values below 7
    ''' to 7, and 7 also remains when loading fails.
    ''' </summary>
    Private _SyncTage As Integer = 7
    ''' <summary>
    ''' Start of the import window: the date-based import sends it as start date, and the token
    ''' import ignores inserts and updates that begin earlier.
    ''' </summary>
    Private _StartDate As DateTime = Date.MinValue
    ''' <summary>
    ''' When set, each synchronous REST call writes its URL and response, plus a non-empty request
    ''' body, to files in the temp folder.
    ''' </summary>
    Private _debugInfos As Boolean = False
    Private Const KriptKey As String = "<KRIPT-KEY>"

    ''' <summary>
    ''' Reads the keys, URL and sync settings from the settings table. If reading fails, the
    ''' exception is reported through msgError and the remaining fields keep their initial values (_SyncTage 7,
    ''' empty keys and URL).
    ''' </summary>
    Sub New()
        ''Daten von DB lesen
        Try
            ' Both keys are stored encrypted in the settings table and decrypted once here;
            ' because all reads share one Try block, a failure skips every read after it.
            _publicKey = str_Entschluesseln(Tab_Stdrdwerte.GetWert("eTermin_publicKey"), KriptKey)
            _privateKey = str_Entschluesseln(Tab_Stdrdwerte.GetWert("eTermin_privateKey"), KriptKey)
            _BasisUrl = Tab_Stdrdwerte.GetWert("eTermin_BasisUrl")
            _SyncInterval = c_int(Tab_Stdrdwerte.GetWert("eTermin_SyncInterval"))
            _SyncAktiv = c_bool(Tab_Stdrdwerte.GetWert("eTermin_SyncAktiv"))
            _SyncTage = c_int(Tab_Stdrdwerte.GetWert("eTermin_SyncTage"))
            ' _StartDate uses the raw setting before the clamp below, so the two windows can
            ' differ: with eTermin_SyncTage = 3, imports start 3 days back while export and
            ' deletion filters reach back 7 days.
            _StartDate = Date.Today.AddDays(_SyncTage * -1)
            ' The clamp touches only _SyncTage; a negative setting still puts _StartDate in the
            ' future, e.g. -2 gives today plus 2 days.
            If _SyncTage < 7 Then _SyncTage = 7

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Lese alle Calendar aus eTermin
    ''' </summary>
    ''' <param name="calendarid"></param>
    ''' <returns></returns>
    Public Shared Function eTermin_CalendarGet(calendarid As Integer) As pnToolsResult

        ' erg is replaced by the result of Imp_Calender_Get; only when something throws does this
        ' method fill ErrorMsg itself.
        Dim erg As New pnToolsResult

        Try

            ' A fresh instance reloads all settings from the table on every call, so changed
            ' settings apply at once.
            Dim HC As New Cmd19_eTermin
            ' Debug output is forced on here, so every calendar read leaves its URL and response
            ' in the temp folder.
            HC._debugInfos = True
            ' A calendarid of 0 reads every calendar; any other value narrows the request to that
            ' calendar.
            erg = HC.Imp_Calender_Get(calendarid)

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Sync eTermin Appointment
    ''' </summary>
    ''' <param name="bycreationdate">Auftrag nach Erstellungsdatum filtern ohne Berücksichtigung von Terminen.</param>
    ''' <returns></returns>
    Public Shared Function eTermin_Sync(bycreationdate As Boolean, DebugInfos As Boolean) As pnToolsResult
        ' With no employee enabled for sync the loop never runs, and this result only receives
        ' isOK True and an empty ErrorMsg below.
        Dim erg As New pnToolsResult

        Try
            ' Tab_Log.start and Tab_Log.Ende bracket the run; if anything throws in between, Ende
            ' is skipped and only msgError reports it.
            Tab_Log.start("eTermin_Sync", False)

            ' One instance serves all employees, so the settings are read once per run.
            Dim HC As New Cmd19_eTermin
            HC._debugInfos = DebugInfos

            ' Only employees with SyncAktiv non-zero take part; each row supplies the calendar ID,
            ' calendar name and employee number used below.
            Dim TabM As New Tab_eTermin_MitarbList("SyncAktiv <> 0", "")

            Dim sFehler As String = ""
            ' For each employee the calls run in a fixed order: export, remote deletion, import.
            ' Every error text is appended to sFehler, so one failing step does not stop the later
            ' steps or the other employees.
            For Each Mitarb In TabM.Items
                erg = HC.Exp_Appointment(Mitarb.CalendarID, Mitarb.CalendarName, Mitarb.MitarbNr)
                If c_len(erg.ErrorMsg) Then sFehler &= erg.ErrorMsg & vbNewLine
                ' Remote deletion needs no calendar ID, because each local row carries the remote
                ' ID it is deleted by.
                erg = HC.Exp_Appointment_Del(Mitarb.MitarbNr)
                If c_len(erg.ErrorMsg) Then sFehler &= erg.ErrorMsg & vbNewLine
                ' The date-based import asks only for this employee's calendar and writes every
                ' returned appointment to this employee.
                erg = HC.Imp_Appointment_Get(Mitarb.MitarbNr, Mitarb.CalendarID, bycreationdate)
                If c_len(erg.ErrorMsg) Then sFehler &= erg.ErrorMsg & vbNewLine
            Next

            ' The error texts of all calls above are collected, so every failure reaches
            ' Tab_Log.Ende.
            erg.isOK = (sFehler = "")
            erg.ErrorMsg = sFehler
            Tab_Log.Ende(erg)

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg

    End Function

    ''' <summary>
    ''' Sync eTermin Appointment
    ''' </summary>
    ''' <param name="Synctoken">Sync-Token</param>
    ''' <returns></returns>
    Public Shared Function eTermin_SyncByToken(Optional Synctoken As String = "last", Optional DebugInfos As Boolean = False) As pnToolsResult
        Dim erg As New pnToolsResult

        Try
            Tab_Log.start("eTermin_SyncByToken", False)

            ' "last" means continue from the token saved by the previous appointmentsync GET;
            ' under Option Compare Text "LAST" matches as well.
            If Synctoken = "last" Then
                ' The stored value goes through c_lng and back into the String variable, so the
                ' token becomes digit text.
                Synctoken = c_lng(Tab_Stdrdwerte.GetWert("eTermin_LastSynctoken"))
                ' This is a text comparison, not a numeric one: "0" sorts before "1" and becomes
                ' "1", while "12" or "5" sort after it and stay unchanged.
                If Synctoken < "1" Then Synctoken = "1"
            End If

            Dim HC As New Cmd19_eTermin
            HC._debugInfos = DebugInfos

            Dim TabM As New Tab_eTermin_MitarbList("SyncAktiv <> 0", "")

            Dim sFehler As String = ""
            ' Export and remote deletion still run per employee, but the import below is one
            ' token-based call covering all calendars.
            For Each Mitarb In TabM.Items
                erg = HC.Exp_Appointment(Mitarb.CalendarID, Mitarb.CalendarName, Mitarb.MitarbNr)
                If c_len(erg.ErrorMsg) Then sFehler &= erg.ErrorMsg & vbNewLine
                erg = HC.Exp_Appointment_Del(Mitarb.MitarbNr)
                If c_len(erg.ErrorMsg) Then sFehler &= erg.ErrorMsg & vbNewLine
            Next

            ' The token import checks per appointment whether the calendar's employee has sync
            ' enabled, and RestApi_Get saves the new token from the response header so the next
            ' "last" call continues from there.
            erg = HC.Imp_AppointmentSync_Get(Synctoken)
            If c_len(erg.ErrorMsg) Then sFehler &= erg.ErrorMsg & vbNewLine

            erg.isOK = (sFehler = "")
            erg.ErrorMsg = sFehler
            Tab_Log.Ende(erg)

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg

    End Function

    ''' <summary>
    ''' Exportiert alle neuen Termine mit dem Status Sync Insert und Kundenadresse
    ''' </summary>
    ''' <param name="mitarbNr">Mitarbeiter Nummer</param>
    ''' <returns></returns>
    Public Function Exp_Appointment(iCalendarID As Integer, sCalendarName As String, mitarbNr As Integer) As pnToolsResult
        ' erg is overwritten by each Post or Put call, so the returned result reflects the last
        ' appointment handled; errors thrown inside those calls are reported there through
        ' msgError.
        Dim erg As New pnToolsResult
        Dim Action As String
        Dim filter As String

        Try
            Action = "appointment"

            ' Both branches build the same filter and differ only in the date literal for MySQL or
            ' the other database: rows with eTerminSyncMaster Null whose start lies within the
            ' last _SyncTage days.
            If dbAdressen.IsMySQL Then
                'Termine die älter als xx Tage sind, werden nicht mehr gesynct.
                filter = "MitarbeiterNr = " & mitarbNr & " and eTerminSyncMaster is Null and vonDatum >= " & c_MySQLDate(Date.Today.AddDays(_SyncTage * -1))
            Else
                'Termine die älter als xx Tage sind, werden nicht mehr gesynct.
                filter = "MitarbeiterNr = " & mitarbNr & " and eTerminSyncMaster is Null and vonDatum >= " & c_sqlDate(Date.Today.AddDays(_SyncTage * -1))
            End If
            Dim TabK As New Query_Kalendertermine_eTermin_syncList(filter, "")

            For Each Termin In TabK.Items

                ' An empty eTerminID means the appointment has no remote counterpart yet, so it is
                ' created by POST; otherwise it is updated by PUT through the stored external ID.
                If Termin.eTerminID = "" Then
                    Dim api_post As New Appointment_Post
                    ' Start and end join date and time, e.g. a start at 09:30 gives the
                    ' "yyyy-MM-dd" date, a space and "09:30", and are URI-escaped here; the
                    ' address fields below stay raw and are escaped in Exp_Appointment_Post.
                    api_post.start = c_UriStr(c_ExpDateTime(Termin.VonDatum, c_Time(Termin.VonZeit)))
                    api_post.end = c_UriStr(c_ExpDateTime(Termin.BisDatum, c_Time(Termin.BisZeit)))
                    api_post.calendarid = iCalendarID
                    api_post.calendarname = c_UriStr(sCalendarName)
                    ' notes joins Suchbegriff and Beschreibung through str_sNLs before escaping.
                    api_post.notes = c_UriStr(str_sNLs(Termin.Suchbegriff, Termin.Beschreibung, 0))
                    ' Address and phone data are added only for appointments linked to a document
                    ' of type "Auftrag" or "Wabericht" with a non-zero number; a missing order or
                    ' object row leaves those fields unset.
                    If (Termin.Belegart = "Auftrag" Or Termin.Belegart = "Wabericht") And Termin.BelegNr <> 0 Then
                        Dim Tab As New Tab_Auftrag(Termin.Belegart, Termin.BelegNr)
                        If Tab.NoMatch = False Then
                            api_post.street = Tab.ObjStrasse
                            api_post.zip = Tab.ObjSPLZ
                            api_post.city = Tab.ObjSOrt
                            api_post.lastname = Tab.ObjName1
                            api_post.phone = Tab.ObjTel1
                            ' The object row adds three contact fields: ObjTel2 and ObjTel3 go to
                            ' additional1 and additional2, ObjTel4 goes to email.
                            Dim TabO As New Tab_KdnObj(Tab.ObjID)
                            If TabO.NoMatch = False Then
                                api_post.additional1 = TabO.ObjTel2
                                api_post.additional2 = TabO.ObjTel3
                                api_post.email = TabO.ObjTel4
                            End If
                        End If
                    End If
                    erg = Me.Exp_Appointment_Post(Termin, api_post)
                Else
                    ' The PUT branch fills the same fields as the POST branch, so the two blocks
                    ' must be changed together.
                    Dim api_put As New eTermin.Appointment_Put
                    ' The PUT is addressed by eTerminExternalID, the value Exp_Appointment_Post
                    ' stored from the response's ID.
                    api_put.id = Termin.eTerminExternalID
                    api_put.start = c_UriStr(c_ExpDateTime(Termin.VonDatum, c_Time(Termin.VonZeit)))
                    api_put.end = c_UriStr(c_ExpDateTime(Termin.BisDatum, c_Time(Termin.BisZeit)))
                    ' calendarid comes from the row, not from iCalendarID; Exp_Appointment_Put
                    ' does not send it but writes it back to the row and hands it on if it falls
                    ' back to a POST.
                    api_put.calendarid = Termin.eTerminCalID
                    api_put.calendarname = c_UriStr(sCalendarName)
                    api_put.notes = c_UriStr(str_sNLs(Termin.Suchbegriff, Termin.Beschreibung, 0))
                    If (Termin.Belegart = "Auftrag" Or Termin.Belegart = "Wabericht") And Termin.BelegNr <> 0 Then
                        Dim Tab As New Tab_Auftrag(Termin.Belegart, Termin.BelegNr)
                        If Tab.NoMatch = False Then
                            api_put.street = Tab.ObjStrasse
                            api_put.zip = Tab.ObjSPLZ
                            api_put.city = Tab.ObjSOrt
                            api_put.lastname = Tab.ObjName1
                            api_put.phone = Tab.ObjTel1
                            Dim TabO As New Tab_KdnObj(Tab.ObjID)
                            If TabO.NoMatch = False Then
                                api_put.additional1 = TabO.ObjTel2
                                api_put.additional2 = TabO.ObjTel3
                                api_put.email = TabO.ObjTel4
                            End If
                        End If
                    End If
                    erg = Me.Exp_Appointment_Put(Termin, api_put)
                End If
            Next


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function


    ''' <summary>
    ''' Insert-Termin am eTermin
    ''' </summary>
    ''' <param name="termin">Termin</param>
    ''' <param name="post">POST-Object</param>
    ''' <returns></returns>
    Public Function Exp_Appointment_Post(termin As Query_Kalendertermine_eTermin_sync, post As eTermin.Appointment_Post) As pnToolsResult
        ' Sends the appointment as query parameters of a POST with an empty body and records the
        ' returned remote IDs on the local row.
        Dim erg As New pnToolsResult

        Try
            Dim Action As String
            Dim Param As String
            Dim resp As eTermin.apiResult

            Action = "appointment"
            ' start, end, calendarname and notes arrive already escaped from the caller; only
            ' address and contact fields are escaped here, so callers must pass those raw.
            Param = "?start=" & post.start & "&end=" & post.end & "&calendarid=" & post.calendarid & "&calendarname=" & post.calendarname & "&notes=" & post.notes &
                "&street=" & c_UriStr(post.street) & "&zip=" & c_UriStr(post.zip) & "&city=" & c_UriStr(post.city) & "&lastname=" & c_UriStr(post.lastname) & "&phone=" & c_UriStr(post.phone) &
                "&additional1=" & c_UriStr(post.additional1) & "&additional2=" & c_UriStr(post.additional2) & "&email=" & c_UriStr(post.email)

            ' The empty third argument is the JSON body; all data travels in the URL.
            resp = RestApi_Post(Action, Param, "")
            ' The response's ID becomes the external ID and its IID the eTerminID below; later
            ' PUTs use the first, DELETEs the second.
            Dim appresp As Appointment_Post_Resp = Appointment_Post_Resp.FromJson(resp.sContent)

            ' KalID links the sync record to the calendar row it belongs to.
            termin.KalID = termin.ID
            termin.eTerminExternalID = appresp.ID
            termin.eTerminID = appresp.IID
            ' "PN" marks the row as written by the local side, so the Null filter in
            ' Exp_Appointment no longer selects it.
            termin.eTerminSyncMaster = "PN"
            termin.eTerminSyncTime = Date.Now
            ' The calendar ID is kept on the row so later PUTs and a fallback POST reuse it.
            termin.eTerminCalID = post.calendarid
            termin.SaveSync()


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Update-Termin am eTermin
    ''' </summary>
    ''' <param name="termin">Termin</param>
    ''' <param name="put">PUT-Object</param>
    ''' <returns></returns>
    Public Function Exp_Appointment_Put(termin As Query_Kalendertermine_eTermin_sync, put As eTermin.Appointment_Put) As pnToolsResult
        Dim erg As New pnToolsResult

        Try
            Dim Action As String
            Dim Param As String
            Dim resp As eTermin.apiResult

            Action = "appointment"
            ' Unlike the POST, the PUT sends no calendarid or calendarname; the appointment is
            ' identified by id alone.
            Param = "?id=" & put.id & "&start=" & put.start & "&end=" & put.end & "&notes=" & put.notes &
                "&street=" & c_UriStr(put.street) & "&zip=" & c_UriStr(put.zip) & "&city=" & c_UriStr(put.city) & "&lastname=" & c_UriStr(put.lastname) & "&phone=" & c_UriStr(put.phone) &
                "&additional1=" & c_UriStr(put.additional1) & "&additional2=" & c_UriStr(put.additional2) & "&email=" & c_UriStr(put.email)

            ' RestApi_Put catches WebClient errors itself and returns them in ErrorMsg, which is
            ' why the result is checked below instead of relying on an exception.
            resp = RestApi_Put(Action, Param, "")
            Dim appresp As Appointment_Put_Resp = Appointment_Put_Resp.FromJson(resp.sContent)

            ' c_len serves as the condition, so any non-zero length of ErrorMsg counts as an
            ' error.
            If c_len(resp.ErrorMsg) Then
                ' A WebException for a missing resource carries "(404)" in its message, so the
                ' appointment is taken as gone remotely and created again; appresp.Status 404
                ' covers a 404 reported in the body.
                If resp.ErrorMsg Like "*(404)*" Or appresp.Status = 404 Then

                    ' The fallback POST carries only times, calendar and notes, all already
                    ' escaped as Exp_Appointment_Post expects; address and contact fields of the
                    ' PUT are not copied.
                    Dim post As New eTermin.Appointment_Post
                    post.start = put.start
                    post.end = put.end
                    post.calendarid = put.calendarid
                    post.calendarname = put.calendarname
                    post.notes = put.notes

                    ' Exp_Appointment_Post overwrites the row's external ID and eTerminID with the
                    ' newly returned remote IDs.
                    erg = Me.Exp_Appointment_Post(termin, post)

                Else
                    ' Other errors show a message box and leave the row unchanged, so its Null
                    ' marker makes Exp_Appointment select it again next run.
                    MsgBox(resp.ErrorMsg)
                End If
            Else
                ' On success only marker, sync time and calendar are updated; the remote IDs stay
                ' as they were.
                termin.eTerminSyncMaster = "PN"
                termin.eTerminSyncTime = Date.Now
                termin.eTerminCalID = put.calendarid
                termin.UpdateSync()
            End If


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Delete-Termin am eTermin
    ''' </summary>
    ''' <param name="mitarbNr">Mitarbeiter-Nr</param>
    ''' <returns></returns>
    Public Function Exp_Appointment_Del(mitarbNr As Integer) As pnToolsResult
        ' Sends a DELETE for each local row marked 'D' and switches its marker to "PN" once the
        ' remote side answers with status 200.
        Dim erg As New pnToolsResult
        Dim Action As String
        Dim sdate As Date
        Dim filter As String

        Try
            Action = "appointment"

            ' The window starts 100 years plus _SyncTage days before today, so rows whose dates
            ' were moved 100 years back, as the delete methods here do, still fall inside: with 7,
            ' a row dated 3 days ago and shifted back 100 years qualifies.
            sdate = Date.Today.AddYears(-100)
            sdate = sdate.AddDays(_SyncTage * -1)

            filter = ""
            If dbAdressen.IsMySQL Then
                ' Unlike the export filter, this one selects eTerminSyncMaster 'D'.
                filter = "MitarbeiterNr = " & mitarbNr & " And eTerminSyncMaster = 'D' and vonDatum >= " & c_MySQLDate(sdate)
            Else
                filter = "MitarbeiterNr = " & mitarbNr & " And eTerminSyncMaster = 'D' and vonDatum >= " & c_sqlDate(sdate)
            End If

            Dim TabK As New Query_Kalendertermine_eTermin_syncList(filter, "")

            For Each Termin In TabK.Items
                ' Rows without an eTerminID have no remote counterpart; they are skipped and keep
                ' their 'D' marker.
                If Termin.eTerminID <> "" Then
                    ' The DELETE is addressed by eTerminID, not by the external ID used for PUT.
                    Dim Param As String = "?appid=" & Termin.eTerminID
                    Dim resp As eTermin.apiResult = RestApi_Delete(Action, Param)
                    ' The DELETE response is read with the POST response type only to get its
                    ' Status.
                    Dim apiresp As Appointment_Post_Resp = Appointment_Post_Resp.FromJson(resp.sContent)
                    ' Status is compared with the text "200"; any other status, or a failed
                    ' request, leaves the row at 'D' so it is tried again on the next run.
                    If apiresp.Status = "200" Then
                        ' "PN" takes the row out of the 'D' filter, so the DELETE is not repeated.
                        Termin.eTerminSyncMaster = "PN"
                        Termin.eTerminSyncTime = Now
                        Termin.SaveSync()
                    End If
                End If
            Next


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Exportiert alle Sync-Vorgänge
    ''' </summary>
    ''' <param name="mitarbNr">Mitarbeiter Nummer</param>
    ''' <returns></returns>
    Public Function zExp_AppointmentSync(iCalendarID As Integer, mitarbNr As Integer) As pnToolsResult
        Dim erg As New pnToolsResult
        Dim Action As String
        Dim filter As String

        Try
            Action = "appointmentsync"

            filter = ""
            If dbAdressen.IsMySQL Then
                'Termine die älter als xx Tage sind, werden nicht mehr gesynct.
                filter = "MitarbeiterNr = " & mitarbNr & " and eTerminSyncMaster is Null and vonDatum >= " & c_MySQLDate(Date.Today.AddDays(_SyncTage * -1))
            Else
                'Termine die älter als xx Tage sind, werden nicht mehr gesynct.
                filter = "MitarbeiterNr = " & mitarbNr & " and eTerminSyncMaster is Null and vonDatum >= " & c_sqlDate(Date.Today.AddDays(_SyncTage * -1))
            End If

            ' Same selection as Exp_Appointment: rows with a Null marker within the last _SyncTage
            ' days.
            Dim TabK As New Query_Kalendertermine_eTermin_syncList(filter, "")

            For Each Termin In TabK.Items
                ' An empty eTerminID selects the AppointmentSync_Post type, any other value the
                ' AppointmentSync_Put type, mirroring the POST/PUT choice in Exp_Appointment.
                Select Case Termin.eTerminID
                    Case ""
                        Dim a1 As New eTermin.AppointmentSync_Post
                        a1.calendarid = Termin.eTerminCalID
                    Case Else
                        Dim a1 As New eTermin.AppointmentSync_Put
                        a1.calendarid = Termin.eTerminCalID
                End Select
            Next

            ' This second query selects the rows marked 'D' with no date limit, unlike the filter
            ' in Exp_Appointment_Del.
            TabK = New Query_Kalendertermine_eTermin_syncList("MitarbeiterNr = " & mitarbNr & " and eTerminSyncMaster = 'D'", "")


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Importiert alle Sync-Vorgänge
    ''' </summary>
    ''' <param name="Synctoken">Sync-Token</param>
    ''' <returns></returns>
    Public Function Imp_AppointmentSync_Get(Synctoken As String) As pnToolsResult
        ' Reads all remote changes since Synctoken in one call and routes each appointment by its
        ' SyncStatus.
        Dim erg As New pnToolsResult
        Dim Action As String
        Dim Param As String
        Dim resp As eTermin.apiResult
        Dim appresp As eTermin.AppointmentList

        Try
            Action = "appointmentsync"
            ' The token is appended to the query unescaped.
            Param = "?synctoken=" & Synctoken
            ' RestApi_Get stores the SyncToken response header right away, so the next "last" call
            ' starts after this batch even if processing below fails part way.
            resp = RestApi_Get(Action, Param, "")

            appresp = eTermin.AppointmentList.FromJson(resp.sContent)
            For Each appointm In appresp.Items

                Dim TabMA As New Tab_eTermin_Mitarb()
                ' The employee is found through the appointment's calendar; appointments of
                ' calendars without an active mapping are skipped entirely.
                TabMA.ReadByFilter("CalendarID = " & appointm.CalendarID, "")

                'Prüfen, ob SYnc für CalendarID aktiv ist.
                If TabMA.SyncAktiv Then
                    ' The local row is looked up by the remote appointment ID as text.
                    Dim TabK As New Query_Kalendertermine_eTermin_sync(c_str(appointm.ID))
                    Dim iMitarbNr As Integer = TabMA.MitarbNr

                    ' "I" and "U" are handled alike: the lookup, not the status, decides between
                    ' insert and update, so an update for an unknown appointment creates it.
                    Select Case appointm.SyncStatus
                        Case "I", "U"
                            If TabK.NoMatch Then
                                'Create-Termin in PN
                                If CDate(appointm.StartDateTime) >= _StartDate Then
                                    ' Only appointments starting on or after _StartDate are
                                    ' written; with _StartDate 7 days back, one that started 10
                                    ' days ago is ignored.
                                    Appointm2Termin_Insert(iMitarbNr, TabK, appointm)
                                End If
                            Else
                                'Update-Termin in PN
                                If CDate(appointm.StartDateTime) >= _StartDate Then
                                    Appointm2Termin_Update(iMitarbNr, TabK, appointm)
                                End If
                            End If

                        ' Deletions bypass the _StartDate check, Appointm2Termin_Delete leaves an
                        ' unmatched row alone, and SyncStatus values other than I, U and D are
                        ' ignored.
                        Case "D"
                            'Delete-Termin in PN
                            'Termin löschen von Kalendertermine/Serientermine und Exceptions
                            Appointm2Termin_Delete(TabK, appointm)
                    End Select
                End If
            Next

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Importiert alle Sync-Vorgänge
    ''' </summary>
    ''' <param name="appointm">Termin-Object</param>
    ''' <returns></returns>
    Public Function Imp_AppointmentSync_Get_IU(appointm As eTermin.Appointment) As pnToolsResult
        ' Single-appointment form of the insert/update branch: no _StartDate check and no
        ' SyncAktiv check, only an employee mapping is required.
        Dim erg As New pnToolsResult

        Try
            ' getMitarbNr maps the calendar to an employee; 0 or less means no mapping and the
            ' appointment is ignored.
            Dim iMitarbNr As Integer = Tab_eTermin_Mitarb.getMitarbNr(appointm.CalendarID)
            If iMitarbNr > 0 Then

                Dim TabK As New Query_Kalendertermine_eTermin_sync(c_str(appointm.ID))

                If TabK.NoMatch Then
                    Appointm2Termin_Insert(iMitarbNr, TabK, appointm)
                Else
                    Appointm2Termin_Update(iMitarbNr, TabK, appointm)
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function


    ''' <summary>
    ''' Importiert alle Sync-Vorgänge
    ''' </summary>
    ''' <param name="appointm">Termin-Object</param>
    ''' <returns></returns>
    Public Function Imp_AppointmentSync_Get_D(appointm As eTermin.Appointment) As pnToolsResult
        ' Single-appointment form of the delete branch; its body repeats Appointm2Termin_Delete
        ' step by step, so changes must be made in both places.
        Dim erg As New pnToolsResult

        Try

            ' The local row is looked up by the remote appointment ID as text; no employee mapping
            ' is needed for a deletion.
            Dim TabK As New Query_Kalendertermine_eTermin_sync(c_str(appointm.ID))

            If TabK.NoMatch = False Then
                ' The local row is kept, not removed: a note stamped with the deletion time is put
                ' in front of the existing description, separated by a blank line.
                Dim meldung As String = "Gelöscht " & Format(Date.Now, "dd.MM.yyyy HH:mm:ss") & " von eTermin Sync"
                TabK.Beschreibung = meldung & vbNewLine & vbNewLine & TabK.Beschreibung

                ' The document type and the three Melde date/time fields are cleared by setting
                ' them to the database null date.
                TabK.Belegart = ""
                TabK.MeldeDatumZeit = getDBNullDate()
                TabK.MeldeDatum = getDBNullDate()
                TabK.MeldeZeit = getDBNullDate()
                ' Dates later than 90 years ago are moved back 100 years; the guard stops a second
                ' deletion from moving them again. A date of last week ends up 100 years and a
                ' week ago, which is earlier than 90 years ago and stays put next time.
                If TabK.VonDatum > Date.Now.AddYears(-90) Then TabK.VonDatum = TabK.VonDatum.AddYears(-100)
                If TabK.BisDatum > Date.Now.AddYears(-90) Then TabK.BisDatum = TabK.BisDatum.AddYears(-100)
                ' TransferStatus 0 and a fresh LastUpdated are saved with the calendar row by
                ' UpdateKal.
                TabK.TransferStatus = 0
                TabK.LastUpdated = Date.Now
                TabK.UpdateKal()

                ' For a recurring appointment the series rows, found by KalID, and the exception
                ' rows, found by the GUID as text, are deleted too.
                If TabK.IsRecurring Then
                    TabK.IsRecurring = False

                    Dim TabS As New Tab_KalenderTermineSerie
                    TabS.DeleteByFilter("KalID = " & TabK.ID)

                    Dim TabE As New Tab_KalenderTermineSerieExceptions
                    TabE.DeleteByFilter("KalGUID = '" & c_GUID2Str(TabK.GUID) & "'")
                End If

                ' "eTermin" marks the change as coming from the remote side, so neither the Null
                ' filter of the export nor the 'D' filter of the deletion selects the row.
                TabK.eTerminCalID = c_str(appointm.CalendarID)
                TabK.eTerminSyncMaster = "eTermin"
                TabK.eTerminSyncTime = Date.Now
                TabK.UpdateSync()
            End If

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Importiert Termine vom eTermin
    ''' </summary>
    ''' <param name="mitarbNr">Mitarbeiter-Nummer</param>
    ''' <returns></returns>
    Public Function Imp_Appointment_Get(mitarbNr As Integer, calendarid As String, bycreationdate As Boolean) As pnToolsResult
        ' Reads every appointment of one calendar from _StartDate on and inserts or updates each
        ' locally; unlike the token import it never deletes and applies no date check of its own.
        Dim erg As New pnToolsResult
        Dim Action As String
        Dim ParStartDate As String
        Dim Param As String
        Dim resp As eTermin.apiResult
        Dim appresp As eTermin.AppointmentList

        Try
            Action = "appointment"
            ' The start date goes out as "yyyy-MM-dd" and is URI-escaped.
            ParStartDate = _StartDate.ToString("yyyy-MM-dd")
            Param = "?calendarid=" & calendarid & "&start=" & c_UriStr(ParStartDate)
            If bycreationdate Then
                Param &= "&bycreationdate=true"
            End If
            ' The employee number is the file suffix, so debug files of different employees do not
            ' overwrite each other.
            resp = RestApi_Get(Action, Param, c_str(mitarbNr))

            appresp = eTermin.AppointmentList.FromJson(resp.sContent)
            For Each appointm In appresp.Items

                ' A row matched by the remote ID is updated, otherwise a new local appointment is
                ' created; the employee comes from the caller, not from the calendar mapping.
                Dim TabK As New Query_Kalendertermine_eTermin_sync(c_str(appointm.ID))

                If TabK.NoMatch Then
                    'Create-Termin in PN
                    Appointm2Termin_Insert(mitarbNr, TabK, appointm)
                Else
                    'Update-Termin in PN
                    Appointm2Termin_Update(mitarbNr, TabK, appointm)
                End If
            Next

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function


    ''' <summary>
    ''' INSERT Appointment-Object in PN-Kalender.
    ''' </summary>
    ''' <param name="appointm">Appointment-Object</param>
    ''' <returns></returns>
    Public Function Appointm2Termin_Insert(mitarbNr As Integer, termin As Query_Kalendertermine_eTermin_sync, appointm As eTermin.Appointment) As pnToolsResult
        ' Writes a new local calendar row and then its sync record; with mitarbNr 0 nothing is
        ' written and erg is returned untouched.
        Dim erg As New pnToolsResult

        Try

            If mitarbNr <> 0 Then
                termin.MitarbeiterNr = mitarbNr

                termin.KzAufgabe = False
                termin.LastUpdatedUser = "eTermin sync"
                ' LastUpdated takes the remote creation time rounded by c_DateRoundSec, not the
                ' time of the import.
                termin.LastUpdated = c_DateRoundSec(appointm.CreationDate)
                ' Date and time are stored separately: the date part through c_DateOnly, the time
                ' parsed from the same text by c_timeFromStr.
                termin.VonDatum = c_DateOnly(CDate(appointm.StartDateTime))
                termin.VonZeit = c_timeFromStr(appointm.StartDateTime)
                termin.BisDatum = c_DateOnly(CDate(appointm.EndDateTime))
                termin.BisZeit = c_timeFromStr(appointm.EndDateTime)
                ' Notes longer than 50 characters fill both fields: 80 characters give Suchbegriff
                ' the first 50 and Beschreibung all 80. Shorter notes leave Beschreibung as the
                ' row held it.
                termin.Suchbegriff = Left(appointm.Notes, 50)
                If Len(appointm.Notes) > 50 Then termin.Beschreibung = appointm.Notes

                ' The remote contact address is joined to the description through str_sNLNLs; this
                ' happens on insert only, not in Appointm2Termin_Update.
                termin.Beschreibung = str_sNLNLs(termin.Beschreibung, appointm.GetAdresse(), 0)
                termin.InsertKal()
                ' The calendar row is inserted first, and its ID is then copied into KalID so the
                ' sync record points at it.
                Dim KalID As Integer = termin.ID
                termin.KalID = KalID
                termin.eTerminCalID = c_str(appointm.CalendarID)
                termin.eTerminSyncMaster = "eTermin"
                termin.eTerminSyncTime = Date.Now
                ' eTerminID receives the remote ID and eTerminExternalID the remote ExternalID.
                termin.eTerminID = appointm.ID
                termin.eTerminExternalID = appointm.ExternalID
                termin.InsertSync()
            End If


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' UPDATE Appointment-Object in PN-Kalender.
    ''' </summary>
    ''' <param name="appointm">Appointment-Object</param>
    ''' <returns></returns>
    Public Function Appointm2Termin_Update(mitarbNr As Integer, termin As Query_Kalendertermine_eTermin_sync, appointm As eTermin.Appointment) As pnToolsResult
        ' Same date, time and notes mapping as Appointm2Termin_Insert; the address is not appended
        ' and eTerminID is not touched.
        Dim erg As New pnToolsResult

        Try
            termin.LastUpdatedUser = "eTermin sync"
            termin.LastUpdated = c_DateRoundSec(appointm.CreationDate)
            termin.VonDatum = c_DateOnly(CDate(appointm.StartDateTime))
            termin.VonZeit = c_timeFromStr(appointm.StartDateTime)
            termin.BisDatum = c_DateOnly(CDate(appointm.EndDateTime))
            termin.BisZeit = c_timeFromStr(appointm.EndDateTime)
            termin.Suchbegriff = Left(appointm.Notes, 50)
            ' With notes of 50 characters or fewer, the existing description, including an address
            ' appended on insert, stays as it was.
            If Len(appointm.Notes) > 50 Then termin.Beschreibung = appointm.Notes
            ' The employee is overwritten with the caller's value on every update.
            termin.MitarbeiterNr = mitarbNr
            termin.UpdateKal()
            Dim KalID As Integer = termin.ID
            termin.eTerminCalID = c_str(appointm.CalendarID)
            termin.eTerminSyncMaster = "eTermin"
            termin.eTerminSyncTime = Date.Now
            termin.eTerminExternalID = appointm.ExternalID
            ' UpdateSync writes the remote calendar, the external ID and the "eTermin" marker to
            ' the sync record.
            termin.UpdateSync()


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function


    ''' <summary>
    ''' Delete Appointment-Object in PN-Kalender.
    ''' </summary>
    ''' <param name="appointm">Appointment-Object</param>
    ''' <returns></returns>
    Public Function Appointm2Termin_Delete(termin As Query_Kalendertermine_eTermin_sync, appointm As eTermin.Appointment) As pnToolsResult
        ' Same soft-delete steps as Imp_AppointmentSync_Get_D, applied to a row the caller already
        ' looked up.
        Dim erg As New pnToolsResult

        Try

            If termin.NoMatch = False Then
                Dim meldung As String = "Gelöscht " & Format(Date.Now, "dd.MM.yyyy HH:mm:ss") & " von eTermin Sync"
                termin.Beschreibung = meldung & vbNewLine & vbNewLine & termin.Beschreibung

                termin.Belegart = ""
                termin.MeldeDatumZeit = getDBNullDate()
                termin.MeldeDatum = getDBNullDate()
                termin.MeldeZeit = getDBNullDate()
                ' Same 90/100-year rule as in Imp_AppointmentSync_Get_D.
                If termin.VonDatum > Date.Now.AddYears(-90) Then termin.VonDatum = termin.VonDatum.AddYears(-100)
                If termin.BisDatum > Date.Now.AddYears(-90) Then termin.BisDatum = termin.BisDatum.AddYears(-100)
                termin.TransferStatus = 0
                termin.LastUpdated = Date.Now
                termin.UpdateKal()

                If termin.IsRecurring Then
                    termin.IsRecurring = False

                    Dim TabS As New Tab_KalenderTermineSerie
                    TabS.DeleteByFilter("KalID = " & termin.ID)

                    Dim TabE As New Tab_KalenderTermineSerieExceptions
                    TabE.DeleteByFilter("KalGUID = '" & c_GUID2Str(termin.GUID) & "'")
                End If

                ' The row is stamped "eTermin" and takes the calendar ID of the remote deletion.
                termin.eTerminCalID = c_str(appointm.CalendarID)
                termin.eTerminSyncMaster = "eTermin"
                termin.eTerminSyncTime = Date.Now
                termin.UpdateSync()
            End If


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function


    ''' <summary>
    ''' Read Calender in eTermin
    ''' </summary>
    ''' <returns></returns>
    Public Function Imp_Calender_Get(calendarid As Integer) As pnToolsResult
        ' Reads one or all remote calendars and mirrors their IDs and names into the local
        ' calendar table.
        Dim erg As New pnToolsResult
        Dim Action As String
        Dim Param As String
        Dim resp As eTermin.apiResult
        Dim calenders As List(Of eTermin.Calender_Get_Resp.CalendarItem)
        Dim TabC As Tab_eTermin_Calendar

        Try
            Action = "calendar"
            Param = ""
            ' 0 means no filter: the URL is then just the base followed by "calendar".
            If calendarid <> 0 Then
                Param &= "?calendarid=" & calendarid
            End If

            resp = RestApi_Get(Action, Param, "")

            calenders = New List(Of eTermin.Calender_Get_Resp.CalendarItem)
            ' Default options (Nothing) make System.Text.Json match names case-sensitively against
            ' CalendarItem; empty or non-JSON content throws, and the Catch turns that into
            ' ErrorMsg.
            calenders = JsonSerializer.Deserialize(Of List(Of eTermin.Calender_Get_Resp.CalendarItem))(resp.sContent, Nothing)

            ' A non-zero Count counts as True; an empty list leaves the table as it was and isOK
            ' unset.
            If calenders.Count Then
                TabC = New Tab_eTermin_Calendar()
                ' DeleteByFilter runs with an empty filter before the list is written; the loop
                ' still looks each calendar up and updates instead of inserting when a row exists.
                TabC.DeleteByFilter("")
                For Each calender In calenders
                    TabC = New Tab_eTermin_Calendar(calender.CalendarID)
                    If TabC.NoMatch Then
                        TabC.CalendarID = calender.CalendarID
                        TabC.CalendarName = calender.CalendarName
                        TabC.Insert()
                    Else
                        TabC.CalendarName = calender.CalendarName
                        TabC.Update()
                    End If
                Next
                ' isOK is set only after every calendar was written; an exception in the loop
                ' skips it.
                erg.isOK = True
            End If


        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Signed GET through WebClient; HTTP error statuses throw, so a failure returns ErrorMsg with
    ''' sContent unset, and callers must check ErrorMsg.
    ''' </summary>
    Public Function RestApi_Get(sAction As String, sPar As String, Optional sFileZus As String = "") As apiResult
        Dim erg As New apiResult

        Try
            Dim url As String
            Dim resp As String

            ' The URL is plain concatenation: a base ending in "/api/", action "appointment" and
            ' "?calendarid=5" give ".../api/appointment?calendarid=5".
            url = _BasisUrl & sAction & sPar

            ' A new GUID per request is the salt; the signature is the Base64 text of HMAC-SHA256
            ' over the salt keyed with the private key, and salt, signature and public key travel
            ' as headers.
            Dim salt As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Dim hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            ' Using disposes the WebClient after each call; WebClient throws a WebException for
            ' 4xx and 5xx statuses, which the Catch turns into ErrorMsg.
            Using client = New WebClient()
                client.Encoding = Encoding.UTF8
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers(HttpRequestHeader.Accept) = "application/json"
                client.Headers.Add("publickey", _publicKey)
                client.Headers.Add("salt", salt)
                client.Headers.Add("signature", signature)

                ' DownloadString decodes the body with client.Encoding, set to UTF-8 above.
                resp = client.DownloadString(url)
                erg.sContent = resp

                If _debugInfos Then
                    ' File names combine action, method and sFileZus, e.g.
                    ' "etermin_appointment_get12_url.txt" for employee 12; a later call with the
                    ' same names overwrites them.
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_get" & sFileZus & "_url.txt", url, False)
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_get" & sFileZus & "_Resp.json", erg.sContent, False)
                End If

                ' Only a GET whose response carries a SyncToken header (appointmentsync) replaces
                ' the stored sync token.
                Dim sSynctoken As String = c_str(client.ResponseHeaders.Item("SyncToken"))
                If c_len(sSynctoken) Then Tab_Stdrdwerte.SetWert("eTermin_LastSynctoken", sSynctoken)

            End Using

        Catch ex As Exception
            ' Action and query go to msgError as context for the report.
            msgError(ex, sAction & sPar)
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Signed POST with sJson as body; headers and error handling match RestApi_Get, but no sync
    ''' token is read.
    ''' </summary>
    Public Function RestApi_Post(sAction As String, sPar As String, sJson As String) As apiResult
        Dim erg As New apiResult

        Try
            Dim url As String
            Dim resp As String

            url = _BasisUrl & sAction & sPar

            Dim salt As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Dim hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            Using client = New WebClient()
                client.Encoding = Encoding.UTF8
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers(HttpRequestHeader.Accept) = "application/json"
                client.Headers.Add("publickey", _publicKey)
                client.Headers.Add("salt", salt)
                client.Headers.Add("signature", signature)

                ' UploadString with "POST" sends sJson even when it is empty, as the appointment
                ' calls do.
                resp = client.UploadString(url, "POST", sJson)
                erg.sContent = resp

                If _debugInfos Then
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_post_url.txt", url, False)
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_post_Resp.json", erg.sContent, False)
                    ' Len serves as the condition, so the request body is written only when
                    ' non-empty.
                    If Len(sJson) Then File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_post_Req.json", sJson, False)
                End If
            End Using

        Catch ex As Exception
            msgError(ex, sAction & sPar)
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Signed PUT; same pattern as RestApi_Post.
    ''' </summary>
    Public Function RestApi_Put(sAction As String, sPar As String, Optional sJson As String = "") As apiResult
        Dim erg As New apiResult

        Try
            Dim url As String
            Dim resp As String

            url = _BasisUrl & sAction & sPar

            Dim salt As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Dim hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            Using client = New WebClient()
                client.Encoding = Encoding.UTF8
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers(HttpRequestHeader.Accept) = "application/json"
                client.Headers.Add("publickey", _publicKey)
                client.Headers.Add("salt", salt)
                client.Headers.Add("signature", signature)

                ' A 404 here throws a WebException whose message Exp_Appointment_Put searches for
                ' "(404)".
                resp = client.UploadString(url, "PUT", sJson)
                erg.sContent = resp

                If _debugInfos Then
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_put_url.txt", url, False)
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_put_Resp.json", erg.sContent, False)
                    If Len(sJson) Then File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_put_Req.json", sJson, False)
                End If
            End Using

        Catch ex As Exception
            msgError(ex, sAction & sPar)
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Signed DELETE; the response body carries the status that Exp_Appointment_Del checks.
    ''' </summary>
    Public Function RestApi_Delete(sAction As String, sPar As String) As apiResult
        Dim erg As New apiResult

        Try
            Dim url As String
            Dim resp As String

            url = _BasisUrl & sAction & sPar

            Dim salt As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Dim hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            Using client = New WebClient()
                client.Encoding = Encoding.UTF8
                client.Headers(HttpRequestHeader.ContentType) = "application/json"
                client.Headers(HttpRequestHeader.Accept) = "application/json"
                client.Headers.Add("publickey", _publicKey)
                client.Headers.Add("salt", salt)
                client.Headers.Add("signature", signature)

                ' UploadString with the method "DELETE" sends the request with an empty string as
                ' body.
                resp = client.UploadString(url, "DELETE", "")
                erg.sContent = resp

                If _debugInfos Then
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_del_url.txt", url, False)
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_del_Resp.json", erg.sContent, False)
                End If
            End Using

        Catch ex As Exception
            msgError(ex, sAction & sPar)
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Formats a date, optionally with hours and minutes, as the date-time text sent to the API.
    ''' </summary>
    Public Function c_ExpDateTime(dDate As Date, Optional dTime As Date = Nothing) As String
        Dim erg As String

        Try
            ' Nothing for a Date is its default value, Date.MinValue at midnight, so a dTime equal
            ' to that counts as missing and only the date is returned.
            If dTime = Nothing Then
                erg = dDate.ToString("yyyy-MM-dd")
            Else
                ' HH gives a 24-hour clock: a time of 14:05 yields the date, a space and "14:05";
                ' seconds are dropped.
                erg = dDate.ToString("yyyy-MM-dd") & " " & dTime.ToString("HH:mm")
            End If

        Catch ex As Exception

        End Try

        Return erg
    End Function

    ''' <summary>
    ''' HttpClient does not throw on an error status, so an error body lands in sContent like a
    ''' normal response. Failures are logged through msgError.
    ''' </summary>
    Public Async Function zRestApi_GetAsync(sAction As String, sPar As String) As Task(Of apiResult)
        Dim erg As New apiResult

        Try
            Dim url As String

            url = _BasisUrl & sAction & sPar

            Dim salt As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Dim hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            Using Client = New HttpClient()
                ' Erstellen des HTTP-Clienten
                Client.DefaultRequestHeaders.Accept.Clear()
                Client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                Client.DefaultRequestHeaders.Add("publickey", _publicKey)
                Client.DefaultRequestHeaders.Add("salt", salt)
                Client.DefaultRequestHeaders.Add("signature", signature)

                ' Senden der GET-Anfrage
                Dim response As HttpResponseMessage = Await Client.GetAsync(url)

                ' Lesen der Antwort
                erg.sContent = Await response.Content.ReadAsStringAsync()

                If _debugInfos Then
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_get_url.txt", url, False)
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_get_Resp.json", erg.sContent, False)
                End If

                ' HttpResponseHeaders lookups ignore case, so "Synctoken" also finds a SyncToken
                ' header; only its first value is stored.
                Dim sSynctoken As IEnumerable(Of String) = Nothing
                If response.Headers.TryGetValues("Synctoken", sSynctoken) Then
                    Tab_Stdrdwerte.SetWert("eTermin_LastSynctoken", sSynctoken.First())
                End If

            End Using

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Async POST with sJson as UTF-8 JSON body; headers, signing and result handling follow
    ''' zRestApi_GetAsync.
    ''' </summary>
    Public Async Function zRestApi_PostAsync(sAction As String, sPar As String, sJson As String) As Task(Of apiResult)
        Dim erg As New apiResult

        Try
            Dim url As String

            url = _BasisUrl & sAction & sPar

            Dim salt As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Dim hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            Using Client = New HttpClient()
                ' Erstellen des HTTP-Clienten
                Client.DefaultRequestHeaders.Accept.Clear()
                Client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                Client.DefaultRequestHeaders.Add("publickey", _publicKey)
                Client.DefaultRequestHeaders.Add("salt", salt)
                Client.DefaultRequestHeaders.Add("signature", signature)

                ' Erstellen des Anforderungsinhalts
                Using content As New StringContent(sJson, Encoding.UTF8, "application/json")

                    ' Senden der POST-Anfrage
                    Dim response As HttpResponseMessage = Await Client.PostAsync(url, content)

                    ' Lesen der Antwort
                    erg.sContent = Await response.Content.ReadAsStringAsync()

                    If _debugInfos Then
                        File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_get_url.txt", url, False)
                        File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_get_Resp.json", erg.sContent, False)
                    End If
                End Using
            End Using

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Async PUT with JSON body; the Using blocks dispose the StringContent and the HttpClient
    ''' after the response is read.
    ''' </summary>
    Public Async Function zRestApi_PutAsync(sAction As String, sPar As String, sJson As String) As Task(Of apiResult)
        Dim erg As New apiResult

        Try
            Dim url As String

            url = _BasisUrl & sAction & sPar

            Dim salt As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Dim hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            Using Client = New HttpClient()
                ' Erstellen des HTTP-Clienten
                Client.DefaultRequestHeaders.Accept.Clear()
                Client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                Client.DefaultRequestHeaders.Add("publickey", _publicKey)
                Client.DefaultRequestHeaders.Add("salt", salt)
                Client.DefaultRequestHeaders.Add("signature", signature)

                ' Erstellen des Anforderungsinhalts
                Using content As New StringContent(sJson, Encoding.UTF8, "application/json")

                    ' Senden der PUT-Anfrage
                    Dim response As HttpResponseMessage = Await Client.PutAsync(url, content)

                    ' Lesen der Antwort
                    erg.sContent = Await response.Content.ReadAsStringAsync()

                    If _debugInfos Then
                        File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_put_url.txt", url, False)
                        File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_put_Resp.json", erg.sContent, False)
                    End If
                End Using
            End Using

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Async DELETE without body; same headers and result handling as the other async variants.
    ''' </summary>
    Public Async Function zRestApi_DeleteAsync(sAction As String, sPar As String) As Task(Of apiResult)
        Dim erg As New apiResult

        Try
            Dim url As String

            url = _BasisUrl & sAction & sPar

            Dim salt As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Dim hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            Using Client = New HttpClient()
                ' Erstellen des HTTP-Clienten
                Client.DefaultRequestHeaders.Accept.Clear()
                Client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                Client.DefaultRequestHeaders.Add("publickey", _publicKey)
                Client.DefaultRequestHeaders.Add("salt", salt)
                Client.DefaultRequestHeaders.Add("signature", signature)

                ' Senden der Delete-Anfrage
                Dim response As HttpResponseMessage = Await Client.DeleteAsync(url)

                ' Lesen der Antwort
                erg.sContent = Await response.Content.ReadAsStringAsync()

                If _debugInfos Then
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_get_url.txt", url, False)
                    File_WriteAllText(cEinst.PathTemp & "\etermin_" & sAction & "_get_Resp.json", erg.sContent, False)
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
            erg.ErrorMsg = ex.Message
        End Try

        Return erg
    End Function

    ''' <summary>
    ''' Signed GET of appointmentsync for the given token; EnsureSuccessStatusCode throws
    ''' HttpRequestException on a non-success status, which the Catch reports, and the decoded JSON
    ''' stays in a local.
    ''' </summary>
    Public Async Function Test_AppointmentSync_Get_async(sSyncToken As String, sBodyJson As String) As Task
        Try

            ' The token is appended unescaped, as in Imp_AppointmentSync_Get.
            Dim aUrl As String = _BasisUrl & "appointmentsync?synctoken=" & sSyncToken
            Dim aNonce As String = Guid.NewGuid().ToString()

            ' Berechnen des Signature
            Using hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(_privateKey))
                ' Here the HMAC object is disposed by its Using block, unlike in the RestApi
                ' methods.
                Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(aNonce))
                Dim aSignature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

                'Aufruf der Rest-Api
                Using client = New HttpClient()
                    client.DefaultRequestHeaders.Add("publickey", _publicKey)
                    client.DefaultRequestHeaders.Add("salt", aNonce)
                    client.DefaultRequestHeaders.Add("signature", aSignature)

                    ' ResponseContentRead makes GetAsync complete only after the whole body is
                    ' buffered.
                    Dim httpResponseMessage As HttpResponseMessage = Await client.GetAsync(aUrl, HttpCompletionOption.ResponseContentRead)
                    httpResponseMessage.EnsureSuccessStatusCode()
                    Dim bResponse As Byte() = Await httpResponseMessage.Content.ReadAsByteArrayAsync()

                    ' The bytes are decoded as UTF-8 regardless of any charset the response
                    ' declares.
                    Dim sJsonResp As String = Encoding.UTF8.GetString(bResponse)

                End Using
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' Plain HttpClient GET: the relative "endpoint" is resolved against BaseAddress, a bearer
    ''' header is sent, and the body or the status code is written to the console.
    ''' </summary>
    Public Async Function Test_HoleDatenVonApi() As Task

        'Die System.Net.Http.HttpClient-Klasse verwenden: Um Daten von einer API abzurufen, können Sie die System.Net.Http.HttpClient-Klasse verwenden, um HTTP-Requests an die API zu senden und die Antworten zu verarbeiten.
        'Die API-Anfrage senden: Erstellen Sie am besten eine Instanz von HttpClient, um eine HTTP-Anfrage an die Ziel-API zu senden. Geben Sie dabei die entsprechende URL und eventuell weitere Parameter an.

        ' Erstellen des HttpClient
        Using Client As New HttpClient()
            ' Konfigurieren des Request-Endpunkts
            Client.BaseAddress = New Uri("https://beispiel.de")

            ' Den Accept-Header für JSON-Inhalte festlegen
            Client.DefaultRequestHeaders.Accept.Clear()
            Client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            ' Falls erforderlich, können Sie auch Header hinzufügen:
            Client.DefaultRequestHeaders.Add("Authorization", "Bearer Ihr-API-Token")
            ' Only HttpRequestException is caught; other exceptions propagate to the awaiting
            ' caller.
            Try
                ' GET-Request senden und die Antwort erhalten
                Dim response As HttpResponseMessage = Await Client.GetAsync("endpoint")

                ' Prüfen, ob der Request erfolgreich war
                If response.IsSuccessStatusCode Then
                    ' Die Antwortdaten als String lesen
                    Dim responseData As String = Await response.Content.ReadAsStringAsync()

                    ' Die erhaltenen Daten verarbeiten
                    Console.WriteLine("Erfolgreich! Antwort: " & responseData)

                Else
                    Console.WriteLine("Fehler! Statuscode: " & response.StatusCode)
                End If
            Catch ex As HttpRequestException
                Console.WriteLine("Netzwerkfehler: " & ex.Message)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Posts three form fields as application/x-www-form-urlencoded with the same salt and
    ''' signature headers as the REST methods; there is no Catch, so the HttpRequestException from
    ''' EnsureSuccessStatusCode faults the returned task.
    ''' </summary>
    Public Async Function Test_SendContactAsync() As Task
        ' Daten für den Request zusammenstellen
        Dim publickey As String = "<PUBLIC-KEY>"
        Dim privatekey As String = "<PRIVATE-KEY>"

        ' Zufällige Daten und Signature erstellen
        Dim salt As String = Guid.NewGuid().ToString()

        ' Berechnen des Signature
        Using hmacsha256 As New HMACSHA256(Encoding.UTF8.GetBytes(privatekey))
            Dim hash As Byte() = hmacsha256.ComputeHash(Encoding.UTF8.GetBytes(salt))
            Dim signature As String = Convert.ToBase64String(hash) ' Base64-kodierte String

            ' HttpClient erstellen
            Using client As New HttpClient

                ' Publickey, salt und signature als Headerdaten setzen
                client.DefaultRequestHeaders.Add("publickey", publickey)
                client.DefaultRequestHeaders.Add("salt", salt)
                client.DefaultRequestHeaders.Add("signature", signature)
                ' FormUrlEncodedContent escapes these keys and values itself.
                Dim postdata As New Dictionary(Of String, String) From {
                    {"email", "email@example.com"},
                    {"firstname", "Max"},
                    {"lastname", "Mustermann"}
                }

                ' Daten als HTTP-Formatierte Daten senden (Post)
                Dim content As New FormUrlEncodedContent(postdata)

                ' Request starten
                Dim response As HttpResponseMessage = Await client.PostAsync("https://etermin.net", content)

                ' Bytes der Antwort empfangen
                response.EnsureSuccessStatusCode()
                Dim bResponse() As Byte = Await response.Content.ReadAsByteArrayAsync()

                ' Bytes in JSON-String formatieren
                Dim sJsonResp As String = Encoding.UTF8.GetString(bResponse)
            End Using
        End Using
    End Function


End Class
