' Builds the JSON pieces of an order export for the mobile side. Each function reads database rows
' through the Tab_ list classes, copies their fields into a Mob_ transfer object, and serializes
' it with Json.NET. The result is either appended to an array passed in by the caller or attached
' as a new array under a fixed key of the given JObject. Sub-positions, stock bookings,
' surcharges, measurements, status history and appointments carry the prefixed order number, and
' position-bound rows also carry a position GUID, which is created and saved on the source row
' when missing. The surcharge and measurement functions only append to shared arrays, so the
' caller decides where those arrays end up. Every function catches its own exceptions, reports
' them through msgError and returns False, and Option Compare Text makes all string comparisons
' here case-insensitive.
Option Compare Text

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Module modExport

    ''' <summary>
    ''' Exports the sub-positions of one position. Rows whose ParentID equals pos.PosiD, requested
    ''' for the order's Belegart with PosNrInt as the order field, become the AuftragUPos array of
    ''' jPos. Their surcharges and measurements are appended to jArrPosAufschlag and jArrAufmass,
    ''' which the caller passes in. Returns True only when everything, including the final Add,
    ''' succeeded.
    ''' </summary>
    Function Exp_AuftragU_UPos(ByRef jPos As JObject, jArrPosAufschlag As JArray, jArrAufmass As JArray, ByRef pos As Tab_AuftragPos, ByRef auftrag As Tab_Auftrag) As Boolean
        Dim bReturn As Boolean = False
        Try
            ' PosiD is concatenated without quotes, so it goes into the filter as a numeric
            ' literal.
            Dim sWhere As String = "ParentID = " & pos.PosiD
            Dim jArrUPos As New JArray
            Dim posList As Tab_AuftragPosList = New Tab_AuftragPosList(auftrag.Belegart, sWhere, "PosNrInt")
            For Each posU As Tab_AuftragPos In posList.Items
                ' Surcharge and sum lines are not exported as sub-positions; under Option Compare
                ' Text the match ignores case, so "summe" is skipped as well.
                If Not (posU.PosArt = "Zuschl" Or posU.PosArt = "Summe") Then
                    Dim mobUPos As New Mob_AuftragUPos
                    mobUPos.ParentGUID = pos.posGUID
                    ' A sub-position without a GUID gets one, and it is written back at once, so
                    ' later exports send the same GUID and the surcharge and measurement rows
                    ' below can refer to it.
                    If posU.posGUID = "" Then
                        posU.posGUID = GUID_Create()
                        posU.Update()
                    End If
                    mobUPos.TitelID = posU.TiteliD
                    mobUPos.PosIDFirma = posU.PosiD
                    mobUPos.PosNrInt = posU.PosNrInt
                    mobUPos.PosNr = posU.PosNr
                    mobUPos.PosArt = posU.PosArt
                    mobUPos.IdentNr = posU.IdentNr
                    mobUPos.Kurztext = plaintext(posU.Text)
                    mobUPos.Langtext = plaintext(posU.TextSpeicher)
                    mobUPos.VPE = posU.VPE
                    mobUPos.pME = posU.pME
                    mobUPos.Menge = posU.Menge
                    mobUPos.EK = posU.EK
                    mobUPos.Aufschlag = posU.Aufschlag
                    mobUPos.VK = posU.VK
                    mobUPos.PosGUID = posU.posGUID
                    ' Sub-positions are always sent locked, while material rows from
                    ' Exp_AuftragU_PosMat are sent unlocked.
                    mobUPos.KzGesperrt = True
                    ' The order number sent out is the Belegart prefix followed by the number;
                    ' e.g. a prefix "A" and Nr 1234 give "A1234". The attached surcharge and
                    ' measurement rows copy this value.
                    mobUPos.AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr
                    mobUPos.FormelID = posU.FormelID
                    mobUPos.a = posU.A
                    mobUPos.b = posU.B
                    mobUPos.c = posU.C
                    mobUPos.d = posU.D
                    mobUPos.Zeile = posU.Zeile
                    mobUPos.WerkzeugNr = posU.WerkzeugNr
                    Dim jtokUPos As JObject = JObject.FromObject(mobUPos)
                    ' The rename is applied to the serialized copy after FromObject, so only the
                    ' JSON carries ME while mobUPos keeps pME.
                    JObj_RenameToken(jtokUPos, "pME", "ME")

                    jArrUPos.Add(jtokUPos)

                    'AnhängeDaten
                    Exp_AuftragU_UPosAufschlag(jArrPosAufschlag, auftrag.Belegart, mobUPos)
                    Exp_AuftragU_UPosAufmass(jArrAufmass, auftrag.Belegart, mobUPos)
                End If
            Next
            '-----Deleted
            Dim uposD_List As New Tab_AuftragPos_DeletedList(auftrag.Belegart, "ParentID = " & pos.PosiD, "")
            For Each posD As Tab_AuftragPos_Deleted In uposD_List.Items
                Dim mobUPdel As New Mob_AuftragUPos
                mobUPdel.IdentNr = "<gelöscht>"
                mobUPdel.PosArt = "Text"
                mobUPdel.PosGUID = posD.posGUID
                mobUPdel.Kurztext = posD.Bemerkungen
                mobUPdel.AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr
                ' Unlike live sub-positions, these tokens get no pME rename and no surcharge or
                ' measurement data.
                Dim jt As JToken = JToken.FromObject(mobUPdel)
                jArrUPos.Add(jt)
            Next

            ' JObject.Add throws if jPos already has an AuftragUPos key; the Catch then returns
            ' False, while the attachments already appended stay in the shared arrays.
            jPos.Add("AuftragUPos", jArrUPos)
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Exports the stock bookings whose BelegNr equals the order number as the AuftragPosMat array
    ''' of jObj; the filter uses only the number, not the Belegart. Each booking becomes a material
    ''' position whose own ID serves as both PosID and PosIDFirma.
    ''' </summary>
    Function Exp_AuftragU_PosMat(ByRef jObj As JObject, ByRef auftrag As Tab_Auftrag) As Boolean   'Positionen in Form einer Jarr in einem Positionsobjekt ablegen
        Dim sFncName As String = "Function Export.Exp_AuftragU_Pos "
        Dim bReturn As Boolean = False
        Try
            Dim sWhere As String = "BelegNr = " & auftrag.Nr
            Dim jarr As New JArray
            Dim AbucList As New Tab_AuftragLagerBuchungList(sWhere)
            For Each abuc As Tab_AuftragLagerBuchung In AbucList.Items

                Dim posMat As New Mob_AuftragPosMat
                ' A missing GUID is created and saved to the booking before export, so the row
                ' keeps the same identity across exports.
                If abuc.GUID = "" Then
                    abuc.GUID = GUID_Create()
                    abuc.Update()
                End If
                posMat.PosID = abuc.ID
                posMat.PosGUID = abuc.GUID
                posMat.AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr
                posMat.KzGesperrt = False
                posMat.PosIDFirma = abuc.ID
                ' Material rows have no position numbers of their own, so both are sent as 0 and
                ' PosArt is fixed to Normal.
                posMat.PosNrInt = 0
                posMat.PosNr = 0
                posMat.PosArt = "Normal"
                posMat.IdentNr = abuc.IdentNr
                posMat.Kurztext = plaintext(abuc.Text)
                posMat.Langtext = plaintext(abuc.TextSpeicher)
                posMat.VPE = abuc.VPE
                posMat.pME = abuc.pME
                posMat.Menge = abuc.Menge
                posMat.EK = abuc.EK
                Dim Token As JToken = JToken.FromObject(posMat)
                jarr.Add(Token)
            Next
            jObj.Add("AuftragPosMat", jarr)
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return bReturn
    End Function
    ''' <summary>
    ''' Appends one entry per surcharge row of the position to the caller's array and adds no key
    ''' itself. Rows are found by PosIDFirma, and each entry is tagged with the position's PosGUID
    ''' and AuftragNr. A position without surcharges adds nothing and still returns True.
    ''' </summary>
    Function Exp_AuftragU_PosAufschlag(ByRef jArr As JArray, sBelegart As String, mobPos As Mob_AuftragPos) As Boolean   'PosAufschlag in einem Positionsobjekt ablegen
        Dim sFncName As String = "Function modExport.sBelegart$, mobPos As Mob_AuftragPos "
        Dim bReturn As Boolean = False
        Try
            Dim sWhere As String = "PosID = " & mobPos.PosIDFirma
            Dim PosAufschlagList As New Tab_AuftragPosAufschlagList(sBelegart, sWhere, "")
            For Each PosAufschlag As Tab_AuftragPosAufschlag In PosAufschlagList.Items
                Dim mobPosAufschlag As New Mob_AuftragPosAufschlag

                mobPosAufschlag.PosAufschlagID = PosAufschlag.PosAufschlagID
                mobPosAufschlag.PosGUID = mobPos.PosGUID
                mobPosAufschlag.AuftragNr = mobPos.AuftragNr

                mobPosAufschlag.AufschlagNr = PosAufschlag.AufschlagNr
                mobPosAufschlag.Text = PosAufschlag.Text
                mobPosAufschlag.Aufschlagsatz = PosAufschlag.Aufschlagsatz
                mobPosAufschlag.Aufschlag = PosAufschlag.Aufschlag

                Dim jtok_PosAufschlag As JToken = JToken.FromObject(mobPosAufschlag)
                jArr.Add(jtok_PosAufschlag)
            Next

            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return bReturn
    End Function
    ''' <summary>
    ''' Same mapping as Exp_AuftragU_PosAufschlag, but for a sub-position; Exp_AuftragU_UPos calls
    ''' it for each exported sub-position.
    ''' </summary>
    Function Exp_AuftragU_UPosAufschlag(ByRef jArr As JArray, sBelegart As String, mobPos As Mob_AuftragUPos) As Boolean   'PosAufschlag in einem Positionsobjekt ablegen
        Dim sFncName As String = "Function modExport.sBelegart$, mobPos As Mob_AuftragPos "
        Dim bReturn As Boolean = False
        Try
            Dim sWhere As String = "PosID = " & mobPos.PosIDFirma
            Dim PosAufschlagList As New Tab_AuftragPosAufschlagList(sBelegart, sWhere, "")
            For Each PosAufschlag As Tab_AuftragPosAufschlag In PosAufschlagList.Items
                Dim mobPosAufschlag As New Mob_AuftragPosAufschlag

                mobPosAufschlag.PosAufschlagID = PosAufschlag.PosAufschlagID
                mobPosAufschlag.PosGUID = mobPos.PosGUID
                mobPosAufschlag.AuftragNr = mobPos.AuftragNr

                mobPosAufschlag.AufschlagNr = PosAufschlag.AufschlagNr
                mobPosAufschlag.Text = PosAufschlag.Text
                mobPosAufschlag.Aufschlagsatz = PosAufschlag.Aufschlagsatz
                mobPosAufschlag.Aufschlag = PosAufschlag.Aufschlag

                Dim jtok_PosAufschlag As JToken = JToken.FromObject(mobPosAufschlag)
                jArr.Add(jtok_PosAufschlag)
            Next

            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return bReturn
    End Function
    ''' <summary>
    ''' Appends the measurement lines of a position, looked up by PosIDFirma, to the caller's array.
    ''' The formula inputs a to d, the line text and the stored Ergebnis are copied as read, not
    ''' recomputed.
    ''' </summary>
    Function Exp_AuftragU_Aufmass(ByRef jArr As JArray, sBelegart As String, mobPos As Mob_AuftragPos) As Boolean
        Dim sFncName As String = "Function modExport.Exp_AuftragU_Aufmass "
        Dim bReturn As Boolean = False
        Try
            Dim sWhere As String = "PosID = " & mobPos.PosIDFirma
            Dim AufmasssList As New Tab_AuftragAufmassList(sBelegart, sWhere, "")
            For Each Aufmass As Tab_AuftragAufmass In AufmasssList.Items
                Dim mobAufmass As New Mob_AuftragAufmass

                mobAufmass.ID = Aufmass.AufmassID
                mobAufmass.PosGUID = mobPos.PosGUID
                mobAufmass.AuftragNr = mobPos.AuftragNr
                mobAufmass.Ort = Aufmass.Ort
                mobAufmass.ZeilenNr = Aufmass.ZeilenNr
                mobAufmass.FormelID = Aufmass.FormelID
                mobAufmass.a = Aufmass.a
                mobAufmass.b = Aufmass.b
                mobAufmass.c = Aufmass.c
                mobAufmass.d = Aufmass.d
                mobAufmass.Zeile = Aufmass.Zeile
                mobAufmass.Ergebnis = Aufmass.Ergebnis
                mobAufmass.WerkzeugNr = Aufmass.WerkzeugNr

                Dim jtok_Kopf As JToken = JToken.FromObject(mobAufmass)
                jArr.Add(jtok_Kopf)
            Next
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return bReturn
    End Function
    ''' <summary>
    ''' Sub-position counterpart of Exp_AuftragU_Aufmass, called from Exp_AuftragU_UPos so the lines
    ''' are tagged with the sub-position's GUID.
    ''' </summary>
    Function Exp_AuftragU_UPosAufmass(ByRef jArr As JArray, sBelegart As String, mobUPos As Mob_AuftragUPos) As Boolean
        Dim sFncName As String = "Function modExport.Exp_AuftragU_Aufmass "
        Dim bReturn As Boolean = False
        Try
            Dim sWhere As String = "PosID = " & mobUPos.PosIDFirma
            Dim AufmasssList As New Tab_AuftragAufmassList(sBelegart, sWhere, "")
            For Each Aufmass As Tab_AuftragAufmass In AufmasssList.Items
                Dim mobAufmass As New Mob_AuftragAufmass

                mobAufmass.ID = Aufmass.AufmassID
                mobAufmass.PosGUID = mobUPos.PosGUID
                mobAufmass.AuftragNr = mobUPos.AuftragNr
                mobAufmass.Ort = Aufmass.Ort
                mobAufmass.ZeilenNr = Aufmass.ZeilenNr
                mobAufmass.FormelID = Aufmass.FormelID
                mobAufmass.a = Aufmass.a
                mobAufmass.b = Aufmass.b
                mobAufmass.c = Aufmass.c
                mobAufmass.d = Aufmass.d
                mobAufmass.Zeile = Aufmass.Zeile
                mobAufmass.Ergebnis = Aufmass.Ergebnis
                mobAufmass.WerkzeugNr = Aufmass.WerkzeugNr

                Dim jtok_Kopf As JToken = JToken.FromObject(mobAufmass)
                jArr.Add(jtok_Kopf)
            Next
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return bReturn
    End Function
    ''' <summary>
    ''' Adds the status history entries of the order under AuftragStatusHis, requested with
    ''' StatusDatumZeit as the order field.
    ''' </summary>
    Function Exp_AuftragU_StatusHis(ByRef jObj As JObject, ByRef auftrag As Tab_Auftrag) As Boolean   'Mobilen Fertigungsstatus in Form einer Jarr in ein Auftragsobjekt ablegen
        Dim sFncName As String = "Function Export.Exp_AuftragU_StatusHis "
        Dim bReturn As Boolean = False
        Try
            Dim Wherestring As String = "Nr = " & auftrag.Nr
            Dim sBelegNrPrefix = c_BelegNrPrefix(auftrag.Belegart)
            Dim mStatlist_His As New Tab_AuftragStatusAbarbeitungHisList(auftrag.Belegart, Wherestring, "StatusDatumZeit")
            Dim jarrStatusHis As New JArray
            For Each mstat As Tab_AuftragStatusAbarbeitungHis In mStatlist_His.Items
                Dim Stat As New Mob_AuftragStatusHis
                Stat.AuftragNr = sBelegNrPrefix & auftrag.Nr
                Stat.Status = mstat.Status
                Stat.StatusU = mstat.StatusU
                Stat.StatusDatumZeit = mstat.StatusDatumZeit
                Stat.Sachbearbeiter = mstat.Sachbearbeiter
                Stat.StatusBemerkungen = mstat.StatusBemerkungen
                Stat.Wiedervorlage = mstat.Wiedervorlage
                ' Kategorie is filled from Status, so both fields carry the same value.
                Stat.Kategorie = mstat.Status
                Dim Token As JToken = JToken.FromObject(Stat)
                jarrStatusHis.Add(Token)
            Next
            jObj.Add("AuftragStatusHis", jarrStatusHis)
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Exports the order's calendar appointments, minus those flagged KzAufgabe, under the Termin
    ''' key. Each appointment gives one entry for its main employee and one more per employee listed
    ''' for it.
    ''' </summary>
    Function Exp_AuftragU_Termin(ByRef jObj As JObject, ByRef auftrag As Tab_Auftrag) As Boolean
        Dim sFncName As String = "Function Export.Exp_AuftragU_Termin "
        Dim bReturn As Boolean = False
        Try
            ' Belegart is quoted as text while BelegNr is inserted as a number.
            Dim sWhere As String = "Belegart = '" & auftrag.Belegart & "' and BelegNr = " & auftrag.Nr & " and Not KzAufgabe"
            Dim TerminList As New Tab_KalenderTermineList(sWhere, "")
            Dim jarr As New JArray
            For Each Termin As Tab_KalenderTermine In TerminList.Items
                Dim mTereminS_ As New Mob_Termin
                ' The prefix comes from the appointment's own Belegart, which the filter makes
                ' equal to the order's.
                mTereminS_.AuftragNr = c_BelegNrPrefix(Termin.Belegart) & Termin.BelegNr
                mTereminS_.Beschreibung = Termin.Beschreibung
                ' Date and time are stored separately and joined by c_DateAdd into one value for
                ' the receiver.
                mTereminS_.BisDatumZeit = c_DateAdd(Termin.BisDatum, Termin.BisZeit)
                mTereminS_.MeldeDatumZeit = Termin.MeldeDatumZeit
                mTereminS_.MitarbNr = Termin.MitarbeiterNr
                mTereminS_.MitarbText = Mitarb_getMitarbText(Termin.MitarbeiterNr)
                mTereminS_.Ort = ""
                mTereminS_.Suchbegriff = Termin.Suchbegriff
                mTereminS_.TerminGUID = Termin.GUID
                mTereminS_.VonDatumZeit = c_DateAdd(Termin.VonDatum, Termin.VonZeit)
                mTereminS_.KzGanztaegig = False
                mTereminS_.KzFix = Termin.KzMitarbeiterFix
                ' The stored color number is sent as a string produced by modAf.RGB_Long2String.
                mTereminS_.Farbe = modAf.RGB_Long2String(Termin.Balkenfarbe)
                Dim jt1 As JToken = JToken.FromObject(mTereminS_)
                jarr.Add(jt1)

                'die Mitarbeiter..
                Dim TminMitarbList As New Tab_KalenderTermineMitarbeiterList(Termin.ID)
                ' The same Mob_Termin object is reused for the employee copies, and only its GUID
                ' and employee fields change. FromObject has already built jt1 from it, and each
                ' later token is built before the next change.
                Dim Seq = 0
                Dim sTerminGUID = mTereminS_.TerminGUID
                For Each TerminMitarb As Tab_KalenderTermineMitarbeiter In TminMitarbList.Items
                    Seq += 1
                    ' Each copy gets its own GUID by suffixing a running number to the saved base
                    ' GUID. For example, base G with two listed employees yields G, G-1 and G-2,
                    ' and the suffixes never pile up because sTerminGUID keeps the base.
                    mTereminS_.TerminGUID = sTerminGUID & "-" & Seq
                    mTereminS_.MitarbNr = TerminMitarb.MitarbeiterNr
                    mTereminS_.MitarbText = Mitarb_getMitarbText(TerminMitarb.MitarbeiterNr)
                    Dim jt2 As JToken = JToken.FromObject(mTereminS_)
                    jarr.Add(jt2)
                Next
            Next
            jObj.Add("Termin", jarr)
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Exports the customer rows whose Nr equals KdnNr under the Kdn key; KdnNr is placed unquoted
    ''' into the filter, and a number with no match gives an empty array.
    ''' </summary>
    Function Exp_AuftragU_Kdn(ByRef jObj As JObject, ByRef KdnNr As String) As Boolean
        Dim sFncName As String = "Function Export.Exp_AuftragU_Kdn "
        Dim bReturn As Boolean = False
        Try
            Dim jarr As New JArray
            Dim KdnList As New Tab_KdnList("Nr = " & KdnNr, "")
            For Each Kdn As Tab_Kdn In KdnList.Items
                Dim mobKdn As New Mob_Kdn
                mobKdn.KdnNr = Kdn.Nr
                mobKdn.KdnSuchbegriff = Kdn.Matchcode
                mobKdn.KdnAnrede = Kdn.Anrede
                mobKdn.KdnName1 = Kdn.Name1
                mobKdn.KdnName2 = Kdn.Name2
                mobKdn.KdnName3 = Kdn.Name3
                mobKdn.KdnStrasse = Kdn.Strasse
                mobKdn.KdnPLZ = Kdn.SPLZ
                mobKdn.KdnOrt = Kdn.SOrt
                mobKdn.KdnTel1 = Kdn.Tel1
                mobKdn.KdnTel2 = Kdn.Tel2
                mobKdn.KdnTel3 = Kdn.Tel3
                ' The mail address is taken from the Tel4 field.
                mobKdn.KdnMail = Kdn.Tel4
                mobKdn.KdnAnsprechpartner = Kdn.Ansprechpartner
                mobKdn.KdnBemerkungen = Kdn.Bemerkungen
                mobKdn.KdnHinweis = Kdn.Hinweis
                Dim jt1 As JToken = JToken.FromObject(mobKdn)
                jarr.Add(jt1)
            Next
            jObj.Add("Kdn", jarr)
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Exports the customer's object entries matching both the customer number and the object name
    ''' under the KdnObj key.
    ''' </summary>
    Function Exp_AuftragU_KdnObj(ByRef jObj As JObject, ByVal sKdnNr As String, ByVal sObjekt As String) As Boolean
        Dim sFncName As String = "Function Export.Exp_AuftragU_KdnObj "
        Dim bReturn As Boolean = False
        Try
            ' Single quotes in sObjekt are doubled so the name stays one string literal in the
            ' filter, e.g. Haus'A becomes Haus''A; sKdnNr is inserted unquoted.
            Dim kdnObjList As New Tab_KdnObjList("KundenNr = " & sKdnNr & " AND Objekt = '" & Replace(sObjekt, "'", "''") & "'", "")
            Dim jarr As New JArray
            For Each kdnObj As Tab_KdnObj In kdnObjList.Items
                Dim mobObj As New Mob_KdnObj
                mobObj.ObjKdnNr = kdnObj.KundenNr
                mobObj.Objekt = kdnObj.Objekt
                mobObj.ObjSuchbegriff = kdnObj.ObjMatchcode
                mobObj.ObjAnrede = kdnObj.ObjAnrede
                mobObj.ObjName1 = kdnObj.ObjName1
                mobObj.ObjName2 = kdnObj.ObjName2
                mobObj.ObjName3 = kdnObj.ObjName3
                mobObj.ObjStrasse = kdnObj.ObjStrasse
                mobObj.ObjPLZ = kdnObj.ObjSPLZ
                mobObj.ObjOrt = kdnObj.ObjSOrt
                mobObj.ObjAnsprechpartner = kdnObj.ObjAnsprechpartner
                mobObj.ObjTel1 = kdnObj.ObjTel1
                mobObj.ObjTel2 = kdnObj.ObjTel2
                mobObj.ObjTel3 = kdnObj.ObjTel3
                ' As for the customer, the mail address comes from the fourth phone field.
                mobObj.ObjMail = kdnObj.ObjTel4
                mobObj.ObjBemerkungen = kdnObj.ObjBemerkungen
                mobObj.ObjHinweis = kdnObj.ObjHinweis
                mobObj.ObjBreitengrad = kdnObj.ObjBreitengrad
                mobObj.ObjLaengengrad = kdnObj.ObjLaengengrad
                Dim jt1 As JToken = JToken.FromObject(mobObj)
                jarr.Add(jt1)
            Next
            jObj.Add("KdnObj", jarr)
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Exports one plant by ID, together with its measured values and type data, into three arrays
    ''' under Anlagen, AnlagenMesswerte and AnlagenTypen. The three keys are added even when no
    ''' plant is found, and then hold empty arrays.
    ''' </summary>
    Function Exp_AuftragU_Anlage(ByRef jObj As JObject, ByVal sKdnNr As String, ByVal sObjekt As String, ByVal lAnlID As Long) As Boolean
        Dim sFncName As String = "Function Export.Exp_AuftragU_Anlage "
        Dim bReturn As Boolean = False
        Try
            Dim Anlagentyp As New Tab_AnlagenTypen
            ' CInt throws an OverflowException for IDs outside the Integer range, which the Catch
            ' reports and turns into False.
            Dim Anlage As New Tab_Anlagen(CInt(lAnlID))
            Dim jarr As New JArray
            Dim jarrM As New JArray
            Dim jarrT As New JArray

            If Not Anlage.NoMatch Then

                Dim mobAnlage As New Mob_Anlagen
                mobAnlage.AnlGUID = Anlage.GUID
                ' Customer number and object are taken from the parameters, not from the plant
                ' record.
                mobAnlage.AnlKdnNr = sKdnNr
                mobAnlage.AnlObjekt = sObjekt
                mobAnlage.AnlHinweis = Anlage.Hinweis
                mobAnlage.AnlSpezielles = Anlage.Spezielles
                mobAnlage.AnlLetzteWartung = Anlage.LetzteWartung
                ' Anl_ArrFill runs before the copy loop, which reads Anlage.Anl(1) through
                ' Anl(AnlCount) with the count taken from the mobile object.
                Anlage.Anl_ArrFill()
                For nr As Integer = 1 To mobAnlage.AnlCount
                    mobAnlage.Anl(nr) = Anlage.Anl(nr)
                Next
                mobAnlage.AnlTypeBez = Anlagentyp.Read_AnlTypeBez(Anlage.AnlTypeID)
                ' This object is serialized with GetJObj rather than JObject.FromObject.
                Dim jt_Anlage As JToken = mobAnlage.GetJObj
                jarr.Add(jt_Anlage)

                'Weiters die Messwerte und den Typen der Anlage übertragen
                Exp_AuftragU_AnlageMesswerte(jarrM, Anlage.AnlID, Anlage.GUID)
                Exp_AuftragU_AnlageTypen(jarrT, Anlage.AnlTypeID)
            End If

            jObj.Add("Anlagen", jarr)
            jObj.Add("AnlagenMesswerte", jarrM)
            jObj.Add("AnlagenTypen", jarrT)
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Appends one entry per measurement record of the plant to the caller's array. Each entry
    ''' refers to the plant by the AnlGUID passed in, not by AnlID.
    ''' </summary>
    Function Exp_AuftragU_AnlageMesswerte(ByRef jArr As JArray, ByVal AnlID As Integer, AnlGUID As String) As Boolean
        Dim sFncName As String = "Function Export.Exp_AuftragU_Anlage "
        Dim bReturn As Boolean = False
        Try
            Dim AnlMesswerteList As New Tab_AnlagenMesswerteList("AnlID = " & AnlID, "")


            For Each AnlageMesswerte As Tab_AnlagenMesswerte In AnlMesswerteList.Items

                Dim mobMesswerte As New Mob_AnlagenMesswerte
                mobMesswerte.MesswGUID = AnlageMesswerte.GUID
                mobMesswerte.MesswAnlGUID = AnlGUID
                mobMesswerte.MesswDatum = AnlageMesswerte.Datum
                mobMesswerte.MesswBemerkung = AnlageMesswerte.Bemerkung
                mobMesswerte.MesswKurzBemerkung = AnlageMesswerte.KurzBemerkung
                mobMesswerte.MesswMitarbeiterNr = AnlageMesswerte.MitarbeiterNr
                ' FillArr runs before Messw(1) through Messw(MesswCount) are copied, with the
                ' count taken from the mobile object.
                AnlageMesswerte.FillArr()
                For val As Integer = 1 To mobMesswerte.MesswCount
                    mobMesswerte.Messw(val) = AnlageMesswerte.Messw(val)
                Next
                Dim jt_Messwert As JToken = mobMesswerte.GetJObj
                jArr.Add(jt_Messwert)
            Next
            bReturn = True
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bReturn
    End Function

End Module
