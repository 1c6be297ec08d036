''' <summary>
''' Holds one project-list entry with a project, a search word and two text lines, read either from
''' a single DataRow or from the "ProjektListe" table of a DataSet. The DataSet path hands each row
''' in turn to FillFromDataRow, so the properties end up holding the last row's values. Exceptions
''' are passed to msgError and not rethrown.
''' </summary>
Public Class Mob_ProjektListe_Base
  ''' <summary>
  ''' Set to False at the start of every FillFromDataRow call, and set to True only after all four
  ''' columns were read.
  ''' </summary>
  Public Property FillOK As Boolean = False

  Public Property Projekt As String = ""
  Public Property Suchwort As String = ""
  Public Property Zeile1 As String = ""
  Public Property Zeile2 As String = ""


#Region "Constructors and Fill"
  Public Sub New()
    Try

    Catch ex As Exception

    End Try
  End Sub

  Public Sub New(ByRef row As DataRow)
    Dim sFunk As String = "Sub Mob_ProjektListe.new "
    Try
      FillFromDataRow(row)

    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Sub

  Public Sub New(ByRef ds As DataSet)
    Dim sFunk As String = "Sub Mob_ProjektListe.new "
    Try
      FillFromDataSet(ds)

    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Sub


  Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
    Dim sFunk As String = "Function Mob_ProjektListe.FillFromDataSet "
    Dim mDT As DataTable
    Try
      mDT = ds.Tables("ProjektListe")
      For Each row As DataRow In mDT.Rows
        ' Each row overwrites the previous one. With an empty table the loop never runs, so FillOK
        ' keeps whatever value it had before the call.
        FillOK = FillFromDataRow(row)
      Next

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return FillOK
  End Function

  Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
    Dim sFunk As String = "Function Mob_ProjektListe.FillFromDataRow "
    ' The reset matters: without it, a row that fails partway would still report the success of an
    ' earlier row.
    FillOK = False
    Try
      Projekt = col_Str(row, "Projekt")
      Suchwort = col_Str(row, "Suchwort")
      Zeile1 = col_Str(row, "Zeile1")
      Zeile2 = col_Str(row, "Zeile2")

      FillOK = True
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return FillOK
  End Function
#End Region
End Class
