''' <summary>
''' Passes the filter and optional sort order to the base list constructor.
''' </summary>
Public Class Tab_AnlagenList
    Inherits Tab_AnlagenList_Base


#Region "New"
    Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
#End Region

End Class
