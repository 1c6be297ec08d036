' Holds a DataTable named AuftragUPos whose columns mirror the properties of Mob_AuftragUPos.
' Positions collected into it can be read back by the base class's FillFromDataSet, which looks up
' the same table name and column names. The constructor builds the empty table once, and each
' AddRow call then copies one position object into a new row. OK records whether the table was
' created, and callers should check it before AddRow, since a failed build leaves dt unset.
Imports SytaRel.modDB
Public Class Mob_AuftragUPosDT

    ''' <summary>
    ''' True only when Create_DataTable finished without an exception during construction.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property dt As DataTable

    Public Sub New()
        Try
            ' Exceptions are swallowed here because Create_DataTable already logs its own, so OK
            ' simply stays False on failure.
            OK = Create_DataTable()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each call replaces dt with a fresh, empty table, so rows added to this object earlier are
    ''' dropped.
    ''' </summary>
    Public Function Create_DataTable() As Boolean
        Dim sFunktion As String = "Function MobAuftragUPosDT.Create "
        Dim bReturn As Boolean = False
        Try

            dt = New DataTable("AuftragUPos")

            ' Column names must match the keys read by FillFromDataRow in the base class, and the
            ' property pME is stored under the column ME.
            dt.Columns.Add("PosID", Type.GetType("System.Int32"))
            dt.Columns.Add("ParentGUID", Type.GetType("System.String"))
            dt.Columns.Add("PosGUID", Type.GetType("System.String"))
            dt.Columns.Add("TitelID", Type.GetType("System.String"))

            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("KzGesperrt", Type.GetType("System.Boolean"))
            dt.Columns.Add("PosIDFirma", Type.GetType("System.Int32"))
            dt.Columns.Add("PosNrInt", Type.GetType("System.Int32"))
            dt.Columns.Add("PosNr", Type.GetType("System.String"))
            dt.Columns.Add("PosArt", Type.GetType("System.String"))
            dt.Columns.Add("IdentNr", Type.GetType("System.String"))
            dt.Columns.Add("Kurztext", Type.GetType("System.String"))
            dt.Columns.Add("Langtext", Type.GetType("System.String"))
            dt.Columns.Add("VPE", Type.GetType("System.Double"))
            dt.Columns.Add("ME", Type.GetType("System.String"))
            dt.Columns.Add("Menge", Type.GetType("System.Double"))
            dt.Columns.Add("EK", Type.GetType("System.Double"))
            dt.Columns.Add("Aufschlag", Type.GetType("System.Double"))
            dt.Columns.Add("VK", Type.GetType("System.Double"))
            dt.Columns.Add("FormelID", Type.GetType("System.Int32"))
            dt.Columns.Add("a", Type.GetType("System.Double"))
            dt.Columns.Add("b", Type.GetType("System.Double"))
            dt.Columns.Add("c", Type.GetType("System.Double"))
            dt.Columns.Add("d", Type.GetType("System.Double"))
            dt.Columns.Add("Zeile", Type.GetType("System.String"))
            dt.Columns.Add("WerkzeugNr", Type.GetType("System.String"))
            dt.Columns.Add("PosZusWerte", Type.GetType("System.String"))
            dt.Columns.Add("PosStatusAbarbeitung", Type.GetType("System.String"))

            bReturn = True

        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", sFunktion, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return bReturn
    End Function


    ''' <summary>
    ''' Returns False and logs when dt is unset or a value cannot be stored. The row is appended
    ''' only after all columns are filled, so a failure leaves the table unchanged.
    ''' </summary>
    Public Function AddRow(ByVal mobAuftragUPos As Mob_AuftragUPos) As Boolean
        Dim sFunktion As String = "Function MobAuftragUPosDT.Add "
        Dim bReturn As Boolean = False
        Try
            Dim row As DataRow = dt.NewRow

            row("PosID") = mobAuftragUPos.PosID
            row("ParentGUID") = mobAuftragUPos.ParentGUID
            row("PosGUID") = mobAuftragUPos.PosGUID
            row("TitelID") = mobAuftragUPos.TitelID

            row("AuftragNr") = mobAuftragUPos.AuftragNr
            row("KzGesperrt") = mobAuftragUPos.KzGesperrt
            row("PosIDFirma") = mobAuftragUPos.PosIDFirma
            row("PosNrInt") = mobAuftragUPos.PosNrInt
            row("PosNr") = mobAuftragUPos.PosNr
            row("PosArt") = mobAuftragUPos.PosArt
            row("IdentNr") = mobAuftragUPos.IdentNr
            row("Kurztext") = mobAuftragUPos.Kurztext
            row("Langtext") = mobAuftragUPos.Langtext
            row("VPE") = mobAuftragUPos.VPE
            row("ME") = mobAuftragUPos.pME
            row("Menge") = mobAuftragUPos.Menge
            row("EK") = mobAuftragUPos.EK
            row("Aufschlag") = mobAuftragUPos.Aufschlag
            row("VK") = mobAuftragUPos.VK
            row("FormelID") = mobAuftragUPos.FormelID
            row("a") = mobAuftragUPos.a
            row("b") = mobAuftragUPos.b
            row("c") = mobAuftragUPos.c
            row("d") = mobAuftragUPos.d
            row("Zeile") = mobAuftragUPos.Zeile
            row("WerkzeugNr") = mobAuftragUPos.WerkzeugNr
            row("PosZusWerte") = mobAuftragUPos.PosZusWerte
            row("PosStatusAbarbeitung") = mobAuftragUPos.PosStatusAbarbeitung

            ' No key or unique constraint is defined on the table, so rows with duplicate PosID or
            ' PosGUID values are accepted side by side.
            dt.Rows.Add(row)

            bReturn = True

        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", sFunktion, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return bReturn
    End Function


End Class
