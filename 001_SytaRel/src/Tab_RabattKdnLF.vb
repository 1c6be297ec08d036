Imports MySql.Data.MySqlClient

Public Class Tab_RabattKdnLF
    Inherits Tab_RabattKdnLF_Base

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Hands the two key values straight to the base constructor without adding any logic.
    ''' </summary>
    Public Sub New(ByVal _RabattHptGrp As String, ByVal _LfKennz As String)
        MyBase.New(_RabattHptGrp, _LfKennz)
    End Sub

End Class
