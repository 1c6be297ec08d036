''' <summary>
''' Passes the filter and optional sort order straight to the list base constructor.
''' </summary>
Public Class Tab_StdrdwerteList
    Inherits Tab_StdrdwerteList_Base

    Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
