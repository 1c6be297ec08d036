''' <summary>
''' Concrete list class; its constructor fills Items through the base using filter and order.
''' </summary>
Public Class Tab_ArtSetTreeArtSetList
    Inherits Tab_ArtSetTreeArtSetList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
