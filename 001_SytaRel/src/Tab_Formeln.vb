''' <summary>
''' Thin concrete wrappers: each constructor forwards its arguments unchanged to the base class, so
''' all loading and mapping logic lives in the base types.
''' </summary>
Public Class Tab_Formeln
    Inherits Tab_Formeln_Base
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(_ID As Integer)
        MyBase.New(_ID)
    End Sub
End Class
Public Class Tab_FormelnList
    Inherits Tab_FormelnList_Base
    Public Sub New(Optional sFilter As String = "", Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
