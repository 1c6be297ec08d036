''' <summary>
''' Concrete list type; filter and order go unchanged to the base.
''' </summary>
Public Class Tab_ProjektMobilList
    Inherits Tab_ProjektMobilList_Base
    Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
