''' <summary>
''' Passes its filter and optional sort order unchanged to the base list constructor.
''' </summary>
Public Class Tab_ProjektStdrdwerteList
    Inherits Tab_ProjektStdrdwerteList_Base

    Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
