' Defines plain property classes for requests to an appointment service: deleting appointments,
' fetching them, and creating or updating synced ones. It also defines one response type that
' turns a JSON array into typed appointment records. The request classes carry no logic; each is a
' flat set of public properties. AppointmentSync_Get_Resp is the only type with behaviour. Its
' ParseJson reads one JSON array and appends one AppointmentItem per element to Items, passing
' numeric and flag fields through c_lng and c_bool. Callers create the response object, call
' ParseJson with the raw body, then read Items.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports Newtonsoft.Json.Linq
Imports SytaRel.eTermin

Namespace eTermin
#Region "Appointment"
''' <summary>
''' Request describing an appointment removal; the bracketed [end] lets the reserved word End serve
''' as a property name, as in the other classes here.
''' </summary>
Public Class Appointment_Del
    Public Property appid As Integer
    Public Property [end] As String
    Public Property id As String
    Public Property msgtype As Integer
    Public Property sendemail As Boolean
    Public Property start As String
    Public Property sync As Boolean
End Class
''' <summary>
''' Has no members, so it carries nothing of the service's reply.
''' </summary>
Public Class Appointment_Del_Resp
End Class

''' <summary>
''' Request for an appointment lookup; start and end are plain strings, so no date format is checked
''' on this side.
''' </summary>
Public Class Appointment_Get
    Public Property appid As Integer
    Public Property bycreationdate As Boolean
    Public Property calendarid As String
    Public Property cid As Integer
    Public Property email As String
    Public Property [end] As String
    Public Property id As String
    Public Property limited As Boolean
    Public Property manualconfirmed As Boolean
    Public Property noholidays As Boolean
    Public Property noholidays2 As Boolean
    Public Property pbl As Boolean
    Public Property start As String
    Public Property wl As Boolean
End Class

#End Region

''' <summary>
''' Differs from AppointmentSync_Post only by lacking sendemail; calendarid is an Integer here,
''' while Appointment_Get keeps it as a String.
''' </summary>
Public Class AppointmentSync_Put

    Public Property email As String
    Public Property location As String
    Public Property recurrenceparentid As String
    Public Property recurrencerule As String
    Public Property sequence As String
    Public Property appointmentid As String
    Public Property calendarid As Integer
    Public Property description As String
    Public Property [end] As String
    Public Property endutc As String
    Public Property start As String
    Public Property startutc As String
    Public Property summary As String
End Class

Public Class AppointmentSync_Put_Resp
End Class

Public Class AppointmentSync_Post
    Public Property email As String
    Public Property location As String
    Public Property recurrenceparentid As String
    Public Property recurrencerule As String
    Public Property sendemail As Boolean
    Public Property sequence As String
    Public Property appointmentid As String
    Public Property calendarid As Integer
    Public Property description As String
    Public Property [end] As String
    Public Property endutc As String
    Public Property start As String
    Public Property startutc As String
    Public Property summary As String
End Class

Public Class AppointmentSync_Post_Resp
End Class

'Response Type
Public Class AppointmentSync_Get_Resp

    ''' <summary>
    ''' Created with the object, so Items is never Nothing before ParseJson runs; each ParseJson
    ''' call appends, so parsing twice into the same instance keeps the earlier items.
    ''' </summary>
    Public Property Items As New List(Of AppointmentItem)


    ''' <summary>
    ''' Declared without a return type and never assigning one, it returns Nothing; results come
    ''' back only through Items.
    ''' </summary>
    Public Function ParseJson(sJson As String)

        ' Any exception in the body, from text that is not a JSON array to a field that fails
        ' conversion, lands in the Catch, which ends the loop and leaves items already added in
        ' place.
        Try
            Dim jarr As JArray = JArray.Parse(sJson)


            If jarr IsNot Nothing Then

                For Each j As JToken In jarr

                    Dim i As New AppointmentItem

                    ' A key absent from an element makes the indexer return Nothing, so ToString
                    ' throws and parsing stops at that element.
                    i.SyncStatus = j("SyncStatus").ToString
                    ' Numeric fields go through c_lng before being stored in Integer properties.
                    i.ID = c_lng(j("ID"))
                    i.ExternalID = j("ExternalID").ToString
                    i.StartDateTime = j("StartDateTime").ToString
                    i.EndDateTime = j("EndDateTime").ToString
                    i.BookingDate = j("BookingDate").ToString
                    i.CreationDate = j("CreationDate").ToString
                    i.CalendarID = c_lng(j("CalendarID"))
                    i.Title = j("Title").ToString
                    i.LastName = j("LastName").ToString
                    i.FirstName = j("FirstName").ToString
                    i.Email = j("Email").ToString
                    i.Phone = j("Phone").ToString
                    i.Birthday = j("Birthday").ToString
                    i.Notes = j("Notes").ToString
                    i.Salutation = j("Salutation").ToString
                    i.Street = j("Street").ToString
                    i.ZIP = j("ZIP").ToString
                    i.Town = j("Town").ToString
                    i.CustomerNumber = j("CustomerNumber").ToString
                    i.Status = c_lng(j("Status"))
                    i.SummaryCalDav = j("SummaryCalDav").ToString
                    i.RecurrenceRule = j("RecurrenceRule").ToString
                    i.RecurrenceParentID = j("RecurrenceParentID").ToString
                    i.RecurrenceID = j("RecurrenceID").ToString
                    i.Sequence = c_lng(j("Sequence"))
                    i.MultiAppID = c_lng(j("MultiAppID"))
                    i.AttachmentLink1 = j("AttachmentLink1").ToString
                    i.AttachmentLink2 = j("AttachmentLink2").ToString
                    i.AttachmentLink3 = j("AttachmentLink3").ToString
                    i.AttachmentLink4 = j("AttachmentLink4").ToString
                    i.AttachmentLink5 = j("AttachmentLink5").ToString
                    i.AttachmentLink6 = j("AttachmentLink6").ToString
                    ' Flag fields go through c_bool instead of c_lng.
                    i.LinkedMaster = c_bool(j("LinkedMaster"))
                    i.Location = j("Location").ToString
                    i.SyncKey = c_lng(j("SyncKey"))
                    i.ManualConfirmed = c_lng(j("ManualConfirmed"))
                    i.BlockedApp = c_bool(j("BlockedApp"))
                    i.CalendarsSyncReadOnly = c_lng(j("CalendarsSyncReadOnly"))
                    ' An element is added only after all of its fields have been read, so an
                    ' element whose read fails is never half added.
                    Me.Items.Add(i)

                Next


            End If

        Catch ex As Exception
            ' msgError receives the exception with an empty second argument; nothing is rethrown,
            ' so a caller cannot tell a failed parse from a short or empty array except by
            ' inspecting Items.
            msgError(ex, "")
        End Try


    End Function

    ''' <summary>
    ''' One appointment record from the service's reply; its properties mirror the JSON keys read in
    ''' ParseJson.
    ''' </summary>
    Public Class AppointmentItem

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

        ''' <summary>
        ''' Not set by ParseJson, so it stays 0 on parsed items.
        ''' </summary>
        Public Property AppAttrib As Integer
    End Class

End Class


End Namespace
