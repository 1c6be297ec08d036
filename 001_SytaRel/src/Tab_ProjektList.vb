''' <summary>
''' Passes the filter and the optional sort order unchanged to Tab_ProjektList_Base's constructor.
''' </summary>
Public Class Tab_ProjektList
    Inherits Tab_ProjektList_Base
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
