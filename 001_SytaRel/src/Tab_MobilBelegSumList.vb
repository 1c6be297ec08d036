''' <summary>
''' List class that passes its filter and sort order to the base constructor.
''' </summary>
Public Class Tab_MobilBelegSumList
    Inherits Tab_MobilBelegSumList_Base

    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
