''' <summary>
''' Holds one appointment record with times, employee, description, place and flags, filled from a
''' DataRow or from the "Termin" table of a DataSet. Every column is read through the col_Str,
''' col_date, col_bool and col_int helpers. The column names and the table name match those built by
''' Mob_TerminDT, so a table produced there can be read back here. Exceptions are passed to msgError
''' and not rethrown.
''' </summary>
Public Class Mob_Termin
  Public Property FillOK As Boolean = False

  Public Property TerminGUID As String = ""
  Public Property MitarbNr As String = ""
  ''' <summary>
  ''' The DateTime properties have no initializer, so they stay at DateTime.MinValue until a fill
  ''' assigns them.
  ''' </summary>
  Public Property VonDatumZeit As DateTime
  Public Property BisDatumZeit As DateTime
  Public Property Suchbegriff As String = ""
  Public Property Beschreibung As String = ""
  Public Property MeldeDatumZeit As DateTime
  Public Property LastUpdate As DateTime
  Public Property MitarbText As String = ""
  Public Property KzGanztaegig As Boolean = False
  Public Property Ort As String = ""
  Public Property EventID As Integer = 0
  Public Property AuftragNr As String = ""
  Public Property KzFix As Boolean = False
  Public Property Farbe As String = ""

#Region "Constructors and Fill"
  Public Sub New()
    Try

    Catch ex As Exception

    End Try
  End Sub

  Public Sub New(ByRef row As DataRow)
    Dim sFunk As String = "Sub Mob_Arbeitszeit.new "
    Try
      FillFromDataRow(row)

    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Sub

  ''' <summary>
  ''' The DataSet must contain a table named "Termin". If that table is missing, the lookup yields
  ''' Nothing and the resulting exception ends up in msgError.
  ''' </summary>
  Public Sub New(ByRef ds As DataSet)
    Dim sFunk As String = "Sub Mob_Arbeitszeit.new "
    Try
      FillFromDataSet(ds)

    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Sub


  Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
    Dim sFunk As String = "Function Mob_Arbeitszeit.FillFromDataSet "
    Dim mDT As DataTable
    Try
      ' The rows are taken from the "Termin" table. If it holds several rows, the last row
      ' overwrites the earlier ones, and FillOK reflects only that row.
      mDT = ds.Tables("Termin")
      For Each row As DataRow In mDT.Rows
        FillOK = FillFromDataRow(row)
      Next

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return FillOK
  End Function

  Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
    Dim sFunk As String = "Function Mob_Arbeitszeit.FillFromDataRow "
    ' Cleared first, so that a failed read is never reported as success from an earlier call.
    FillOK = False
    Try
      TerminGUID = col_Str(row, "TerminGUID")
      MitarbNr = col_Str(row, "MitarbNr")
      VonDatumZeit = col_date(row, "VonDatumZeit")
      BisDatumZeit = col_date(row, "BisDatumZeit")
      Suchbegriff = col_Str(row, "Suchbegriff")
      Beschreibung = col_Str(row, "Beschreibung")
      MeldeDatumZeit = col_date(row, "MeldeDatumZeit")
      LastUpdate = col_date(row, "LastUpdate")
      MitarbText = col_Str(row, "MitarbText")
      KzGanztaegig = col_bool(row, "KzGanztaegig")
      Ort = col_Str(row, "Ort")
      EventID = col_int(row, "EventID")
      AuftragNr = col_Str(row, "AuftragNr")
      KzFix = col_bool(row, "KzFix")
      Farbe = col_Str(row, "Farbe")

      ' This is reached only when all fifteen columns were read. If a read throws partway, the
      ' properties assigned before it already hold the new row's values, while the rest keep their
      ' old ones.
      FillOK = True
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return FillOK
  End Function
#End Region
End Class
