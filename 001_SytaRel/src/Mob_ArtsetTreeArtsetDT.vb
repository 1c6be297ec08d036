''' <summary>
''' Builds an empty DataTable named ArtsetTreeArtset and appends one row per Mob_ArtsetTreeArtset
''' object. The constructor creates the table and stores the result in OK. AddRow writes into dt, so
''' it needs the table to exist first. Errors in either method are logged and returned as False.
''' </summary>
Public Class Mob_ArtsetTreeArtsetDT
    Public Property OK As Boolean = False

    Public Property dt As DataTable

    Public Sub New()
        Try
            OK = Create_DataTable()
        Catch ex As Exception

        End Try
    End Sub

    Public Function Create_DataTable() As Boolean
        Dim strFunctionName As String = "Function MobArtsetTreeArtsetDT.Create "
        Dim bolReturn As Boolean = False
        Try
            ' Table and column names match what Mob_ArtsetTreeArtset_Base looks up, so a DataSet
            ' holding this table can fill those objects back.
            dt = New DataTable("ArtsetTreeArtset")
            dt.Columns.Add("ID", Type.GetType("System.Int32"))
            dt.Columns.Add("ArtsetTreeID", Type.GetType("System.Int32"))
            dt.Columns.Add("SetNr", Type.GetType("System.String"))
            bolReturn = True
        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try
        Return bolReturn
    End Function

    Public Function AddRow(mobArtsetTreeArtset As Mob_ArtsetTreeArtset) As Boolean
        Dim strFunctionName As String = "Function MobArtsetTreeArtsetDT.Add "
        Dim bolReturn As Boolean = False
        Try
            ' NewRow shapes the row to dt's columns but does not attach it, so a failure before
            ' Rows.Add leaves the table unchanged.
            Dim row As DataRow = dt.NewRow()
            row("ID") = mobArtsetTreeArtset.ID
            row("ArtsetTreeID") = mobArtsetTreeArtset.ArtsetTreeID
            row("SetNr") = mobArtsetTreeArtset.SetNr

            dt.Rows.Add(row)
            bolReturn = True
        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try
        Return bolReturn
    End Function

End Class
