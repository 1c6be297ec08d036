' Passes the filter and optional sort order straight to the base list loader.
Option Strict Off
Option Explicit On


Public Class Tab_StatusAbarbeitungList
    Inherits Tab_StatusAbarbeitungList_Base

    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
