''' <summary>
''' Concrete list that loads BelegCopy rows matching a filter.
''' </summary>
Public Class Tab_BelegCopyList
    Inherits Tab_BelegCopyList_Base

    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)

    End Sub

End Class
