''' <summary>
''' Adds only a constructor that passes the filter and sort order unchanged to the base list.
''' </summary>
Public Class Tab_AnlagenMesswerteList
    Inherits Tab_AnlagenMesswerteList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
