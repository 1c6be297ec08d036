''' <summary>
''' The rows of KalenderTermineSerieExceptions that match a filter, each loaded through Tab_KalenderTermineSerieExceptions.
''' </summary>
Public MustInherit Class Tab_KalenderTermineSerieExceptionsList_Base

    Public Property Items As New List(Of Tab_KalenderTermineSerieExceptions)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Try
            For Each k As Object In Tab_ListKeys(DB_Check_Init("ADRESSEN"), "KalenderTermineSerieExceptions", "ExID", sFilter, sOrderBy)
                Items.Add(New Tab_KalenderTermineSerieExceptions(c_int(k)))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

End Class
