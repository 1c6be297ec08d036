''' <summary>
''' Calendar list that loads rows at construction using the given filter and order.
''' </summary>
Public Class Tab_eTermin_CalendarList

    Inherits Tab_eTermin_CalendarList_Base

    Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
