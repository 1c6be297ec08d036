''' <summary>
''' Concrete class over Tab_RabattKdnU_Base that only forwards its constructors.
''' </summary>
Public Class Tab_RabattKdnU
    Inherits Tab_RabattKdnU_Base

    Public Sub New()
    End Sub

    Public Sub New(ByVal _RabattHptGrp As String, ByVal _LfKennz As String, ByVal _RG As String)
        MyBase.New(_RabattHptGrp, _LfKennz, _RG)
    End Sub
End Class
