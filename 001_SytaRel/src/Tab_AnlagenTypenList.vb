''' <summary>
''' Builds a list of system-type records by passing filter and sort order to its base class.
''' </summary>
Public Class Tab_AnlagenTypenList
    Inherits Tab_AnlagenTypenList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)

    End Sub

End Class
