''' <summary>
''' Concrete record class; both constructors pass straight through to Tab_BelegPosAufschlag_Base.
''' </summary>
Public Class Tab_BelegPosAufschlag
  Inherits Tab_BelegPosAufschlag_Base

  Public Sub New()
    MyBase.New
  End Sub

  Public Sub New(_Nr As String)
    MyBase.new(_Nr)
  End Sub

End Class
