''' <summary>
''' Builds an in-memory DataTable named "Termin" with fifteen typed columns that mirror the
''' properties of Mob_Termin, and appends Mob_Termin objects to it as rows. The constructor creates
''' the table and stores the outcome in OK. AddRow relies on that table already existing. The table
''' name matches the one Mob_Termin.FillFromDataSet looks up, so the result can be placed in a
''' DataSet and read back.
''' </summary>
Public Class Mob_TerminDT

  Public Property OK As Boolean = False

  Public Property dt As DataTable

  Public Sub New()
    Try
      ' Each call to Create_DataTable assigns a new table to dt, discarding any rows added before.
      OK = Create_DataTable()
    Catch ex As Exception

    End Try
  End Sub

  Public Function Create_DataTable() As Boolean
    Dim sFunk As String = "Function MobTerminDT.Create "
    Dim bOK As Boolean = False
    Try
      dt = New DataTable("Termin")
      ' Each column type must accept the value AddRow assigns to it. For example, EventID is Int32
      ' because Mob_Termin.EventID is an Integer.
      dt.Columns.Add("TerminGUID", System.Type.GetType("System.String"))
      dt.Columns.Add("MitarbNr", System.Type.GetType("System.String"))
      dt.Columns.Add("VonDatumZeit", System.Type.GetType("System.DateTime"))
      dt.Columns.Add("BisDatumZeit", System.Type.GetType("System.DateTime"))
      dt.Columns.Add("Suchbegriff", System.Type.GetType("System.String"))
      dt.Columns.Add("Beschreibung", System.Type.GetType("System.String"))
      dt.Columns.Add("MeldeDatumZeit", System.Type.GetType("System.DateTime"))
      dt.Columns.Add("LastUpdate", System.Type.GetType("System.DateTime"))
      dt.Columns.Add("MitarbText", System.Type.GetType("System.String"))
      dt.Columns.Add("KzGanztaegig", System.Type.GetType("System.Boolean"))
      dt.Columns.Add("Ort", System.Type.GetType("System.String"))
      dt.Columns.Add("EventID", System.Type.GetType("System.Int32"))
      dt.Columns.Add("AuftragNr", System.Type.GetType("System.String"))
      dt.Columns.Add("KzFix", System.Type.GetType("System.Boolean"))
      dt.Columns.Add("Farbe", System.Type.GetType("System.String"))

      bOK = True

    Catch ex As Exception
      msgError(ex, "")
    End Try
    Return bOK
  End Function

  ''' <summary>
  ''' This method only reads the properties of mobTermin. If dt was never created, NewRow throws,
  ''' msgError reports it, and the method returns False.
  ''' </summary>
  Public Function AddRow(ByVal mobTermin As Mob_Termin) As Boolean
    Dim sFunk As String = "Function MobTerminDT.Add "
    Dim bOK As Boolean = False
    Try
      ' NewRow returns a row with the table's schema that is not yet part of Rows. If any
      ' assignment below throws, the row is never added.
      Dim drNew As DataRow = dt.NewRow
      drNew.Item("TerminGUID") = mobTermin.TerminGUID
      drNew.Item("MitarbNr") = mobTermin.MitarbNr
      drNew.Item("VonDatumZeit") = mobTermin.VonDatumZeit
      drNew.Item("BisDatumZeit") = mobTermin.BisDatumZeit
      drNew.Item("Suchbegriff") = mobTermin.Suchbegriff
      drNew.Item("Beschreibung") = mobTermin.Beschreibung
      drNew.Item("MeldeDatumZeit") = mobTermin.MeldeDatumZeit
      drNew.Item("LastUpdate") = mobTermin.LastUpdate
      drNew.Item("MitarbText") = mobTermin.MitarbText
      drNew.Item("KzGanztaegig") = mobTermin.KzGanztaegig
      drNew.Item("Ort") = mobTermin.Ort
      drNew.Item("EventID") = mobTermin.EventID
      drNew.Item("AuftragNr") = mobTermin.AuftragNr
      drNew.Item("KzFix") = mobTermin.KzFix
      drNew.Item("Farbe") = mobTermin.Farbe

      ' No primary key is defined on the table, so rows with the same TerminGUID are both
      ' accepted.
      dt.Rows.Add(drNew)

      bOK = True

    Catch ex As Exception
      msgError(ex, "")
    End Try
    Return bOK
  End Function

End Class
