''' <summary>
''' Title list whose constructor loads Items through the base using the given filter and sort order.
''' </summary>
Public Class Tab_AuftragTitelList
    Inherits Tab_AuftragTitelList_Base
    Sub New(ByVal sBelegart As String, ByVal sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sBelegart, sFilter, sOrderBy)
    End Sub

End Class
