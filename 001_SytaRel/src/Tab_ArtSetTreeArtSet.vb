''' <summary>
''' Concrete record class; its keyed constructor loads the row through Tab_ArtSetTreeArtSet_Base.
''' </summary>
Public Class Tab_ArtSetTreeArtSet
    Inherits Tab_ArtSetTreeArtSet_Base

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(_NodeID As Integer, _TitelNr As String)
        MyBase.New(_NodeID, _TitelNr)
    End Sub
End Class
