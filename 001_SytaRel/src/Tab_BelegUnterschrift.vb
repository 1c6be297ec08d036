Option Strict Off
Option Explicit On

''' <summary>
''' Concrete record class; both constructors forward their arguments to Tab_BelegUnterschrift_Base
''' unchanged.
''' </summary>
Public Class Tab_BelegUnterschrift
  Inherits Tab_BelegUnterschrift_Base

  Public Sub New()
    MyBase.New
  End Sub

  Public Sub New(_GUID As String)
    MyBase.new(_GUID)
  End Sub

End Class
