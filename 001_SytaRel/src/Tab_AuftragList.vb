''' <summary>
''' Passes document type, filter and optional sort order straight to the base list.
''' </summary>
Public Class Tab_AuftragList
    Inherits Tab_AuftragList_Base

    Public Sub New(ByVal sBelegart As String, ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sBelegart, sFilter, sOrderBy)
    End Sub
End Class
