''' <summary>
''' The rows of one Belegart's table that match a filter, each loaded through Tab_AuftragAufmass.
''' </summary>
Public MustInherit Class Tab_AuftragAufmassList_Base

    Public Property Items As New List(Of Tab_AuftragAufmass)

    Public Sub New(sBelegart As String, sFilter As String, Optional sOrderBy As String = "")
        Try
            Dim proto As New Tab_AuftragAufmass(sBelegart)
            For Each k As Object In Tab_ListKeys(proto.dbBeleg, proto.TableName, "AufmassID", sFilter, sOrderBy)
                Items.Add(New Tab_AuftragAufmass(sBelegart, c_int(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
