Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json.Linq

''' <summary>
''' eTermin sync as the service loop runs it (Cmd19_eTermin.eTermin_SyncByToken("last", False))
''' against the eTermin stand-in that test.sh starts on 8744 (data in SYTAREL_ETERMIN_DATA, keys
''' pub-test/priv-test-123 as in the settings rows of setup.sh). Employee 9101 syncs calendar 1.
''' </summary>
Public Class ETerminTests

    Private Shared Function Sql(s As String, ParamArray p() As Object) As DataTable
        Dim dt As New DataTable
        Using c = DB_Check_Init("ADRESSEN").getConnMySQL(), cmd As New MySqlCommand(s, c)
            For i = 0 To p.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, p(i)) : Next
            c.Open()
            dt.Load(cmd.ExecuteReader())
        End Using
        Return dt
    End Function

    ''' <summary>Settings read, employee 9101 on calendar 1 with SyncAktiv; a new ERP appointment when sText is given, returning its ID.</summary>
    Private Shared Function Vorbereiten(Optional sText As String = "", Optional iTage As Integer = 1) As Integer
        Assert.True(TestErp.Einlesen())
        ' The NOT EXISTS guard keeps employee 9101 to a single mapping row, however many tests run
        ' against the same database.
        Sql("INSERT INTO eTermin_Mitarb(MitarbNr,CalendarID,CalendarName,SyncAktiv) SELECT 9101,1,'Kalender 1',1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM eTermin_Mitarb WHERE MitarbNr=9101)")
        If sText = "" Then Return 0
        ' @p0 serves as both VonDatum and BisDatum, so the appointment runs from 09:00 to 10:00 on
        ' one day, iTage days ahead.
        Return CInt(Sql("INSERT INTO KalenderTermine(MitarbeiterNr,VonDatum,VonZeit,BisDatum,BisZeit,Suchbegriff,Beschreibung) VALUES(9101,@p0,'09:00',@p0,'10:00',@p1,'');SELECT LAST_INSERT_ID()", Date.Today.AddDays(iTage), sText).Rows(0)(0))
    End Function

    Private Shared Function StandIn(sNotes As String) As JObject
        Dim db = JObject.Parse(File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("SYTAREL_ETERMIN_DATA"), "etermin.json")))
        Return db("Appointments").OfType(Of JObject).FirstOrDefault(Function(a) CStr(a("Notes")).StartsWith(sNotes))
    End Function

    Private Shared Function Sync(iKalID As Integer) As DataRow
        ' The LEFT JOIN still returns the appointment when it has no eTermin_Sync row yet;
        ' eTerminID and eTerminSyncMaster are then null.
        Dim dt = Sql("SELECT k.*, s.eTerminID, s.eTerminSyncMaster FROM KalenderTermine k LEFT JOIN eTermin_Sync s ON k.ID=s.KalID WHERE k.ID=@p0", iKalID)
        Return dt.Rows(0)
    End Function

    <Fact>
    Public Sub Export_NewAppointmentGetsEterminIdAndDeletionReachesStandIn()
        Dim id = Vorbereiten("Export 9101 A")
        Cmd19_eTermin.eTermin_SyncByToken("last", False)
        Dim a = StandIn("Export 9101 A")
        Assert.NotNull(a)
        Assert.Equal(Date.Today.AddDays(1).ToString("yyyy-MM-dd") & " 09:00:00.000", CStr(a("StartDateTime")))
        Assert.Equal(CStr(a("ID")), CStr(Sync(id)("eTerminID")))
        ' deleted in the ERP: marked D, the next pass deletes it on the stand-in and files it away
        Sql("UPDATE eTermin_Sync SET eTerminSyncMaster='D' WHERE KalID=@p0", id)
        Cmd19_eTermin.eTermin_SyncByToken("last", False)
        Assert.Equal("D", CStr(StandIn("Export 9101 A")("SyncStatus")))
        ' Filing away moves the date back 100 years: an appointment due tomorrow ends up on the
        ' same day a century earlier.
        Assert.Equal(Date.Today.AddDays(1).AddYears(-100), CDate(Sync(id)("VonDatum")))
    End Sub

    <Fact>
    Public Sub Export_OrderAddressArrivesWhole()
        Dim id = Vorbereiten("Export 9101 D", 4)
        ' The name and the street contain &, + and #, which have their own meaning in a query
        ' string, so the checks show that both arrive unchanged instead of split or cut off.
        Sql("INSERT INTO hw_auftrag.Auftrag(Nr,ObjName1,ObjStraße) VALUES(9104,'Müller & Sohn','Weg 3+4 #2')")
        Sql("UPDATE KalenderTermine SET Belegart='Auftrag', BelegNr=9104 WHERE ID=@p0", id)
        Cmd19_eTermin.eTermin_SyncByToken("last", False)
        Dim a = StandIn("Export 9101 D")
        Assert.Equal("Müller & Sohn", CStr(a("LastName")))
        Assert.Equal("Weg 3+4 #2", CStr(a("Street")))
    End Sub

    <Fact>
    Public Sub ImportByToken_StandInAppointmentComesToEmployeeAndGoesWithIt()
        Vorbereiten()
        Dim d = Date.Today.AddDays(2).ToString("yyyy-MM-dd")
        Dim api As New Cmd19_eTermin
        Dim iid = CInt(JObject.Parse(api.RestApi_Post("appointment", "?calendarid=1&start=" & d & "+14:00&end=" & d & "+15:30&notes=Import+9101+B&lastname=Huber", "").sContent)("IID"))
        Cmd19_eTermin.eTermin_SyncByToken("last", False)
        ' eTerminID is matched as text, and a count of exactly 1 shows that a single ERP row was
        ' created for the appointment.
        Dim dt = Sql("SELECT k.ID, k.MitarbeiterNr, k.VonDatum, k.VonZeit, k.Beschreibung FROM KalenderTermine k JOIN eTermin_Sync s ON k.ID=s.KalID WHERE s.eTerminID=@p0", CStr(iid))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(9101, CInt(dt.Rows(0)("MitarbeiterNr")))
        Assert.Equal(New TimeSpan(14, 0, 0), dt.Rows(0)("VonZeit"))
        Assert.Contains("Huber", CStr(dt.Rows(0)("Beschreibung")))
        ' deleted on the stand-in: the next pass files the ERP row away
        Assert.Null(api.RestApi_Delete("appointment", "?appid=" & iid).ErrorMsg)
        Cmd19_eTermin.eTermin_SyncByToken("last", False)
        Dim k = Sync(CInt(dt.Rows(0)("ID")))
        Assert.Equal(CDate(d).AddYears(-100), CDate(k("VonDatum")))
        Assert.StartsWith("Gelöscht", CStr(k("Beschreibung")))
    End Sub

    <Fact>
    Public Sub WrongSignature_IsRefusedAndLogged()
        Dim id = Vorbereiten("Refused 9101 C", 3)
        Dim fErr = Path.Combine(modAf.ApplicationPath(), "Error.txt")
        ' The log's current length is kept so that only text written by this sync is searched for
        ' the 401.
        Dim n = If(File.Exists(fErr), File.ReadAllText(fErr).Length, 0)
        ' the private key row holds the public key: every call's signature is wrong
        Tab_Stdrdwerte.SetWert("eTermin_privateKey", "TD4wZCQxXj8=")
        Try
            Cmd19_eTermin.eTermin_SyncByToken("last", False)
        Finally
            ' Restored in Finally, so later tests sign their calls with the right key even when
            ' the sync throws.
            Tab_Stdrdwerte.SetWert("eTermin_privateKey", "TDz1L14jZZjubI2NzE==")
        End Try
        Assert.Null(StandIn("Refused 9101 C"))
        Assert.Contains("(401)", File.ReadAllText(fErr).Substring(n))
    End Sub

End Class
