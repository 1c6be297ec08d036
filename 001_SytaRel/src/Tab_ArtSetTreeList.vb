''' <summary>
''' Concrete list class; its constructor passes filter and order to Tab_ArtSetTreeList_Base.
''' </summary>
Public Class Tab_ArtSetTreeList
    Inherits Tab_ArtSetTreeList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
