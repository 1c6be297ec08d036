''' <summary>
''' Filtered employee list that hands filter and sort text unchanged to its base.
''' </summary>
Public Class Tab_MitarbList
   Inherits Tab_MitarbList_Base

   Public Sub New(sFilter as String, Optional sOrderBy As String = "" )
      MyBase.New(sFilter, sOrderBy)
   End Sub
End Class
