''' <summary>
''' Concrete list class that hands its filter and sort order to Tab_BelegPosAufschlagList_Base.
''' </summary>
Public Class Tab_BelegPosAufschlagList
  Inherits Tab_BelegPosAufschlagList_Base

  Public Sub New(Optional ByVal sFilter As String = "", Optional ByVal sOrderBy As String = "")
    MyBase.New(sFilter, sOrderBy)
  End Sub

End Class
