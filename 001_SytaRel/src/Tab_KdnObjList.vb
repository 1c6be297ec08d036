''' <summary>
''' Builds a list by handing its filter and optional sort order unchanged to the base constructor.
''' </summary>
Public Class Tab_KdnObjList
    Inherits Tab_KdnObjList_Base

    Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)

    End Sub

End Class
