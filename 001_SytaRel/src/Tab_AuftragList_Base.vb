''' <summary>
''' The rows of one Belegart's table that match a filter, each loaded through Tab_Auftrag.
''' </summary>
Public MustInherit Class Tab_AuftragList_Base

    Public Property Items As New List(Of Tab_Auftrag)

    Public Sub New(sBelegart As String, sFilter As String, Optional sOrderBy As String = "")
        Try
            Dim proto As New Tab_Auftrag(sBelegart)
            For Each k As Object In Tab_ListKeys(proto.dbBeleg, proto.TableName, "Nr", sFilter, sOrderBy)
                Items.Add(New Tab_Auftrag(sBelegart, c_int(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
