''' <summary>
''' Concrete list class; its only constructor requires a filter and forwards both arguments to the
''' base.
''' </summary>
Public Class Tab_BelegUnterschriftList
  Inherits Tab_BelegUnterschriftList_Base

  Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
    MyBase.New(sFilter, sOrderBy)
  End Sub

End Class
