''' <summary>
''' Concrete record type whose two constructors simply forward to the base class.
''' </summary>
Public Class Tab_Arbeitsbericht_Changed
    Inherits Tab_Arbeitsbericht_Changed_Base

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(_GUID As String)
        MyBase.New(_GUID)
    End Sub

End Class
