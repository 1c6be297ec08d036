''' <summary>
''' Holds the PROJEKT ws_Log rows matching sFilter, each loaded as a Tab_ws_Log by its GUID string.
''' </summary>
Public MustInherit Class Tab_ws_LogList_Base
    Inherits Tab_KeyList(Of Tab_ws_Log)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Fill(DB_Check_Init("PROJEKT"), "ws_Log", "GUID", sFilter, sOrderBy, Function(k) New Tab_ws_Log(c_str(k)))
    End Sub

End Class
