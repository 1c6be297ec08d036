''' <summary>
''' Thin subclass of Tab_RabattKdn_Base whose second constructor passes its one key argument
''' straight to the base constructor.
''' </summary>
Public Class Tab_RabattKdn
	Inherits Tab_RabattKdn_Base
	' --------------------------------------------------
	Public Sub New()
	End Sub
	' --------------------------------------------------
	Public Sub New(ByVal _RabattHptGrp As String)
		MyBase.New(_RabattHptGrp)
	End Sub
End Class
