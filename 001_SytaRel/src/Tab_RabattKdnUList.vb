''' <summary>
''' Concrete list that hands its filter and optional sort order unchanged to
''' Tab_RabattKdnUList_Base.
''' </summary>
Public Class Tab_RabattKdnUList
    Inherits Tab_RabattKdnUList_Base

    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
