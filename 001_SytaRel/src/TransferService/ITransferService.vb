' Declares the WCF service contract a client uses to reach the transfer service: raw file upload
' and download, and exchange of Auftrag, Dokument, Stamm, status, Einst, license-count and version
' data between a Firma and the server. Every operation is declared twice, once blocking and once
' returning a Task. Both members of each pair carry identical Action and ReplyAction URIs, so WCF
' maps them to one wire operation and the service sees a single SOAP action whichever form the
' caller uses. No call order is imposed by the contract itself; any sequencing between list,
' transfer and acknowledgement calls is left to the caller and the service.
Option Strict On
Option Explicit On

Imports System

Namespace TransferService
    
    ''' <summary>
    ''' ConfigurationName must equal the contract attribute of the client endpoint in the
    ''' application configuration, because WCF looks up the endpoint by that string rather than by
    ''' the interface's .NET name; changing the string without the configuration breaks endpoint
    ''' lookup.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="TransferService.ITransferService")>  _
    Public Interface ITransferService
        
        ''' <summary>
        ''' The service dispatches on the Action URI, so it must match the service's contract
        ''' exactly or the call fails with an action-not-supported fault; the ReplyAction is what
        ''' the reply message must carry.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DownloadFile", ReplyAction:="http://tempuri.org/ITransferService/DownloadFileResponse")>  _
        Function DownloadFile(ByVal request As Global.SytaRel.TransferService.DownloadRequest) As Global.SytaRel.TransferService.RemoteFileInfo
        
        ''' <summary>
        ''' Shares DownloadFile's Action, so WCF treats it as the Task-based form of the same
        ''' operation, not a second one; the Task completes with the RemoteFileInfo the blocking
        ''' call would have returned.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DownloadFile", ReplyAction:="http://tempuri.org/ITransferService/DownloadFileResponse")>  _
        Function DownloadFileAsync(ByVal request As Global.SytaRel.TransferService.DownloadRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.RemoteFileInfo)
        
        ''' <summary>
        ''' Takes only a bare file name instead of a request object and returns the reply body as a
        ''' Stream, so the caller reads the content directly and should dispose the stream when
        ''' done; no RemoteFileInfo metadata comes back with it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DownloadFile2", ReplyAction:="http://tempuri.org/ITransferService/DownloadFile2Response")>  _
        Function DownloadFile2(ByVal filename As String) As System.IO.Stream
        
        ''' <summary>
        ''' Awaiting this yields the same open Stream as DownloadFile2; the caller still owns
        ''' reading and disposing it after the Task completes.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DownloadFile2", ReplyAction:="http://tempuri.org/ITransferService/DownloadFile2Response")>  _
        Function DownloadFile2Async(ByVal filename As String) As System.Threading.Tasks.Task(Of System.IO.Stream)
        
        ''' <summary>
        ''' Sends a RemoteFileInfo, the same type DownloadFile returns, so both file directions
        ''' share one description of file data; the reply is the separate UploadFileResponse type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/UploadFile", ReplyAction:="http://tempuri.org/ITransferService/UploadFileResponse")>  _
        Function UploadFile(ByVal request As Global.SytaRel.TransferService.RemoteFileInfo) As Global.SytaRel.TransferService.UploadFileResponse
        
        ''' <summary>
        ''' Same Action as UploadFile, so a service implementing one method serves both client
        ''' forms.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/UploadFile", ReplyAction:="http://tempuri.org/ITransferService/UploadFileResponse")>  _
        Function UploadFileAsync(ByVal request As Global.SytaRel.TransferService.RemoteFileInfo) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.UploadFileResponse)
        
        ''' <summary>
        ''' AuftragRequest is also the argument of AuftragFromServerToFirma, GetAuftraegeFirma,
        ''' SetFirmaAuftragAbgeholtOK and AuftragStornoFromServerToFirma, so the same payload shape
        ''' means different things depending only on which Action is invoked.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/AuftragFromFirmaToServerResponse")>  _
        Function AuftragFromFirmaToServer(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As Global.SytaRel.TransferService.AuftragResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/AuftragFromFirmaToServerResponse")>  _
        Function AuftragFromFirmaToServerAsync(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.AuftragResponse)
        
        ''' <summary>
        ''' Identical request and response types to AuftragFromFirmaToServer; only the Action URI
        ''' tells the service which direction is meant, so calling the wrong one of the two would
        ''' not be caught at compile time.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/AuftragFromServerToFirmaResponse")>  _
        Function AuftragFromServerToFirma(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As Global.SytaRel.TransferService.AuftragResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/AuftragFromServerToFirmaResponse")>  _
        Function AuftragFromServerToFirmaAsync(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.AuftragResponse)
        
        ''' <summary>
        ''' Takes the same AuftragRequest but replies with Firma_AuftragsListeResponse, making it
        ''' the only AuftragRequest operation whose result is not an AuftragResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetAuftraegeFirma", ReplyAction:="http://tempuri.org/ITransferService/GetAuftraegeFirmaResponse")>  _
        Function GetAuftraegeFirma(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As Global.SytaRel.TransferService.Firma_AuftragsListeResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetAuftraegeFirma", ReplyAction:="http://tempuri.org/ITransferService/GetAuftraegeFirmaResponse")>  _
        Function GetAuftraegeFirmaAsync(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.Firma_AuftragsListeResponse)
        
        ''' <summary>
        ''' Nothing in the contract ties this call to a preceding GetAuftraegeFirma; any ordering
        ''' between listing and this call has to be kept by the caller or the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetFirmaAuftragAbgeholtOK", ReplyAction:="http://tempuri.org/ITransferService/SetFirmaAuftragAbgeholtOKResponse")>  _
        Function SetFirmaAuftragAbgeholtOK(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As Global.SytaRel.TransferService.AuftragResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetFirmaAuftragAbgeholtOK", ReplyAction:="http://tempuri.org/ITransferService/SetFirmaAuftragAbgeholtOKResponse")>  _
        Function SetFirmaAuftragAbgeholtOKAsync(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.AuftragResponse)
        
        ''' <summary>
        ''' The Dokument operations follow the first four Auftrag operations: two directional
        ''' transfers, a list call and a SetFirma...AbgeholtOK call, all taking DokumentRequest;
        ''' there is no Dokument counterpart of AuftragStornoFromServerToFirma.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DokumentFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/DokumentFromFirmaToServerResponse")>  _
        Function DokumentFromFirmaToServer(ByVal request As Global.SytaRel.TransferService.DokumentRequest) As Global.SytaRel.TransferService.DokumentResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DokumentFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/DokumentFromFirmaToServerResponse")>  _
        Function DokumentFromFirmaToServerAsync(ByVal request As Global.SytaRel.TransferService.DokumentRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.DokumentResponse)
        
        ''' <summary>
        ''' Same signature as DokumentFromFirmaToServer; direction is carried only by the Action
        ''' URI.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DokumentFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/DokumentFromServerToFirmaResponse")>  _
        Function DokumentFromServerToFirma(ByVal request As Global.SytaRel.TransferService.DokumentRequest) As Global.SytaRel.TransferService.DokumentResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DokumentFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/DokumentFromServerToFirmaResponse")>  _
        Function DokumentFromServerToFirmaAsync(ByVal request As Global.SytaRel.TransferService.DokumentRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.DokumentResponse)
        
        ''' <summary>
        ''' The only Dokument operation returning a list type, Firma_DokumenteListeResponse; the
        ''' other three return DokumentResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetDokumenteFirma", ReplyAction:="http://tempuri.org/ITransferService/GetDokumenteFirmaResponse")>  _
        Function GetDokumenteFirma(ByVal request As Global.SytaRel.TransferService.DokumentRequest) As Global.SytaRel.TransferService.Firma_DokumenteListeResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetDokumenteFirma", ReplyAction:="http://tempuri.org/ITransferService/GetDokumenteFirmaResponse")>  _
        Function GetDokumenteFirmaAsync(ByVal request As Global.SytaRel.TransferService.DokumentRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.Firma_DokumenteListeResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetFirmaDokumentAbgeholtOK", ReplyAction:="http://tempuri.org/ITransferService/SetFirmaDokumentAbgeholtOKResponse")>  _
        Function SetFirmaDokumentAbgeholtOK(ByVal request As Global.SytaRel.TransferService.DokumentRequest) As Global.SytaRel.TransferService.DokumentResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetFirmaDokumentAbgeholtOK", ReplyAction:="http://tempuri.org/ITransferService/SetFirmaDokumentAbgeholtOKResponse")>  _
        Function SetFirmaDokumentAbgeholtOKAsync(ByVal request As Global.SytaRel.TransferService.DokumentRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.DokumentResponse)
        
        ''' <summary>
        ''' StammRequest and StammResponse are shared with DeleteStammMitarbBueros, so a Stamm
        ''' transfer and that delete call have the same shape on the wire and differ only by Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/StammFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/StammFromFirmaToServerResponse")>  _
        Function StammFromFirmaToServer(ByVal request As Global.SytaRel.TransferService.StammRequest) As Global.SytaRel.TransferService.StammResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/StammFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/StammFromFirmaToServerResponse")>  _
        Function StammFromFirmaToServerAsync(ByVal request As Global.SytaRel.TransferService.StammRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.StammResponse)
        
        ''' <summary>
        ''' Uses its own StatusRequest and StatusResponse types; the contract has no operation
        ''' sending status from the server to a Firma.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/StatusFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/StatusFromFirmaToServerResponse")>  _
        Function StatusFromFirmaToServer(ByVal request As Global.SytaRel.TransferService.StatusRequest) As Global.SytaRel.TransferService.StatusResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/StatusFromFirmaToServer", ReplyAction:="http://tempuri.org/ITransferService/StatusFromFirmaToServerResponse")>  _
        Function StatusFromFirmaToServerAsync(ByVal request As Global.SytaRel.TransferService.StatusRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.StatusResponse)
        
        ''' <summary>
        ''' Uses the dedicated AuftragNrChangeRequest type instead of AuftragRequest, so it cannot
        ''' be called with a payload built for the other Auftrag operations.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetNewAuftragNrFromFirma", ReplyAction:="http://tempuri.org/ITransferService/SetNewAuftragNrFromFirmaResponse")>  _
        Function SetNewAuftragNrFromFirma(ByVal request As Global.SytaRel.TransferService.AuftragNrChangeRequest) As Global.SytaRel.TransferService.AuftragNrChangeResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetNewAuftragNrFromFirma", ReplyAction:="http://tempuri.org/ITransferService/SetNewAuftragNrFromFirmaResponse")>  _
        Function SetNewAuftragNrFromFirmaAsync(ByVal request As Global.SytaRel.TransferService.AuftragNrChangeRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.AuftragNrChangeResponse)
        
        ''' <summary>
        ''' EinstRequest and EinstResponse appear only in this operation; the contract offers no
        ''' call that reads Einst data back.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetEinstData", ReplyAction:="http://tempuri.org/ITransferService/SetEinstDataResponse")>  _
        Function SetEinstData(ByVal request As Global.SytaRel.TransferService.EinstRequest) As Global.SytaRel.TransferService.EinstResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/SetEinstData", ReplyAction:="http://tempuri.org/ITransferService/SetEinstDataResponse")>  _
        Function SetEinstDataAsync(ByVal request As Global.SytaRel.TransferService.EinstRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.EinstResponse)
        
        ''' <summary>
        ''' Wraps even this lookup in LizRequest and LizResponse types, which appear nowhere else in
        ''' the contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetAnzLiz", ReplyAction:="http://tempuri.org/ITransferService/GetAnzLizResponse")>  _
        Function GetAnzLiz(ByVal request As Global.SytaRel.TransferService.LizRequest) As Global.SytaRel.TransferService.LizResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetAnzLiz", ReplyAction:="http://tempuri.org/ITransferService/GetAnzLizResponse")>  _
        Function GetAnzLizAsync(ByVal request As Global.SytaRel.TransferService.LizRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.LizResponse)
        
        ''' <summary>
        ''' Returns the same StammResponse as StammFromFirmaToServer, so the response type alone
        ''' does not show which of the two operations produced it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DeleteStammMitarbBueros", ReplyAction:="http://tempuri.org/ITransferService/DeleteStammMitarbBuerosResponse")>  _
        Function DeleteStammMitarbBueros(ByVal request As Global.SytaRel.TransferService.StammRequest) As Global.SytaRel.TransferService.StammResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/DeleteStammMitarbBueros", ReplyAction:="http://tempuri.org/ITransferService/DeleteStammMitarbBuerosResponse")>  _
        Function DeleteStammMitarbBuerosAsync(ByVal request As Global.SytaRel.TransferService.StammRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.StammResponse)
        
        ''' <summary>
        ''' The only Auftrag operation without a Firma-to-server counterpart in this contract; it
        ''' reuses AuftragRequest and AuftragResponse.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragStornoFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/AuftragStornoFromServerToFirmaResponse")>  _
        Function AuftragStornoFromServerToFirma(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As Global.SytaRel.TransferService.AuftragResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/AuftragStornoFromServerToFirma", ReplyAction:="http://tempuri.org/ITransferService/AuftragStornoFromServerToFirmaResponse")>  _
        Function AuftragStornoFromServerToFirmaAsync(ByVal request As Global.SytaRel.TransferService.AuftragRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.AuftragResponse)
        
        ''' <summary>
        ''' Takes a VerRequest and returns a VerResponse, types used by no other operation here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetVer", ReplyAction:="http://tempuri.org/ITransferService/GetVerResponse")>  _
        Function GetVer(ByVal request As Global.SytaRel.TransferService.VerRequest) As Global.SytaRel.TransferService.VerResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ITransferService/GetVer", ReplyAction:="http://tempuri.org/ITransferService/GetVerResponse")>  _
        Function GetVerAsync(ByVal request As Global.SytaRel.TransferService.VerRequest) As System.Threading.Tasks.Task(Of Global.SytaRel.TransferService.VerResponse)
        
    End Interface
    
End Namespace
