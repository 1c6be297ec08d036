' Two-way synchronisation between the employee appointment records and each employee's Google
' Calendar. It runs through the Google Calendar v3 client library with per-employee OAuth tokens.
' The public shared entry points create an instance (which loads the client credentials and token
' folder) and then call Sync_Mitarb per employee. Sync_Mitarb opens a CalendarService, imports
' Google changes, exports local changes, stores the sync start time and finally removes Google
' events for selected local records. Conflicts are decided by comparing the record's LastUpdated
' with the event's Updated, rounded to seconds. GoogleSyncMaster is set to "Google" or "PN" by
' whichever side last wrote. Option Compare Text makes the status comparisons and the Like pattern
' below case-insensitive.
Option Compare Text

#Region "Imports"
Imports System.IO
Imports System.Threading
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Auth.OAuth2.Flows
Imports Google.Apis.Auth.OAuth2.Responses
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Util.Store
Imports Google.Apis.Services
Imports Google.Apis.Auth
#End Region

Public Class Cmd14_GoogleCal
    ''' <summary>
    ''' Key handed to str_Entschluesseln in the constructor to decrypt the stored client ID and
    ''' client secret.
    ''' </summary>
    Const KriptKey As String = "GoogleCalPasswd"
    Const APP_NAME As String = "PN Handwerk"
    Const SCOPE_EVENTS_OWNED As String = "https://www.googleapis.com/auth/calendar.events.owned"

    ''' <summary>
    ''' OAuth client credentials used by both getToken and openCalenderService; they stay empty if
    ''' decryption or the constructor fails, and getToken then does nothing.
    ''' </summary>
    Private mClientID = String.Empty
    Private mClientSecret = String.Empty
    ''' <summary>
    ''' Absolute folder for the FileDataStore token files, always ending in a backslash so
    ''' GoogleCal_GetToken can append a file name directly.
    ''' </summary>
    Private mStrDataStore = String.Empty

    ''' <summary>
    ''' When True, recurring events and recurring local records are included in import, export and
    ''' delete passes; set only by GoogleCal_Sync.
    ''' </summary>
    Private mMitSerien = False
    ''' <summary>
    ''' Setting that allows Sync_Mitarb_impEvents to use the stored per-employee sync token for
    ''' incremental reads instead of a date filter.
    ''' </summary>
    Private mGoogleCal_NextSyncToken = False

    ''' <summary>
    ''' Reads all per-instance settings; on any exception the error is shown and the object is left
    ''' with whatever fields were already filled.
    ''' </summary>
    Sub New()
        Const cFuncName As String = "New()"
        Try
            mClientID = str_Entschluesseln(Tab_Stdrdwerte.GetWert("GoogleCal_ClientID"), KriptKey)
            mClientSecret = str_Entschluesseln(Tab_Stdrdwerte.GetWert("GoogleCal_ClientSecret"), KriptKey)
            DB_Check_Init("ADRESSEN")
            ' A configured UNC data path takes precedence; otherwise the token folder sits next to
            ' the Adressen database, which DB_Check_Init must have opened first.
            If c_len(cEinst.UNC_PathDaten) <> 0 Then
                mStrDataStore = Path.Combine(cEinst.UNC_PathDaten, "Google\")
            Else
                mStrDataStore = dbAdressen.PathMDB & "Google\"
            End If
            mGoogleCal_NextSyncToken = Tab_Stdrdwerte.getBool("GoogleCal_NextSyncToken")
        Catch ex As Exception
            msgError(ex, cFuncName)
        End Try
    End Sub
    ''' <summary>
    ''' Synchronises one employee with a one-day window (iTageZurueck = 1), which bounds both the
    ''' imported events and the exported records to dates from yesterday onward.
    ''' </summary>
    Public Shared Function Test(iMitarbNr As Integer) As pnToolsResult
        Dim cFuncName As String = "Test(MitarbNr=" & iMitarbNr & ")"
        Dim retval As New pnToolsResult

        Dim ActionText As String = ""

        Try
            Dim objGCal As New Cmd14_GoogleCal
            Dim mitarb = New Tab_Mitarb(iMitarbNr)
            If mitarb.NoMatch = False Then

                If mitarb.GoogleCalLastSyncTime < Now.AddDays(-14) Then
                    objGCal.Sync_Mitarb(mitarb, 1)
                Else
                    objGCal.Sync_Mitarb(mitarb, 1)
                End If

            Else
                retval.ErrorMsg = "Mitarbeiter-Nr " & iMitarbNr & " nicht vorhanden!"
            End If

            retval.par2 = ActionText
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Forces a fresh interactive authorization for one employee by deleting the cached token file
    ''' before calling getToken.
    ''' </summary>
    Public Shared Function GoogleCal_GetToken(iMitarbNr As Integer) As pnToolsResult
        Dim cFuncName As String = "GoogleCal_GetToken(MitarbNr=" & iMitarbNr & ")"
        Dim retval As New pnToolsResult

        Dim ActionText As String = ""

        Try
            Dim objGCal As New Cmd14_GoogleCal
            ProBar1_set("Get Token ... ", 1, 2)

            Dim mitarb = New Tab_Mitarb(iMitarbNr)
            If mitarb.NoMatch = False Then
                ' FileDataStore names its files after the stored type's full name plus "-" and the
                ' key, and getToken uses the employee's calendar e-mail as that key, so this is
                ' the cached token of exactly this employee.
                Dim strFile = objGCal.mStrDataStore & "Google.Apis.Auth.OAuth2.Responses.TokenResponse-" & mitarb.GoogleCalEmail
                File_Delete(strFile)
                retval = objGCal.getToken(mitarb)
            Else
                retval.ErrorMsg = "Mitarbeiter-Nr " & iMitarbNr & " nicht vorhanden!"
            End If

            retval.par2 = ActionText
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Obtains OAuth tokens for the employee and copies them into the employee record. If no cached
    ''' token file exists, AuthorizeAsync runs the user consent flow. The result is isOK only when
    ''' both the refresh and access token are non-empty.
    ''' </summary>
    Private Function getToken(mitarb As Tab_Mitarb) As pnToolsResult
        Dim cFuncName As String = "getToken(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Try
            ' Without both client values nothing happens and the result is returned with isOK
            ' False and no error message.
            If Len(mClientID) > 0 And Len(mClientSecret) > 0 Then
                Dim objClientSecrets = New ClientSecrets With {
                    .ClientId = mClientID,
                    .ClientSecret = mClientSecret
                }
                ' The True argument makes the path absolute instead of relative to the user's
                ' application data folder.
                Dim objDataStore = New FileDataStore(mStrDataStore, True)

                ' .Result blocks the calling thread until authorization completes, which can
                ' include waiting for the user in the browser.
                Dim mCredential = GoogleWebAuthorizationBroker.AuthorizeAsync(objClientSecrets, {CalendarService.Scope.CalendarEvents}, mitarb.GoogleCalEmail, CancellationToken.None, objDataStore).Result

                Dim clientInitializer = New BaseClientService.Initializer() With {
                        .HttpClientInitializer = mCredential,
                        .ApplicationName = APP_NAME
                    }

                ' Create CalendarService.
                Dim mCalendarService = New CalendarService(clientInitializer)

                Dim strRefresh_Token As String = mCredential.Token.RefreshToken
                Dim strToken As String = mCredential.Token.AccessToken
                ' Expiry is measured from now: ExpiresInSeconds = 3600 gives an end time one hour
                ' later, and openCalenderService requests a new token once that time has passed.
                Dim dtTokenEndTime As Date = DateAdd(DateInterval.Second, CDbl(mCredential.Token.ExpiresInSeconds), Now())

                If Len(strRefresh_Token) > 0 And Len(strToken) > 0 Then
                    mitarb.GoogleCalReToken = strRefresh_Token
                    mitarb.GoogleCalToken = strToken
                    mitarb.GoogleCalTokenEndTime = dtTokenEndTime
                    ' Version 2 plus a non-empty refresh token is what GoogleCal_Sync requires to
                    ' include the employee.
                    mitarb.GoogleCalVersion = 2
                    mitarb.Update()
                    retval.isOK = True
                Else
                    retval.ErrorMsg = "Token konnte nicht ermittelt werden!"
                End If
            End If

            ProBar1_set("Get Token ... ", 2, 2)
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try

        Return retval
    End Function
    ''' <summary>
    ''' Batch sync for every employee with a stored refresh token and version 2 or higher. Failures
    ''' of individual employees are only logged by Sync_Mitarb, and the overall result is still
    ''' isOK.
    ''' </summary>
    Public Shared Function GoogleCal_Sync(iTageZurueck As Integer, bMitSerien As Boolean) As pnToolsResult
        Const cFuncName As String = "GoogleCal_Sync()"
        Dim retval As New pnToolsResult

        Try
            Tab_Log.start("GoogleCal_Sync", False)
            Dim objGCal As New Cmd14_GoogleCal
            objGCal.mMitSerien = bMitSerien

            ProBar1_set("Google Kalender Sync ... ", 1, 10)
            ' The filter matches getToken's writes: records with a refresh token and
            ' GoogleCalVersion >= 2.
            Dim objMiList As New Tab_MitarbList("Not GoogleCalReToken Is Null And GoogleCalReToken <> '' and GoogleCalVersion >= 2", "")

            Dim i = 0
            Dim iAnz = objMiList.Items.Count
            ' With a UNC data path the whole loop runs inside the Using block from
            ' NetworkShareAccesser.Access, which is disposed after the last employee.
            If Len(cEinst.UNC_PathDaten) <> 0 Then
                Using NetworkShareAccesser.Access(cEinst)
                    For Each mitarb In objMiList.Items
                        i += 1
                        ' The total is iAnz + 1, so with 4 employees the bar stops at 4 of 5 and
                        ' only the final reset at the end clears it.
                        ProBar1_set("Google Kalender Sync <> " & mitarb.Matchcode, i, iAnz + 1)
                        objGCal.Sync_Mitarb(mitarb, iTageZurueck)
                    Next
                End Using
            Else
                For Each mitarb In objMiList.Items
                    i += 1
                    ProBar1_set("Google Kalender Sync <> " & mitarb.Matchcode, i, iAnz + 1)
                    objGCal.Sync_Mitarb(mitarb, iTageZurueck)
                Next
            End If

            ProBar1_set("Google Kalender Sync beendet ", 0, 0)
            retval.isOK = True
            Tab_Log.Ende(retval)
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Runs the per-employee sync in a fixed order: open service, import, export, store sync time,
    ''' delete pass. Export runs only after a successful import, so local records already refreshed
    ''' from Google are not pushed back with stale data.
    ''' </summary>
    Private Function Sync_Mitarb(mitarb As Tab_Mitarb, iTageZurueck As Integer) As pnToolsResult
        Dim cFuncName As String = "Sync_Mitarb(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Dim objCalendarService As CalendarService
        Try
            '-> Abruf-Token öffnen
            retval = openCalenderService(mitarb, objCalendarService)
            If retval.isOK Then
                ' Captured before any request so that changes made while the sync runs fall after
                ' the stored time and are picked up by the next UpdatedMin or LastUpdated filter.
                Dim dtSyncStartetAm As DateTime = Now()
                ProBar2_set("Google Termine abholen ... ", 0, 0, False)
                retval = Sync_Mitarb_impEvents(mitarb, objCalendarService, iTageZurueck)
                If retval.isOK Then
                    ProBar2_set("Google Termine senden ... ", 0, 0, False)
                    retval = Sync_Mitarb_expTermine(mitarb, objCalendarService, iTageZurueck)
                End If

                If retval.isOK Then
                    ' Stored only when both import and export succeeded; otherwise the next run
                    ' with iTageZurueck = 0 repeats the same window.
                    mitarb.GoogleCalLastSyncTime = dtSyncStartetAm
                    mitarb.Update()
                    ' Its result is ignored, so deletion errors never change the returned status.
                    Sync_Mitarb_PN2Google_Del(mitarb, objCalendarService, iTageZurueck)
                    ProBar2_set("Google Synchronisation erfolgreich!", 0, 0, False)
                End If
            End If
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Reads Google events for the employee's calendar (calendar ID = e-mail) and applies each one
    ''' to the matching local record. It inserts, deletes or updates locally, or pushes the local
    ''' version back when the local record is newer. Finally it stores the NextSyncToken.
    ''' </summary>
    Private Function Sync_Mitarb_impEvents(mitarb As Tab_Mitarb, objCalendarService As CalendarService, iTageZurueck As Integer) As pnToolsResult
        Dim cFuncName As String = "Sync_Mitarb_impEvents(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Try
            Dim strNextSyncToken As String = ""
            Dim objEventsResource As EventsResource.ListRequest = objCalendarService.Events.List(mitarb.GoogleCalEmail)

            ' Incremental mode needs both a stored token and the setting; the date filters below
            ' are not combined with it.
            If Len(mitarb.GoogleCalNextSyncToken) > 0 And mGoogleCal_NextSyncToken Then
                objEventsResource.SyncToken = mitarb.GoogleCalNextSyncToken
            Else
                ' Example: iTageZurueck = 14 asks for events overlapping today minus 14 days or
                ' later; 0 asks only for events changed since the last successful sync.
                If iTageZurueck > 0 Then
                    objEventsResource.TimeMinDateTimeOffset = Date.Today.AddDays(iTageZurueck * -1)
                Else
                    objEventsResource.UpdatedMin = mitarb.GoogleCalLastSyncTime
                End If
            End If

            ' Deleted events are needed so cancelled ones can remove their local record.
            objEventsResource.ShowDeleted = True
            ' One Execute call is made, so this run handles at most 250 events.
            objEventsResource.MaxResults = 250
            Dim objEvents As Events = objEventsResource.Execute()
            strNextSyncToken = objEvents.NextSyncToken

            Dim colItems As IList(Of [Event]) = objEvents.Items
            Dim i As Integer = 0
            Dim iAnz As Integer = colItems.Count
            For Each objEvent In colItems
                i += 1
                ProBar2_set("Google Termine abholen ... ", i, iAnz, False)

                Dim strSummary As String = objEvent.Summary
                Dim bIstKalenderTermin As Boolean = False

                ' Without mMitSerien, events carrying a Recurrence rule are skipped entirely.
                If mMitSerien Then
                    bIstKalenderTermin = True
                Else
                    If objEvent.Recurrence Is Nothing Then
                        bIstKalenderTermin = True
                    End If
                End If

                If bIstKalenderTermin Then
                    ' Looks up the local record by Google event Id and employee number; NoMatch
                    ' means no record is linked to this event yet.
                    Dim kalTermin As New Tab_KalenderTermine(c_str(objEvent.Id), mitarb.Nr)

                    ' A new event becomes a local record unless it is already cancelled; an
                    ' existing record is deleted locally when Google reports it cancelled.
                    If kalTermin.NoMatch Then
                        '-> PN Termin muss angelegt werden!!
                        If objEvent.Status <> "cancelled" Then Termin_Insert(mitarb, kalTermin, objEvent)
                    Else
                        If objEvent.Status = "cancelled" Then
                            Termin_Delete(kalTermin)
                        Else
                            ' Both sides are compared at second precision. A newer Google
                            ' timestamp wins; a newer local one either deletes the Google event
                            ' (local record marked for deletion) or overwrites it. Equal times
                            ' mean nothing to do, which is the normal state after Termin_Update
                            ' copies Google's timestamp.
                            If kalTermin.LastUpdated < c_DateRoundSec(objEvent.Updated) Then
                                'Termin hat sich in Google Kalender verändert!!
                                Termin_Update(mitarb, kalTermin, objEvent)
                            ElseIf kalTermin.LastUpdated > c_DateRoundSec(objEvent.Updated) Then
                                '-> PN hat sich verändert
                                If kalTermin.isDelete Then
                                    'kalender Termin soll gelöscht werden, PN Termin exportieren
                                    Dim returnFromServer As String = objCalendarService.Events.Delete(mitarb.GoogleCalEmail, objEvent.Id).Execute()

                                    ' The record is marked as last written by this side after the
                                    ' Google event is removed.
                                    kalTermin.GoogleSyncMaster = "PN"
                                    kalTermin.GoogleSyncTime = DateTime.Now
                                    kalTermin.Update()
                                Else
                                    Event_Update(objCalendarService, mitarb, kalTermin, objEvent)
                                End If
                            Else
                                'Termin ist aktuell!!

                            End If
                        End If
                    End If
                End If
            Next

            ' Saved even when empty, which switches the next incremental run back to the date
            ' filters.
            mitarb.GoogleCalNextSyncToken = strNextSyncToken
            mitarb.Update()
            retval.isOK = True
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Pushes local appointments to Google. The candidates are records of the employee in the date
    ''' window that still have GoogleSyncMaster '-' and are not tasks. Each one is either linked to
    ''' an existing event, which is updated, or inserted as a new event.
    ''' </summary>
    Private Function Sync_Mitarb_expTermine(mitarb As Tab_Mitarb, objCalendarService As CalendarService, iTageZurueck As Integer) As pnToolsResult
        Dim cFuncName As String = "Sync_Mitarb_Termine(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Dim bEintragLöschen As Boolean = False
        Dim sqlWhere As String = ""
        Try
            ' The SQL text is built by concatenation; only the date literal format differs between
            ' MySQL and the other database.
            sqlWhere = "MitarbeiterNr = " & mitarb.Nr

            ' Example: iTageZurueck = 7 selects records starting today minus 7 days or later; 0
            ' selects records changed since GoogleCalLastSyncTime.
            If dbAdressen.IsMySQL Then
                If iTageZurueck > 0 Then
                    sqlWhere &= " and vonDatum >= " & c_MySQLDate(Date.Today.AddDays(iTageZurueck * -1))
                Else
                    sqlWhere &= " and LastUpdated >= " & c_MySQLDate(mitarb.GoogleCalLastSyncTime)
                End If

            Else
                If iTageZurueck > 0 Then
                    sqlWhere &= " and vonDatum >= " & c_sqlDate(Date.Today.AddDays(iTageZurueck * -1))
                Else
                    sqlWhere &= " and LastUpdated >= " & c_sqlDate(mitarb.GoogleCalLastSyncTime)
                End If

            End If

            ' Rows written by this class get "Google" or "PN" as master, so they are not exported
            ' again until the field is '-' again.
            sqlWhere &= " and GoogleSyncMaster = '-'" & " and not kzAufgabe"
            If Not mMitSerien Then sqlWhere &= " and Not isRecurring"

            Dim termineList As New Tab_KalenderTermineList(sqlWhere, "")

            Dim i As Integer = 0
            Dim iAnz As Integer = termineList.Items.Count
            For Each termin In termineList.Items
                i += 1
                ProBar2_set("Termine mit Google-Kalender abgleichen ... ", i, iAnz, False)

                Dim bExcecptionEventIsKnown As Boolean = False
                ' A linked record fetches its event first. If the event is newer on Google, Google
                ' wins. If it was cancelled there, a fresh event is inserted and its Id replaces
                ' GoogleUID. Otherwise the local data overwrites the event.
                If c_len(termin.GoogleUID) > 0 Then
                    Dim exceptionEvent As [Event] = objCalendarService.Events.Get(mitarb.GoogleCalEmail, termin.GoogleUID).Execute()
                    If c_DateRoundSec(exceptionEvent.Updated) > termin.LastUpdated Then
                        Termin_Update(mitarb, termin, exceptionEvent)
                    Else
                        If exceptionEvent.Status = "cancelled" Then
                            Event_Insert(objCalendarService, mitarb, termin)
                        Else
                            Event_Update(objCalendarService, mitarb, termin, exceptionEvent)
                        End If
                    End If
                Else
                    Event_Insert(objCalendarService, mitarb, termin)
                End If

            Next

            retval.isOK = True
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Deletes the Google events of linked local records that still have master '-', were changed
    ''' recently and have a start date more than 80 years in the past.
    ''' </summary>
    Private Function Sync_Mitarb_PN2Google_Del(mitarb As Tab_Mitarb, objCalendarService As CalendarService, iTageZurueck As Integer) As pnToolsResult
        Dim cFuncName As String = "Sync_Mitarb_PN2Google_Del(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Dim sqlWhere As String = ""
        Try
            sqlWhere = "MitarbeiterNr = " & mitarb.Nr

            ' Window is at least three days: iTageZurueck = 1 or 0 both become LastUpdated >=
            ' today minus 3 days.
            If iTageZurueck < 3 Then iTageZurueck = 3

            If dbAdressen.IsMySQL Then
                sqlWhere &= " and LastUpdated >= " & c_MySQLDate(Date.Today.AddDays(iTageZurueck * -1))
                ' Only records whose start date lies before today minus 80 years are selected
                ' here.
                sqlWhere &= " and vonDatum < " & c_MySQLDate(Date.Today.AddYears(-80))
            Else
                sqlWhere &= " and LastUpdated >= " & c_sqlDate(Date.Today.AddDays(iTageZurueck * -1))
                sqlWhere &= " and vonDatum < " & c_sqlDate(Date.Today.AddYears(-80))
            End If

            ' Records without a GoogleUID are excluded, since Event_Delete needs the event Id.
            sqlWhere &= " and not GoogleUID Is Null and GoogleSyncMaster = '-'" & " and not kzAufgabe"
            If Not mMitSerien Then sqlWhere &= " and Not isRecurring"

            Dim termineList As New Tab_KalenderTermineList(sqlWhere, "")

            Dim i As Integer = 0
            Dim iAnz As Integer = termineList.Items.Count
            For Each termin In termineList.Items
                i += 1
                ProBar2_set("Termine in Google-Kalender löschen ... ", i, iAnz, False)
                ' Per-record failures are handled inside Event_Delete; the loop always continues.
                Event_Delete(objCalendarService, mitarb, termin)
            Next

            retval.isOK = True
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Builds a CalendarService for the employee and returns it through the ByRef argument. The
    ''' token is renewed first when its stored end time has passed. If renewal fails, getToken's
    ''' result is returned and the service stays unset.
    ''' </summary>
    Private Function openCalenderService(mitarb As Tab_Mitarb, ByRef retCalenderService As CalendarService) As pnToolsResult
        Dim cFuncName As String = "openCalenderService(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Try
            Dim bTokenOK As Boolean

            ' getToken writes the new tokens through a different path, so the record is re-read to
            ' get the fresh GoogleCalToken and GoogleCalReToken before they are used below.
            If mitarb.GoogleCalTokenEndTime < Now Then
                '-> Token muss erneuert werden
                retval = getToken(mitarb)
                If retval.isOK Then
                    mitarb.Read(mitarb.Nr)
                    bTokenOK = True
                End If
            Else
                '-> Token kann genutzt werden
                bTokenOK = True
            End If

            If bTokenOK Then
                Dim arrScopes() As String = {CalendarService.Scope.CalendarEvents}
                Dim objClientSecrets = New ClientSecrets With {
                    .ClientId = mClientID,
                    .ClientSecret = mClientSecret
                }

                ' The flow, with the same client secrets and token folder, lets the UserCredential
                ' refresh the access token through the refresh token when Google rejects it.
                Dim flow = New GoogleAuthorizationCodeFlow(New GoogleAuthorizationCodeFlow.Initializer With {
                    .ClientSecrets = objClientSecrets,
                    .Scopes = arrScopes,
                    .DataStore = New FileDataStore(mStrDataStore, True)
                })

                Dim token = New TokenResponse() With {
                    .AccessToken = mitarb.GoogleCalToken,
                    .RefreshToken = mitarb.GoogleCalReToken
                }

                ' Keyed by the calendar e-mail, the same key getToken used for the FileDataStore.
                Dim credential As UserCredential = New UserCredential(flow, mitarb.GoogleCalEmail, token)

                Dim clientInitializer = New BaseClientService.Initializer() With {
                        .HttpClientInitializer = credential,
                        .ApplicationName = APP_NAME
                    }

                retCalenderService = New CalendarService(clientInitializer)

                ' On exceptions in this method the error is only shown, and the result keeps isOK
                ' False without an ErrorMsg.
                If retCalenderService Is Nothing Then
                    Dim strErrMsg = "Google-Kalender " & mitarb.GoogleCalEmail & " konnte nicht geöffnet werden."
                    msgError(strErrMsg, "", "")
                    retval.ErrorMsg = strErrMsg
                Else
                    retval.isOK = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, cFuncName)
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Copies time, title and description of a Google event into an existing local record, then
    ''' saves it as last written by Google.
    ''' </summary>
    Private Function Termin_Update(mitarb As Tab_Mitarb, termin As Tab_KalenderTermine, gEvent As [Event]) As pnToolsResult
        Dim cFuncName As String = "Termin_Update(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Dim bEintragLöschen As Boolean = False
        Try
            termin.GoogleSyncMaster = "Google"
            termin.GoogleSyncTime = DateTime.Now
            termin.GoogleEditUrl = c_str(gEvent.HtmlLink)
            termin.LastUpdatedUser = "Google sync"
            ' Taking Google's own timestamp, rounded to seconds, makes the next import comparison
            ' equal, so the record is treated as up to date instead of being pushed back.
            termin.LastUpdated = c_DateRoundSec(gEvent.Updated)

            ' Start and end are split into a date-only part and a time part, matching the
            ' VonDatum/VonZeit and BisDatum/BisZeit columns.
            termin.VonDatum = c_DateOnly(gEvent.Start.DateTime)
            termin.VonZeit = c_Time(gEvent.Start.DateTime)
            termin.BisDatum = c_DateOnly(gEvent.End.DateTime)
            termin.BisZeit = c_Time(gEvent.End.DateTime)
            termin.Suchbegriff = c_str(gEvent.Summary)
            termin.Beschreibung = c_str(gEvent.Description)
            termin.Update()

            retval.isOK = True
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Fills a new local record from a Google event and inserts it; the passed record comes from
    ''' the failed lookup in Sync_Mitarb_impEvents.
    ''' </summary>
    Private Function Termin_Insert(mitarb As Tab_Mitarb, termin As Tab_KalenderTermine, gEvent As [Event]) As pnToolsResult
        Dim cFuncName As String = "Termin_Insert(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Try
            ' A missing event writes nothing but still reports isOK.
            If gEvent Is Nothing Then
            Else

                termin.MitarbeiterNr = mitarb.Nr
                termin.KzAufgabe = False
                ' Storing the event Id links the record, so the next import finds it by Id instead
                ' of inserting a duplicate.
                termin.GoogleUID = c_str(gEvent.Id)
                termin.GoogleSyncMaster = "Google"
                termin.GoogleSyncTime = DateTime.Now
                termin.GoogleEditUrl = c_str(gEvent.HtmlLink)
                termin.LastUpdatedUser = "Google sync"
                termin.LastUpdated = c_DateRoundSec(gEvent.Updated)

                termin.VonDatum = c_DateOnly(gEvent.Start.DateTime)
                termin.VonZeit = c_Time(gEvent.Start.DateTime)
                termin.BisDatum = c_DateOnly(gEvent.End.DateTime)
                termin.BisZeit = c_Time(gEvent.End.DateTime)
                termin.Suchbegriff = c_str(gEvent.Summary)
                termin.Beschreibung = c_str(gEvent.Description)
                termin.Insert()
            End If
            retval.isOK = True
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Deletes a local record on behalf of Google; returns False if DeleteU fails, otherwise also
    ''' updates the sync markers on the same record.
    ''' </summary>
    Function Termin_Delete(termin As Tab_KalenderTermine) As Boolean
        Dim cFuncName As String = "Termin_Delete(MitarbNr=" & termin.MitarbeiterNr & ")"
        Dim retval As Boolean = False

        Try
            If Not termin.DeleteU() Then Return retval
            termin.LastUpdatedUser = "Google sync"
            termin.GoogleSyncMaster = "Google"
            termin.GoogleSyncTime = DateTime.Now
            termin.Update()

            retval = True
        Catch ex As Exception
            msgError(ex, cFuncName)
        End Try

        Return retval
    End Function


    ''' <summary>
    ''' Writes the local record's times, title and description into the fetched event object and
    ''' sends the whole event back with its Id. It then marks the record as last written by this
    ''' side.
    ''' </summary>
    Private Function Event_Update(objCalendarService As CalendarService, mitarb As Tab_Mitarb, termin As Tab_KalenderTermine, gEvent As [Event]) As pnToolsResult

        Dim cFuncName As String = "Event_Update(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Try
            ' Date and time columns are joined back into one DateTime, the reverse of the split in
            ' Termin_Update.
            gEvent.Start.DateTime = c_DateAdd(termin.VonDatum, c_Time(termin.VonZeit))
            gEvent.End.DateTime = c_DateAdd(termin.BisDatum, c_Time(termin.BisZeit))
            gEvent.Summary = termin.Suchbegriff
            gEvent.Description = termin.Beschreibung

            Dim updateEvent As [Event] = objCalendarService.Events.Update(gEvent, mitarb.GoogleCalEmail, gEvent.Id).Execute()
            termin.GoogleSyncMaster = "PN"
            termin.GoogleSyncTime = DateTime.Now
            termin.Update()

            retval.isOK = True
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval

    End Function

    ''' <summary>
    ''' Creates a new Google event from a local record and links the record to it by saving the
    ''' returned Id and HtmlLink.
    ''' </summary>
    Private Function Event_Insert(objCalendarService As CalendarService, mitarb As Tab_Mitarb, termin As Tab_KalenderTermine) As pnToolsResult
        Dim cFuncName As String = "Event_Insert(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Try
            Dim evNew As New [Event]()
            Dim vonNew As New EventDateTime()
            Dim bisNew As New EventDateTime()

            Dim dtVon As DateTime = c_DateAdd(termin.VonDatum, c_Time(termin.VonZeit))
            Dim dtBis As DateTime = c_DateAdd(termin.BisDatum, c_Time(termin.BisZeit))
            ' An end before the start is clamped: von 10:00 and bis 09:00 on the same day gives a
            ' zero-length event at 10:00.
            If dtBis < dtVon Then dtBis = dtVon

            vonNew.DateTime = dtVon
            bisNew.DateTime = dtBis
            evNew.Start = vonNew
            evNew.End = bisNew
            evNew.Summary = termin.Suchbegriff
            evNew.Description = termin.Beschreibung

            Dim insertEvent As [Event] = objCalendarService.Events.Insert(evNew, mitarb.GoogleCalEmail).Execute()
            termin.GoogleSyncMaster = "PN"
            termin.GoogleSyncTime = DateTime.Now
            termin.GoogleEditUrl = insertEvent.HtmlLink
            termin.GoogleUID = insertEvent.Id
            termin.Update()

            retval.isOK = True
        Catch ex As Exception
            msgError(ex, cFuncName)
            retval.ErrorMsg = ex.Message
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Deletes the linked Google event of a record and marks the record as last written by this
    ''' side. A record without a GoogleUID returns isOK False with no message.
    ''' </summary>
    Private Function Event_Delete(objCalendarService As CalendarService, mitarb As Tab_Mitarb, termin As Tab_KalenderTermine) As pnToolsResult
        Dim cFuncName As String = "Event_Delete(MitarbNr=" & mitarb.Nr & ")"
        Dim retval As New pnToolsResult

        Try
            If c_len(termin.GoogleUID) > 0 Then
                Dim returnFromServer As String = objCalendarService.Events.Delete(mitarb.GoogleCalEmail, termin.GoogleUID).Execute()
                termin.GoogleSyncMaster = "PN"
                termin.GoogleSyncTime = DateTime.Now
                termin.Update()

                retval.isOK = True
            End If
        Catch ex As Exception

            ' An already-deleted event counts as done: the record gets the same markers as after a
            ' successful delete, but isOK stays False and no error is shown.
            If ex.Message Like "*Resource has been deleted*" Then

                termin.GoogleSyncMaster = "PN"
                termin.GoogleSyncTime = DateTime.Now
                termin.Update()

            Else
                msgError(ex, cFuncName)
                retval.ErrorMsg = ex.Message
            End If

        End Try
        Return retval
    End Function

End Class
