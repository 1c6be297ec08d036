''' <summary>
''' Builds a log list from a filter and an optional sort order by passing both unchanged to
''' Tab_LogList_Base.
''' </summary>
Public Class Tab_LogList
    Inherits Tab_LogList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
