Public Class Tab_LogU
    Inherits Tab_LogU_Base

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal _ID As Integer)
        MyBase.New(_ID)
    End Sub
End Class
Public Class Tab_LogUList
    Inherits Tab_LogUList_Base

    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
