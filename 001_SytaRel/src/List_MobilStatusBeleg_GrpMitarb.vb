''' <summary>
''' The employees that a document went to or came from (MobilStatusBelege), one item each.
''' </summary>
Public Class List_MobilStatusBeleg_GrpMitarb

    Public Class Item
        Public Property MitarbeiterNr As Integer
        Public Property hatAndroid As Boolean
    End Class

    Public Property items As New List(Of Item)

    Public Sub New(sBelegart As String, lBelegNr As Long)
        Try
            Dim dt As DataTable = DB_Select(DB_Check_Init("PROJEKT"), "SELECT MitarbeiterNr FROM MobilStatusBelege WHERE Belegart = @p0 AND BelegNr = @p1 GROUP BY MitarbeiterNr ORDER BY MitarbeiterNr", sBelegart, lBelegNr)
            For Each row As DataRow In dt.Rows
                Dim iNr As Integer = c_int(row("MitarbeiterNr"))
                If iNr <> 0 Then items.Add(New Item With {.MitarbeiterNr = iNr, .hatAndroid = Not New Tab_MitarbMobilAndroid(iNr).NoMatch})
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The other employees of the document, e.g. "5;12"; the sender is left out.
    ''' </summary>
    Public Shared Function getMitarbListeStr(sBelegart As String, lBelegNr As Long, sOhneMitarbNr As String) As String
        Return String.Join(";", New List_MobilStatusBeleg_GrpMitarb(sBelegart, lBelegNr).items.Where(Function(i) CStr(i.MitarbeiterNr) <> sOhneMitarbNr).Select(Function(i) CStr(i.MitarbeiterNr)))
    End Function

End Class
