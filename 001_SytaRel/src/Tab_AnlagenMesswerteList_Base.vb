''' <summary>
''' The rows of AnlagenMesswerte that match a filter, each loaded through Tab_AnlagenMesswerte.
''' </summary>
Public MustInherit Class Tab_AnlagenMesswerteList_Base

    Public Property Items As New List(Of Tab_AnlagenMesswerte)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Try
            For Each k As Object In Tab_ListKeys(DB_Check_Init("ADRESSEN"), "AnlagenMesswerte", "GUID", sFilter, sOrderBy)
                Items.Add(New Tab_AnlagenMesswerte(c_str(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
