''' <summary>
''' Holds the ADRESSEN Anlagen rows matching sFilter, each loaded as a Tab_Anlagen by integer AnlID.
''' </summary>
Public MustInherit Class Tab_AnlagenList_Base
    Inherits Tab_KeyList(Of Tab_Anlagen)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Fill(DB_Check_Init("ADRESSEN"), "Anlagen", "AnlID", sFilter, sOrderBy, Function(k) New Tab_Anlagen(c_int(k)))
    End Sub

End Class
