' Builds an empty DataTable named "Anlagen" whose columns match the fields of Mob_Anlagen, then
' appends one row per Mob_Anlagen through AddRow. The table name is the one that
' Mob_Anlagen.FillFromDataSet looks up, so a DataSet holding this table can be read back into a
' Mob_Anlagen.
Imports System.Data
Public Class Mob_AnlagenDT
    ''' <summary>
    ''' Fixed at 60, and it must not exceed the upper bound of the Anl array on the Mob_Anlagen
    ''' passed to AddRow.
    ''' </summary>
    Public Const AnlCount = 60
    Public Property OK As Boolean
    Public Property dt As DataTable
    Public Sub New()
        OK = False
        Try
            OK = Create_DataTable()
        Catch ex As Exception

        End Try
    End Sub
    Public Function Create_DataTable() As Boolean
        Dim sFunc As String = "Function MobAnlagenDT.Create "
        Create_DataTable = False
        Try
            ' Calling this again replaces dt with a new, empty table.
            dt = New DataTable("Anlagen")
            dt.Columns.Add("AnlGUID", Type.GetType("System.String"))
            dt.Columns.Add("AnlKdnNr", Type.GetType("System.String"))
            dt.Columns.Add("AnlObjekt", Type.GetType("System.String"))
            dt.Columns.Add("AnlTypeBez", Type.GetType("System.String"))
            dt.Columns.Add("AnlHinweis", Type.GetType("System.String"))
            dt.Columns.Add("AnlSpezielles", Type.GetType("System.String"))
            dt.Columns.Add("AnlLetzteWartung", Type.GetType("System.DateTime"))
            For i = 1 To AnlCount
                dt.Columns.Add("Anl" & Format(i, "00"), Type.GetType("System.String"))
            Next
            Create_DataTable = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
    Public Function AddRow(mobAnlagen As Mob_Anlagen) As Boolean
        Dim sFunc As String = "Function MobAnlagenDT.Add "
        AddRow = False
        Try
            Dim row As DataRow = dt.NewRow
            row("AnlGUID") = mobAnlagen.AnlGUID
            row("AnlKdnNr") = mobAnlagen.AnlKdnNr
            row("AnlObjekt") = mobAnlagen.AnlObjekt
            row("AnlTypeBez") = mobAnlagen.AnlTypeBez
            row("AnlHinweis") = mobAnlagen.AnlHinweis
            row("AnlSpezielles") = mobAnlagen.AnlSpezielles
            row("AnlLetzteWartung") = mobAnlagen.AnlLetzteWartung
            For i = 1 To AnlCount
                row("Anl" & Format(i, "00")) = mobAnlagen.Anl(i)
            Next
            ' The row joins the table only after every column was set, so a failed assignment
            ' leaves the table unchanged and AddRow returns False.
            dt.Rows.Add(row)
            AddRow = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
End Class
