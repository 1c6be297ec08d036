''' <summary>
''' The rows of one Belegart's table (its TableName and dbBeleg) that match a filter.
''' </summary>
Public MustInherit Class Tab_AuftragAufmassList_Base
    Inherits Tab_KeyList(Of Tab_AuftragAufmass)

    Public Sub New(sBelegart As String, sFilter As String, Optional sOrderBy As String = "")
        Dim proto As New Tab_AuftragAufmass(sBelegart)
        Fill(proto.dbBeleg, proto.TableName, "AufmassID", sFilter, sOrderBy, Function(k) New Tab_AuftragAufmass(sBelegart, c_int(k)))
    End Sub

End Class
