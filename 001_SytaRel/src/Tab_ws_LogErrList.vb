''' <summary>
''' Log-error list whose only constructor hands a filter and an optional order text to
''' Tab_ws_LogErrList_Base.
''' </summary>
Public Class Tab_ws_LogErrList
    Inherits Tab_ws_LogErrList_Base
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
