''' <summary>
''' Passes a filter and an optional sort order to the base list constructor.
''' </summary>
Public Class Tab_BuO_AuftragList
    Inherits Tab_BuO_AuftragList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
