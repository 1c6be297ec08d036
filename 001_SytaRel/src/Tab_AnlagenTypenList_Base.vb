''' <summary>
''' The rows of AnlagenTypen that match a filter, each loaded through Tab_AnlagenTypen.
''' </summary>
Public MustInherit Class Tab_AnlagenTypenList_Base

    Public Property Items As New List(Of Tab_AnlagenTypen)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Try
            For Each k As Object In Tab_ListKeys(DB_Check_Init("ADRESSEN"), "AnlagenTypen", "AnlTypeID", sFilter, sOrderBy)
                Items.Add(New Tab_AnlagenTypen(c_int(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
