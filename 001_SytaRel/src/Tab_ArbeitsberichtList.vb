''' <summary>
''' The working-time rows that match a filter.
''' </summary>
Public Class Tab_ArbeitsberichtList

    Public Property Items As New List(Of Tab_Arbeitsbericht)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Try
            For Each k As Object In Tab_ListKeys(DB_Check_Init("ARBEIT"), "Arbeitsbericht", "GUID", sFilter, sOrderBy)
                Items.Add(New Tab_Arbeitsbericht(c_str(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
