''' <summary>
''' The rows of one Belegart's table (its TableName and dbBeleg) that match a filter.
''' </summary>
Public MustInherit Class Tab_AuftragPosAufschlagList_Base
    Inherits Tab_KeyList(Of Tab_AuftragPosAufschlag)

    Public Sub New(sBelegart As String, sFilter As String, Optional sOrderBy As String = "")
        Dim proto As New Tab_AuftragPosAufschlag(sBelegart)
        Fill(proto.dbBeleg, proto.TableName, "PosAufschlagID", sFilter, sOrderBy, Function(k) New Tab_AuftragPosAufschlag(sBelegart, c_int(k)))
    End Sub

End Class
