''' <summary>
''' Loads the calendar entries matching a filter through the base constructor.
''' </summary>
Public Class Tab_KalenderTermineList
    Inherits Tab_KalenderTermineList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
