''' <summary>
''' Holds the MATERIAL Artikel rows matching sFilter, each loaded as a Tab_Artikel by its IdentNr
''' string.
''' </summary>
Public MustInherit Class Tab_ArtikelList_Base
    Inherits Tab_KeyList(Of Tab_Artikel)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Fill(DB_Check_Init("MATERIAL"), "Artikel", "IdentNr", sFilter, sOrderBy, Function(k) New Tab_Artikel(c_str(k)))
    End Sub

End Class
