''' <summary>
''' Forwards the filter and sort order to the base constructor, which loads rows immediately.
''' </summary>
Public Class Tab_DienstPptList
    Inherits Tab_DienstPptList_Base


    Public Sub New(sFilter As String, Optional sOrderBy As String = "")

        MyBase.New(sFilter, sOrderBy)

    End Sub

End Class
