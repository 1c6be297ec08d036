''' <summary>
''' The rows of ws_Log that match a filter, each loaded through Tab_ws_Log.
''' </summary>
Public MustInherit Class Tab_ws_LogList_Base

    Public Property Items As New List(Of Tab_ws_Log)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Try
            For Each k As Object In Tab_ListKeys(DB_Check_Init("PROJEKT"), "ws_Log", "GUID", sFilter, sOrderBy)
                Items.Add(New Tab_ws_Log(c_str(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
