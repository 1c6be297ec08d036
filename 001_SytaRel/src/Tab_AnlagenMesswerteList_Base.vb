''' <summary>
''' Holds the ADRESSEN AnlagenMesswerte rows matching sFilter, each loaded as a Tab_AnlagenMesswerte
''' by its GUID string.
''' </summary>
Public MustInherit Class Tab_AnlagenMesswerteList_Base
    Inherits Tab_KeyList(Of Tab_AnlagenMesswerte)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Fill(DB_Check_Init("ADRESSEN"), "AnlagenMesswerte", "GUID", sFilter, sOrderBy, Function(k) New Tab_AnlagenMesswerte(c_str(k)))
    End Sub

End Class
