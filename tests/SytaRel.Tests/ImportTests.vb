Imports MySql.Data.MySqlClient

''' <summary>
''' Import from the app: what the app left on the transfer stand-in (SYTAREL_TRANSFER_DATA, firm
''' 1000, employee 7) is fetched by the worker functions ImpAuf_List and ImpDok_List.
''' </summary>
Public Class ImportTests

    Private Shared ReadOnly Transfer As String = Environment.GetEnvironmentVariable("SYTAREL_TRANSFER_DATA")

    ''' <summary>
    ''' Runs one statement on the named database and returns the first column of the first row;
    ''' callers that send INSERT or UPDATE ignore the result.
    ''' </summary>
    Private Shared Function Sql(sKatalog As String, sSql As String) As Object
        Return MySqlHelper.ExecuteScalar(cEinst.GetConnStr(sKatalog), sSql)
    End Function

    ''' <summary>
    ''' Leaves Daten as the app would under toFirma/&lt;kind&gt;/7/&lt;Nr&gt;.json; gives the path.
    ''' </summary>
    Private Shared Function Put(sArt As String, sNr As String, sDaten As String) As String
        ' Employee 7's folder below toFirma of firm 1000, created if missing.
        Dim d As String = Path.Combine(Transfer, "1000", "toFirma", sArt, "7")
        Directory.CreateDirectory(d)
        File.WriteAllText(Path.Combine(d, sNr & ".json"), sDaten)
        Return Path.Combine(d, sNr & ".json")
    End Function

    Private Shared Sub Auftrag(iNr As Integer)
        ' Values are joined into the text because the helper takes no parameters; the order starts
        ' with Status Mobil gesendet, StatusAbarbeitung 03 and customer 10001, which the imports
        ' below change or copy.
        Sql("hw_auftrag", "INSERT INTO Auftrag(Nr,ProjektID,KundenNr,Name1,Status,StatusAbarbeitung,LohnHptGrp,LohnGrp,`MwSt%`,Kostenstelle) VALUES(" & iNr & ",1,10001,'Muster GmbH','Mobil gesendet','03',1,1,19,'100')")
    End Sub

    <Fact>
    Public Sub Order_WithPositionMaterialAndStatus()
        Assert.True(Einlesen())
        Auftrag(81001)
        ' Order numbers carry the type letter A in front, and dates use the day-first dotted form
        ' with a time; the four sections are header, position, material and status history.
        Dim f As String = Put("auftrag", "A81001", "{""Auftrag"":[{""AuftragNr"":""A81001"",""AuftragTyp"":""A"",""Datum"":""02.03.2026 00:00:00"",""MitarbNr"":""7"",""Status"":""05"",""StatusU"":""erledigt"",""StatusDatumZeit"":""05.03.2026 16:30:00"",""AbgeschlossenDat"":""05.03.2026 16:30:00"",""Notiz"":""Kunde wünscht Rückruf"",""AuftragText"":""Heizung prüfen"",""AuftragTextDurchgef"":""Ventil getauscht"",""KdnNr"":""10001"",""KdnName1"":""Muster GmbH""}]," &
            """AuftragPos"":[{""PosID"":""0"",""PosGUID"":""a1b2c3d4-0000-4000-8000-000000081001"",""AuftragNr"":""A81001"",""TitelID"":"""",""PosArt"":""Normal"",""Kurztext"":""Thermostatventil getauscht"",""VPE"":""1"",""ME"":""Stk"",""Menge"":""2"",""EK"":""10"",""VK"":""15""}]," &
            """AuftragPosMat"":[{""PosGUID"":""a1b2c3d4-1111-4000-8000-000000081001"",""AuftragNr"":""A81001"",""IdentNr"":""TV100"",""Kurztext"":""Thermostatventil"",""VPE"":""1"",""ME"":""Stk"",""Menge"":""2"",""EK"":""9.5""}]," &
            """AuftragStatusHis"":[{""GUID"":""a1b2c3d4-2222-4000-8000-000000081001"",""AuftragNr"":""A81001"",""Status"":""05"",""StatusU"":""erledigt"",""StatusDatumZeit"":""05.03.2026 16:30:00"",""StatusBemerkungen"":""Arbeiten abgeschlossen""}]}")

        ' Fetches and applies the waiting order files.
        ImpAuf_List()

        ' The header switches Status to Mobil importiert and takes the app's 05 as the processing
        ' status.
        Assert.Equal("Mobil importiert", Sql("hw_auftrag", "SELECT Status FROM Auftrag WHERE Nr = 81001"))
        Assert.Equal("05", Sql("hw_auftrag", "SELECT StatusAbarbeitung FROM Auftrag WHERE Nr = 81001"))
        Assert.Equal(2.0, Sql("hw_auftrag", "SELECT Menge FROM AuftragPos WHERE posGUID = 'a1b2c3d4-0000-4000-8000-000000081001'"))
        ' The material line is also booked to stock for the order, with its quantity of 2.
        Assert.Equal(2.0, Sql("hw_auftrag", "SELECT Menge FROM AuftragLagerBuchung WHERE BelegNr = 81001 AND IdentNr = 'TV100'"))
        Assert.Equal("Arbeiten abgeschlossen", Sql("hw_auftrag", "SELECT StatusBemerkungen FROM AuftragStatusAbarbeitungHis WHERE Nr = 81001"))
        ' A file with .abgeholt appended, beside the original, confirms the pickup.
        Assert.True(File.Exists(f & ".abgeholt"))
    End Sub

    <Fact>
    Public Sub WorkingTime_BecomesArbeitsberichtAndLabourPosition()
        Assert.True(Einlesen())
        Auftrag(81002)
        ' Employee 81 is in wage group 81, which the wage row ties to EK1 48 and EKLohnProStd 30;
        ' wage type 81 counts hours.
        Sql("hw_adressen", "INSERT INTO Mitarb(Nr,Name1,LohnGrp) VALUES(81,'Monteur 81',81)")
        Sql("hw_blgeinst", "INSERT INTO LohnGrp(LohnHptGrp,LohnGrp,EK1,EK2,EKLohnProStd) VALUES(99,81,48,25,30)")
        Sql("hw_blgeinst", "INSERT INTO Lohnarten(LohnartNr,Bez,KzStd) VALUES('81','Normalstunde',1)")
        ' 07:30 to 12:00 with a 30-minute pause gives the 4 hours also sent in Stunden; AuftragNr
        ' A81002 links the time to order 81002.
        Dim f As String = Put("auftrag", "Z81002-1", "{""Arbeitszeit"":[{""ArbeitszeitGUID"":""a1b2c3d4-3333-4000-8000-000000081002"",""MitarbNr"":""81"",""VonDatumZeit"":""05.03.2026 07:30:00"",""BisDatumZeit"":""05.03.2026 12:00:00"",""Pause"":""30.12.1899 00:30:00"",""Stunden"":""4"",""Arbeiten"":""Heizung entlüftet"",""LohnartNr"":""81"",""AuftragNr"":""A81002"",""Deleted"":""false""}]}")

        ' The flag also copies the hours into the order as a position; it is reset in Finally so
        ' that other tests import times without it.
        cEinst.AndroidEinst_ZeitenCopy2Pos = True
        Try
            ImpAuf_List()
        Finally
            cEinst.AndroidEinst_ZeitenCopy2Pos = False
        End Try

        Using rd As MySqlDataReader = MySqlHelper.ExecuteReader(cEinst.GetConnStr("hw_arbeit"), "SELECT * FROM Arbeitsbericht WHERE GUID = 'a1b2c3d4-3333-4000-8000-000000081002'")
            Assert.True(rd.Read())
            Assert.Equal("Auftrag", rd("Belegart"))
            Assert.Equal(81002, rd("BelegNr"))
            ' The time carried no customer number, so KundenNr 10001 comes from the order.
            Assert.Equal(10001, rd("KundenNr"))
            ' The date and the start time land in separate columns, and the pause keeps its
            ' base-day date form.
            Assert.Equal(New Date(2026, 3, 5), rd("Datum"))
            Assert.Equal(New TimeSpan(7, 30, 0), rd("vonZeit"))
            Assert.Equal(New Date(1899, 12, 30, 0, 30, 0), rd("Pause"))
            Assert.Equal(4.0, rd("Stunden"))
            ' 192 is 4 hours times the EK1 of 48, and 120 is 4 hours times the EKLohnProStd of 30,
            ' both from the wage group inserted above.
            Assert.Equal(192.0, rd("LohnProStdGes"))
            Assert.Equal(120.0, rd("DMGesamt"))
            Assert.True(CBool(rd("KzÜbernommen")))
            ' the hours went into the order as a labour position
            Assert.Equal(4.0, Sql("hw_auftrag", "SELECT Menge FROM AuftragPos WHERE Kostenart = 94 AND PosiD = " & CInt(rd("PosID"))))
        End Using
        Assert.True(File.Exists(f & ".abgeholt"))
    End Sub

    <Fact>
    Public Sub Document_LandsInDocumentFolderWithRow()
        Assert.True(Einlesen())
        Auftrag(81003)
        ' The image data travels inside the JSON; DatumZeit decides the year and day folder, and
        ' only the last part of the device path in DateiName is kept as the file name.
        Dim f As String = Put("dokument", "a1b2c3d4-4444-4000-8000-000000081003", "{""DokumentDatei"":[{""DateiGUID"":""a1b2c3d4-4444-4000-8000-000000081003"",""AuftragNr"":""A81003"",""DateiBez"":""Foto Heizraum"",""DateiEndung"":""png"",""DatumZeit"":""2026-03-05T10:15:00"",""DateiKByte"":""1"",""DateiName"":""/storage/emulated/0/DCIM/IMG_81003.png"",""KzImage"":true,""Beschreibung"":"""",""Daten"":""iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==""}]}")

        ImpDok_List()

        Dim sDatei As String = Path.Combine(ErpPfad, "Daten", "Briefe", "Dokumente", "Dok2026", "03-05", "IMG_81003.png")
        ' Comparing the first four bytes shows that the file holds binary image data rather than
        ' the text of Daten.
        Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47}, File.ReadAllBytes(sDatei).Take(4).ToArray())
        ' AdressNr is taken from the order's customer, 10001.
        Assert.Equal(10001, Sql("hw_briefe", "SELECT AdressNr FROM DokumentDateien WHERE DateiNr = 'a1b2c3d4-4444-4000-8000-000000081003' AND Belegart = 'Auftrag' AND BelegNr = 81003"))
        Assert.True(File.Exists(f & ".abgeholt"))
    End Sub

    <Fact>
    Public Sub OrderListWithErrorNumber_IsLoggedAndNothingImported()
        Assert.True(Einlesen())
        Auftrag(81004)
        Dim sPw As String = Path.Combine(Transfer, "1000", "pw.txt")
        ' A different password in pw.txt makes the login of firm 1000 fail.
        File.WriteAllText(sPw, "anderes")
        Dim f As String = Put("auftrag", "A81004", "{""Auftrag"":[{""AuftragNr"":""A81004"",""AuftragTyp"":""A"",""MitarbNr"":""7"",""Status"":""05""}]}")
        Dim sLog As String = Path.Combine(modAf.ApplicationPath(), "Error.txt")
        ' The log size in bytes is recorded so that only new entries are decoded and searched.
        Dim n As Integer = If(File.Exists(sLog), CInt(New FileInfo(sLog).Length), 0)
        Try
            ImpAuf_List()
            ' The order file is left in place, with no confirmation.
            Assert.True(File.Exists(f))
        Finally
            ' Both files are removed in Finally so that neither the wrong password nor the unread
            ' order reaches later tests.
            File.Delete(sPw)
            File.Delete(f)
        End Try

        Assert.Contains("Anmeldung der Firma 1000 fehlgeschlagen", Text.Encoding.UTF8.GetString(File.ReadAllBytes(sLog).Skip(n).ToArray()))
        ' The order's status is unchanged.
        Assert.Equal("Mobil gesendet", Sql("hw_auftrag", "SELECT Status FROM Auftrag WHERE Nr = 81004"))
    End Sub

    <Fact>
    Public Sub BuOOrder_UpdatesOrderPositionAndHistory()
        Assert.True(Einlesen())
        ' BuO orders have their own tables; this one starts with processing status 03.
        Sql("hw_auftrag", "INSERT INTO BuO_Auftrag(Nr,KundenNr,StatusAbarbeitung,Kostenstelle) VALUES(81005,10001,'03','100')")
        ' Type B with a number that has no letter prefix; the position has 3 pieces at 12.5 each.
        Dim f As String = Put("auftrag", "81005", "{""Auftrag"":[{""AuftragNr"":""81005"",""AuftragTyp"":""B"",""MitarbNr"":""7"",""Status"":""06"",""StatusU"":""erledigt"",""StatusDatumZeit"":""05.03.2026 16:30:00"",""Notiz"":""Schaden behoben"",""AuftragTextDurchgef"":""Dichtung ersetzt""}]," &
            """AuftragPos"":[{""PosID"":""0"",""PosGUID"":""a1b2c3d4-6666-4000-8000-000000081005"",""AuftragNr"":""81005"",""IdentNr"":"""",""Kurztext"":""Dichtung ersetzt"",""VPE"":""1"",""ME"":""Stk"",""Menge"":""3"",""VK"":""12.5""}]," &
            """AuftragStatusHis"":[{""GUID"":""a1b2c3d4-7777-4000-8000-000000081005"",""AuftragNr"":""81005"",""Status"":""06"",""StatusU"":""erledigt"",""StatusDatumZeit"":""05.03.2026 16:30:00"",""StatusBemerkungen"":""fertig""}]}")
        ' Switched on only for this import and reset in Finally.
        cEinst.IsBuO_BA = True
        Try
            ImpAuf_List()
        Finally
            cEinst.IsBuO_BA = False
        End Try

        Assert.Equal("06", Sql("hw_auftrag", "SELECT StatusAbarbeitung FROM BuO_Auftrag WHERE Nr = 81005"))
        ' PosVK is the line total: 3 times 12.5 gives 37.5.
        Assert.Equal(37.5, Sql("hw_auftrag", "SELECT PosVK FROM BuO_AuftragPos WHERE Nr = 81005 AND posGUID = 'a1b2c3d4-6666-4000-8000-000000081005'"))
        Assert.Equal("fertig", Sql("hw_auftrag", "SELECT StatusBemerkungen FROM BuO_AuftragStatusHistorie WHERE Nr = 81005"))
        Assert.True(File.Exists(f & ".abgeholt"))
    End Sub

    <Fact>
    Public Sub OrderFromDevice_GetsNewNumber_DocumentFollows()
        Assert.True(Einlesen())
        ' A document for the temporary device number M81006-7-1 arrives before that order exists.
        Put("dokument", "a1b2c3d4-8888-4000-8000-000000081006", "{""DokumentDatei"":[{""DateiGUID"":""a1b2c3d4-8888-4000-8000-000000081006"",""AuftragNr"":""M81006-7-1"",""DateiBez"":""Foto Zähler"",""DateiEndung"":""png"",""DatumZeit"":""2026-03-06T09:05:00"",""DateiKByte"":""1"",""DateiName"":""IMG_81006.png"",""Daten"":""iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAYAAAAfFcSJAAAADUlEQVR42mNk+M9QDwADhgGAWjR9awAAAABJRU5ErkJggg==""}]}")
        ImpDok_List()
        ' It cannot be assigned yet, so it is kept with BelegNr 0 in the group App Fehler
        ' Zuordnung.
        Assert.Equal("App Fehler Zuordnung", Sql("hw_briefe", "SELECT Grp FROM DokumentDateien WHERE DateiNr = 'a1b2c3d4-8888-4000-8000-000000081006' AND BelegNr = 0"))

        ' NrTempMobil and Kategorie carry the device number, and the ERP gives the order a new
        ' number of its own.
        Put("auftrag", "M81006-7-1", "{""Auftrag"":[{""AuftragNr"":""M81006-7-1"",""AuftragTyp"":""A"",""NrTempMobil"":""M81006-7-1"",""Kategorie"":""M81006-7-1"",""Datum"":""06.03.2026 00:00:00"",""MitarbNr"":""7"",""Status"":""02"",""AuftragText"":""Wasserhahn tropft"",""KdnNr"":""10001"",""KdnName1"":""Muster GmbH""}]}")
        ImpAuf_List()
        ' The new number is found through Kategorie, since the test cannot know it in advance.
        Dim iNr As Integer = CInt(Sql("hw_auftrag", "SELECT Nr FROM Auftrag WHERE Kategorie = 'M81006-7-1'"))
        Assert.Equal("Muster GmbH", Sql("hw_auftrag", "SELECT Name1 FROM Auftrag WHERE Nr = " & iNr))
        ' The confirmation is filed under the new number with prefix A, not under the device
        ' number.
        Assert.True(File.Exists(Path.Combine(Transfer, "1000", "toFirma", "auftrag", "7", "A" & iNr & ".json.abgeholt")))

        ImpDok_List()
        ' The second document pass moves the document to the new order and marks it Korrigiert in
        ' Suchwort2.
        Assert.Equal(iNr, Sql("hw_briefe", "SELECT BelegNr FROM DokumentDateien WHERE DateiNr = 'a1b2c3d4-8888-4000-8000-000000081006' AND Suchwort2 = 'Korrigiert'"))
    End Sub

    <Fact>
    Public Sub ReportFromDevice_IsConfirmedUnderItsNewNumber()
        Assert.True(Einlesen())
        ' Type W goes to the service reports in hw_wartung instead of the orders.
        Put("auftrag", "M81009-7-1", "{""Auftrag"":[{""AuftragNr"":""M81009-7-1"",""AuftragTyp"":""W"",""NrTempMobil"":""M81009-7-1"",""Kategorie"":""M81009-7-1"",""Datum"":""06.03.2026 00:00:00"",""MitarbNr"":""7"",""Status"":""02"",""AuftragText"":""Therme warten"",""KdnNr"":""10001"",""KdnName1"":""Muster GmbH""}]}")
        ImpAuf_List()
        Dim iNr As Integer = CInt(Sql("hw_wartung", "SELECT Nr FROM WaBericht WHERE Kategorie = 'M81009-7-1'"))
        ' As with orders, the confirmation uses the new report number with prefix W.
        Assert.True(File.Exists(Path.Combine(Transfer, "1000", "toFirma", "auftrag", "7", "W" & iNr & ".json.abgeholt")))
    End Sub

    <Fact>
    Public Sub BilledOrderCopiedToInvoice_IsRefusedButConfirmed()
        Assert.True(Einlesen())
        ' 95 abgerechnet is registered under master 05 Berechnet, and getStatusByMaster looks up
        ' the detail status that the order then gets.
        Sql("hw_projekt", "INSERT INTO StatusAbarbeitung(Status,MasterStatus) VALUES('95 abgerechnet','05 Berechnet')")
        Dim sBerechnet As String = New Tab_StatusAbarbeitung().getStatusByMaster("05 Berechnet")
        Auftrag(81007)
        Sql("hw_auftrag", "UPDATE Auftrag SET StatusAbarbeitung = '" & sBerechnet & "' WHERE Nr = 81007")
        ' The BelegCopy row records that order 81007 was copied into invoice 7.
        Sql("hw_projekt", "INSERT INTO BelegCopy(QBelegart,QBelegNr,ZBelegart,ZBelegNr) VALUES('Auftrag',81007,'Rechnung',7)")
        Dim f As String = Put("auftrag", "A81007", "{""Auftrag"":[{""AuftragNr"":""A81007"",""AuftragTyp"":""A"",""MitarbNr"":""7"",""Status"":""05""}],""AuftragPos"":[{""PosGUID"":""a1b2c3d4-9999-4000-8000-000000081007"",""Kurztext"":""nachträglich"",""Menge"":""1""}]}")

        ImpAuf_List()

        ' Neither the new position nor the status change is imported.
        Assert.Equal(0L, Sql("hw_auftrag", "SELECT COUNT(*) FROM AuftragPos WHERE posGUID = 'a1b2c3d4-9999-4000-8000-000000081007'"))
        Assert.Equal("Mobil gesendet", Sql("hw_auftrag", "SELECT Status FROM Auftrag WHERE Nr = 81007"))
        ' The refusal is stored as an error row in MobilStatus for the order, while the file is
        ' still confirmed as picked up.
        Assert.Contains("bereits in eine Rechnung kopiert", CStr(Sql("hw_projekt", "SELECT Fehler FROM MobilStatus WHERE KzFehler = 1 AND KeyID = 81007")))
        Assert.True(File.Exists(f & ".abgeholt"))
    End Sub

    <Fact>
    Public Sub Order_WithEquipmentMeasurementAndNote_SetsServiceDateAndTask()
        Assert.True(Einlesen())
        Auftrag(81008)
        ' The customer object named in AnlObjekt is created first.
        Sql("hw_adressen", "INSERT INTO KdnObj(KundenNr,Objekt) VALUES(10001,'Haus 81008')")
        ' The order points at the equipment by AnlGUID, and the measurement refers to the same
        ' GUID through MesswAnlGUID.
        Put("auftrag", "A81008", "{""Auftrag"":[{""AuftragNr"":""A81008"",""AuftragTyp"":""A"",""MitarbNr"":""7"",""Status"":""04"",""StatusU"":""in Arbeit"",""AbgeschlossenDat"":""05.03.2026 16:30:00"",""Notiz"":""Bitte Ersatzteil bestellen"",""AnlGUID"":""a1b2c3d4-aaaa-4000-8000-000000081008""}]," &
            """Anlagen"":[{""AnlGUID"":""a1b2c3d4-aaaa-4000-8000-000000081008"",""AnlKdnNr"":""10001"",""AnlObjekt"":""Haus 81008"",""AnlTypeBez"":""Gastherme"",""Anl01"":""Vaillant""}]," &
            """AnlagenMesswerte"":[{""MesswGUID"":""a1b2c3d4-bbbb-4000-8000-000000081008"",""MesswAnlGUID"":""a1b2c3d4-aaaa-4000-8000-000000081008"",""MesswDatum"":""04.03.2026 10:00:00"",""MesswMitarbeiterNr"":""7"",""Messw01"":""1.5""}]}")
        ' Notes go to employee 3, and RegelLetzteWartung 2 is the rule the check below describes;
        ' both are reset in Finally.
        cEinst.Mobil_NotizMitarbeiterNr = 3
        cEinst.RegelLetzteWartung = 2
        Try
            ImpAuf_List()
        Finally
            cEinst.Mobil_NotizMitarbeiterNr = 0
            cEinst.RegelLetzteWartung = 0
        End Try

        ' rule 2: the last service is the newest measurement, not the order's end
        Assert.Equal(New Date(2026, 3, 4, 10, 0, 0), Sql("hw_adressen", "SELECT a.LetzteWartung FROM Anlagen a JOIN AnlagenMesswerte m ON m.AnlID = a.AnlID WHERE m.GUID = 'a1b2c3d4-bbbb-4000-8000-000000081008'"))
        ' The note became a task (KzAufgabe) for employee 3 on order 81008.
        Assert.Equal(3, Sql("hw_adressen", "SELECT MitarbeiterNr FROM KalenderTermine WHERE KzAufgabe <> 0 AND Belegart = 'Auftrag' AND BelegNr = 81008"))
    End Sub

End Class
