''' <summary>
''' Adds nothing; its constructor passes filter and sort order to Tab_eTermin_SyncList_Base.
''' </summary>
Public Class Tab_eTermin_SyncList
    Inherits Tab_eTermin_SyncList_Base

    Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
