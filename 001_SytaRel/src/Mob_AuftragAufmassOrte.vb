''' <summary>
''' Moves AuftragAufmassOrte records (ID, AuftragNr, Ort, Beschreibung) between ADO.NET rows and
''' objects. Mob_AuftragAufmassOrte fills itself from one DataRow or from each row of the DataSet
''' table of the same name. Mob_AuftragAufmassOrteDT creates an empty table with exactly those four
''' columns and appends one row per object, so both classes use the same schema. Exceptions are
''' caught and passed to msgError, so callers see failures only through FillOK, OK or the Boolean
''' results.
''' </summary>
Public Class Mob_AuftragAufmassOrte
    ' table AuftragAufmassOrte
    ' only fields online are used from this class
    '-----------------------------------------------------------------------------------
    Public Property FillOK() As Boolean = False
    Public Property ID As Integer = 0
    Public Property AuftragNr As String = ""
    Public Property Ort As String = ""
    Public Property Beschreibung As String = ""
    '-----------------------------------------------------------------------------------
    Public Sub New() ' empty constructor
        Try
            ' init class variables
        Catch ex As Exception

        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Sub New(ByRef row As DataRow) ' constructor with row
        Dim strErrLoc As String = "Sub Mob_AuftragAufmassOrte.new "
        Try
            'init class variables
            FillFromDataRow(row)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Sub New(ByRef ds As DataSet) ' constructor with ds
        Dim strErrLoc As String = "Sub Mob_AuftragAufmassOrte.new "
        Try
            'init class variables
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strErrLoc As String = "Function Mob_AuftragAufmassOrte.FillFromDataSet "
        Dim dt As DataTable
        Try
            ' A missing table yields Nothing here, so dt.Rows throws, msgError reports it, and
            ' FillOK is returned unchanged.
            dt = ds.Tables("AuftragAufmassOrte")
            For Each dr As DataRow In dt.Rows
                ' Each row overwrites the four properties, leaving only the last row's values and
                ' result; with no rows FillOK keeps its prior value, False on a new object.
                FillOK = FillFromDataRow(dr)
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function
    '-----------------------------------------------------------------------------------
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim strErrLoc As String = "Function Mob_AuftragAufmassOrte.FillFromDataRow "
        ' FillOK is not cleared beforehand: it becomes True only after all four columns are read
        ' and is set False in the handler, so the result still reflects this row alone.
        Try
            ID = col_int(row, "ID")
            AuftragNr = col_Str(row, "AuftragNr")
            Ort = col_Str(row, "Ort")
            Beschreibung = col_Str(row, "Beschreibung")
            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
            FillOK = False
        End Try
        Return FillOK
    End Function
    '-----------------------------------------------------------------------------------
End Class
'=======================================================================================
Public Class Mob_AuftragAufmassOrteDT
    ''' <summary>
    ''' True only when Create_DataTable completed; the constructor drops any other exception
    ''' silently.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property dt As DataTable
    '-----------------------------------------------------------------------------------
    Public Sub New() ' empty constructor
        Try
            OK = Create_DataTable()
        Catch ex As Exception

        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Function Create_DataTable() As Boolean
        Dim strErrLoc As String = "Function MobAuftragAufmassOrteDT.Create "
        Dim result As Boolean = False
        Try
            ' A second call replaces dt with a new empty table, discarding rows added before.
            dt = New DataTable("AuftragAufmassOrte")
            dt.Columns.Add("ID", Type.GetType("System.Int32"))
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("Ort", Type.GetType("System.String"))
            dt.Columns.Add("Beschreibung", Type.GetType("System.String"))
            result = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function
    '-----------------------------------------------------------------------------------
    Public Function AddRow(mobAuftragAufmassOrte As Mob_AuftragAufmassOrte) As Boolean
        Dim strErrLoc As String = "Function MobAuftragAufmassOrteDT.Add "
        Dim result As Boolean = False
        Try
            ' Returns False through the handler when dt or the argument is Nothing; the row enters
            ' the table only after all four assignments succeed.
            Dim row As DataRow = dt.NewRow()
            row("ID") = mobAuftragAufmassOrte.ID
            row("AuftragNr") = mobAuftragAufmassOrte.AuftragNr
            row("Ort") = mobAuftragAufmassOrte.Ort
            row("Beschreibung") = mobAuftragAufmassOrte.Beschreibung
            dt.Rows.Add(row)
            result = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return result
    End Function
End Class
'=======================================================================================
