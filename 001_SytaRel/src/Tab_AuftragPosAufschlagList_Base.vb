''' <summary>
''' The rows of one Belegart's table that match a filter, each loaded through Tab_AuftragPosAufschlag.
''' </summary>
Public MustInherit Class Tab_AuftragPosAufschlagList_Base

    Public Property Items As New List(Of Tab_AuftragPosAufschlag)

    Public Sub New(sBelegart As String, sFilter As String, Optional sOrderBy As String = "")
        Try
            Dim proto As New Tab_AuftragPosAufschlag(sBelegart)
            For Each k As Object In Tab_ListKeys(proto.dbBeleg, proto.TableName, "PosAufschlagID", sFilter, sOrderBy)
                Items.Add(New Tab_AuftragPosAufschlag(sBelegart, c_int(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
