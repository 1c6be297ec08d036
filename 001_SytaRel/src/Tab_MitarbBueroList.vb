''' <summary>
''' Passes the filter and optional sort order unchanged to the inherited constructor.
''' </summary>
Public Class Tab_MitarbBueroList
    Inherits Tab_MitarbBueroList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
