''' <summary>
''' Builds an empty DataTable named ArtsetTree with columns ID, ParentID and Text, and appends one
''' row per Mob_ArtsetTree object. The constructor creates the table and records success in OK.
''' AddRow depends on that table having been created, and both methods log errors and return False.
''' </summary>
Public Class Mob_ArtsetTreeDT
    Public Property OK As Boolean = False

    Public Property dt As DataTable

    Public Sub New()
        Try
            OK = Create_DataTable()
        Catch ex As Exception

        End Try
    End Sub

    Public Function Create_DataTable() As Boolean
        Dim strFunctionName As String = "Function MobArtsetTreeDT.Create "
        Dim bolReturn As Boolean = False
        Try
            ' Calling Create_DataTable again replaces dt with a new empty table, so rows added
            ' before are no longer in dt.
            dt = New DataTable("ArtsetTree")
            dt.Columns.Add("ID", Type.GetType("System.Int32"))
            dt.Columns.Add("ParentID", Type.GetType("System.Int32"))
            dt.Columns.Add("Text", Type.GetType("System.String"))
            bolReturn = True
        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try
        Return bolReturn
    End Function

    Public Function AddRow(mobArtsetTree As Mob_ArtsetTree) As Boolean
        Dim strFunctionName As String = "Function MobArtsetTreeDT.Add "
        Dim bolReturn As Boolean = False
        Try
            Dim row As DataRow = dt.NewRow()
            row("ID") = mobArtsetTree.ID
            row("ParentID") = mobArtsetTree.ParentID
            row("Text") = mobArtsetTree.Text

            ' The row joins the table only after all three values are set, so a failed assignment
            ' adds nothing.
            dt.Rows.Add(row)
            bolReturn = True
        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try
        Return bolReturn
    End Function

End Class
