''' <summary>
''' Loads the order positions that match a filter and an optional sort order.
''' </summary>
Public Class Tab_AuftragPosList
    Inherits Tab_AuftragPosList_Base

    Public Sub New(ByVal sBelegart As String, _
                   ByVal sFilter As String, _
                   Optional ByVal sOrderBy As String = "")
        MyBase.New(sBelegart, sFilter, sOrderBy)
    End Sub

End Class
