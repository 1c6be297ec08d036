''' <summary>
''' List class whose constructor passes the filter and the optional sort order straight to its base
''' class.
''' </summary>
Public Class Tab_ws_LogList : Inherits Tab_ws_LogList_Base

    Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
