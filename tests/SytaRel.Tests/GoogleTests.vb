Imports Google.Apis.Auth.OAuth2.Responses
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Services
Imports Google.Apis.Util.Store

''' <summary>
''' Google Calendar sync (Cmd14_GoogleCal.GoogleCal_Sync, as the worker loop calls it) against the
''' calendar stand-in in a temporary GOOGLECAL_STUB_DIR.
''' </summary>
Public Class GoogleTests

    Private Shared ReadOnly Cal As EventsResource = InitCal()

    Private Shared Function InitCal() As EventsResource
        Environment.SetEnvironmentVariable("GOOGLECAL_STUB_DIR", Path.Combine(Path.GetTempPath(), "gcal-" & Guid.NewGuid().ToString("N")))
        Return New CalendarService(New BaseClientService.Initializer).Events
    End Function

    ''' <summary>An employee with a Google e-mail and tokens ending tokenEnde hours from now.</summary>
    Private Shared Function Mitarb(nr As Integer, reToken As String, version As Integer, Optional tokenEnde As Integer = 1) As String
        ' tokenEnde is an offset in hours, so -1 gives a token that ran out an hour ago; an empty
        ' reToken or a version other than 2 marks employees that the sync must skip.
        Dim m As New Tab_Mitarb With {.Nr = nr, .Matchcode = "G" & nr, .GoogleCalEmail = "m" & nr & "@example.com",
            .GoogleCalReToken = reToken, .GoogleCalToken = "acc", .GoogleCalTokenEndTime = Now.AddHours(tokenEnde), .GoogleCalVersion = version}
        m.Insert()
        Return m.GoogleCalEmail
    End Function

    Private Shared Function Termin(nr As Integer, von As Date, text As String, Optional googleUID As String = "") As Tab_KalenderTermine
        ' Times sit on the base day used for time-only values, so only 10:00 and 11:30 count;
        ' ProjektID repeats the employee number so the test can check that the sync keeps it.
        Dim t As New Tab_KalenderTermine With {.MitarbeiterNr = nr, .VonDatum = von.Date, .VonZeit = New Date(1899, 12, 30, 10, 0, 0),
            .BisDatum = von.Date, .BisZeit = New Date(1899, 12, 30, 11, 30, 0), .Suchbegriff = text, .GoogleSyncMaster = "-",
            .GoogleUID = googleUID, .LastUpdated = Now, .ProjektID = nr}
        t.Insert()
        Return t
    End Function

    Private Shared Function NeuesEvent(mail As String, von As Date, text As String) As [Event]
        ' A one-hour event inserted straight into the employee's calendar, as if it had been made
        ' in Google.
        Return Cal.Insert(New [Event] With {.Summary = text, .Start = New EventDateTime With {.DateTime = von},
            .End = New EventDateTime With {.DateTime = von.AddHours(1)}}, mail).Execute()
    End Function

    Private Shared Function Events(mail As String) As List(Of [Event])
        Return Cal.List(mail).Execute().Items.ToList()
    End Function

    <Fact>
    Public Sub Sync_ExportsErpAppointmentsAndImportsNewEvents()
        Assert.True(TestErp.Einlesen())
        ' Only 9201 has both a refresh token and version 2; 9202 lacks the refresh token and 9203
        ' has version 1.
        Dim mail = Mitarb(9201, "ref", 2), ohneRe = Mitarb(9202, "", 2), alt = Mitarb(9203, "ref", 1)
        Termin(9201, Today.AddDays(2), "Kundentermin")
        Termin(9202, Today.AddDays(2), "ohne Token")
        Termin(9203, Today.AddDays(2), "Version 1")

        Assert.True(Cmd14_GoogleCal.GoogleCal_Sync(30, False).isOK)
        Dim ev = Assert.Single(Events(mail))
        Assert.Equal("Kundentermin", ev.Summary)
        ' The 10:00 and 11:30 times on the appointment's day, two days from today, become the
        ' event's start and end.
        Assert.Equal(Today.AddDays(2).AddHours(10), ev.Start.DateTime.Value)
        Assert.Equal(Today.AddDays(2).AddHours(11.5), ev.End.DateTime.Value)
        Assert.Empty(Events(ohneRe))
        Assert.Empty(Events(alt))
        ' The appointment is found again by the Google event ID together with the employee, and PN
        ' marks it as exported from the ERP.
        Dim exportiert As New Tab_KalenderTermine(ev.Id, 9201)
        Assert.Equal("PN", exportiert.GoogleSyncMaster)
        Assert.Equal(9201, exportiert.ProjektID)

        Dim neu = NeuesEvent(mail, Today.AddDays(3).AddHours(8), "Aus Google")
        Assert.True(Cmd14_GoogleCal.GoogleCal_Sync(30, False).isOK)
        ' The new Google event comes back as an ERP appointment under its event ID, with master
        ' Google.
        Dim importiert As New Tab_KalenderTermine(neu.Id, 9201)
        Assert.False(importiert.NoMatch)
        Assert.Equal("Aus Google", importiert.Suchbegriff)
        Assert.Equal(Today.AddDays(3), importiert.VonDatum)
        Assert.Equal("Google", importiert.GoogleSyncMaster)
        ' Two events in all: the imported appointment was not sent back to Google as a second
        ' event.
        Assert.Equal(2, Events(mail).Count)
    End Sub

    ''' <summary>An appointment deleted in the ERP (dates pushed back by DeleteU) whose event lies
    ''' before the listed range is cancelled in Google by the delete pass.</summary>
    <Fact>
    Public Sub Sync_DeletePassCancelsEventsOfErpDeletedAppointments()
        Assert.True(TestErp.Einlesen())
        Dim mail = Mitarb(9211, "ref", 2)
        ' At -60 days against a 30-day sync, the event falls outside the normal listing.
        Dim ev = NeuesEvent(mail, Today.AddDays(-60).AddHours(9), "Alt")
        Dim t = Termin(9211, Today.AddDays(-60), "Alt", ev.Id)
        ' Update stores what DeleteU changed, so the sync reads the deletion from the database.
        t.DeleteU()
        t.Update()

        Assert.True(Cmd14_GoogleCal.GoogleCal_Sync(30, False).isOK)
        Assert.Equal("cancelled", Cal.Get(mail, ev.Id).Execute().Status)
        ' After the cancellation the appointment carries PN, as written from the ERP side.
        Assert.Equal("PN", New Tab_KalenderTermine(ev.Id, 9211).GoogleSyncMaster)
    End Sub

    ''' <summary>An event cancelled in Google marks its ERP appointment deleted.</summary>
    <Fact>
    Public Sub Sync_ImportsCancelledEventsAsDeletions()
        Assert.True(TestErp.Einlesen())
        Dim mail = Mitarb(9221, "ref", 2)
        Dim ev = NeuesEvent(mail, Today.AddDays(1).AddHours(9), "Abgesagt")
        Assert.True(Cmd14_GoogleCal.GoogleCal_Sync(30, False).isOK)
        ' The first pass imports the event as a live appointment, which gives the later deletion
        ' something to mark.
        Assert.False(New Tab_KalenderTermine(ev.Id, 9221).isDelete())

        ' The event is deleted on the Google side only; the ERP row stays live until the next
        ' sync.
        Cal.Delete(mail, ev.Id).Execute()
        Assert.True(Cmd14_GoogleCal.GoogleCal_Sync(30, False).isOK)
        Dim t As New Tab_KalenderTermine(ev.Id, 9221)
        Assert.True(t.isDelete())
        Assert.Equal("Google", t.GoogleSyncMaster)
    End Sub

    ''' <summary>A token past its end time is renewed from the token store (it holds a refresh token,
    ''' so no sign-in) with the client ID and secret of the settings; then the sync runs.</summary>
    <Fact>
    Public Sub Sync_RenewsExpiredTokenFromTheStore()
        Assert.True(TestErp.Einlesen())
        ' -1 puts the end time an hour in the past, so the sync must renew the token before it can
        ' call the calendar.
        Dim mail = Mitarb(9231, "ref", 2, -1)
        Termin(9231, Today.AddDays(1), "Nach Erneuerung")
        DB_Check_Init("ADRESSEN")
        ' The store lives in a Google folder below the ADRESSEN database path and is keyed by the
        ' employee's e-mail; the stored response holds a refresh token.
        Call New FileDataStore(dbAdressen.PathMDB & "Google\", True).StoreAsync(mail, New TokenResponse With {
            .AccessToken = "neu", .RefreshToken = "ref2", .ExpiresInSeconds = 3600, .IssuedUtc = DateTime.UtcNow}).Wait()
        Try
            ' Client ID and secret are stored encrypted by str_Verschluesseln under
            ' GoogleCalPasswd, and cleared in Finally so that later tests run without them.
            Tab_Stdrdwerte.SetWert("GoogleCal_ClientID", str_Verschluesseln("client", "GoogleCalPasswd"))
            Tab_Stdrdwerte.SetWert("GoogleCal_ClientSecret", str_Verschluesseln("secret", "GoogleCalPasswd"))
            Assert.True(Cmd14_GoogleCal.GoogleCal_Sync(30, False).isOK)
        Finally
            Tab_Stdrdwerte.SetWert("GoogleCal_ClientID", "")
            Tab_Stdrdwerte.SetWert("GoogleCal_ClientSecret", "")
        End Try
        Dim m As New Tab_Mitarb(9231)
        ' The renewed access and refresh tokens are copied from the store into the employee row,
        ' and 3600 seconds of validity put the end time more than 50 minutes ahead.
        Assert.Equal("neu", m.GoogleCalToken)
        Assert.Equal("ref2", m.GoogleCalReToken)
        Assert.True(m.GoogleCalTokenEndTime > Now.AddMinutes(50))
        Assert.Equal("Nach Erneuerung", Assert.Single(Events(mail)).Summary)
    End Sub

End Class
