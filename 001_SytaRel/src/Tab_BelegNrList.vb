''' <summary>
''' Passes the filter and order text unchanged to Tab_BelegNrList_Base.
''' </summary>
Public Class Tab_BelegNrList : Inherits Tab_BelegNrList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
