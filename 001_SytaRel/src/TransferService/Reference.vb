Option Strict On
Option Explicit On

Imports System.Runtime.Serialization
Imports System.Threading.Tasks

' Data contracts and client of the service reference "TransferService". The stand-in server
' (stubs/TransferServer) links this file too, so both sides share one set of contracts.
Namespace TransferService

    ''' <summary>
    ''' Holds the XML namespace shared by every data contract below; both ends must use the same
    ''' string, or the serializer does not match the members of a message.
    ''' </summary>
    Friend Module Ns
        Public Const DC As String = "http://schemas.datacontract.org/2004/07/TransferService"
    End Module

    <DataContract(Namespace:=Ns.DC)> Public Partial Class AuftragRequest
        ''' <summary>
        ''' Used by AuftragFromFirmaToServer, AuftragFromServerToFirma, GetAuftraegeFirma,
        ''' SetFirmaAuftragAbgeholtOK and AuftragStornoFromServerToFirma.
        ''' </summary>
        <DataMember> Public Property FirmaNr As String
        ''' <summary>
        ''' The Auftrag, Dokument and AuftragNrChange requests name the password PW, the others
        ''' FirmaPW; each data member takes its property name, so renaming one side alone breaks the
        ''' match.
        ''' </summary>
        <DataMember> Public Property PW As String
        ''' <summary>
        ''' Employee and order numbers travel as strings, while ErrorNr in the responses is an
        ''' Integer.
        ''' </summary>
        <DataMember> Public Property MitarbeiterNr As String
        <DataMember> Public Property AuftragNr As String
        <DataMember> Public Property Daten As String
        <DataMember> Public Property Status As String
        <DataMember> Public Property StatusU As String
        <DataMember> Public Property Storno As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class AuftragResponse
        ''' <summary>
        ''' Every *Response class carries ErrorNr and ErrorText; an Integer member missing from a
        ''' message deserializes as 0.
        ''' </summary>
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
        <DataMember> Public Property MitarbeiterNr As String
        <DataMember> Public Property Daten As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class AuftragList
        ''' <summary>
        ''' One entry of the GetAuftraegeFirma list; list entries name the employee MitarbNr,
        ''' requests MitarbeiterNr.
        ''' </summary>
        <DataMember> Public Property Nr As String
        <DataMember> Public Property MitarbNr As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class Firma_AuftragsListeResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
        ''' <summary>
        ''' An array member that the message omits stays Nothing rather than empty, so check for
        ''' Nothing before looping.
        ''' </summary>
        <DataMember> Public Property List As AuftragList()
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class DokumentRequest
        ''' <summary>
        ''' Used by DokumentFromFirmaToServer, DokumentFromServerToFirma, GetDokumenteFirma and
        ''' SetFirmaDokumentAbgeholtOK.
        ''' </summary>
        <DataMember> Public Property FirmaNr As String
        <DataMember> Public Property PW As String
        <DataMember> Public Property MitarbeiterNr As String
        <DataMember> Public Property AuftragNr As String
        <DataMember> Public Property DateiNr As String
        <DataMember> Public Property Daten As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class DokumentResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
        <DataMember> Public Property MitarbeiterNr As String
        <DataMember> Public Property AuftragNr As String
        <DataMember> Public Property Daten As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class DokumentList
        ''' <summary>
        ''' One entry of the GetDokumenteFirma list, made of DateiNr and MitarbNr.
        ''' </summary>
        <DataMember> Public Property DateiNr As String
        <DataMember> Public Property MitarbNr As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class Firma_DokumenteListeResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
        ''' <summary>
        ''' Follows the same Nothing-versus-empty rule as Firma_AuftragsListeResponse.List.
        ''' </summary>
        <DataMember> Public Property List As DokumentList()
    End Class

    ''' <summary>KzSQL True: Daten is SQL text (INSERT OR IGNORE ...), else the JSON of the table.</summary>
    <DataContract(Namespace:=Ns.DC)> Public Partial Class StammRequest
        ''' <summary>
        ''' Sent by StammFromFirmaToServer and DeleteStammMitarbBueros; Tabelle and Filter go as
        ''' plain strings.
        ''' </summary>
        <DataMember> Public Property FirmaNr As String
        <DataMember> Public Property FirmaPW As String
        <DataMember> Public Property MitarbeiterNr As String
        ''' <summary>
        ''' Boolean members default to False when a message omits them, so with KzSQL absent, Daten
        ''' is treated as JSON.
        ''' </summary>
        <DataMember> Public Property AlleMitarbeiter As Boolean
        <DataMember> Public Property Tabelle As String
        <DataMember> Public Property Filter As String
        <DataMember> Public Property KzSQL As Boolean
        <DataMember> Public Property Daten As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class StammResponse
        <DataMember> Public Property ErrorNr As Integer
        ''' <summary>
        ''' StammResponse, StatusResponse, AuftragNrChangeResponse, EinstResponse and
        ''' UploadFileResponse carry only ErrorNr and ErrorText.
        ''' </summary>
        <DataMember> Public Property ErrorText As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class StatusRequest
        ''' <summary>
        ''' StatusRequest and EinstRequest have the same shape: the company login plus one Daten
        ''' string.
        ''' </summary>
        <DataMember> Public Property FirmaNr As String
        <DataMember> Public Property FirmaPW As String
        <DataMember> Public Property Daten As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class StatusResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class AuftragNrChangeRequest
        <DataMember> Public Property FirmaNr As String
        <DataMember> Public Property PW As String
        <DataMember> Public Property MitarbeiterNr As String
        ''' <summary>
        ''' Carries the old and the new order number together in one request.
        ''' </summary>
        <DataMember> Public Property AuftragNrOld As String
        <DataMember> Public Property AuftragNrNew As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class AuftragNrChangeResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class EinstRequest
        <DataMember> Public Property FirmaNr As String
        <DataMember> Public Property FirmaPW As String
        <DataMember> Public Property Daten As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class EinstResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class LizRequest
        ''' <summary>
        ''' Holds only the company login; the reply carries the count in LizResponse.AnzLiz.
        ''' </summary>
        <DataMember> Public Property FirmaNr As String
        <DataMember> Public Property FirmaPW As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class LizResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
        <DataMember> Public Property AnzLiz As Integer
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class VerRequest
        <DataMember> Public Property FirmaNr As String
        <DataMember> Public Property FirmaPW As String
        ''' <summary>
        ''' VerArt and VerIst go as free strings; the reply's VerMin and VerMsg are strings too, and
        ''' nothing here compares versions.
        ''' </summary>
        <DataMember> Public Property VerArt As String
        <DataMember> Public Property VerIst As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class MitarbVersionList
        <DataMember> Public Property MitarbNr As String
        <DataMember> Public Property Version As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class VerResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
        <DataMember> Public Property VerMin As String
        <DataMember> Public Property VerMsg As String
        ''' <summary>
        ''' Per-employee versions; like the other list members, this may be Nothing.
        ''' </summary>
        <DataMember> Public Property List As MitarbVersionList()
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class DownloadRequest
        ''' <summary>
        ''' Names the file wanted by DownloadFile; DownloadFile2 takes the name as a bare string
        ''' instead.
        ''' </summary>
        <DataMember> Public Property FileName As String
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class RemoteFileInfo
        <DataMember> Public Property FileName As String
        ''' <summary>
        ''' Length and Daten are independent members; nothing here checks that Length equals
        ''' Daten.Length.
        ''' </summary>
        <DataMember> Public Property Length As Long
        ''' <summary>
        ''' A Byte() member is written as base64 in the XML message, so the whole file is held in
        ''' memory and sent in one message.
        ''' </summary>
        <DataMember> Public Property Daten As Byte()
    End Class

    <DataContract(Namespace:=Ns.DC)> Public Partial Class UploadFileResponse
        <DataMember> Public Property ErrorNr As Integer
        <DataMember> Public Property ErrorText As String
    End Class

    ''' <summary>The Task twins run the sync call on the pool: Mono's client cannot send them itself.</summary>
    Public Partial Class TransferServiceClient
        Inherits System.ServiceModel.ClientBase(Of ITransferService)
        Implements ITransferService

        ''' <summary>
        ''' Uses the single ITransferService client endpoint from the configuration file; ClientBase
        ''' throws when there is none or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Takes the named endpoint's binding from the configuration but replaces its address with
        ''' remoteAddress.
        ''' </summary>
        Public Sub New(endpointConfigurationName As String, remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Each sync method forwards to Channel, the proxy that ClientBase creates, and blocks
        ''' until the reply arrives; faults and transport errors surface as exceptions from the
        ''' call.
        ''' </summary>
        Public Function DownloadFile(r As DownloadRequest) As RemoteFileInfo Implements ITransferService.DownloadFile
            Return Channel.DownloadFile(r)
        End Function
        ''' <summary>
        ''' A pool thread stays blocked for the whole call, so this saves no thread; an exception is
        ''' rethrown when the task is awaited, wrapped in AggregateException if read through Result.
        ''' </summary>
        Public Function DownloadFileAsync(r As DownloadRequest) As Task(Of RemoteFileInfo) Implements ITransferService.DownloadFileAsync
            Return Task.Run(Function() Channel.DownloadFile(r))
        End Function
        ''' <summary>
        ''' Returns a raw Stream rather than a data contract; the caller owns it and should dispose
        ''' it after reading.
        ''' </summary>
        Public Function DownloadFile2(filename As String) As System.IO.Stream Implements ITransferService.DownloadFile2
            Return Channel.DownloadFile2(filename)
        End Function
        Public Function DownloadFile2Async(filename As String) As Task(Of System.IO.Stream) Implements ITransferService.DownloadFile2Async
            Return Task.Run(Function() Channel.DownloadFile2(filename))
        End Function
        ''' <summary>
        ''' Sends the whole RemoteFileInfo, bytes included, in one request; the reply carries only
        ''' the error fields.
        ''' </summary>
        Public Function UploadFile(r As RemoteFileInfo) As UploadFileResponse Implements ITransferService.UploadFile
            Return Channel.UploadFile(r)
        End Function
        Public Function UploadFileAsync(r As RemoteFileInfo) As Task(Of UploadFileResponse) Implements ITransferService.UploadFileAsync
            Return Task.Run(Function() Channel.UploadFile(r))
        End Function
        ''' <summary>
        ''' Both directions use the same AuftragRequest and AuftragResponse pair; the direction lies
        ''' only in the operation called.
        ''' </summary>
        Public Function AuftragFromFirmaToServer(r As AuftragRequest) As AuftragResponse Implements ITransferService.AuftragFromFirmaToServer
            Return Channel.AuftragFromFirmaToServer(r)
        End Function
        Public Function AuftragFromFirmaToServerAsync(r As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.AuftragFromFirmaToServerAsync
            Return Task.Run(Function() Channel.AuftragFromFirmaToServer(r))
        End Function
        Public Function AuftragFromServerToFirma(r As AuftragRequest) As AuftragResponse Implements ITransferService.AuftragFromServerToFirma
            Return Channel.AuftragFromServerToFirma(r)
        End Function
        Public Function AuftragFromServerToFirmaAsync(r As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.AuftragFromServerToFirmaAsync
            Return Task.Run(Function() Channel.AuftragFromServerToFirma(r))
        End Function
        ''' <summary>
        ''' Returns the orders in Firma_AuftragsListeResponse.List, one AuftragList entry each.
        ''' </summary>
        Public Function GetAuftraegeFirma(r As AuftragRequest) As Firma_AuftragsListeResponse Implements ITransferService.GetAuftraegeFirma
            Return Channel.GetAuftraegeFirma(r)
        End Function
        Public Function GetAuftraegeFirmaAsync(r As AuftragRequest) As Task(Of Firma_AuftragsListeResponse) Implements ITransferService.GetAuftraegeFirmaAsync
            Return Task.Run(Function() Channel.GetAuftraegeFirma(r))
        End Function
        Public Function SetFirmaAuftragAbgeholtOK(r As AuftragRequest) As AuftragResponse Implements ITransferService.SetFirmaAuftragAbgeholtOK
            Return Channel.SetFirmaAuftragAbgeholtOK(r)
        End Function
        Public Function SetFirmaAuftragAbgeholtOKAsync(r As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.SetFirmaAuftragAbgeholtOKAsync
            Return Task.Run(Function() Channel.SetFirmaAuftragAbgeholtOK(r))
        End Function
        ''' <summary>
        ''' Document counterparts of the order calls, using DokumentRequest and DokumentResponse.
        ''' </summary>
        Public Function DokumentFromFirmaToServer(r As DokumentRequest) As DokumentResponse Implements ITransferService.DokumentFromFirmaToServer
            Return Channel.DokumentFromFirmaToServer(r)
        End Function
        Public Function DokumentFromFirmaToServerAsync(r As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.DokumentFromFirmaToServerAsync
            Return Task.Run(Function() Channel.DokumentFromFirmaToServer(r))
        End Function
        Public Function DokumentFromServerToFirma(r As DokumentRequest) As DokumentResponse Implements ITransferService.DokumentFromServerToFirma
            Return Channel.DokumentFromServerToFirma(r)
        End Function
        Public Function DokumentFromServerToFirmaAsync(r As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.DokumentFromServerToFirmaAsync
            Return Task.Run(Function() Channel.DokumentFromServerToFirma(r))
        End Function
        Public Function GetDokumenteFirma(r As DokumentRequest) As Firma_DokumenteListeResponse Implements ITransferService.GetDokumenteFirma
            Return Channel.GetDokumenteFirma(r)
        End Function
        Public Function GetDokumenteFirmaAsync(r As DokumentRequest) As Task(Of Firma_DokumenteListeResponse) Implements ITransferService.GetDokumenteFirmaAsync
            Return Task.Run(Function() Channel.GetDokumenteFirma(r))
        End Function
        Public Function SetFirmaDokumentAbgeholtOK(r As DokumentRequest) As DokumentResponse Implements ITransferService.SetFirmaDokumentAbgeholtOK
            Return Channel.SetFirmaDokumentAbgeholtOK(r)
        End Function
        Public Function SetFirmaDokumentAbgeholtOKAsync(r As DokumentRequest) As Task(Of DokumentResponse) Implements ITransferService.SetFirmaDokumentAbgeholtOKAsync
            Return Task.Run(Function() Channel.SetFirmaDokumentAbgeholtOK(r))
        End Function
        ''' <summary>
        ''' Shares StammRequest and StammResponse with DeleteStammMitarbBueros.
        ''' </summary>
        Public Function StammFromFirmaToServer(r As StammRequest) As StammResponse Implements ITransferService.StammFromFirmaToServer
            Return Channel.StammFromFirmaToServer(r)
        End Function
        Public Function StammFromFirmaToServerAsync(r As StammRequest) As Task(Of StammResponse) Implements ITransferService.StammFromFirmaToServerAsync
            Return Task.Run(Function() Channel.StammFromFirmaToServer(r))
        End Function
        ''' <summary>
        ''' Status data goes up as one Daten string; the reply has only the error fields.
        ''' </summary>
        Public Function StatusFromFirmaToServer(r As StatusRequest) As StatusResponse Implements ITransferService.StatusFromFirmaToServer
            Return Channel.StatusFromFirmaToServer(r)
        End Function
        Public Function StatusFromFirmaToServerAsync(r As StatusRequest) As Task(Of StatusResponse) Implements ITransferService.StatusFromFirmaToServerAsync
            Return Task.Run(Function() Channel.StatusFromFirmaToServer(r))
        End Function
        ''' <summary>
        ''' AuftragNrChangeRequest carries both numbers; the reply carries only the error fields.
        ''' </summary>
        Public Function SetNewAuftragNrFromFirma(r As AuftragNrChangeRequest) As AuftragNrChangeResponse Implements ITransferService.SetNewAuftragNrFromFirma
            Return Channel.SetNewAuftragNrFromFirma(r)
        End Function
        Public Function SetNewAuftragNrFromFirmaAsync(r As AuftragNrChangeRequest) As Task(Of AuftragNrChangeResponse) Implements ITransferService.SetNewAuftragNrFromFirmaAsync
            Return Task.Run(Function() Channel.SetNewAuftragNrFromFirma(r))
        End Function
        ''' <summary>
        ''' Sends EinstRequest.Daten; only the error fields come back.
        ''' </summary>
        Public Function SetEinstData(r As EinstRequest) As EinstResponse Implements ITransferService.SetEinstData
            Return Channel.SetEinstData(r)
        End Function
        Public Function SetEinstDataAsync(r As EinstRequest) As Task(Of EinstResponse) Implements ITransferService.SetEinstDataAsync
            Return Task.Run(Function() Channel.SetEinstData(r))
        End Function
        Public Function GetAnzLiz(r As LizRequest) As LizResponse Implements ITransferService.GetAnzLiz
            Return Channel.GetAnzLiz(r)
        End Function
        Public Function GetAnzLizAsync(r As LizRequest) As Task(Of LizResponse) Implements ITransferService.GetAnzLizAsync
            Return Task.Run(Function() Channel.GetAnzLiz(r))
        End Function
        Public Function DeleteStammMitarbBueros(r As StammRequest) As StammResponse Implements ITransferService.DeleteStammMitarbBueros
            Return Channel.DeleteStammMitarbBueros(r)
        End Function
        Public Function DeleteStammMitarbBuerosAsync(r As StammRequest) As Task(Of StammResponse) Implements ITransferService.DeleteStammMitarbBuerosAsync
            Return Task.Run(Function() Channel.DeleteStammMitarbBueros(r))
        End Function
        ''' <summary>
        ''' Reuses AuftragRequest and AuftragResponse, like the other order calls.
        ''' </summary>
        Public Function AuftragStornoFromServerToFirma(r As AuftragRequest) As AuftragResponse Implements ITransferService.AuftragStornoFromServerToFirma
            Return Channel.AuftragStornoFromServerToFirma(r)
        End Function
        Public Function AuftragStornoFromServerToFirmaAsync(r As AuftragRequest) As Task(Of AuftragResponse) Implements ITransferService.AuftragStornoFromServerToFirmaAsync
            Return Task.Run(Function() Channel.AuftragStornoFromServerToFirma(r))
        End Function
        ''' <summary>
        ''' Returns VerMin, VerMsg and the per-employee versions in one VerResponse.
        ''' </summary>
        Public Function GetVer(r As VerRequest) As VerResponse Implements ITransferService.GetVer
            Return Channel.GetVer(r)
        End Function
        Public Function GetVerAsync(r As VerRequest) As Task(Of VerResponse) Implements ITransferService.GetVerAsync
            Return Task.Run(Function() Channel.GetVer(r))
        End Function
    End Class

End Namespace
