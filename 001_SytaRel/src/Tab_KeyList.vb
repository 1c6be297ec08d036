''' <summary>
''' The rows of a table that match a filter, each loaded through its own class by its key column:
''' the base of the list classes that hold only Items.
''' </summary>
Public MustInherit Class Tab_KeyList(Of T)

    Public Property Items As New List(Of T)

    Protected Sub Fill(oDB As DB, sTableName As String, sKey As String, sFilter As String, sOrderBy As String, load As Func(Of Object, T))
        Try
            Dim dt As DataTable = oDB.FillDataTable(sTableName, "SELECT " & sKey & " FROM " & sTableName, sFilter, sOrderBy)
            If dt Is Nothing Then Return
            For Each row As DataRow In dt.Rows
                Items.Add(load(row(0)))
            Next
        Catch ex As Exception
            msgError(ex, sTableName)
        End Try
    End Sub

End Class
