' Holds one appointment's fields as plain mutable properties with no logic of its own, so callers
' fill an instance and pass it on whole. Text values, including start and end times, are kept as
' String, while counts, flags and prices use Integer or Boolean, leaving any date or number
' formatting to whoever sets them.
Imports SH_WS_SharedServices.modAf

Namespace eTermin
    Public Class Appointment_Put
        Public Property calendarname As String
        Public Property servicesabb As String
        Public Property servicesinclsgtext As String
        Public Property servicestext As String
        Public Property id As String
        ''' <summary>
        ''' The twenty numbered slots additional1 through additional20 are separate properties
        ''' rather than a collection, so code that fills or reads them must name each one.
        ''' </summary>
        Public Property additional1 As String
        Public Property additional2 As String
        Public Property additional3 As String
        Public Property additional4 As String
        Public Property additional5 As String
        Public Property additional6 As String
        Public Property additional7 As String
        Public Property additional8 As String
        Public Property additional9 As String
        Public Property additional10 As String
        Public Property additional11 As String
        Public Property additional12 As String
        Public Property additional13 As String
        Public Property additional14 As String
        Public Property additional15 As String
        Public Property additional16 As String
        Public Property additional17 As String
        Public Property additional18 As String
        Public Property additional19 As String
        Public Property additional20 As String
        ''' <summary>
        ''' Integer properties default to 0 and Boolean ones to False when never set, so an unset
        ''' value looks the same as an explicit zero or False.
        ''' </summary>
        Public Property appointmentreminderhours As Integer
        Public Property appointmentreminderhours2 As Integer
        Public Property calendarid As Integer
        Public Property canceldeadline As Integer
        Public Property capacity As Integer
        Public Property city As String
        Public Property company As String
        Public Property customernumber As String
        Public Property email As String
        ''' <summary>
        ''' Square brackets let the Visual Basic keyword End serve as a property name.
        ''' </summary>
        Public Property [end] As String
        Public Property firstname As String
        Public Property lastname As String
        Public Property linkedappidmanual As Integer
        Public Property location As String
        Public Property manualconfirmed As Integer
        Public Property msgtype As Integer
        Public Property notes As String
        Public Property notificationmsg As Boolean
        Public Property phone As String
        ''' <summary>
        ''' Both prices are whole numbers, so a fractional amount must be scaled or rounded before
        ''' it is assigned.
        ''' </summary>
        Public Property pricegross As Integer
        Public Property pricenet As Integer
        Public Property recurrencerule As String
        Public Property salutation As String
        Public Property sendemail As Boolean
        Public Property services As String
        Public Property start As String
        Public Property street As String
        Public Property sync As Boolean
        Public Property title As String
        Public Property vat As Integer
        Public Property zip As String
    End Class
End Namespace
