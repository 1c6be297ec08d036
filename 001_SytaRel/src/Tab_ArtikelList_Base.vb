''' <summary>
''' The rows of Artikel that match a filter, each loaded through Tab_Artikel.
''' </summary>
Public MustInherit Class Tab_ArtikelList_Base

    Public Property Items As New List(Of Tab_Artikel)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Try
            For Each k As Object In Tab_ListKeys(DB_Check_Init("MATERIAL"), "Artikel", "IdentNr", sFilter, sOrderBy)
                Items.Add(New Tab_Artikel(c_str(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
