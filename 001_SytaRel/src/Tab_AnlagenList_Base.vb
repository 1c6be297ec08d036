''' <summary>
''' The rows of Anlagen that match a filter, each loaded through Tab_Anlagen.
''' </summary>
Public MustInherit Class Tab_AnlagenList_Base

    Public Property Items As New List(Of Tab_Anlagen)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Try
            For Each k As Object In Tab_ListKeys(DB_Check_Init("ADRESSEN"), "Anlagen", "AnlID", sFilter, sOrderBy)
                Items.Add(New Tab_Anlagen(c_int(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
