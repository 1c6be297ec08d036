''' <summary>
''' Passes the filter and optional sort order unchanged to the Tab_MitarbMobilAndroidList_Base
''' constructor and adds nothing else.
''' </summary>
Public Class Tab_MitarbMobilAndroidList
    Inherits Tab_MitarbMobilAndroidList_Base

    '*** Eigene Funktionen: ***

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub


End Class
