' Moves order, working-time and document data between the local system and a remote
' TransferService, and keeps minimum-version settings in step with it. Each method fills a request
' with the firm number and password from cEinst, opens a new client for the configured URL, makes
' one call, then closes it, or aborts it on a transport error. Every fetch and send method resets
' the shared OK and LastErr at its start, so they describe only the latest such call on this
' instance. Fetched JSON is written to a file whose path is left in TempFile, and one fetch
' variant also parses it into Ds. Option Compare Text makes the string comparisons below
' case-insensitive.
Option Compare Text

Imports SytaRel.TransferService
Imports System.IO
Imports Newtonsoft.Json


Public Class WsAndroid
    Public Property OK As Boolean = False
    Public Property LastErr As String = ""
    ''' <summary>
    ''' Filled only by getAuftrag_2026_08 with the parsed response, and kept even when that response
    ''' produces no file.
    ''' </summary>
    Public Property Ds As DataSet

    Public Property TempFile As String = ""       'inter Variable für ausgelesene JsonBeleg (fhfy_from_Off_Lager)

    ''' <summary>
    ''' Last minimum versions and messages received, one per kind; they start empty and are compared
    ''' with each response so Tab_Stdrdwerte is written only when a value changes. Being instance
    ''' fields, a fresh WsAndroid writes again on its first differing response.
    ''' </summary>
    Private mVersMin_Handwerk As String = ""
    Private mVersMin_WinDienst As String = ""
    Private mVersMin_AndroidApp As String = ""
    Private mVersMin_TransferMat As String = ""

    Private mVersMsg_Handwerk As String = ""
    Private mVersMsg_WinDienst As String = ""
    Private mVersMsg_AndroidApp As String = ""
    Private mVersMsg_TransferMat As String = ""

    Private VersISt_AndroidApp As New List(Of TransferService.MitarbVersionList)


    ''' <summary>
    ''' Reports the running assembly's version as the WinDienst version and stores the returned
    ''' minimum and message. Unlike the Handwerk and AndroidApp checks, it is not gated by
    ''' cEinst.IsActive_Android.
    ''' </summary>
    Private Sub WriteMinMsgVersionWinDienst()
        Try
            Dim aName As System.Reflection.AssemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName()
            Dim sVersionIst = aName.Version.ToString 'Version 1.2.1.108
            write_debugInfo("Debug", "WriteMinMsgVersionWinDienst", c_str(Now()))

            Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim req As New TransferService.VerRequest
            req.FirmaPW = cEinst.Ws_Firma_PW
            req.FirmaNr = cEinst.Ws_Firma_User
            req.VerIst = sVersionIst
            req.VerArt = "WinDienst"

            Dim ret As New TransferService.VerResponse
            ' If GetVer throws, the error is reported and ret keeps its freshly constructed
            ' values; the checks below still run on them.
            Try
                c.Open()
                ret = c.GetVer(req)
                c.Close()

            Catch ex As Exception
                c.Abort()
                msgError(ex)
            End Try

            ' ErrorNr 99 is the server's error signal; nothing is stored in that case.
            If ret.ErrorNr = 99 Then Exit Sub

            ' Since VB treats Nothing as equal to an empty string, an empty VerMin against the
            ' initial empty cache writes nothing.
            If ret.VerMin <> mVersMin_WinDienst Then
                mVersMin_WinDienst = ret.VerMin
                Tab_Stdrdwerte.SetWert("Android_VersMin_WinDienst", mVersMin_WinDienst)
            End If

            If ret.VerMsg <> mVersMsg_WinDienst Then
                mVersMsg_WinDienst = ret.VerMsg
                Tab_Stdrdwerte.SetWert("Android_VersMsg_WinDienst", mVersMsg_WinDienst)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Fetches one order for an employee, parses it into Ds, and writes the raw JSON to a temp file
    ''' only if the first table is Auftrag or Arbeitszeit and has rows. Returns that table name, or
    ''' an empty string otherwise.
    ''' </summary>
    Public Function getAuftrag_2026_08(auftragNr As String, mitarbNr As String) As String
        Dim functionname = "Function WsAndroid.getAuftrag " & auftragNr
        Dim sExportArt = ""

        OK = False
        LastErr = ""
        Try

            Dim req As New TransferService.AuftragRequest
            req.AuftragNr = auftragNr
            req.FirmaNr = cEinst.Ws_Firma_User
            req.PW = cEinst.Ws_Firma_PW
            req.MitarbeiterNr = mitarbNr

            ' The log context is set before the call so logging during it is tagged with this
            ' order; logKey and logTabelle are cleared on the normal path only, and logAktion
            ' keeps "Import".
            cEinst.logKey = auftragNr
            cEinst.logTabelle = "Auftrag"
            cEinst.logAktion = "Import"

            Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim ret As New TransferService.AuftragResponse
            ' A transport failure here only aborts the client; unlike the send methods it sets no
            ' LastErr and reports nothing.
            Try
                c.Open()
                ret = c.AuftragFromServerToFirma(req)
                c.Close()

            Catch ex As Exception
                c.Abort()
            End Try

            If Not ret.Daten Is Nothing Then
                If ret.Daten <> "" Then
                    ' This line sits outside the inner Try, so a number beyond Integer range makes
                    ' CInt throw into the outer catch, which sets LastErr and skips clearing the
                    ' log context.
                    cEinst.logMitarbNr = CInt(c_lng(ret.MitarbeiterNr))
                    Try
                        ' Any parse failure, or a failure accessing the tables, lands in the inner
                        ' catch, leaving OK False and the return value empty.
                        Ds = JsonConvert.DeserializeObject(Of DataSet)(ret.Daten)

                        ' Only the first table's name decides the kind; an empty DataSet makes
                        ' Tables(0) throw and ends in the catch below.
                        Dim sTableName = c_str(Ds.Tables(0).TableName)
                        If sTableName = "Auftrag" Then
                            If Ds.Tables("Auftrag").Rows.Count > 0 Then
                                ' Each hit gets a new name such as
                                ' PathTemp\mobAndroid_<guid>.json, replacing the previous TempFile
                                ' path.
                                TempFile = cEinst.PathTemp & "\mobAndroid_" & c_str(System.Guid.NewGuid) & ".json"
                                File.WriteAllText(TempFile, ret.Daten) 'json Datei speichern
                                OK = True
                                sExportArt = sTableName
                            End If
                        End If

                        ' Same handling as Auftrag; a set whose first table is neither name is
                        ' parsed but produces no file and an empty return.
                        If sTableName = "Arbeitszeit" Then
                            If Ds.Tables("Arbeitszeit").Rows.Count > 0 Then
                                TempFile = cEinst.PathTemp & "\mobAndroid_" & c_str(System.Guid.NewGuid) & ".json"
                                File.WriteAllText(TempFile, ret.Daten) 'json Datei speichern
                                OK = True
                                sExportArt = sTableName
                            End If
                        End If

                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End If
            End If


            cEinst.logKey = ""
            cEinst.logTabelle = ""

        Catch ex As Exception
            LastErr = ex.Message
            msgError(ex)
        End Try

        Return sExportArt
    End Function


    ''' <summary>
    ''' Fetches one order and returns its raw JSON unparsed, also saving it to a new temp file.
    ''' Success shows only as a non-empty return, because OK is not set in this method.
    ''' </summary>
    Public Function getAuftrag(auftragNr As String, mitarbNr As String) As String
        Dim functionname = "Function WsAndroid.getAuftrag " & auftragNr
        Dim sJsonOut = ""

        OK = False
        LastErr = ""
        Try

            Dim req As New TransferService.AuftragRequest
            req.AuftragNr = auftragNr
            req.FirmaNr = cEinst.Ws_Firma_User
            req.PW = cEinst.Ws_Firma_PW
            req.MitarbeiterNr = mitarbNr

            cEinst.logKey = auftragNr
            cEinst.logTabelle = "Auftrag"
            cEinst.logAktion = "Import"

            Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim ret As New TransferService.AuftragResponse
            Try
                c.Open()
                ret = c.AuftragFromServerToFirma(req)
                c.Close()

            Catch ex As Exception
                c.Abort()
            End Try

            If Not ret.Daten Is Nothing Then
                If ret.Daten <> "" Then
                    cEinst.logMitarbNr = CInt(c_lng(ret.MitarbeiterNr))
                    Try
                        ' The JSON is taken before the file is written, so a write failure still
                        ' returns it while TempFile names a file that may not exist.
                        sJsonOut = ret.Daten
                        TempFile = cEinst.PathTemp & "\mobAndroid_" & c_str(System.Guid.NewGuid) & ".json"
                        File.WriteAllText(TempFile, ret.Daten) 'json Datei speichern

                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End If
            End If


            cEinst.logKey = ""
            cEinst.logTabelle = ""

        Catch ex As Exception
            LastErr = ex.Message
            msgError(ex)
        End Try

        Return sJsonOut
    End Function

    ''' <summary>
    ''' Tells the server that the order was collected by the firm. Returns True once the call and
    ''' Close complete without throwing; the response content is not checked.
    ''' </summary>
    Public Function putAuftragOK(auftragNr As String, mitarbNr As String) As Boolean
        Dim functionname = "Function WsAndroid.setAuftragOK " & auftragNr

        OK = False
        LastErr = ""
        Try

            Dim req As New TransferService.AuftragRequest
            req.AuftragNr = auftragNr
            req.FirmaNr = cEinst.Ws_Firma_User
            req.PW = cEinst.Ws_Firma_PW
            req.MitarbeiterNr = mitarbNr
            cEinst.logKey = auftragNr
            cEinst.logTabelle = "Auftrag"

            Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim ret As New TransferService.AuftragResponse
            Try
                c.Open()
                ret = c.SetFirmaAuftragAbgeholtOK(req)
                c.Close()
                OK = True

            Catch ex As Exception
                ' The transport error is kept in LastErr without calling msgError.
                LastErr = ex.Message
                c.Abort()
            End Try

        Catch ex As Exception
            LastErr = ex.Message
            msgError(ex)
        End Try

        Return OK
    End Function

    ''' <summary>
    ''' Sends an order's JSON and status values to the server and returns whether the server
    ''' accepted it.
    ''' </summary>
    Public Function putAuftrag(Belegart As String, BelegNr As Integer, MitarbNr As Integer,
                          Status As String, StatusU As String, sJsonData As String) As Boolean
        Dim functionname = "Function WsAndroid.putAuftrag " & BelegNr
        OK = False
        LastErr = ""
        Try

            Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim req As New TransferService.AuftragRequest
            ' The prefix for Belegart is joined to the number with no separator, e.g. a prefix
            ' "AB" and 1234 give "AB1234".
            req.AuftragNr = c_BelegNrPrefix(Belegart) & BelegNr
            req.Daten = sJsonData
            req.FirmaNr = cEinst.Ws_Firma_User
            req.Status = Status
            req.StatusU = StatusU
            req.PW = cEinst.Ws_Firma_PW
            req.MitarbeiterNr = CStr(MitarbNr)

            Dim ret As New TransferService.AuftragResponse
            Try
                c.Open()
                ret = c.AuftragFromFirmaToServer(req)
                c.Close()

            Catch ex As Exception
                ' A transport failure is recorded in LastErr, in the mobile status and via
                ' msgError, then returns False at once, skipping the ErrorNr check and the outer
                ' catch.
                c.Abort()
                LastErr = ex.Message
                MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
                msgError(ex)
                Return OK
            End Try

            ' Only ErrorNr 99 counts as failure; any other value is taken as success.
            If ret.ErrorNr = 99 Then
                LastErr = ret.ErrorText
                MobilStatus_SetSendefehler(ret.ErrorText)
                msgError(ret.ErrorText)
            Else
                OK = True
            End If

        Catch ex As Exception
            LastErr = ex.Message
            msgError(ex)
        End Try

        Return OK
    End Function

    ''' <summary>
    ''' Asks the server to cancel an order with a fixed Storno payload and, only on success, marks
    ''' the local order as "Mobil gesendet".
    ''' </summary>
    Public Function putAuftragStorno(Belegart As String, BelegNr As Integer, MitarbNr As Integer) As Boolean
        Dim functionname = "Function WsAndroid.putAuftragStorno " & BelegNr
        OK = False
        LastErr = ""
        Try

            Dim Auftrag = New Tab_Auftrag(Belegart, BelegNr)

            Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim req As New TransferService.AuftragRequest
            req.AuftragNr = c_BelegNrPrefix(Belegart) & BelegNr
            ' The payload is a fixed JSON object, with Storno also set to "1" and both status
            ' fields blank.
            req.Daten = "{""Storno"": ""true""}"
            req.FirmaNr = cEinst.Ws_Firma_User
            req.Status = ""
            req.StatusU = ""
            req.Storno = "1"
            req.PW = cEinst.Ws_Firma_PW
            req.MitarbeiterNr = MitarbNr.ToString

            Dim ret As New TransferService.AuftragResponse
            Try
                c.Open()
                ret = c.AuftragStornoFromServerToFirma(req)
                c.Close()

            Catch ex As Exception
                c.Abort()
                LastErr = ex.Message
                MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
                msgError(ex)
                Return OK
            End Try

            If ret.ErrorNr = 99 Then
                LastErr = ret.ErrorText
                MobilStatus_SetSendefehler(ret.ErrorText)
                msgError(ret.ErrorText)
            Else
                ' The local status changes only after the server answered without ErrorNr 99, so a
                ' failed cancel leaves the order's status as it was.
                Tab_Auftrag.SetStatus(BelegNr, Belegart, "Mobil gesendet")
                OK = True
            End If

        Catch ex As Exception
            LastErr = ex.Message
            msgError(ex)
        End Try

        Return OK
    End Function


    ''' <summary>
    ''' Uploads a document's JSON for an order, keyed by the document's GUID, and returns whether
    ''' the server accepted it.
    ''' </summary>
    Public Function putDokumentDatei(mobDok As Mob_DokumentDatei, MitarbNr As Integer, sJsonData As String) As Boolean
        Dim functionname = "Function WsAndroid.putAuftrag " & mobDok.DateiGUID
        OK = False
        LastErr = ""
        Try

            Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim req As New TransferService.DokumentRequest
            req.DateiNr = mobDok.DateiGUID
            req.Daten = sJsonData
            req.AuftragNr = mobDok.AuftragNr
            req.FirmaNr = cEinst.Ws_Firma_User
            req.PW = cEinst.Ws_Firma_PW
            req.MitarbeiterNr = MitarbNr.ToString

            Dim ret As New TransferService.DokumentResponse
            Try
                c.Open()
                ret = c.DokumentFromFirmaToServer(req)
                c.Close()

            Catch ex As Exception
                c.Abort()
                MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
                msgError(ex)
                LastErr = ex.Message : Return OK
            End Try

            ' Server errors here go only to LastErr and msgError; the mobile send-error status is
            ' set only for transport exceptions.
            If ret.ErrorNr = 99 Then
                LastErr = ret.ErrorText
                msgError(ret.ErrorText)
            Else
                OK = True
            End If

        Catch ex As Exception
            LastErr = ex.Message
            msgError(ex)
        End Try

        Return OK
    End Function

    ''' <summary>
    ''' Sends working-time JSON through the same server call as putAuftrag, with blank status
    ''' fields.
    ''' </summary>
    Public Function putArbeitszeit(sAuftragNr As String, MitarbNr As Integer, sJsonData As String) As Boolean
        Dim functionname = "Function WsAndroid.putArbeitszeit " & sAuftragNr
        OK = False
        LastErr = ""
        Try

            Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
            Dim req As New TransferService.AuftragRequest
            ' The order number is passed as given, with no Belegart prefix added.
            req.AuftragNr = sAuftragNr
            req.Daten = sJsonData
            req.FirmaNr = cEinst.Ws_Firma_User
            req.Status = ""
            req.StatusU = ""
            req.PW = cEinst.Ws_Firma_PW
            req.MitarbeiterNr = CStr(MitarbNr)

            Dim ret As New TransferService.AuftragResponse
            Try
                c.Open()
                ret = c.AuftragFromFirmaToServer(req)
                c.Close()

            Catch ex As Exception
                c.Abort()
                LastErr = ex.Message
                MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
                msgError(ex)
                Return OK
            End Try

            If ret.ErrorNr = 99 Then
                LastErr = ret.ErrorText
                MobilStatus_SetSendefehler(ret.ErrorText)
                msgError(ret.ErrorText)
            Else
                OK = True
            End If

        Catch ex As Exception
            LastErr = ex.Message
            msgError(ex)
        End Try

        Return OK
    End Function

    Public Sub WriteMinMsgVersion()
        Try
            ' Handwerk runs first, then AndroidApp, then WinDienst. Each one catches its own
            ' errors, so a failure in one does not stop the next.
            WriteMinMsgVersionHandwerk()
            WriteMinMsgVersionAndroidApp()
            WriteMinMsgVersionWinDienst()

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When Android is active, fetches the AndroidApp minimum version and message, stores them if
    ''' changed, and records each employee's reported app version. Being a Function with no return
    ''' type, it returns Nothing, which the caller ignores.
    ''' </summary>
    Private Function WriteMinMsgVersionAndroidApp()
        Try
            If cEinst.IsActive_Android = True Then
                write_debugInfo("Debug", "WriteMinMsgVersionAndroidApp", c_str(Now()))

                Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
                Dim req As New TransferService.VerRequest
                req.FirmaPW = cEinst.Ws_Firma_PW
                req.FirmaNr = cEinst.Ws_Firma_User
                ' No VerIst is sent for this kind, unlike Handwerk and WinDienst.
                req.VerArt = "AndroidApp"

                Dim ret As New TransferService.VerResponse
                Try
                    c.Open()
                    ret = c.GetVer(req)
                    c.Close()

                Catch ex As Exception
                    c.Abort()
                    msgError(ex)
                End Try

                If ret.ErrorNr = 99 Then Exit Function

                If ret.VerMin <> mVersMin_AndroidApp Then
                    mVersMin_AndroidApp = ret.VerMin
                    Tab_Stdrdwerte.SetWert("Android_VersMin_AndroidApp", mVersMin_AndroidApp)
                End If

                If ret.VerMsg <> mVersMsg_AndroidApp Then
                    mVersMsg_AndroidApp = ret.VerMsg
                    Tab_Stdrdwerte.SetWert("Android_VersMsg_AndroidApp", mVersMsg_AndroidApp)
                End If

                ' The list may be Nothing or empty; each entry is handed on separately, so one bad
                ' entry only loses that employee's version.
                If Not IsNothing(ret.List) Then
                    If ret.List.Length > 0 Then
                        For Each listItem In ret.List
                            ' MitarbNr is converted through c_lng and then CInt, so a value beyond
                            ' Integer range throws and ends the remaining loop via the outer
                            ' catch.
                            WriteMitarbAndroidVers(CInt(c_lng(listItem.MitarbNr)), listItem.Version)
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Writes one employee's reported app version to their mobile record, skipping employees with
    ''' no record; errors are caught here so the caller's loop continues.
    ''' </summary>
    Private Function WriteMitarbAndroidVers(MitarbNr As Integer, Version As String)
        Try
            Dim t As New Tab_MitarbMobilAndroid(MitarbNr)
            ' NoMatch False means a record for this MitarbNr was loaded.
            If t.NoMatch = False Then
                t.VersIst_AndroidApp = Version
                t.Update()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    ''' <summary>
    ''' When Android is active, sends the database version as the Handwerk version and stores the
    ''' returned minimum and message if they changed.
    ''' </summary>
    Private Function WriteMinMsgVersionHandwerk()
        Try
            If cEinst.IsActive_Android = True Then
                write_debugInfo("Debug", "WriteMinMsgVersionHandwerk", c_str(Now()))

                Dim c As New TransferService.TransferServiceClient("BasicHttpBinding_ITransferService", cEinst.Ws_URL)
                Dim req As New TransferService.VerRequest
                req.FirmaPW = cEinst.Ws_Firma_PW
                req.FirmaNr = cEinst.Ws_Firma_User
                ' The actual version comes from the project database rather than the assembly.
                req.VerIst = Tab_pptProjekt.GetDBVersion
                req.VerArt = "Handwerk"

                Dim ret As New TransferService.VerResponse
                Try
                    c.Open()
                    ret = c.GetVer(req)
                    c.Close()

                Catch ex As Exception
                    c.Abort()
                    msgError(ex)
                End Try

                If ret.ErrorNr = 99 Then Exit Function

                If ret.VerMin <> mVersMin_Handwerk Then
                    mVersMin_Handwerk = ret.VerMin
                    Tab_Stdrdwerte.SetWert("Android_VersMin_Handwerk", mVersMin_Handwerk)
                End If

                If ret.VerMsg <> mVersMsg_Handwerk Then
                    mVersMsg_Handwerk = ret.VerMsg
                    Tab_Stdrdwerte.SetWert("Android_VersMsg_Handwerk", mVersMsg_Handwerk)
                End If
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

End Class
