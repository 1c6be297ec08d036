''' <summary>
''' Subclass of Tab_ArtSet_Base; both constructors simply forward to the base, the second passing an
''' ID along.
''' </summary>
Public Class Tab_ArtSet
    Inherits Tab_ArtSet_Base

    Public Sub New()
        MyBase.New


    End Sub

    Public Sub New(ByVal _TiteliD As Int32)
        MyBase.New(_TiteliD)
    End Sub


End Class
