''' <summary>
''' Holds one work-time record read column by column from a DataRow, or from the rows of the
''' "Arbeitszeit" table in a DataSet, through the col_Str, col_date, col_dbl and col_bool helpers.
''' Errors are passed to msgError instead of being thrown, so callers learn of a failure only
''' through FillOK or the returned Boolean.
''' </summary>
Public Class Mob_Arbeitszeit_Base

    Public Property FillOK As Boolean = False

    Public Property ArbeitszeitGUID As String = ""
    Public Property MitarbNr As String = ""

    Public Property VonDatumZeit As Date
    Public Property BisDatumZeit As Date
    Public Property Pause As Date
    Public Property Stunden As Double = 0

    Public Property Arbeiten As String = ""

    Public Property LohnartNr As String = ""
    Public Property AuftragNr As String = ""

    Public Property MitarbText As String = ""
    Public Property ProjektBez As String = ""
    Public Property Kostenstelle As String = ""
    Public Property SendenAb As Date
    Public Property ZuSenden As Boolean = False
    Public Property SendeDat As Date

    Public Property UpdateDatumZeit As Date
    Public Property Deleted As Boolean = False

    ''' <summary>
    ''' Leaves every property at its initializer, so the Date properties keep the default Date
    ''' value.
    ''' </summary>
    Public Sub New()
        Try

        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByRef row As DataRow)
        Dim fncN As String = "Sub Mob_Arbeitszeit.new "

        Try
            FillFromDataRow(row)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    Public Sub New(ByRef ds As DataSet)
        Dim fncN As String = "Sub Mob_Arbeitszeit.new "

        Try
            FillFromDataSet(ds)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Each row overwrites the same properties, so the object ends up holding the last row. With 3
    ''' rows where row 2 fails, row 3 still sets FillOK to True. An empty table runs the loop zero
    ''' times and keeps FillOK's previous value. If the table is missing, Tables returns Nothing,
    ''' .Rows throws, and msgError reports it.
    ''' </summary>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim fncN As String = "Function Mob_Arbeitszeit.FillFromDataSet "
        Dim table As DataTable

        Try
            table = ds.Tables("Arbeitszeit")
            For Each row As DataRow In table.Rows
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function

    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim fncN As String = "Function Mob_Arbeitszeit.FillFromDataRow "
        ' FillOK is reset first so that a failure partway returns False. Fields read before the
        ' failure keep their new values.
        FillOK = False
        Try

            ArbeitszeitGUID = col_Str(row, "ArbeitszeitGUID")
            MitarbNr = col_Str(row, "MitarbNr")

            VonDatumZeit = col_date(row, "VonDatumZeit") 'As Date
            BisDatumZeit = col_date(row, "BisDatumZeit") 'As Date
            Pause = col_date(row, "Pause") 'As Date
            Stunden = col_dbl(row, "Stunden") 'As Double

            Arbeiten = col_Str(row, "Arbeiten")

            LohnartNr = col_Str(row, "LohnartNr")
            AuftragNr = col_Str(row, "AuftragNr")

            MitarbText = col_Str(row, "MitarbText")
            ProjektBez = col_Str(row, "ProjektBez")
            Kostenstelle = col_Str(row, "Kostenstelle")
            SendenAb = col_date(row, "SendenAb")
            ZuSenden = col_bool(row, "ZuSenden")
            SendeDat = col_date(row, "SendeDat")

            UpdateDatumZeit = col_date(row, "UpdateDatumZeit")
            Deleted = col_bool(row, "Deleted")
            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function

End Class
