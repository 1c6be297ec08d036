' Holds the data shapes for talking to an appointment service and turns its JSON text into objects
' through Newtonsoft's LINQ-to-JSON classes. A JSON array goes through AppointmentList.FromJson,
' which hands each element as text to Appointment.FromJson, which fills the properties one by one
' through the jObj_get helpers. Appointment.GetAdresse then joins name, street, place, phone and
' email into one block of text. None of the classes shares state, and nothing needs to be called
' in a set order.
Imports Newtonsoft.Json.Linq

Namespace eTermin
''' <summary>
''' Carries the common answer envelope; the JSON keys match the property names, including their
''' case, as in the example below.
''' </summary>
Public Class apiResult
    '{ "synctoken":"MTcxMDc3NTkyMg==","Code":1,"sContent":"2704","ErrorMsg":""}
    Public Property synctoken As String
    Public Property Code As Integer

    Public Property sContent As String
    Public Property ErrorMsg As String


End Class
Public Class AppointmentSync_Get
    Public Property synctoken As Integer
End Class
''' <summary>
''' The brackets around End are needed because End is a Visual Basic keyword and cannot stand as a
''' plain property name.
''' </summary>
Public Class AppointmentSync_Del
    Public Property appointmentid As String
    Public Property [end] As String
    Public Property start As String
End Class
Public Class AppointmentSync_Del_Resp
    'Keine Parameter, wenn Löschung erfolgreich
End Class

Public Class Appointment
    '{"SyncStatus": "ADD", "ID": 54448, "ExternalID": "", "StartDateTime": "2024-04-12 13:30:00.000", "EndDateTime": "2024-04-12 14:30:00.000", "BookingDate": "2024-04-10", "CreationDate": "2024-04-10", "CalendarID": 874, "Title": "Erstbehandlung 2", "LastName": "", "FirstName": "", "Email": "", "Phone": "", "Birthday": "", "Notes": "", "Salutation": "", "Street": "", "ZIP": "", "Town": "", "CustomerNumber": "", "Status": 16, "SummaryCalDav": "", "RecurrenceRule": "", "RecurrenceParentID": "", "RecurrenceID": "", "Sequence": 0, "MultiAppID": 0, "AttachmentLink1": "", "AttachmentLink2": "", "AttachmentLink3": "", "AttachmentLink4": "", "AttachmentLink5": "", "AttachmentLink6": "", "LinkedMaster": false, "Location": "", "SyncKey": 0, "ManualConfirmed": 0, "BlockedApp": false, "CalendarsSyncReadOnly": 0}
    Public Property SyncStatus As String
    Public Property ID As Integer
    Public Property ExternalID As String
    Public Property StartDateTime As String
    Public Property EndDateTime As String
    Public Property BookingDate As String
    Public Property CreationDate As String
    Public Property CalendarID As Integer
    Public Property Title As String
    Public Property LastName As String
    Public Property FirstName As String
    Public Property Email As String
    Public Property Phone As String
    Public Property Birthday As String
    Public Property Notes As String
    Public Property Salutation As String
    Public Property Street As String
    Public Property ZIP As String
    Public Property Town As String
    Public Property CustomerNumber As String
    Public Property Status As Integer
    Public Property SummaryCalDav As String
    Public Property RecurrenceRule As String
    Public Property RecurrenceParentID As String
    Public Property RecurrenceID As String
    Public Property Sequence As Integer
    Public Property MultiAppID As Integer
    Public Property AttachmentLink1 As String
    Public Property AttachmentLink2 As String
    Public Property AttachmentLink3 As String
    Public Property AttachmentLink4 As String
    Public Property AttachmentLink5 As String
    Public Property AttachmentLink6 As String
    Public Property LinkedMaster As Boolean
    Public Property Location As String
    Public Property SyncKey As Integer
    Public Property ManualConfirmed As Integer
    Public Property BlockedApp As Boolean
    Public Property CalendarsSyncReadOnly As Integer
    Public Property AppAttrib As Integer

    ''' <summary>
    ''' Any exception is swallowed, so invalid JSON gives back an Appointment with default values
    ''' (empty strings, 0, False) and never Nothing. If a getter throws partway through, the
    ''' properties already set keep their values and the rest keep their defaults.
    ''' </summary>
    Public Shared Function FromJson(sJson As String) As Appointment
        Dim oRet As New Appointment
        Try
            ' JObject.Parse throws when the text is not a JSON object, for example an array or
            ' plain number, so that case also lands in the empty Catch.
            Dim jArr As JObject = JObject.Parse(sJson)
            If jArr IsNot Nothing Then
                With oRet
                    .SyncStatus = jObj_getStr(jArr, "SyncStatus")
                    .ID = jObj_getInt(jArr, "ID")
                    .ExternalID = jObj_getStr(jArr, "ExternalID")
                    .StartDateTime = jObj_getStr(jArr, "StartDateTime")
                    .EndDateTime = jObj_getStr(jArr, "EndDateTime")
                    .BookingDate = jObj_getStr(jArr, "BookingDate")
                    .CreationDate = jObj_getStr(jArr, "CreationDate")
                    .CalendarID = jObj_getInt(jArr, "CalendarID")
                    .Title = jObj_getStr(jArr, "Title")
                    .LastName = jObj_getStr(jArr, "LastName")
                    .FirstName = jObj_getStr(jArr, "FirstName")
                    .Email = jObj_getStr(jArr, "Email")
                    .Phone = jObj_getStr(jArr, "Phone")
                    .Birthday = jObj_getStr(jArr, "Birthday")
                    .Notes = jObj_getStr(jArr, "Notes")
                    .Salutation = jObj_getStr(jArr, "Salutation")
                    .Street = jObj_getStr(jArr, "Street")
                    .ZIP = jObj_getStr(jArr, "ZIP")
                    .Town = jObj_getStr(jArr, "Town")
                    .CustomerNumber = jObj_getStr(jArr, "CustomerNumber")
                    .Status = jObj_getInt(jArr, "Status")
                    .SummaryCalDav = jObj_getStr(jArr, "SummaryCalDav")
                    .RecurrenceRule = jObj_getStr(jArr, "RecurrenceRule")
                    .RecurrenceParentID = jObj_getStr(jArr, "RecurrenceParentID")
                    .RecurrenceID = jObj_getStr(jArr, "RecurrenceID")
                    .Sequence = jObj_getInt(jArr, "Sequence")
                    .MultiAppID = jObj_getInt(jArr, "MultiAppID")
                    .AttachmentLink1 = jObj_getStr(jArr, "AttachmentLink1")
                    .AttachmentLink2 = jObj_getStr(jArr, "AttachmentLink2")
                    .AttachmentLink3 = jObj_getStr(jArr, "AttachmentLink3")
                    .AttachmentLink4 = jObj_getStr(jArr, "AttachmentLink4")
                    .AttachmentLink5 = jObj_getStr(jArr, "AttachmentLink5")
                    .AttachmentLink6 = jObj_getStr(jArr, "AttachmentLink6")
                    .LinkedMaster = jObj_getBool(jArr, "LinkedMaster")
                    .Location = jObj_getStr(jArr, "Location")
                    .SyncKey = jObj_getInt(jArr, "SyncKey")
                    .ManualConfirmed = jObj_getInt(jArr, "ManualConfirmed")
                    .BlockedApp = jObj_getBool(jArr, "BlockedApp")
                    .CalendarsSyncReadOnly = jObj_getInt(jArr, "CalendarsSyncReadOnly")

                End With
            End If

        Catch ex As Exception
        End Try
        Return oRet
    End Function

    ''' <summary>
    ''' The function name serves as the accumulator, so if anything throws, the text built up to
    ''' that point is what comes back.
    ''' </summary>
    Function GetAdresse() As String
        GetAdresse = ""
        Try
            GetAdresse = Salutation
            ' The name parts are folded in through str_sLeers, while Street, the place, Phone and
            ' Email below go through str_sNLs, so the order of these calls fixes the order of the
            ' parts in the result.
            GetAdresse = str_sLeers(GetAdresse, FirstName)
            GetAdresse = str_sLeers(GetAdresse, LastName)
            GetAdresse = str_sNLs(GetAdresse, Street, 0)
            ' ZIP and Town are first combined with each other, and only that pair is passed on as
            ' one part.
            GetAdresse = str_sNLs(GetAdresse, str_sLeers(ZIP, Town), 0)
            GetAdresse = str_sNLs(GetAdresse, Phone, 0)
            GetAdresse = str_sNLs(GetAdresse, Email, 0)

        Catch ex As Exception

        End Try
    End Function
End Class


Public Class AppointmentList
    ''' <summary>
    ''' Items is created here so that FromJson and callers can Add to it right away without a check
    ''' for Nothing.
    ''' </summary>
    Public Sub New()
        Items = New List(Of Appointment)
    End Sub
    Public Property Items As List(Of Appointment)


    Public Shared Function FromJson(sJson As String) As AppointmentList
        Dim oRet As New AppointmentList
        Try
            ' Only text whose c_len is above 10 gets parsed; shorter input returns the empty list
            ' untouched.
            If c_len(sJson) > 10 Then
                Dim jArr As JArray = JArray.Parse(sJson)
                If jArr IsNot Nothing Then
                    ' Each element is turned back into text and parsed again as an object. An
                    ' element that is not an object still adds an Appointment with defaults,
                    ' because Appointment.FromJson catches its own error.
                    For Each element In jArr
                        Dim oAppointment As eTermin.Appointment = eTermin.Appointment.FromJson(element.ToString)
                        oRet.Items.Add(oAppointment)
                    Next

                End If
            End If
        Catch ex As Exception
            ' Unlike Appointment.FromJson, errors here are reported through msgError, and any
            ' items added before the failure stay in the returned list.
            msgError(ex, "")
        End Try
        Return oRet
    End Function

End Class


End Namespace
