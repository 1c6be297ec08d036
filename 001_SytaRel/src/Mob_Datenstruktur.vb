' Holds two record classes and two table builders that move document-history and document-file
' data between DataRow/DataSet form and typed properties. Mob_BelegHis and Mob_DokumentDatei read
' a row column by column through col_Str, col_date and col_bool. Their DT counterparts build a
' DataTable with the same column names and append one row per object. The table names "BelegHis"
' and "DokumentDatei" created by the DT classes are the names FillFromDataSet looks up, so a
' DataSet holding such a table can be read back. Failures go to msgError instead of propagating,
' so callers see them only through FillOK, OK or a False return. Option Compare Text makes the
' string comparisons here case-insensitive.
Option Compare Text

Public Class Mob_BelegHis
    ''' <summary>
    ''' Reflects only the most recent fill attempt; it stays False until a row has been read through
    ''' every column.
    ''' </summary>
    Public Property FillOK As Boolean = False

    Public Property AuftragNr As String = ""
    Public Property BelegartNr As String = ""
    Public Property KdnNr As String = ""
    Public Property Objekt As String = ""
    Public Property Datum As Date
    Public Property MitarbNr As String = ""
    Public Property MitarbMatchcode As String = ""
    Public Property Postexte As String = ""
    Public Property AuftragText As String = ""
    Public Property AuftragTextDurchgef As String = ""
    Public Property Notiz As String = ""

    Public Sub New()
        Try

        Catch ex As Exception
        End Try
    End Sub
    Public Sub New(ByRef row As DataRow)
        Dim funcName = "Sub Mob_BelegHis.new "
        Try
            FillFromDataRow(row)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Reads the "BelegHis" table of the set; with several rows, the properties end up holding the
    ''' last one.
    ''' </summary>
    Public Sub New(ByRef ds As DataSet)
        Dim funcName = "Sub Mob_BelegHis.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim funcName = "Function Mob_BelegHis.FillFromDataSet "


        Try
            ' If the set has no "BelegHis" table, tb is Nothing and tb.Rows throws; msgError
            ' reports it and FillOK keeps whatever value it had. With zero rows the loop never
            ' runs and FillOK is returned unchanged.
            Dim tb = ds.Tables("BelegHis")
            For Each row As DataRow In tb.Rows
                ' Each row overwrites every property, so FillOK reports only the last row: with
                ' three rows where the second fails, the result is still True from the third.
                FillOK = FillFromDataRow(row)
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function

    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim funcName = "Function Mob_BelegHis.FillFromDataRow "
        ' Reset first so a failure partway through returns False; properties assigned before the
        ' failing column keep their new values.
        FillOK = False

        Try
            AuftragNr = col_Str(row, "AuftragNr")
            BelegartNr = col_Str(row, "BelegartNr")
            KdnNr = col_Str(row, "KdnNr")
            Objekt = col_Str(row, "Objekt")
            Datum = col_date(row, "Datum")
            MitarbNr = col_Str(row, "MitarbNr")
            MitarbMatchcode = col_Str(row, "MitarbMatchcode")
            Postexte = col_Str(row, "Postexte")
            AuftragText = col_Str(row, "AuftragText")
            AuftragTextDurchgef = col_Str(row, "AuftragTextDurchgef")
            Notiz = col_Str(row, "Notiz")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function

End Class

''' <summary>
''' Builds an empty "BelegHis" table whose columns mirror Mob_BelegHis; the constructor records in
''' OK whether that succeeded.
''' </summary>
Public Class Mob_BelegHisDT
    Public Property OK As Boolean = False
    Public Property dt As DataTable

    Public Sub New()
        Try
            OK = Create_DataTable()
        Catch ex As Exception
        End Try
    End Sub

    Public Function Create_DataTable() As Boolean
        Dim funcName = "Function MobBelegHisDT.Create "
        Dim ret = False
        Try
            ' The table name must equal the one Mob_BelegHis.FillFromDataSet looks up, or a
            ' DataSet built from this table cannot be read back.
            dt = New DataTable("BelegHis")
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("BelegartNr", Type.GetType("System.String"))
            dt.Columns.Add("KdnNr", Type.GetType("System.String"))
            dt.Columns.Add("Objekt", Type.GetType("System.String"))
            dt.Columns.Add("Datum", Type.GetType("System.DateTime"))
            dt.Columns.Add("MitarbNr", Type.GetType("System.String"))
            dt.Columns.Add("MitarbMatchcode", Type.GetType("System.String"))
            dt.Columns.Add("Postexte", Type.GetType("System.String"))
            dt.Columns.Add("AuftragText", Type.GetType("System.String"))
            dt.Columns.Add("AuftragTextDurchgef", Type.GetType("System.String"))
            dt.Columns.Add("Notiz", Type.GetType("System.String"))

            ret = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Needs dt from Create_DataTable; each property goes into the column of the same name. A
    ''' Nothing argument throws, is reported by msgError and gives False.
    ''' </summary>
    Public Function AddRow(mobBelegHis As Mob_BelegHis) As Boolean
        Dim funcName = "Function MobBelegHisDT.Add "
        Dim ret = False
        Try

            Dim aktRow As DataRow
            aktRow = dt.NewRow
            aktRow("AuftragNr") = mobBelegHis.AuftragNr
            aktRow("BelegartNr") = mobBelegHis.BelegartNr
            aktRow("KdnNr") = mobBelegHis.KdnNr
            aktRow("Objekt") = mobBelegHis.Objekt
            aktRow("Datum") = mobBelegHis.Datum
            aktRow("MitarbNr") = mobBelegHis.MitarbNr
            aktRow("MitarbMatchcode") = mobBelegHis.MitarbMatchcode
            aktRow("Postexte") = mobBelegHis.Postexte
            aktRow("AuftragText") = mobBelegHis.AuftragText
            aktRow("AuftragTextDurchgef") = mobBelegHis.AuftragTextDurchgef
            aktRow("Notiz") = mobBelegHis.Notiz
            ' NewRow only supplies the schema; the row becomes part of the table only here.
            dt.Rows.Add(aktRow)
            ret = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function

End Class


''' <summary>
''' Besides the file columns, it derives BelegNr and Belegart from AuftragNr while reading a row.
''' </summary>
Public Class Mob_DokumentDatei
    Public Property FillOK As Boolean = False

    ''' <summary>
    ''' Belegart and BelegNr are not columns: FillFromDataRow computes them, and AddRow does not
    ''' write them, so a round trip through the table derives them again.
    ''' </summary>
    Public Property Belegart As String
    Public Property BelegNr As Integer
    Public Property DateiGUID As String = ""
    Public Property AuftragNr As String = ""
    Public Property DateiBez As String = ""
    Public Property DateiEndung As String = ""
    Public Property DatumZeit As Date
    Public Property DateiKByte As String = ""
    ''' <summary>
    ''' Typed Object, but FillFromDataRow stores the string from col_Str, and the table column is
    ''' String.
    ''' </summary>
    Public Property Daten As Object
    Public Property DateiName As String = ""
    Public Property KzImage As Boolean = False
    Public Property Beschreibung As String = ""

    Public Sub New()
        Try

        Catch ex As Exception
        End Try
    End Sub
    Public Sub New(ByRef row As DataRow)
        Dim funcName = "Sub Mob_DokumentDatei.new "
        Try
            FillFromDataRow(row)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Public Sub New(ByRef ds As DataSet)
        Dim funcName = "Sub Mob_DokumentDatei.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim funcName = "Function Mob_DokumentDatei.FillFromDataSet "


        Try
            ' Same rules as in Mob_BelegHis: a missing table is reported by msgError, and several
            ' rows leave the last row's values and FillOK.
            Dim tb = ds.Tables("DokumentDatei")
            For Each row As DataRow In tb.Rows
                FillOK = FillFromDataRow(row)
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function

    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim funcName = "Function Mob_DokumentDatei.FillFromDataRow "
        ' Reset so a failure in any column read or in the derivation below returns False.
        FillOK = False

        Try
            DateiGUID = col_Str(row, "DateiGUID")
            AuftragNr = col_Str(row, "AuftragNr")
            DateiBez = col_Str(row, "DateiBez")
            DateiEndung = col_Str(row, "DateiEndung")
            DatumZeit = col_date(row, "DatumZeit")
            DateiKByte = col_Str(row, "DateiKByte")
            Daten = col_Str(row, "Daten")
            DateiName = col_Str(row, "DateiName")
            KzImage = col_bool(row, "KzImage")
            Beschreibung = col_Str(row, "Beschreibung")

            ' Runs after all column reads; if CInt throws on ExtractNum's result, the Catch leaves
            ' FillOK False although every column property is already set.
            BelegNr = CInt(ExtractNum(AuftragNr))
            Dim s = Left(AuftragNr, 1)
            ' Only the first character decides, and with Option Compare Text lower case matches
            ' too: "W123" and "w123" give WaBericht, "a17" gives Auftrag, and "X5" falls to
            ' BuO_Auftrag.
            If s = "A" OrElse s = "M" Then
                Belegart = "Auftrag"
            ElseIf s = "W" Then
                Belegart = "WaBericht"
            Else
                Belegart = "BuO_Auftrag"
            End If

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function

End Class

''' <summary>
''' Builds an empty "DokumentDatei" table whose columns mirror the stored properties of
''' Mob_DokumentDatei; OK records whether that succeeded.
''' </summary>
Public Class Mob_DokumentDateiDT
    Public Property OK As Boolean = False
    Public Property dt As DataTable

    Public Sub New()
        Try
            OK = Create_DataTable()
        Catch ex As Exception
        End Try
    End Sub

    Public Function Create_DataTable() As Boolean
        Dim funcName = "Function MobDokumentDateiDT.Create "
        Dim ret = False
        Try
            ' Must equal the name Mob_DokumentDatei.FillFromDataSet looks up.
            dt = New DataTable("DokumentDatei")
            dt.Columns.Add("DateiGUID", Type.GetType("System.String"))
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("DateiBez", Type.GetType("System.String"))
            dt.Columns.Add("DateiEndung", Type.GetType("System.String"))
            dt.Columns.Add("DatumZeit", Type.GetType("System.DateTime"))
            dt.Columns.Add("DateiKByte", Type.GetType("System.String"))
            dt.Columns.Add("Daten", Type.GetType("System.String"))
            dt.Columns.Add("DateiName", Type.GetType("System.String"))
            dt.Columns.Add("KzImage", Type.GetType("System.Boolean"))
            dt.Columns.Add("Beschreibung", Type.GetType("System.String"))

            ret = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Copies the ten column properties into a new row; it needs dt from Create_DataTable, and a
    ''' Nothing argument is reported by msgError and returns False.
    ''' </summary>
    Public Function AddRow(mobDokumentDatei As Mob_DokumentDatei) As Boolean
        Dim funcName = "Function MobDokumentDateiDT.Add "
        Dim ret = False
        Try

            Dim aktRow As DataRow
            aktRow = dt.NewRow
            aktRow("DateiGUID") = mobDokumentDatei.DateiGUID
            aktRow("AuftragNr") = mobDokumentDatei.AuftragNr
            aktRow("DateiBez") = mobDokumentDatei.DateiBez
            aktRow("DateiEndung") = mobDokumentDatei.DateiEndung
            aktRow("DatumZeit") = mobDokumentDatei.DatumZeit
            aktRow("DateiKByte") = mobDokumentDatei.DateiKByte
            aktRow("Daten") = mobDokumentDatei.Daten
            aktRow("DateiName") = mobDokumentDatei.DateiName
            aktRow("KzImage") = mobDokumentDatei.KzImage
            aktRow("Beschreibung") = mobDokumentDatei.Beschreibung
            ' The row joins the table only here, after all columns are set.
            dt.Rows.Add(aktRow)
            ret = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function

End Class
