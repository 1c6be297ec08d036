' Carries only a calendar id typed as Object, so it accepts any value.
Imports Newtonsoft.Json.Linq
Imports SH_WS_SharedServices.modAf

Namespace eTermin
    Public Class Calendar_Get
        Public Property calendarid As Object

    End Class
End Namespace
