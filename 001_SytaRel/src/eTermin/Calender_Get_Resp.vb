' Holds the shape of a calendar listing response: an outer container whose Items list carries one
' CalendarItem per calendar, each a flat set of scheduling, capacity, contact and location fields.
' No type here has logic or validation, so every value is whatever was assigned, and code reading
' it must handle unset strings and default numbers itself.
Namespace eTermin
Class Calender_Get_Resp
    ''' <summary>
    ''' Record for a single calendar. Each description exists once per language code, and an unset
    ''' one stays Nothing rather than falling back to another language.
    ''' </summary>
    Public Class CalendarItem
        Public Property CalendarID As Integer
        Public Property TimeSlotMinutes As Integer
        Public Property CalendarName As String
        Public Property DescriptionDE As String
        Public Property DescriptionEN As String
        Public Property DescriptionBG As String
        Public Property DescriptionIT As String
        Public Property DescriptionFR As String
        Public Property DescriptionJA As String
        Public Property DescriptionRU As String
        Public Property DescriptionHU As String
        Public Property DescriptionES As String
        Public Property DescriptionNL As String
        Public Property DescriptionPL As String
        Public Property DescriptionAR As String
        Public Property DescriptionPT As String
        ''' <summary>
        ''' Nullable, so a missing duration stays Nothing and is not confused with a duration of 0.
        ''' </summary>
        Public Property DefaultAppDuration As Integer?
        Public Property DefaultTimePattern As Integer
        Public Property AllAnswersSupported As Boolean
        Public Property EnableCapacity As Boolean
        Public Property MinCapacity As Integer
        Public Property MaxCapacity As Integer
        Public Property AppInterval As Integer
        Public Property DifferentIntervals As Boolean
        Public Property CheckStartTimeOnlyWhenCapacity As Boolean
        Public Property EMail As String
        Public Property Enabled As Boolean
        Public Property DifferentLocation As Boolean
        Public Property Name As String
        Public Property Street As String
        Public Property ZIP As String
        Public Property Town As String
        Public Property Country As String
        Public Property Telephone As String
        Public Property MobilePhone As String
        Public Property EMailLocation As String
        Public Property Web As String
        Public Property CompleteAppointmentWithinOpeningHours As Boolean
        Public Property TransparentMarkAsOccupied As Boolean
        Public Property SMSNotification As Boolean
        Public Property SMSPhoneNumber As String
        Public Property SMSTimeSpanHours As String
        Public Property SeveralLocations As Boolean
        Public Property CalendarType As Integer
        ''' <summary>
        ''' Also nullable, so an absent value can be told apart from 0 before it is read as a
        ''' number.
        ''' </summary>
        Public Property LastBookingDateTime As Long?
        Public Property LimitToDuration As Boolean
        Public Property MaxDuration As Integer
        Public Property WaitingNr As Boolean
        Public Property WNPrefix As String
        Public Property WNStartNr As Integer
        Public Property UseReceiverAsSenderEmail As Boolean
        Public Property EMailManualConfirm As String
        Public Property CalendarGroup As String
        Public Property Cluster As Integer
        Public Property SortIdx As Integer
        Public Property DurationFactor As Integer
        Public Property ExternalReference As String
        Public Property EMailConfirmMsg As Boolean
    End Class

    ''' <summary>
    ''' Starts as an empty list, so a new instance yields zero items rather than Nothing. Assigning
    ''' Nothing to it later would undo that.
    ''' </summary>
    Public Property Items As List(Of CalendarItem) = New List(Of CalendarItem)
End Class

End Namespace
