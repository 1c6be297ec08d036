''' <summary>
''' Concrete type over Tab_ProjektMobil_Base that adds no behaviour of its own.
''' </summary>
Public Class Tab_ProjektMobil
    Inherits Tab_ProjektMobil_Base
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal _ProjektID As Integer)
        MyBase.New(_ProjektID)
    End Sub

End Class
