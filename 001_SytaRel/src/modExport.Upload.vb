Option Compare Text
Imports System.IO
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports SytaRel.TransferService

''' <summary>
''' The uploads of master data, settings and status that Exp calls, and what they share.
''' </summary>
Partial Module modExport

    ''' <summary>
    ''' The spool entry that Exp is sending; a failed upload stores its error there.
    ''' </summary>
    Private MobilSpool_Item As Tab_MobilSpool

    ''' <summary>
    ''' Starts one export pass with the settings data set of this pass.
    ''' </summary>
    Public Sub ExportDo(ds As DataSet)
        gdsEinfVar = ds
        Exp()
    End Sub

    ''' <summary>
    ''' Keeps the error of a failed upload in the spool entry being sent, so that Exp saves it and
    ''' the entry is not sent again.
    ''' </summary>
    Public Sub MobilStatus_SetSendefehler(sFehler As String)
        If MobilSpool_Item IsNot Nothing Then MobilSpool_Item.Sendefehler = c_str(sFehler)
    End Sub

    ''' <summary>
    ''' The DB group and table of each master-data kind that is sent as a whole table.
    ''' </summary>
    Private Function Stamm_Tabelle(sBelegart As String, ByRef sDBGrp As String) As String
        Select Case sBelegart
            Case "Mitarb", "MitarbBuero", "MitarbMobilAndroid" : sDBGrp = "ADRESSEN" : Return sBelegart
            Case "ME", "Formeln", "BelegPosAufschlag", "Maschinen", "Artikel" : sDBGrp = "MATERIAL" : Return sBelegart
            Case "DokumentDateien_APP" : sDBGrp = "BRIEFE" : Return "DokumentDateien"
            Case "Sachbearbeiter", "Kostenstellen" : sDBGrp = "BLGEINST" : Return sBelegart
            Case "Lohnart" : sDBGrp = "BLGEINST" : Return "Lohnarten"
            Case "mobAndroidEinst", "StatusAbarbeitung" : sDBGrp = "PROJEKT" : Return sBelegart
            Case "af_user" : sDBGrp = "DATEN" : Return sBelegart
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Sends one kind of master data. With the setting AndroidEinst_ExpStammSQL the kinds that
    ''' have an SQL builder go as SQL text; everything else goes as the JSON of its table through
    ''' modStammdaten.
    ''' </summary>
    Public Function WS_Stammdaten_Upload(sBelegart As String, sFilter As String, sMitarbListe As String) As Boolean
        Try
            Dim sSQL As String = ""
            If c_bool(Tab_Stdrdwerte.GetWert("AndroidEinst_ExpStammSQL")) Then
                Select Case sBelegart
                    Case "Lohnart" : sSQL = WS_Stammdaten_Upload_SQL_Lohnarten(sFilter)
                    Case "Kostenstellen" : sSQL = WS_Stammdaten_Upload_SQL_Kostenstellen(sFilter)
                    Case "AuftragListe" : sSQL = WS_Stammdaten_Upload_SQL_AuftragListe(sFilter)
                    Case "ProjektListe" : sSQL = WS_Stammdaten_Upload_SQL_ProjektListe()
                    Case "BelegPosAufschlag" : sSQL = WS_Stammdaten_Upload_SQL_BelegPosAufschlag()
                    Case "Formeln" : sSQL = WS_Stammdaten_Upload_SQL_Formeln()
                    Case "Maschinen" : sSQL = WS_Stammdaten_Upload_SQL_Maschinen()
                End Select
            ElseIf sBelegart = "AuftragListe" Then
                sSQL = getSQLInsert_AuftragListe("Auftrag", sFilter)
            End If
            If sSQL <> "" Then Return WS_Stamm_Send(sBelegart, sSQL, True, sFilter, sMitarbListe)

            Dim sDBGrp As String = ""
            Dim sTabelle As String = Stamm_Tabelle(sBelegart, sDBGrp)
            If sTabelle = "" Then
                MobilStatus_SetSendefehler("Keine Stammdaten für " & sBelegart)
                Return False
            End If
            If ExportStammdaten(cEinst.MySQL_Server, cEinst.MySQL_User, cEinst.MySQL_PW, cEinst.MySQL_Port, DB_Check_Init(sDBGrp).MySQL_DB,
                                False, sTabelle, c_MySQLFilter(sFilter), sMitarbListe, sMitarbListe = "") Then Return True
            ' Export_Tabelle only logs its errors (and sends no empty table): keep one in the entry.
            If c_len(MobilSpool_Item?.Sendefehler) = 0 Then MobilStatus_SetSendefehler("Stammdaten " & sTabelle & " nicht gesendet (siehe Error.txt)")
            Return False
        Catch ex As Exception
            MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
            msgError(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' One StammRequest to the transfer service (or, with bDelete, the removal of all office
    ''' assignments). ErrorNr 99 is the failure code.
    ''' </summary>
    Private Function WS_Stamm_Send(sTabelle As String, sDaten As String, bKzSQL As Boolean, sFilter As String, sMitarbListe As String, Optional bDelete As Boolean = False) As Boolean
        Dim ws As New TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
        Dim req As New StammRequest With {.FirmaNr = cEinst.Ws_Firma_User, .FirmaPW = cEinst.Ws_Firma_PW, .Tabelle = sTabelle, .Daten = sDaten,
            .KzSQL = bKzSQL, .Filter = sFilter, .MitarbeiterNr = sMitarbListe, .AlleMitarbeiter = (sMitarbListe = "")}
        Dim resp As StammResponse
        Try
            ws.Open()
            resp = If(bDelete, ws.DeleteStammMitarbBueros(req), ws.StammFromFirmaToServer(req))
            ws.Close()
        Catch ex As Exception
            ws.Abort()
            MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
            msgError(ex)
            Return False
        End Try
        If resp.ErrorNr = 99 Then
            MobilStatus_SetSendefehler(resp.ErrorText)
            msgError(resp.ErrorText)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The JSON form of the upload by office: all office assignments are removed, then each
    ''' office's employees go as the table "Mitarb|office". The spool entry is marked as sent only
    ''' when every step succeeded.
    ''' </summary>
    Private Function BuO_WS_Stammdaten_MitarbBuero_Upload_Json(ByVal Table As String, ByVal Filter As String, ByVal MitarbList As String) As Boolean
        Dim dtBueros As DataTable = Tab_MitarbBuero.GetDataTable("")
        If dtBueros Is Nothing Then Return WS_Stammdaten_Upload("Mitarb", Filter, MitarbList)
        Dim bOK As Boolean = WS_Stamm_Send("", "", False, "", "", True)
        If bOK Then
            For Each rowBuero As DataRow In dtBueros.Rows
                Dim sBuero As String = c_str(rowBuero("Buero"))
                Dim dt As New DataTable("Mitarb|" & sBuero)
                Using conn As New MySqlConnection(cEinst.GetConnStr(cEinst.MySQL_DB_Adressen))
                    Using cmd As New MySqlCommand("SELECT Nr AS MitarbNr, Matchcode AS MitarbText, Buero FROM mitarb WHERE Buero = @Buero" & If(Filter = "", "", " AND " & Filter), conn)
                        cmd.Parameters.AddWithValue("@Buero", sBuero)
                        Using da As New MySqlDataAdapter(cmd)
                            da.Fill(dt)
                        End Using
                    End Using
                End Using
                If dt.Rows.Count > 0 AndAlso Not WS_Stamm_Send(dt.TableName, JsonConvert.SerializeObject(dt), False, Filter, MitarbList) Then bOK = False
            Next
        End If
        If bOK Then Tab_MobilSpool.SetGesendetNow(MobilSpool_ID)
        Return bOK
    End Function

    ''' <summary>
    ''' Sends the employees with their Android devices; result holds the error text.
    ''' </summary>
    Public Function WS_Upload_MitarbMobilAndroid(ByRef result As String) As Boolean
        Dim bOK As Boolean = WS_Stammdaten_Upload("MitarbMobilAndroid", "", "")
        If Not bOK Then result = str_sLeers(MobilSpool_Item?.Sendefehler, "Upload MitarbMobilAndroid fehlgeschlagen")
        Return bOK
    End Function

    ''' <summary>
    ''' Sends the app settings (table mobAndroidEinst) as JSON through SetEinstData.
    ''' </summary>
    Public Function WS_Upload_MobAndroidEinst() As Boolean
        Return WS_Send_Tabelle("mobAndroidEinst", Function(c, daten) c.SetEinstData(New EinstRequest With {.FirmaNr = cEinst.Ws_Firma_User, .FirmaPW = cEinst.Ws_Firma_PW, .Daten = daten}).ErrorText)
    End Function

    ''' <summary>
    ''' Sends the work states (table StatusAbarbeitung) as JSON through StatusFromFirmaToServer.
    ''' </summary>
    Public Function WS_Upload_Status() As Boolean
        Return WS_Send_Tabelle("StatusAbarbeitung", Function(c, daten) c.StatusFromFirmaToServer(New StatusRequest With {.FirmaNr = cEinst.Ws_Firma_User, .FirmaPW = cEinst.Ws_Firma_PW, .Daten = daten}).ErrorText)
    End Function

    ''' <summary>
    ''' Reads a whole table as JSON and hands it to one call; the call returns its error text, and
    ''' an empty text is success.
    ''' </summary>
    Private Function WS_Send_Tabelle(sBelegart As String, send As Func(Of TransferServiceClient, String, String)) As Boolean
        Dim ws As New TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
        Try
            Dim sDBGrp As String = ""
            Dim sTabelle As String = Stamm_Tabelle(sBelegart, sDBGrp)
            Dim dt As DataTable = DB_Check_Init(sDBGrp).FillDataTable(sTabelle, "SELECT * FROM " & sTabelle, "")
            ws.Open()
            Dim sFehler As String = send(ws, JsonConvert.SerializeObject(dt))
            ws.Close()
            If c_len(sFehler) = 0 Then Return True
            MobilStatus_SetSendefehler(sFehler)
            msgError(sFehler)
        Catch ex As Exception
            ws.Abort()
            MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
            msgError(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Asks the transfer service for the firm's licence count and keeps it in the setting
    ''' Android_AnzLiz. False when the service refuses.
    ''' </summary>
    Public Function WS_GetAnzLiz() As Boolean
        Dim ws As New TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
        Try
            ws.Open()
            Dim resp As LizResponse = ws.GetAnzLiz(New LizRequest With {.FirmaNr = cEinst.Ws_Firma_User, .FirmaPW = cEinst.Ws_Firma_PW})
            ws.Close()
            If resp.ErrorNr = 99 Then
                msgError(resp.ErrorText)
                Return False
            End If
            Return Tab_Stdrdwerte.SetWert("Android_AnzLiz", CStr(resp.AnzLiz))
        Catch ex As Exception
            ws.Abort()
            msgError(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' A file below the ERP's letters folder as Base64; "" when it can't be read.
    ''' </summary>
    Public Function ConvertFileToBase64(sRelPfad As String) As String
        Try
            Return Convert.ToBase64String(File.ReadAllBytes(Path.Combine(cEinst.PathBriefe, sRelPfad)))
        Catch ex As Exception
            Return "" ' Exp_DokumentDatei reports an unreadable file itself
        End Try
    End Function

    ''' <summary>
    ''' The document kinds of the document history, from the setting BelegHis_Belegarten
    ''' (separated by ";", e.g. "Angebot;Auftrag;Rechnung").
    ''' </summary>
    Public Function BelegHis_GetConfig() As List(Of String)
        Return Tab_Stdrdwerte.GetWert("BelegHis_Belegarten").Split(";"c).Select(Function(s) Trim(s)).Where(Function(s) s <> "").ToList()
    End Function

    ''' <summary>
    ''' The employee's matchcode for the app.
    ''' </summary>
    Public Function Mitarb_getMitarbText(iMitarbNr As Integer) As String
        Return New Tab_Mitarb(iMitarbNr).Matchcode
    End Function

End Module
