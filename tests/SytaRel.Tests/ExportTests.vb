Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json.Linq

''' <summary>
''' Export to the app (modExport.Exp, as ExportDo runs it each pass) against the ERP and transfer
''' stand-ins; FirmaNr is the setting Ws_Firma_User (1000).
''' </summary>
Public Class ExportTests

    Private Shared Function Sql(sGrp As String, sSQL As String, ParamArray p() As Object) As Object
        Using c As MySqlConnection = DB_Check_Init(sGrp).getConnMySQL(), cmd As New MySqlCommand(sSQL, c)
            For i As Integer = 0 To p.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, p(i)) : Next
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Spool(sBelegart As String, sBelegNr As String, iMitarb As Integer) As Integer
        ' Queues one export job for the app; the returned ID is later read back through
        ' Tab_MobilSpool to check Gesendet and Sendefehler.
        Return CInt(Sql("PROJEKT", "INSERT INTO MobilSpool(Belegart,BelegNr,MitarbNr,Erstellt,MobilApp) VALUES(@p0,@p1,@p2,NOW(),'Android'); SELECT LAST_INSERT_ID()", sBelegart, sBelegNr, iMitarb))
    End Function

    Private Shared Function Stand(ParamArray parts() As String) As String
        Return Path.Combine({Environment.GetEnvironmentVariable("SYTAREL_TRANSFER_DATA"), "1000", "fromFirma"}.Concat(parts).ToArray())
    End Function

    Private Shared Sub Auftrag(iNr As Integer, iKdn As Integer)
        ' The status row is inserted only when it is missing, so the helper can run in several
        ' tests against one database.
        Sql("PROJEKT", "INSERT INTO StatusAbarbeitung(Status,MasterStatus) SELECT '01 Angelegt','01 Angelegt' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM StatusAbarbeitung WHERE Status='01 Angelegt')")
        Sql("ADRESSEN", "INSERT INTO Kdn(Nr,Matchcode,Name1,Tel4) VALUES(@p0,'MUELLER','Müller GmbH','info@mueller.example')", iKdn)
        Sql("AUFTRAG", "INSERT INTO Auftrag(Nr,KundenNr,Objekt,MitarbNr,Datum,StatusAbarbeitung,Vortext) VALUES(@p0,@p1,'',7,NOW(),'01 Angelegt','Heizung warten')", iNr, iKdn)
        ' The title's new ID links both positions; PosNrInt 1 and 2 match the order in which the
        ' Kurztext values are asserted.
        Dim t As Object = Sql("AUFTRAG", "INSERT INTO AuftragTitel(Nr,TitelNr,TitelBez) VALUES(@p0,'1','Arbeiten'); SELECT LAST_INSERT_ID()", iNr)
        Sql("AUFTRAG", "INSERT INTO AuftragPos(TiteliD,PosNrInt,PosNr,PosArt,Text,Menge,ME) VALUES(@p0,1,'1','Normal','Brenner reinigen',2,'Std'),(@p0,2,'2','Normal','Dichtung',1,'St')", t)
    End Sub

    <Fact>
    Public Sub Auftrag_GehtMitPositionenAnDenServer()
        Assert.True(Einlesen())
        Auftrag(7101, 7101)
        ' a detail status counts by its master status: '10 In Arbeit' belongs to '02 Beauftragt'
        Sql("PROJEKT", "INSERT INTO StatusAbarbeitung(Status,MasterStatus) SELECT '10 In Arbeit','02 Beauftragt' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM StatusAbarbeitung WHERE Status='10 In Arbeit')")
        Sql("AUFTRAG", "UPDATE Auftrag SET StatusAbarbeitung='10 In Arbeit',Sachbearbeiter='Berger' WHERE Nr=7101")
        Sql("BLGEINST", "INSERT INTO Sachbearbeiter(Name,Tel) VALUES('Berger','0711 4711')")
        Dim id As Integer = Spool("Auftrag", "7101", 7)
        ' One pass over the queue; the order goes to employee 7's folder as A plus its number, so
        ' order 7101 becomes A7101.json.
        ExportDo(cEinst.dsEinfVar)
        Dim sFile As String = Stand("auftrag", "7", "A7101.json")
        Assert.True(File.Exists(sFile))
        ' The file wraps its content: Daten is itself a JSON string and is parsed a second time.
        Dim j As JObject = JObject.Parse(JObject.Parse(File.ReadAllText(sFile))("Daten").ToString())
        Assert.Equal("A7101", j("Auftrag")(0)("AuftragNr").ToString())
        Assert.Equal({"Brenner reinigen", "Dichtung"}, j("AuftragPos").Select(Function(p) p("Kurztext").ToString()).ToArray())
        Assert.Equal("Müller GmbH", j("Kdn")(0)("KdnName1").ToString())
        ' The clerk's phone number comes from the Sachbearbeiter row whose Name matches the
        ' order's Sachbearbeiter.
        Assert.Equal("0711 4711", j("Auftrag")(0)("SachbearbeiterTel").ToString())
        Dim s As New Tab_MobilSpool(id)
        ' A successful send sets Gesendet and leaves Sendefehler empty.
        Assert.NotEqual(Nothing, s.Gesendet)
        Assert.Equal("", s.Sendefehler)
    End Sub

    <Fact>
    Public Sub Mitarbeiter_GehenAlsTabelleAnDenServer()
        Assert.True(Einlesen())
        Sql("ADRESSEN", "INSERT INTO Mitarb(Nr,Matchcode,Name1) VALUES(7201,'HUBER','Hans Huber')")
        ' An empty BelegNr and employee 0 queue the employee table as a whole rather than a single
        ' document.
        Dim id As Integer = Spool("Mitarb", "", 0)
        ' modStammdaten keeps a copy of the table in TEMP beside the ERP folder when run from its
        ' SytaRel folder, as the service is
        Dim sCwd As String = Environment.CurrentDirectory
        ' CurrentDirectory is process-wide, so it is put back in Finally before other tests
        ' resolve relative paths.
        Environment.CurrentDirectory = Directory.CreateDirectory(ErpPfad & "SytaRel").FullName
        Directory.CreateDirectory(ErpPfad & "../TEMP")
        Try
            ExportDo(cEinst.dsEinfVar)
        Finally
            Environment.CurrentDirectory = sCwd
        End Try
        Dim sFile As String = Stand("stamm", "Mitarb.json")
        Assert.True(File.Exists(sFile))
        Dim j As JObject = JObject.Parse(File.ReadAllText(sFile))
        ' Here Daten is a JSON array of table rows, and the new employee must be among them.
        Assert.Contains(JArray.Parse(j("Daten").ToString()), Function(r) r("Nr").ToString() = "7201" AndAlso r("Matchcode").ToString() = "HUBER")
        Assert.NotEqual(Nothing, New Tab_MobilSpool(id).Gesendet)
    End Sub

    <Fact>
    Public Sub Sendefehler_BleibtUndWirdNichtNochmalGesendet()
        Assert.True(Einlesen())
        Auftrag(7301, 7301)
        Dim id As Integer = Spool("Auftrag", "7301", 7)
        ' Port 1 refuses the connection, so this pass fails to send.
        cEinst.Ws_URL = "http://127.0.0.1:1/TransferService.svc" ' nothing listens there
        ExportDo(cEinst.dsEinfVar)
        ' Reading the settings again restores the working transfer URL before the second pass.
        Assert.True(Einlesen())
        Dim s As New Tab_MobilSpool(id)
        Assert.Equal(Nothing, s.Gesendet)
        Assert.NotEqual("", s.Sendefehler)
        ' Even with a reachable server, a queue row that carries a Sendefehler is not sent again:
        ' no file appears and Gesendet stays empty.
        ExportDo(cEinst.dsEinfVar)
        Assert.False(File.Exists(Stand("auftrag", "7", "A7301.json")))
        Assert.Equal(Nothing, New Tab_MobilSpool(id).Gesendet)
    End Sub

    <Fact>
    Public Sub Arbeitszeitaenderung_BleibtZuSendenBisSieAnkommt()
        Const sZuSenden As String = "SELECT ZuSenden FROM Arbeitsbericht_Changed WHERE GUID='a1b2c3d4-7601-4000-8000-000000007601'"
        Assert.True(Einlesen())
        ' One pending change with ZuSenden 1; AndroidEinst_ZeitPlus is set before each pass
        ' because Einlesen runs in between.
        Sql("ARBEIT", "INSERT INTO Arbeitsbericht_Changed(GUID,Deleted,Zeitpunkt,ZuSenden,MitarbeiterListe) VALUES('a1b2c3d4-7601-4000-8000-000000007601',1,NOW(),1,'7')")
        cEinst.AndroidEinst_ZeitPlus = True
        cEinst.Ws_URL = "http://127.0.0.1:1/TransferService.svc" ' nothing listens there
        ExportDo(cEinst.dsEinfVar)
        ' A failed send leaves ZuSenden at 1, so the change is offered again on the next pass.
        Assert.True(CBool(Sql("ARBEIT", sZuSenden)))
        Assert.True(Einlesen())
        cEinst.AndroidEinst_ZeitPlus = True
        ExportDo(cEinst.dsEinfVar)
        ' Once the send succeeds, ZuSenden is cleared.
        Assert.False(CBool(Sql("ARBEIT", sZuSenden)))
    End Sub

    ' The service as the service manager drives it.
    Private Class Dienst
        Inherits Global.SytaRel.SytaRel
        ''' <summary>
        ''' These are the service's start and stop entry points, reached here through this subclass
        ''' as the service manager would reach them.
        ''' </summary>
        Public Sub Starten()
            OnStart({})
        End Sub
        Public Sub Beenden()
            OnStop()
        End Sub
    End Class

    <Fact>
    Public Sub Dienst_ExportiertNachFehlerImDurchlaufWeiter_UndLaesstSichBeenden()
        Assert.True(Einlesen())
        Tab_Stdrdwerte.SetWert("GoogleCal_AutoSync", "-1")
        Tab_Stdrdwerte.SetWert("Google_KalenderSyncTage", "30 Tage")
        Dim d As New Dienst
        Try
            d.Starten()
            ' the pass ends in CInt of the sync days, with the sync flag set
            WaitFor(Function() cEinst.GoogleCal_SyncGestartet)
            Auftrag(7501, 7501)
            Dim id As Integer = Spool("Auftrag", "7501", 7)
            ' The wait below only ends if the loop gets past the stuck sync and sends the queued
            ' order.
            d.mLastStart = Now.AddHours(-1) ' the flag has been set for more than 30 minutes
            WaitFor(Function() New Tab_MobilSpool(id).Gesendet <> Nothing)
            ' Stopping runs on a separate task with a 10-second limit, so a stop that hangs fails
            ' the test instead of blocking the run.
            Assert.True(Threading.Tasks.Task.Run(AddressOf d.Beenden).Wait(10000))
        Finally
            ' Restores the settings and the flag so that later tests neither start a Google sync
            ' nor see one running.
            Tab_Stdrdwerte.SetWert("GoogleCal_AutoSync", "0")
            Tab_Stdrdwerte.SetWert("Google_KalenderSyncTage", "30")
            cEinst.GoogleCal_SyncGestartet = False
        End Try
    End Sub

    <Fact>
    Public Sub UnlesbaresDokumentUndFehlerhafteStammdaten_BehaltenIhrenSendefehler()
        Assert.True(Einlesen())
        ' The document row names a file that does not exist, so the export cannot read it.
        Sql("BRIEFE", "INSERT INTO DokumentDateien(DateiNr,DateiBez,DateiName,Belegart,BelegNr) VALUES('D7401','Foto','fehlt7401.jpg','Auftrag',7401)")
        Dim idDok As Integer = Spool("Dokument", "D7401", 7)
        Dim idStamm As Integer = Spool("DokumentDateien_APP", "", 0)
        ' A filter on a column that does not exist makes the table query fail for this queue row.
        Sql("PROJEKT", "UPDATE MobilSpool SET TabFilter='Unbekannt = 1' WHERE ID=@p0", idStamm)
        ExportDo(cEinst.dsEinfVar)
        Dim dok As New Tab_MobilSpool(idDok), stamm As New Tab_MobilSpool(idStamm)
        ' Each failure is recorded on its own row, and neither row is marked as sent.
        Assert.Contains("kann nicht zugegriffen werden", dok.Sendefehler)
        Assert.NotEqual("", stamm.Sendefehler)
        Assert.Equal(Nothing, dok.Gesendet)
        Assert.Equal(Nothing, stamm.Gesendet)
    End Sub

End Class
