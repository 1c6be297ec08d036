' Builds the export payloads for an order sent to the mobile side: system types with their field
' captions, work-time entries, an add-data record carrying the assembly version, a history of
' recent documents taken from several document tables, and, for BuO orders, the header, positions,
' material positions and status history. Each function reads rows through a Tab_*List or DB object
' and copies them into Mob_* objects or rows. It then either adds the result to a JObject or
' JArray supplied by the caller, or appends the resulting DataTable to the caller's DataSet. Every
' function catches its exceptions, reports them through msgError and returns False or Nothing.
' Option Compare Text makes every string comparison in this module case-insensitive, including the
' Select Case over document-table names.
Option Compare Text

Imports MySql.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports SytaRel.Mob_AttachmentList
Imports SytaRel.Tab_UserFields

Partial Module modExport


    ''' <summary>
    ''' Appends one JObject per system type matching AnlTypeID to jArr, keeping whatever jArr
    ''' already holds. Returns True even when no type matches and nothing is appended.
    ''' </summary>
    Public Function Exp_AuftragU_AnlageTypen_Versuch(ByRef jArr As JArray,
                                                     ByVal AnlTypeID As Long) As Boolean

        Dim csFun As String = "Function Export.Exp_AuftragU_AnlageTypen "
        Dim ret As Boolean = False

        Try


            ' The filter is built by concatenation, which is why AnlTypeID being a Long matters
            ' here: it needs no quoting.
            Dim TL = New Tab_AnlagenTypenList("AnlTypeID = " & AnlTypeID, "")

            For Each TE In TL.Items
                Dim AT = New Mob_AnlagenTypen

                AT.AnlTypeBez = TE.AnlTypeBez
                ' ArrFill runs before the copy loops below, which read TE's indexed AnlFld and
                ' MesswFld entries.
                TE.ArrFill()

                ' The loops run from 1 to AT's own counts, not TE's, so TE must supply at least
                ' that many entries for each array.
                For i = 1 To AT.AnlFldCount
                    AT.AnlFld(i) = TE.AnlFld(i)
                Next
                For i = 1 To AT.MesswFldCount
                    AT.MesswFld(i) = TE.MesswFld(i)
                Next

                Dim jObjT As JObject

                jObjT = AT.GetJObj(AT)

                jArr.Add(jObjT)
            Next
            ret = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Same copy as the previous function, but the rows are collected in a Mob_AnlagenTypenDT and
    ''' the DataTable is serialized. jArr is replaced, not appended to.
    ''' </summary>
    Public Function Exp_AuftragU_AnlageTypen(ByRef jArr As JArray,
                                             ByVal AnlTypeID As Long) As Boolean
        Dim csFun As String = "Function Export.Exp_AuftragU_AnlageTypen "
        Dim ret As Boolean = False
        Try


            Dim TL = New Tab_AnlagenTypenList("AnlTypeID = " & AnlTypeID, "")
            Dim AD As New Mob_AnlagenTypenDT
            Dim json As String

            For Each TE In TL.Items
                Dim AT = New Mob_AnlagenTypen

                AT.AnlTypeBez = TE.AnlTypeBez
                TE.ArrFill()

                For i = 1 To AT.AnlFldCount
                    AT.AnlFld(i) = TE.AnlFld(i)
                Next
                For i = 1 To AT.MesswFldCount
                    AT.MesswFld(i) = TE.MesswFld(i)
                Next

                AD.AddRow(AT)
            Next
            ' Json.NET writes a DataTable as an array of row objects keyed by column name. Parsing
            ' it gives one element per copied type, and an empty array when nothing matched.
            json = JsonConvert.SerializeObject(AD.dt)
            jArr = JArray.Parse(json)
            ret = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret

    End Function
    ''' <summary>
    ''' Adds an "Arbeitszeit" property to jObj holding every work report of one document.
    ''' JObject.Add throws if jObj already has that property; that case lands in the Catch, and the
    ''' function returns False.
    ''' </summary>
    Public Function Exp_AuftragU_Arbeitszeit(ByRef jObj As JObject,
                                             ByVal Belegart As String,
                                             ByVal BelegNr As Integer) As Boolean

        Dim csFun As String = "Function Export.Exp_AuftragU_Arbeitszeit "
        Dim ret As Boolean = False

        Try


            ' Single quotes are doubled so that a quote inside Belegart stays inside the string
            ' literal, e.g. O'x becomes 'O''x'.
            Dim where = "Belegart = '" & Replace(Belegart, "'", "''") & "' and BelegNr = " & BelegNr

            Dim tL = New Tab_ArbeitsberichtList(where, "")

            Dim jArr As New JArray
            For Each lTE In tL.Items

                ' Start, end and pause times are each combined with the report's Datum by
                ' c_DateAdd. AuftragNr gets the same c_BelegNrPrefix + number form used for the
                ' order header.
                Dim al = New Mob_Arbeitszeit With
                    {
                    .ArbeitszeitGUID = lTE.GUID,
                    .MitarbNr = lTE.MitarbeiterNr,
                    .VonDatumZeit = c_DateAdd(lTE.Datum, lTE.vonZeit),
                    .BisDatumZeit = c_DateAdd(lTE.Datum, lTE.bisZeit),
                    .Pause = c_DateAdd(lTE.Datum, lTE.Pause),
                    .Stunden = lTE.Stunden,
                    .Arbeiten = plaintext(lTE.Arbeiten),
                    .LohnartNr = lTE.LohnartNr,
                    .AuftragNr = c_BelegNrPrefix(Belegart) & lTE.BelegNr,
                    .ProjektBez = Tab_Projekt.GetBez(lTE.ProjektID),
                    .MitarbText = Mitarb_getMitarbText(lTE.MitarbeiterNr),
                    .Kostenstelle = lTE.Kostenstelle
                    }
                ' FromObject serializes the public members of the Mob_Arbeitszeit into one array
                ' element.
                Dim jToken = Newtonsoft.Json.Linq.JToken.FromObject(al)
                jArr.Add(jToken)
            Next

            jObj.Add("Arbeitszeit", jArr)
            ret = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret

    End Function
    ''' <summary>
    ''' Adds "AuftragAddData" with a single entry, ID 1, whose field WinDienstVer carries
    ''' AssemblyVersion(). The entry's AuftragNr uses the prefixed order number.
    ''' </summary>
    Private Function Exp_AuftragU_AddData(ByRef jObj As JObject,
                                          ByRef auftrag As Tab_Auftrag) As Boolean
        Dim csFun As String = "Function Export.Exp_AuftragU_AddData "
        Dim ret As Boolean = False

        Try

            Dim jArr As New JArray
            Dim add = New AuftragAddData With
                {
                .ID = 1,
                .AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr,
                .FeldName = "WinDienstVer",
                .FeldWert = AssemblyVersion()
                }

            Dim jToken = Newtonsoft.Json.Linq.JToken.FromObject(add)
            jArr.Add(jToken)

            jObj.Add("AuftragAddData", jArr)

            ret = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Wraps Exp_AuftragU_BelegHis_U and stores its table under "BelegHis". Only the first
    ''' character of Belegart is passed down; the helper prefixes it to AuftragNr in every row.
    ''' </summary>
    Private Function Exp_AuftragU_BelegHis(ByRef jObj As JObject,
                                           ByRef auftrag As Tab_Auftrag) As Boolean
        Dim ret As Boolean = False

        Try

            Dim dt As New DataTable

            dt = Exp_AuftragU_BelegHis_U(auftrag.Kundennr, auftrag.Objekt, auftrag.Nr, c_left(auftrag.Belegart, 1))

            Dim jArr As JArray

            jArr = JArray.FromObject(dt)

            jObj.Add("BelegHis", jArr)
            ret = True
        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret


    End Function
    ''' <summary>
    ''' Collects at most five recent documents per configured document table for the customer, and
    ''' for the object if one is given, each with its concatenated position texts. Returns Nothing
    ''' when the configuration is empty, lKundenNr is 0 or less, both history switches are off, or
    ''' an error is caught.
    ''' </summary>
    Public Function Exp_AuftragU_BelegHis_U(ByVal lKundenNr As Long,
                                            ByVal sObjekt As String,
                                            ByVal AuftragNr As String,
                                            ByVal AuftragTyp As String) As DataTable


        Dim dt As New DataTable

        Dim ret As Boolean

        Try
            'Kopfdaten mit Postexten zusammenstellen
            ret = True

            ' HisID numbers rows 1, 2, 3, … in insertion order across all document tables, because
            ' the seed is 1.
            dt.Columns.Add("HisID")
            dt.Columns("HisID").AutoIncrement = True
            dt.Columns("HisID").AutoIncrementSeed = 1

            dt.Columns.Add("AuftragNr")
            dt.Columns.Add("BelegartNr")
            ' Only KdnNr and Datum get an explicit type; columns added by name alone default to
            ' String.
            dt.Columns.Add("KdnNr", Type.GetType("System.String"))
            dt.Columns.Add("Objekt")
            dt.Columns.Add("Datum", Type.GetType("System.DateTime"))
            dt.Columns.Add("MitarbNr")
            dt.Columns.Add("MitarbMatchcode")
            dt.Columns.Add("Postexte")
            dt.Columns.Add("AuftragText")
            dt.Columns.Add("AuftragTextDurchgef")
            dt.Columns.Add("Notiz")

            'Konfiguration holen
            Dim At = BelegHis_GetConfig()
            ' The three guards are independent, and each one that fails sets ret to False. The
            ' query block runs only if all three pass.
            If At.Count <= 0 Then
                dt = Nothing
                ret = False
            End If

            If lKundenNr <= 0 Then
                dt = Nothing
                ret = False
            End If

            If cEinst.BelegHis_Taglohn = False And
                cEinst.BelegHis_Projekt = False Then
                dt = Nothing
                ret = False
            End If

            If ret Then

                Dim s As String = ""

                ' With only Taglohn enabled, rows with ProjektID below 10 are selected. With only
                ' Projekt enabled, rows from 10 upward are selected. With both enabled, ProjektID
                ' stays unfiltered.
                If cEinst.BelegHis_Taglohn = True And cEinst.BelegHis_Projekt = False Then
                    s = "ProjektID < 10"
                End If

                If cEinst.BelegHis_Taglohn = False And cEinst.BelegHis_Projekt = True Then
                    s = "ProjektID >= 10"
                End If

                If cEinst.BelegHis_Taglohn = True And cEinst.BelegHis_Projekt = True Then
                    'alle anzeigen
                End If

                ' lKundenNr is always positive here because of the guard above, so the customer
                ' clause is always added. Example: Taglohn only, customer 4711, object A gives
                ' "ProjektID < 10 AND KundenNr = 4711 AND Objekt = 'A'".
                If lKundenNr <> 0 Then
                    If s <> "" Then
                        s += " AND KundenNr = " & lKundenNr
                    Else
                        s = "KundenNr = " & lKundenNr
                    End If
                End If
                If sObjekt <> "" Then
                    If s <> "" Then
                        s += " AND Objekt = '" & Replace(sObjekt, "'", "''") & "'"
                    Else
                        s = "Objekt = '" & Replace(sObjekt, "'", "''") & "'"
                    End If
                End If

                dt.TableName = "BelegHis"
                Try

                    For Each satz In At

                        ' Initialises the DB handle for this table before the Select Case picks
                        ' it.
                        DB_Check_Init(satz)
                        Dim TE As DB
                        ' Maps each configured table name to its DB handle. The name is also used
                        ' as the table name in the SQL below.
                        Select Case satz
                            Case "Angebot"
                                TE = dbAngebot
                            Case "Auftrag"
                                TE = dbAuftrag
                            Case "Rechnung"
                                TE = dbRechnung
                            Case "Lieferschein"
                                TE = dbLiefers
                            Case "Gutschrift"
                                TE = dbGutschr
                            Case "Bestell"
                                TE = dbBestell
                            Case "WaBericht"
                                TE = dbWartung
                        End Select

                        Dim daTab As New DataTable
                        Try
                            ' ss starts as a copy of s for each table, so the date clause appended
                            ' below does not build up across iterations.
                            Dim ss As String = s
                            Dim sd As String = ""

                            ' The cutoff is Now minus BelegHis_Tage days, formatted for MySQL or
                            ' for the other backend. With 30 days, only documents dated strictly
                            ' after that moment are selected.
                            Dim d As DateTime = Now.AddDays(-cEinst.BelegHis_Tage)
                            If TE.IsMySQL = True Then
                                sd = "Datum > " & c_MySQLDateTime(d)
                            Else
                                sd = "Datum > " & c_sqlDate(d)
                            End If

                            If ss <> "" Then
                                ss = ss & " AND " & sd
                            Else
                                ss = sd
                            End If

                            ' Orders by Datum DESC with a limit of 5, so each table contributes
                            ' its newest five matches at most.
                            daTab = TE.FillDataTable(satz, "Select * From " & satz, ss, "Datum DESC", 5)

                            For Each row As DataRow In daTab.Rows
                                Dim pTable As New DataTable
                                'Daten Positionen lesen
                                pTable.Clear()
                                Dim t1 As String
                                ' Joins the table's Titel and Pos tables, whose names are formed
                                ' by appending to satz. They are filtered to this document's Nr
                                ' and sorted by Nr, TitelID, PosID, so the texts follow document
                                ' order.
                                t1 = "SELECT DISTINCTROW " & satz & "Titel.Nr, " & satz & "Pos.* " &
                             "FROM " & satz & "Titel INNER JOIN " & satz & "Pos ON " & satz & "Titel.TiteliD = " & satz & "Pos.TiteliD "

                                Dim t2 As String

                                t2 = "Nr = " & c_lng(row("Nr"))

                                Dim t3 As String

                                t3 = satz & "Titel.Nr, " & satz & "Pos.TiteliD, " & satz & "Pos.PosiD"
                                pTable = TE.FillDataTable(satz, t1, t2, t3, 0)

                                Dim newrow As DataRow = dt.NewRow()
                                ' AuftragNr is the order the history is requested for, not the
                                ' historical document. BelegartNr identifies the latter, e.g.
                                ' "Rechnung 123".
                                newrow("AuftragNr") = AuftragTyp & AuftragNr
                                newrow("BelegartNr") = satz & " " + row("Nr").ToString()
                                newrow("KdnNr") = row("KundenNr").ToString()
                                newrow("Objekt") = row("Objekt").ToString()
                                newrow("Datum") = row("Datum")
                                newrow("MitarbNr") = row("MitarbNr").ToString()
                                Dim posText As String = ""
                                For Each posDR As DataRow In pTable.Rows
                                    ' Each position adds a "Menge ME Text" entry followed by a
                                    ' blank line.
                                    posText += posDR("Menge").ToString() & " " & posDR("ME").ToString & " " &
                                              posDR("Text").ToString().Trim & vbCrLf & vbCrLf
                                Next
                                ' When the concatenated text reaches 32768 characters, c_left cuts
                                ' it to 32768 and a notice is appended. plaintext runs only
                                ' afterwards.
                                If posText.Length >= 32768 Then
                                    posText = c_left(posText, 32768) & vbNewLine & "... Die folgenden Positionen werden nicht mehr dargestellt ..."
                                End If
                                newrow("Postexte") = plaintext(posText)
                                newrow("AuftragText") = plaintext(row("Vortext").ToString())
                                newrow("AuftragtextDurchgef") = plaintext(row("Vortext2").ToString())
                                newrow("Notiz") = row("Notiz").ToString()
                                dt.Rows.Add(newrow)
                            Next
                        Catch ex As Exception
                            ' Errors are caught per document table, inside the loop over the
                            ' configured tables.
                            msgError(ex)
                            dt = Nothing
                        End Try
                    Next

                Catch ex As Exception
                    msgError(ex)
                    dt = Nothing
                End Try
            End If

        Catch ex As Exception
            msgError(ex)
            dt = Nothing
        End Try

        Return dt

    End Function
    'Buo Auftrag
    Public Function Exp_Buo_AuftragU(ByRef ds As DataSet,
                                     ByRef auftrag As Tab_BuO_Auftrag,
                                     ByVal kdn As Tab_Kdn,
                                     ByVal kdnObj As Tab_KdnObj) As Boolean

        Dim csFun As String = "Function Export.Exp_Buo_AuftragU "
        Dim ret As Boolean = False

        Try

            ' Builds a one-row Mob_AuftragDT from the BuO order and appends its table to ds. When
            ' dt.OK is False, no table is added.
            Dim dt = New Mob_AuftragDT
            If dt.OK Then

                Dim ad As New Mob_Auftrag

                ' The type is the first character of Belegart. The order number is
                ' c_BelegNrPrefix(Belegart) followed by Nr, matching the AuftragNr in the status
                ' history export.
                ad.AuftragTyp = c_left(auftrag.Belegart, 1)
                ad.AuftragNr = c_BelegNrPrefix(auftrag.Belegart) & auftrag.Nr
                ad.AbgeschlossenDat = auftrag.TerminEnde
                ad.AuftragErteiltdurch = auftrag.AnfName
                ad.AuftragErteiltdurchTel = auftrag.AnfTel
                ad.AuftragGUID = ""
                ' AuftragText joins Bereich, Raum, Inventar and Schaden with single spaces, so
                ' empty parts leave double spaces.
                ad.AuftragText = auftrag.Bereich & " " & auftrag.Raum & " " & auftrag.Inventar & " " & auftrag.Schaden
                ad.AuftragTextDurchgef = plaintext(auftrag.Bemerkungen)
                ad.Nachtext = ""
                ad.Buchungskreis = auftrag.Buchungskreis
                ad.Datum = auftrag.DatumEingang
                ad.Kategorie = auftrag.Stoerungsart
                ad.KdnAnrede = auftrag.Anrede
                ad.KdnAnsprechpartner = auftrag.Ansprechpartner
                ad.KdnName1 = auftrag.Name1
                ad.KdnName2 = auftrag.Name2
                ad.KdnName3 = auftrag.Name3
                ad.KdnNr = auftrag.KundenNr
                ad.KdnOrt = auftrag.SOrt
                ad.KdnPLZ = auftrag.SPLZ
                ad.KdnStrasse = auftrag.Strasse
                ad.KdnSuchbegriff = auftrag.Matchcode
                ad.KdnTel1 = auftrag.Tel1
                ad.KzNotfall = auftrag.KzNotfall
                ad.MitarbNr = auftrag.MitarbNr
                ' The employee text is looked up by the integer-converted MitarbNr just assigned.
                ad.MitarbText = Mitarb_getMitarbText(c_int(ad.MitarbNr))
                ad.Montagestelle = auftrag.Etage
                ad.Notiz = plaintext(auftrag.StatusBemerkungen)
                ad.NrTempMobil = ""
                ad.ObjAnrede = auftrag.ObjAnrede
                ad.ObjAnsprechpartner = auftrag.ObjAnsprechpartner
                ad.Objekt = auftrag.Objekt
                ad.ObjName1 = auftrag.objName1
                ad.ObjName2 = auftrag.objName2
                ad.ObjName3 = auftrag.objName3
                ad.ObjOrt = auftrag.objSOrt
                ad.ObjPLZ = auftrag.objSPlz
                ad.ObjStrasse = auftrag.objStrasse
                ad.ObjSuchbegriff = auftrag.ObjMatchcode
                ad.ObjTel1 = auftrag.objTel1
                ad.ObjTel2 = auftrag.objTel2
                ' ObjMail is taken from objTel4, just as KdnMail below is taken from kdn.Tel4.
                ad.ObjMail = auftrag.objTel4
                ad.Projekt = ""
                ' The system GUID is looked up only for a positive AnlID; otherwise AnlGUID keeps
                ' its default.
                If auftrag.AnlID > 0 Then
                    ad.AnlGUID = Tab_Anlagen.GetGUID(auftrag.AnlID)
                End If
                ad.RptNr = auftrag.MandantErloese
                ad.Sachbearbeiter = auftrag.Sachbearbeiter
                ad.SachbearbeiterTel = Tab_Sachbearbeiter.GetTel_ByName(auftrag.Sachbearbeiter)
                ad.Status = auftrag.StatusAbarbeitung
                ad.StatusDatumZeit = auftrag.StatusDatumZeit
                ad.StatusU = auftrag.Status
                ad.Wiedervorlage = auftrag.Wiedervorlage
                ' Customer extras are copied only when the customer record was found.
                If kdn.NoMatch = False Then '18.06.2020 Bedingung hinzugefügt
                    ad.ArtikelTreeID = kdn.ArtikelTreeID
                    ad.KdnMail = kdn.Tel4
                    ad.KdnTel2 = kdn.Tel2
                    ad.KdnTel3 = kdn.Tel3
                End If
                ' Object coordinates and third phone are copied only when the object record was
                ' found.
                If kdnObj.NoMatch = False Then '18.06.2020 Bedingung hinzugefügt
                    ad.ObjBreitengrad = kdnObj.ObjBreitengrad
                    ad.ObjLaengengrad = kdnObj.ObjLaengengrad
                    ad.ObjTel3 = kdnObj.ObjTel3
                End If

                dt.AddRow(ad)
                ' DataTableCollection.Add throws when ds already holds a table with the same name,
                ' so each of these BuO exports can run only once per DataSet.
                ds.Tables.Add(dt.dt)
                ret = True
            End If
            ret = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Appends a position table for all BuO positions with Nr = BelegNr. Every row is locked
    ''' (KzGesperrt), has TitelID 0 and PosArt "Normal".
    ''' </summary>
    Public Function Exp_Buo_AuftragU_Pos(ByRef ds As DataSet,
                                         ByVal BelegNr As Integer) As Boolean
        Dim csFun As String = "Function Export.Exp_Buo_AuftragU_Pos "
        Dim ret As Boolean = False
        Try

            Dim where = "Nr = " & BelegNr

            Dim TL = New Tab_BuO_AuftragPosList(where, "")

            Dim sd = New Mob_AuftragPosDT
            For Each TE In TL.Items
                Dim s = New Mob_AuftragPos
                s.TitelID = 0
                s.PosIDFirma = TE.PosiD
                s.PosNrInt = TE.PosNrInt
                s.PosNr = TE.PosNr
                s.PosArt = "Normal"
                s.IdentNr = TE.IdentNr
                s.Kurztext = plaintext(TE.Text)
                s.Langtext = plaintext(TE.TextSpeicher)
                s.VPE = TE.VPE
                s.pME = TE.pME
                s.Menge = TE.Menge
                ' EK is filled from the position's VK, and Aufschlag is 0.
                s.EK = TE.VK
                s.Aufschlag = 0
                s.VK = TE.VK
                s.PosGUID = TE.posGUID
                s.KzGesperrt = True
                ' AuftragNr here is the bare BelegNr, without the c_BelegNrPrefix used in the
                ' header and status history.
                s.AuftragNr = BelegNr
                sd.AddRow(s)
            Next

            ds.Tables.Add(sd.dt)
            ret = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Appends a material-position table for the BuO order. Each locked row takes PosIDFirma from
    ''' the material row's iD, has PosNr and PosNrInt set to 0, and takes EK from EKMat; VK is not
    ''' set.
    ''' </summary>
    Public Function Exp_Buo_AuftragU_PosMat(ByRef ds As DataSet, ByVal BelegNr As Integer) As Boolean

        Dim csFun As String = "Function Export.Exp_Buo_AuftragU_PosMat "
        Dim ret As Boolean = False

        Try


            Dim where = "Nr = " & BelegNr

            Dim TL = New Tab_BuO_AuftragPosMatList(where, "")

            Dim s = New Mob_AuftragPosMatDT
            For Each TE In TL.Items
                Dim tr = New Mob_AuftragPosMat
                tr.PosID = 0
                tr.PosGUID = TE.posGUID
                tr.AuftragNr = BelegNr
                tr.KzGesperrt = True

                tr.PosIDFirma = TE.iD
                tr.PosNrInt = 0
                tr.PosNr = 0
                tr.PosArt = "Normal"
                tr.IdentNr = TE.IdentNr
                tr.Kurztext = plaintext(TE.Text)
                tr.Langtext = plaintext(TE.TextSpeicher)

                tr.VPE = TE.VPE
                tr.pME = TE.pME
                tr.Menge = TE.Menge
                tr.EK = TE.EKMat

                s.AddRow(tr)

            Next

            ds.Tables.Add(s.dt)

            ret = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Appends the order's status history as a table, sorted by StatusDatumZeit. Each entry's
    ''' AuftragNr carries the Belegart prefix.
    ''' </summary>
    Public Function Exp_Buo_AuftragU_StatusHis(ByRef ds As DataSet, ByVal Belegart As String, ByVal BelegNr As Integer) As Boolean

        Dim csFun As String = "Function modExport.Exp_Buo_AuftragU_StatusHis "
        Dim ret As Boolean = False

        Try

            Dim TL As Tab_BuO_AuftragStatusHistorieList
            Dim where = "Nr = " & BelegNr
            Dim WaNr = c_BelegNrPrefix(Belegart)

            Dim s = New Mob_AuftragStatusHisDT
            TL = New Tab_BuO_AuftragStatusHistorieList(where, "StatusDatumZeit")
            For Each TE In TL.Items
                Dim tr = New Mob_AuftragStatusHis

                ' The prefix is computed once before the loop and prepended to BelegNr for every
                ' entry.
                tr.AuftragNr = WaNr & BelegNr
                tr.Status = TE.StatusAbarbeitung
                tr.StatusU = TE.Status
                tr.StatusDatumZeit = TE.StatusDatumZeit
                tr.Sachbearbeiter = TE.Sachbearbeiter
                tr.StatusBemerkungen = TE.StatusBemerkungen
                tr.Wiedervorlage = TE.Wiedervorlage
                tr.Kategorie = TE.Stoerungsart
                s.AddRow(tr)

            Next

            ds.Tables.Add(s.dt)
            ret = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return ret
    End Function


End Module
