''' <summary>
''' Passes the filter and optional sort order unchanged to the base list constructor.
''' </summary>
Public Class Tab_pptAdressenList
    Inherits Tab_pptAdressenList_Base

    Public Sub New(sFilter As [String], Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
