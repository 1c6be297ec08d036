''' <summary>
''' The rows of one Belegart's table (its TableName and dbBeleg) that match a filter.
''' </summary>
Public MustInherit Class Tab_AuftragList_Base
    Inherits Tab_KeyList(Of Tab_Auftrag)

    Public Sub New(sBelegart As String, sFilter As String, Optional sOrderBy As String = "")
        Dim proto As New Tab_Auftrag(sBelegart)
        Fill(proto.dbBeleg, proto.TableName, "Nr", sFilter, sOrderBy, Function(k) New Tab_Auftrag(sBelegart, c_int(k)))
    End Sub

End Class
