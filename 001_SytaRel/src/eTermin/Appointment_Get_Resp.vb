' Holds a list of appointment records as plain public properties with no logic of its own, so any
' parsing, checking or mapping is left to the code that fills or reads it. The outer class owns
' only the Items list, and each AppointmentItem is a flat record for one appointment. Dates and
' times are kept as strings, so nothing here checks their format or converts between local time
' and UTC.
Imports System.Collections.Generic

Namespace eTermin
Public Class Appointment_Get_Resp
    ''' <summary>
    ''' Items starts as an empty list rather than Nothing, so callers can loop over it or add to it
    ''' straight away; it is only Nothing if a caller assigns that.
    ''' </summary>
    Public Property Items As List(Of AppointmentItem) = New List(Of AppointmentItem)
    Public Class AppointmentItem
        Public Property ID As Integer
        Public Property ExternalID As String
        ''' <summary>
        ''' Local and UTC start and end times are four separate strings that nothing links, so code
        ''' that changes one must keep the others in step itself.
        ''' </summary>
        Public Property StartDateTime As String
        Public Property EndDateTime As String
        Public Property StartDateTimeUTC As String
        Public Property EndDateTimeUTC As String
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
        ''' <summary>
        ''' The twenty numbered slots are free text whose meaning this class does not fix; each
        ''' defaults to Nothing when unset.
        ''' </summary>
        Public Property Additional1 As String
        Public Property Additional2 As String
        Public Property Additional3 As String
        Public Property Additional4 As String
        Public Property Additional5 As String
        Public Property Additional6 As String
        Public Property Additional7 As String
        Public Property Additional8 As String
        Public Property Additional9 As String
        Public Property Additional10 As String
        Public Property Additional11 As String
        Public Property Additional12 As String
        Public Property Additional13 As String
        Public Property Additional14 As String
        Public Property Additional15 As String
        Public Property Additional16 As String
        Public Property Additional17 As String
        Public Property Additional18 As String
        Public Property Additional19 As String
        Public Property Additional20 As String
        Public Property SelectedAnswers As String
        Public Property Status As Integer
        Public Property BookingType As String
        Public Property BookingTypeOriginal As String
        Public Property BookingLanguage As String
        Public Property AppCapacity As Integer
        Public Property LinkedAppID As Integer
        Public Property SummaryCalDav As String
        Public Property RecurrenceRule As String
        ''' <summary>
        ''' RecurrenceParentID and RecurrenceID are nullable, so an absent value stays Nothing.
        ''' Plain Integer fields such as LinkedAppID or MultiAppID read as 0 when unset, which
        ''' cannot be told apart from a real 0.
        ''' </summary>
        Public Property RecurrenceParentID As Nullable(Of Integer)
        Public Property RecurrenceID As Nullable(Of Integer)
        Public Property Sequence As Integer
        Public Property MultiAppID As Integer
        Public Property SeveralTimeSlots As String
        Public Property AttachmentLink1 As String
        Public Property AttachmentLink2 As String
        Public Property AttachmentLink3 As String
        Public Property AttachmentLink4 As String
        Public Property AttachmentLink5 As String
        Public Property AttachmentLink6 As String
        Public Property appattrib As Integer
        Public Property WaitNumber As String
        Public Property Location As String
        Public Property PreTimeMin As Integer
        Public Property PostTimeMin As Integer
        Public Property RecurrenceState As Integer
        Public Property ServicesCapacity As String
        Public Property BlockedApp As Boolean
        ''' <summary>
        ''' VoucherValue and PriceGross are Double and default to 0, so an unset amount looks the
        ''' same as a zero amount.
        ''' </summary>
        Public Property VoucherValue As Double
        Public Property VoucherCode As String
        Public Property ManualConfirmed As Integer
        Public Property ServicesText As String
        Public Property PriceGross As Double
        Public Property BookingURL As String
        Public Property IsReadOnly As Boolean
        Public Property PaymentMethod As Integer
        Public Property TransactionID As String
        Public Property CalendarName As String
        Public Property Employee As String
        Public Property CalendarsSyncReadOnly As Integer
        Public Property State As String
        Public Property Reference As String
        ''' <summary>
        ''' contactid is nullable like the recurrence IDs, so Nothing marks a missing contact
        ''' instead of 0.
        ''' </summary>
        Public Property contactid As Nullable(Of Integer)
        Public Property meetingtype As Integer
        Public Property meetingid As String
        Public Property isfirst As Boolean
        Public Property servicescapacitytext As String
        Public Property country As String
        Public Property timezone As String
        Public Property company As String
    End Class

End Class
End Namespace
