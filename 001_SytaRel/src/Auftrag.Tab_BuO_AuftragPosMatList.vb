''' <summary>
''' Passes the filter and optional sort order straight to the base list constructor.
''' </summary>
Public Class Tab_BuO_AuftragPosMatList
    Inherits Tab_BuO_AuftragPosMatList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
