''' <summary>
''' Subclass of Tab_ArtSetList_Base that hands a filter and optional sort clause unchanged to the
''' base constructor.
''' </summary>
Public Class Tab_ArtSetList
    Inherits Tab_ArtSetList_Base
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter,sOrderBy)
    End Sub

End Class
