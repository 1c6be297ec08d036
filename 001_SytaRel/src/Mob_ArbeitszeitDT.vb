' Builds an empty DataTable named "Arbeitszeit" with 17 typed columns and appends one row per
' Mob_Arbeitszeit through AddRow, copying each property into the column of the same name. The
' constructor creates the table, and OK tells whether that succeeded. AddRow needs that table and
' returns False if dt is Nothing.
Imports System.Data

Public Class Mob_ArbeitszeitDT
    Public Property OK As Boolean
    Public Property dt As DataTable
    ''' <summary>
    ''' Exceptions are swallowed here. Create_DataTable reports its own errors and returns False,
    ''' which leaves OK False.
    ''' </summary>
    Public Sub New()
        OK = False
        Try
            OK = Create_DataTable()
        Catch ex As Exception

        End Try
    End Sub
    Public Function Create_DataTable() As Boolean
        Dim sFunc As String = "Function MobArbeitszeitDT.Create "
        Create_DataTable = False
        Try
            dt = New DataTable("Arbeitszeit")
            dt.Columns.Add("ArbeitszeitGUID", Type.GetType("System.String"))
            dt.Columns.Add("MitarbNr", Type.GetType("System.String"))
            dt.Columns.Add("VonDatumZeit", Type.GetType("System.DateTime"))
            dt.Columns.Add("BisDatumZeit", Type.GetType("System.DateTime"))
            ' The column types decide what AddRow may store: Pause is a DateTime, Stunden is a
            ' Double, and ZuSenden and Deleted are Booleans.
            dt.Columns.Add("Pause", Type.GetType("System.DateTime"))
            dt.Columns.Add("Stunden", Type.GetType("System.Double"))
            dt.Columns.Add("Arbeiten", Type.GetType("System.String"))
            dt.Columns.Add("LohnartNr", Type.GetType("System.String"))
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("MitarbText", Type.GetType("System.String"))
            dt.Columns.Add("ProjektBez", Type.GetType("System.String"))
            dt.Columns.Add("Kostenstelle", Type.GetType("System.String"))

            ' These five columns follow the first twelve. The order here sets only the table's
            ' column order, because AddRow sets each column by name.
            dt.Columns.Add("SendenAb", Type.GetType("System.DateTime"))
            dt.Columns.Add("ZuSenden", Type.GetType("System.Boolean"))
            dt.Columns.Add("SendeDat", Type.GetType("System.DateTime"))
            dt.Columns.Add("UpdateDatumZeit", Type.GetType("System.DateTime"))
            dt.Columns.Add("Deleted", Type.GetType("System.Boolean"))
            Create_DataTable = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
    Public Function AddRow(mobArbeitszeit As Mob_Arbeitszeit) As Boolean
        Dim sFunc As String = "Function MobArbeitszeitDT.Add "
        AddRow = False
        Try
            ' Each assignment is converted to the column's type, and a value that cannot be
            ' converted throws. Because Rows.Add comes last, the table stays unchanged in that
            ' case and AddRow returns False.
            Dim row As DataRow = dt.NewRow
            row("ArbeitszeitGUID") = mobArbeitszeit.ArbeitszeitGUID
            row("MitarbNr") = mobArbeitszeit.MitarbNr
            row("VonDatumZeit") = mobArbeitszeit.VonDatumZeit
            row("BisDatumZeit") = mobArbeitszeit.BisDatumZeit
            row("Pause") = mobArbeitszeit.Pause
            row("Stunden") = mobArbeitszeit.Stunden
            row("Arbeiten") = mobArbeitszeit.Arbeiten
            row("LohnartNr") = mobArbeitszeit.LohnartNr
            row("AuftragNr") = mobArbeitszeit.AuftragNr
            row("MitarbText") = mobArbeitszeit.MitarbText
            row("ProjektBez") = mobArbeitszeit.ProjektBez
            row("Kostenstelle") = mobArbeitszeit.Kostenstelle
            row("SendenAb") = mobArbeitszeit.SendenAb
            row("ZuSenden") = mobArbeitszeit.ZuSenden
            row("SendeDat") = mobArbeitszeit.SendeDat

            row("UpdateDatumZeit") = mobArbeitszeit.UpdateDatumZeit
            row("Deleted") = mobArbeitszeit.Deleted
            dt.Rows.Add(row)
            AddRow = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
End Class
