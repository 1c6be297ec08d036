' Builds an empty DataTable named "AnlagenTypen" with an AnlTypeBez column followed by two
' numbered column groups, and appends one row per Mob_AnlagenTypen through AddRow. With both
' counts at 60, the table has 121 columns.
Imports System.Data

Public Class Mob_AnlagenTypenDT
    Public Const AnlFldCount = 60
    Public Const MesswFldCount = 60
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
        Dim sFunc As String = "Function MobAnlagenTypenDT.Create "
        Create_DataTable = False
        Try
            dt = New DataTable("AnlagenTypen")
            dt.Columns.Add("AnlTypeBez", Type.GetType("System.String"))
            ' Names use two digits, so the groups run from AnlFld01 to AnlFld60 and from
            ' MesswFld01 to MesswFld60, and AddRow fills them from index 1 onward.
            For i = 1 To AnlFldCount
                dt.Columns.Add("AnlFld" & Format(i, "00"), Type.GetType("System.String"))
            Next
            For i = 1 To MesswFldCount
                dt.Columns.Add("MesswFld" & Format(i, "00"), Type.GetType("System.String"))
            Next
            Create_DataTable = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
    Public Function AddRow(mobAnlagenTypen As Mob_AnlagenTypen) As Boolean
        Dim sFunc As String = "Function MobAnlagenTypenDT.Add "
        AddRow = False
        Try
            Dim row As DataRow = dt.NewRow
            row("AnlTypeBez") = mobAnlagenTypen.AnlTypeBez
            For i = 1 To AnlFldCount
                row("AnlFld" & Format(i, "00")) = mobAnlagenTypen.AnlFld(i)
            Next
            For i = 1 To MesswFldCount
                row("MesswFld" & Format(i, "00")) = mobAnlagenTypen.MesswFld(i)
            Next
            ' The row is added only after all 121 columns were set, so a failure on any of them
            ' leaves the table unchanged and AddRow returns False.
            dt.Rows.Add(row)
            AddRow = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
End Class
