Imports SytaRel.TransferService

''' <summary>
''' Settings, data classes and the transfer client, as the service's loop uses them.
''' </summary>
Public Class ServiceTests

    ''' <summary>
    ''' Einlesen writes Config.xml pointing at ErpPfad and then calls cEinst.Read_All, so every
    ''' field checked below holds what Read_All read from that folder's hw2000.ini and from the
    ''' settings table.
    ''' </summary>
    <Fact>
    Public Sub ReadAll_ReadsIniAndSettingsTable_AndRefusesMissingEntries()
        Assert.True(Einlesen())
        Assert.Equal("127.0.0.1", cEinst.MySQL_Server)
        Assert.Equal("hw_auftrag", cEinst.MySQL_DB_Auftrag)
        Assert.True(Directory.Exists(cEinst.PathTemp))
        Assert.Equal("http://127.0.0.1:8733/TransferService.svc", cEinst.Ws_URL)
        Assert.True(cEinst.IsActive_Android)
        ' MWSt is compared as the Double 19.0, so the stored setting must convert to exactly that
        ' value.
        Assert.Equal(19.0, cEinst.MWSt)

        ' An ERP folder whose hw2000.ini lacks the server is refused, and so is one without ini.
        Dim sLeer As String = Path.Combine(Path.GetTempPath(), "erp-ohne-server") & "/"
        ' The folder name is fixed, so every run reuses the same folder; CreateDirectory does
        ' nothing when it already exists, and the ini is rewritten each time.
        Directory.CreateDirectory(sLeer)
        ' The copy keeps every line of the real ini except those starting with "server=", so the
        ' missing server is the only difference; StartsWith is case-sensitive here, so a line
        ' starting "Server=" would be kept.
        File.WriteAllLines(sLeer & "hw2000.ini", File.ReadAllLines(ErpPfad & "hw2000.ini").Where(Function(l) Not l.StartsWith("server=")))
        ' Config.xml now names the reduced folder, so the next Read_All reads that folder and not
        ' ErpPfad.
        WriteConfig(sLeer)
        Assert.False(cEinst.Read_All())
        File.Delete(sLeer & "hw2000.ini")
        ' With hw2000.ini deleted the folder has no ini at all, which is the second case that must
        ' be refused.
        Assert.False(cEinst.Read_All())
        ' Config.xml beside the entry assembly is shared, so it is pointed back at ErpPfad to
        ' leave a good state for the tests that run later.
        Assert.True(Einlesen())
    End Sub

    <Fact>
    Public Sub TabClass_InsertReadByFilterUpdate_AndNoMatch()
        Assert.True(Einlesen())
        Dim spool As New Tab_MobilSpool With {.Belegart = "Auftrag", .BelegNr = "4711", .MitarbNr = 3, .MobilApp = "Android", .Funktion = "Mobil", .Erstellt = Now}
        Assert.True(spool.Insert())
        Dim gelesen As New Tab_MobilSpool
        ' The filter is a raw SQL condition; Gesendet IS NULL matches the new row because the
        ' initialiser above never set Gesendet.
        Assert.True(gelesen.ReadByFilter("BelegNr = '4711' AND Gesendet IS NULL"))
        Assert.Equal(3, gelesen.MitarbNr)
        gelesen.Sendefehler = "kaputt"
        gelesen.Update()
        ' A fresh object built from the ID reads the row again, so the assertion sees the stored
        ' Sendefehler and not the value held in memory.
        Assert.Equal("kaputt", New Tab_MobilSpool(gelesen.ID).Sendefehler)
        ' A key that has no row sets NoMatch; the constructor must not throw for the test to pass.
        Assert.True(New Tab_Arbeitsbericht("gibt-es-nicht").NoMatch)
    End Sub

    <Fact>
    Public Sub TransferClient_OrderUpAndDown_DocumentDown_Version()
        Assert.True(Einlesen())
        Dim sDaten As String = Environment.GetEnvironmentVariable("SYTAREL_TRANSFER_DATA")
        Dim ws As New WsAndroid
        ' The file lands at 1000/fromFirma/auftrag/5/A17.json: 5 becomes the employee folder, 17
        ' gets the prefix A, and the last argument is stored unchanged as the Daten property.
        Assert.True(ws.putAuftrag("Auftrag", 17, 5, "offen", "", "{""Nr"":17}"))
        Dim gesendet = Newtonsoft.Json.Linq.JObject.Parse(File.ReadAllText(Path.Combine(sDaten, "1000/fromFirma/auftrag/5/A17.json")))
        Assert.Equal("{""Nr"":17}", gesendet("Daten").ToString())

        Directory.CreateDirectory(Path.Combine(sDaten, "1000/toFirma/auftrag/6"))
        File.WriteAllText(Path.Combine(sDaten, "1000/toFirma/auftrag/6/A18.json"), "{""Nr"":18}")
        ' getAuftrag takes the file name without its extension plus the employee folder, and
        ' returns the raw text of 1000/toFirma/auftrag/6/A18.json.
        Assert.Equal("{""Nr"":18}", ws.getAuftrag("A18", "6"))

        Directory.CreateDirectory(Path.Combine(sDaten, "1000/toFirma/dokument/6"))
        File.WriteAllText(Path.Combine(sDaten, "1000/toFirma/dokument/6/9.json"), "{""AuftragNr"":""A18""}")
        ' ver.txt holds semicolon-separated fields: kind, minimum version and message; GetVer must
        ' answer with the second field of the WinDienst line.
        File.WriteAllText(Path.Combine(sDaten, "ver.txt"), "WinDienst;2.0.0.0;Bitte aktualisieren")
        ' The client calls the URL read from the settings, so a service must be listening there
        ' while this test runs.
        Dim c As New TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
        Dim dok As DokumentResponse = c.DokumentFromServerToFirma(New DokumentRequest With {.FirmaNr = "1000", .PW = cEinst.Ws_Firma_PW, .MitarbeiterNr = "6", .DateiNr = "9"})
        Assert.Equal("A18", dok.AuftragNr)
        Dim ver As VerResponse = c.GetVer(New VerRequest With {.FirmaNr = "1000", .FirmaPW = cEinst.Ws_Firma_PW, .VerArt = "WinDienst", .VerIst = "1.0.0.0"})
        Assert.Equal("2.0.0.0", ver.VerMin)
        c.Close()
    End Sub

End Class
