' Stand-in for the remote transfer web service (WCF, BasicHttpBinding) between SytaRel and the
' mobile app: keeps what the firm sends and hands back what the app left, all in files under the
' data folder (plain JSON: requests as sent without password, or the app's Daten as it is):
'   <data>/ver.txt, <data>/<FirmaNr>/ver.txt  lines "VerArt;VerMin;VerMsg" and "Mitarb;MitarbNr;Version"
'   <data>/<FirmaNr>/toFirma/auftrag/<MitarbNr>/<Nr>.json      order or working time from the app (Daten)
'   <data>/<FirmaNr>/toFirma/dokument/<MitarbNr>/<DateiNr>.json document from the app (Daten)
'     fetched ones are renamed to *.json.abgeholt
'   <data>/<FirmaNr>/fromFirma/auftrag/<MitarbNr>/<AuftragNr>.json  AuftragRequest (a storno overwrites it)
'   <data>/<FirmaNr>/fromFirma/dokument/<MitarbNr>/<DateiNr>.json   DokumentRequest
'   <data>/<FirmaNr>/fromFirma/stamm/<Tabelle>.json  StammRequest; status.json, einst.json, ver_<VerArt>.txt
'   <data>/files/<name>  DownloadFile, DownloadFile2, UploadFile
'   <data>/<FirmaNr>/pw.txt  the firm's password, if set: the list calls refuse another with ErrorNr 99
' Usage: TransferServer.exe [port=8733] [data=./transferdata]
'        TransferServer.exe put auftrag|dokument <FirmaNr> <MitarbNr> <Nr> <file> [data]
Imports System.Runtime.Serialization.Json
Imports System.Text.RegularExpressions
Imports SytaRel.TransferService

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, IncludeExceptionDetailInFaults:=True)>
Public Class TransferServer
    Implements ITransferService

    ReadOnly Data As String

    Sub New(dataDir As String)
        Data = dataDir
    End Sub

    Shared Function S(x As String) As String
        Dim t = If(x, "").Replace("/", "_").Replace("\", "_")
        Return If(t.Trim("."c) = "", "_", t)
    End Function

    Function Dir(firma As String, ParamArray parts As String()) As String
        If If(firma, "") = "" Then Throw New FaultException("FirmaNr fehlt")
        Dim d = Path.Combine({Data, S(firma)}.Concat(parts.Select(AddressOf S)).ToArray())
        Directory.CreateDirectory(d)
        Return d
    End Function

    Shared Sub Save(o As Object, file As String)
        Using f = IO.File.Create(file)
            Call New DataContractJsonSerializer(o.GetType()).WriteObject(f, o)
        End Using
    End Sub

    Function Pending(firma As String, kind As String) As String()
        Return Directory.GetFiles(Dir(firma, "toFirma", kind), "*.json", SearchOption.AllDirectories).OrderBy(Function(f) IO.File.GetLastWriteTimeUtc(f)).ToArray()
    End Function

    Function Fetch(firma As String, kind As String, mitarb As String, nr As String, Optional mark As Boolean = False) As String
        Dim f = Path.Combine(Dir(firma, "toFirma", kind, mitarb), S(nr) & ".json")
        If Not IO.File.Exists(f) Then Return Nothing
        If Not mark Then Return IO.File.ReadAllText(f)
        IO.File.Delete(f & ".abgeholt") : IO.File.Move(f, f & ".abgeholt")
        Return ""
    End Function

    Public Function AuftragFromFirmaToServer(r As AuftragRequest) As AuftragResponse Implements ITransferService.AuftragFromFirmaToServer
        Dim m = r.MitarbeiterNr : r.PW = Nothing
        Save(r, Path.Combine(Dir(r.FirmaNr, "fromFirma", "auftrag", m), S(r.AuftragNr) & ".json"))
        Return New AuftragResponse With {.MitarbeiterNr = m}
    End Function

    Public Function AuftragStornoFromServerToFirma(r As AuftragRequest) As AuftragResponse Implements ITransferService.AuftragStornoFromServerToFirma
        Return AuftragFromFirmaToServer(r)
    End Function

    Function Refused(firma As String, pw As String) As String
        Dim f = Path.Combine(Dir(firma), "pw.txt")
        Return If(IO.File.Exists(f) AndAlso IO.File.ReadAllText(f).Trim() <> If(pw, ""), "Anmeldung der Firma " & firma & " fehlgeschlagen", Nothing)
    End Function

    Public Function GetAuftraegeFirma(r As AuftragRequest) As Firma_AuftragsListeResponse Implements ITransferService.GetAuftraegeFirma
        Dim sFehler = Refused(r.FirmaNr, r.PW)
        If sFehler IsNot Nothing Then Return New Firma_AuftragsListeResponse With {.ErrorNr = 99, .ErrorText = sFehler}
        Return New Firma_AuftragsListeResponse With {.List = Pending(r.FirmaNr, "auftrag").Select(Function(f) New AuftragList With {.Nr = Path.GetFileNameWithoutExtension(f), .MitarbNr = Path.GetFileName(Path.GetDirectoryName(f))}).ToArray()}
    End Function

    Public Function AuftragFromServerToFirma(r As AuftragRequest) As AuftragResponse Implements ITransferService.AuftragFromServerToFirma
        Dim d = Fetch(r.FirmaNr, "auftrag", r.MitarbeiterNr, r.AuftragNr)
        If d Is Nothing Then Return New AuftragResponse With {.ErrorNr = 99, .ErrorText = "Auftrag " & r.AuftragNr & " nicht vorhanden"}
        Return New AuftragResponse With {.Daten = d, .MitarbeiterNr = r.MitarbeiterNr}
    End Function

    Public Function SetFirmaAuftragAbgeholtOK(r As AuftragRequest) As AuftragResponse Implements ITransferService.SetFirmaAuftragAbgeholtOK
        If Fetch(r.FirmaNr, "auftrag", r.MitarbeiterNr, r.AuftragNr, True) Is Nothing Then Return New AuftragResponse With {.ErrorNr = 99, .ErrorText = "Auftrag " & r.AuftragNr & " nicht vorhanden"}
        Return New AuftragResponse With {.MitarbeiterNr = r.MitarbeiterNr}
    End Function

    Public Function DokumentFromFirmaToServer(r As DokumentRequest) As DokumentResponse Implements ITransferService.DokumentFromFirmaToServer
        Dim m = r.MitarbeiterNr : r.PW = Nothing
        Save(r, Path.Combine(Dir(r.FirmaNr, "fromFirma", "dokument", m), S(r.DateiNr) & ".json"))
        Return New DokumentResponse With {.MitarbeiterNr = m, .AuftragNr = r.AuftragNr}
    End Function

    Public Function GetDokumenteFirma(r As DokumentRequest) As Firma_DokumenteListeResponse Implements ITransferService.GetDokumenteFirma
        Dim sFehler = Refused(r.FirmaNr, r.PW)
        If sFehler IsNot Nothing Then Return New Firma_DokumenteListeResponse With {.ErrorNr = 99, .ErrorText = sFehler}
        Return New Firma_DokumenteListeResponse With {.List = Pending(r.FirmaNr, "dokument").Select(Function(f) New DokumentList With {.DateiNr = Path.GetFileNameWithoutExtension(f), .MitarbNr = Path.GetFileName(Path.GetDirectoryName(f))}).ToArray()}
    End Function

    Public Function DokumentFromServerToFirma(r As DokumentRequest) As DokumentResponse Implements ITransferService.DokumentFromServerToFirma
        Dim d = Fetch(r.FirmaNr, "dokument", r.MitarbeiterNr, r.DateiNr)
        If d Is Nothing Then Return New DokumentResponse With {.ErrorNr = 99, .ErrorText = "Dokument " & r.DateiNr & " nicht vorhanden"}
        Return New DokumentResponse With {.Daten = d, .MitarbeiterNr = r.MitarbeiterNr, .AuftragNr = Regex.Match(d, """AuftragNr""\s*:\s*""([^""]*)""").Groups(1).Value}
    End Function

    Public Function SetFirmaDokumentAbgeholtOK(r As DokumentRequest) As DokumentResponse Implements ITransferService.SetFirmaDokumentAbgeholtOK
        If Fetch(r.FirmaNr, "dokument", r.MitarbeiterNr, r.DateiNr, True) Is Nothing Then Return New DokumentResponse With {.ErrorNr = 99, .ErrorText = "Dokument " & r.DateiNr & " nicht vorhanden"}
        Return New DokumentResponse With {.MitarbeiterNr = r.MitarbeiterNr}
    End Function

    Public Function SetNewAuftragNrFromFirma(r As AuftragNrChangeRequest) As AuftragNrChangeResponse Implements ITransferService.SetNewAuftragNrFromFirma
        Dim n = 0
        For Each d In {Dir(r.FirmaNr, "toFirma", "auftrag", r.MitarbeiterNr), Dir(r.FirmaNr, "fromFirma", "auftrag", r.MitarbeiterNr)}
            For Each ext In {".json", ".json.abgeholt"}
                Dim f = Path.Combine(d, S(r.AuftragNrOld) & ext), g = Path.Combine(d, S(r.AuftragNrNew) & ext)
                If IO.File.Exists(f) Then IO.File.Delete(g) : IO.File.Move(f, g) : n += 1
            Next
        Next
        If n = 0 Then Return New AuftragNrChangeResponse With {.ErrorNr = 99, .ErrorText = "Auftrag " & r.AuftragNrOld & " nicht vorhanden"}
        Return New AuftragNrChangeResponse
    End Function

    Public Function StammFromFirmaToServer(r As StammRequest) As StammResponse Implements ITransferService.StammFromFirmaToServer
        r.FirmaPW = Nothing
        Save(r, Path.Combine(Dir(r.FirmaNr, "fromFirma", "stamm"), S(r.Tabelle) & ".json"))
        Return New StammResponse
    End Function

    Public Function DeleteStammMitarbBueros(r As StammRequest) As StammResponse Implements ITransferService.DeleteStammMitarbBueros
        For Each f In Directory.GetFiles(Dir(r.FirmaNr, "fromFirma", "stamm"), "Mitarb|*.json")
            IO.File.Delete(f)
        Next
        Return New StammResponse
    End Function

    Public Function StatusFromFirmaToServer(r As StatusRequest) As StatusResponse Implements ITransferService.StatusFromFirmaToServer
        r.FirmaPW = Nothing
        Save(r, Path.Combine(Dir(r.FirmaNr, "fromFirma"), "status.json"))
        Return New StatusResponse
    End Function

    Public Function SetEinstData(r As EinstRequest) As EinstResponse Implements ITransferService.SetEinstData
        r.FirmaPW = Nothing
        Save(r, Path.Combine(Dir(r.FirmaNr, "fromFirma"), "einst.json"))
        Return New EinstResponse
    End Function

    Public Function GetAnzLiz(r As LizRequest) As LizResponse Implements ITransferService.GetAnzLiz
        Return New LizResponse With {.ErrorNr = 99, .ErrorText = "Lizenzabfrage abgelehnt: der Transfer-Server vergibt keine Lizenzen"}
    End Function

    Public Function GetVer(r As VerRequest) As VerResponse Implements ITransferService.GetVer
        IO.File.WriteAllText(Path.Combine(Dir(r.FirmaNr, "fromFirma"), "ver_" & S(r.VerArt) & ".txt"), If(r.VerIst, ""))
        Dim ret As New VerResponse With {.VerMin = "", .VerMsg = ""}
        Dim lines = {Path.Combine(Data, "ver.txt"), Path.Combine(Dir(r.FirmaNr), "ver.txt")}.Where(AddressOf IO.File.Exists).SelectMany(AddressOf IO.File.ReadAllLines).Select(Function(l) l.Split({";"c}, 3)).Where(Function(p) p.Length = 3).ToList()
        For Each p In lines.Where(Function(x) x(0) = r.VerArt)
            ret.VerMin = p(1) : ret.VerMsg = p(2)
        Next
        ret.List = lines.Where(Function(x) x(0) = "Mitarb").Select(Function(x) New MitarbVersionList With {.MitarbNr = x(1), .Version = x(2)}).ToArray()
        Return ret
    End Function

    Function FilePath(name As String) As String
        Directory.CreateDirectory(Path.Combine(Data, "files"))
        Return Path.Combine(Data, "files", S(name))
    End Function

    Public Function DownloadFile(r As DownloadRequest) As RemoteFileInfo Implements ITransferService.DownloadFile
        Dim b = IO.File.ReadAllBytes(FilePath(r.FileName))
        Return New RemoteFileInfo With {.FileName = r.FileName, .Length = b.Length, .Daten = b}
    End Function

    Public Function DownloadFile2(filename As String) As Stream Implements ITransferService.DownloadFile2
        Return New MemoryStream(IO.File.ReadAllBytes(FilePath(filename)))
    End Function

    Public Function UploadFile(r As RemoteFileInfo) As UploadFileResponse Implements ITransferService.UploadFile
        IO.File.WriteAllBytes(FilePath(r.FileName), If(r.Daten, {}))
        Return New UploadFileResponse
    End Function

#Region "Task twins of the client contract (same Action, answered by the sync operation)"
    Public Function DownloadFileAsync(r As DownloadRequest) As Task(Of RemoteFileInfo) Implements ITransferService.DownloadFileAsync
        Return Task.FromResult(DownloadFile(r))
    End Function
    Public Function DownloadFile2Async(filename As String) As Task(Of Stream) Implements ITransferService.DownloadFile2Async
        Return Task.FromResult(DownloadFile2(filename))
    End Function
    Public Function UploadFileAsync(r As RemoteFileInfo) As Task(Of UploadFileResponse) Implements ITransferService.UploadFileAsync
        Return Task.FromResult(UploadFile(r))
    End Function
    Public Function AuftragFromFirmaToServerAsync(r As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.AuftragFromFirmaToServerAsync
        Return Task.FromResult(AuftragFromFirmaToServer(r))
    End Function
    Public Function AuftragFromServerToFirmaAsync(r As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.AuftragFromServerToFirmaAsync
        Return Task.FromResult(AuftragFromServerToFirma(r))
    End Function
    Public Function GetAuftraegeFirmaAsync(r As AuftragRequest) As Task(Of Firma_AuftragsListeResponse) Implements ITransferService.GetAuftraegeFirmaAsync
        Return Task.FromResult(GetAuftraegeFirma(r))
    End Function
    Public Function SetFirmaAuftragAbgeholtOKAsync(r As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.SetFirmaAuftragAbgeholtOKAsync
        Return Task.FromResult(SetFirmaAuftragAbgeholtOK(r))
    End Function
    Public Function DokumentFromFirmaToServerAsync(r As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.DokumentFromFirmaToServerAsync
        Return Task.FromResult(DokumentFromFirmaToServer(r))
    End Function
    Public Function DokumentFromServerToFirmaAsync(r As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.DokumentFromServerToFirmaAsync
        Return Task.FromResult(DokumentFromServerToFirma(r))
    End Function
    Public Function GetDokumenteFirmaAsync(r As DokumentRequest) As Task(Of Firma_DokumenteListeResponse) Implements ITransferService.GetDokumenteFirmaAsync
        Return Task.FromResult(GetDokumenteFirma(r))
    End Function
    Public Function SetFirmaDokumentAbgeholtOKAsync(r As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.SetFirmaDokumentAbgeholtOKAsync
        Return Task.FromResult(SetFirmaDokumentAbgeholtOK(r))
    End Function
    Public Function StammFromFirmaToServerAsync(r As StammRequest) As Task(Of StammResponse) Implements ITransferService.StammFromFirmaToServerAsync
        Return Task.FromResult(StammFromFirmaToServer(r))
    End Function
    Public Function StatusFromFirmaToServerAsync(r As StatusRequest) As Task(Of StatusResponse) Implements ITransferService.StatusFromFirmaToServerAsync
        Return Task.FromResult(StatusFromFirmaToServer(r))
    End Function
    Public Function SetNewAuftragNrFromFirmaAsync(r As AuftragNrChangeRequest) As Task(Of AuftragNrChangeResponse) Implements ITransferService.SetNewAuftragNrFromFirmaAsync
        Return Task.FromResult(SetNewAuftragNrFromFirma(r))
    End Function
    Public Function SetEinstDataAsync(r As EinstRequest) As Task(Of EinstResponse) Implements ITransferService.SetEinstDataAsync
        Return Task.FromResult(SetEinstData(r))
    End Function
    Public Function GetAnzLizAsync(r As LizRequest) As Task(Of LizResponse) Implements ITransferService.GetAnzLizAsync
        Return Task.FromResult(GetAnzLiz(r))
    End Function
    Public Function DeleteStammMitarbBuerosAsync(r As StammRequest) As Task(Of StammResponse) Implements ITransferService.DeleteStammMitarbBuerosAsync
        Return Task.FromResult(DeleteStammMitarbBueros(r))
    End Function
    Public Function AuftragStornoFromServerToFirmaAsync(r As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.AuftragStornoFromServerToFirmaAsync
        Return Task.FromResult(AuftragStornoFromServerToFirma(r))
    End Function
    Public Function GetVerAsync(r As VerRequest) As Task(Of VerResponse) Implements ITransferService.GetVerAsync
        Return Task.FromResult(GetVer(r))
    End Function
#End Region

End Class

Module Program
    Function Main(a As String()) As Integer
        If a.Length >= 6 AndAlso a(0) = "put" Then
            Dim d = Path.Combine(If(a.Length > 6, a(6), "transferdata"), a(2), "toFirma", a(1), a(3))
            Directory.CreateDirectory(d)
            IO.File.Copy(a(5), Path.Combine(d, a(4) & ".json"), True)
            Return 0
        End If
        Dim url = "http://127.0.0.1:" & If(a.Length > 0, a(0), "8733") & "/TransferService.svc"
        Dim data = Path.GetFullPath(If(a.Length > 1, a(1), "transferdata"))
        Dim b As New BasicHttpBinding With {.MaxReceivedMessageSize = Integer.MaxValue, .MaxBufferSize = Integer.MaxValue, .HostNameComparisonMode = HostNameComparisonMode.Exact}
        b.ReaderQuotas.MaxStringContentLength = Integer.MaxValue : b.ReaderQuotas.MaxArrayLength = Integer.MaxValue
        Dim h As New ServiceHost(New TransferServer(data))
        h.AddServiceEndpoint(GetType(ITransferService), b, url)
        h.Open()
        Console.WriteLine("TransferServer " & url & " data " & data)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function
End Module
