''' <summary>
''' Concrete class whose two constructors pass straight to Tab_ArtSetTree_Base, with or without an
''' ID.
''' </summary>
Public Class Tab_ArtSetTree
    Inherits Tab_ArtSetTree_Base

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(_ID As Integer)
        MyBase.New(_ID)
    End Sub
End Class
