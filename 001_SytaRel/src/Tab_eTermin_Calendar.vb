''' <summary>
''' Calendar record whose keyed constructor loads the row with the given CalendarID through
''' ReadByFilter.
''' </summary>
Public Class Tab_eTermin_Calendar

    Inherits Tab_eTermin_Calendar_Base

    Sub New()
        MyBase.New()
    End Sub

    Sub New(_CalendarID As Integer)
        MyBase.New()
        Try
            CalendarID = _CalendarID
            ReadByFilter("CalendarID = " & CalendarID, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
