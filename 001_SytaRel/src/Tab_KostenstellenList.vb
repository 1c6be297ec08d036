''' <summary>
''' Adds nothing beyond passing filter and sort order to the base constructor.
''' </summary>
Public Class Tab_KostenstellenList
    Inherits Tab_KostenstellenList_Base

    Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub


End Class
