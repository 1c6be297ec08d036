''' <summary>
''' La classe Mob_Kdn modella i dati dei Clienti.
''' </summary>
Public Class Mob_Kdn

    ''' <summary>
    ''' False until FillFromDataRow has read a whole row. The DataRow and DataSet constructors
    ''' catch exceptions, so a failed read shows only here.
    ''' </summary>
    Public Property FillOK As Boolean = False

    ''' <summary>
    ''' The "" defaults keep every property non-Nothing, so AddRow on an unfilled object writes
    ''' empty strings.
    ''' </summary>
    Public Property KdnNr As String = ""
    Public Property KdnSuchbegriff As String = ""
    Public Property KdnAnrede As String = ""
    Public Property KdnName1 As String = ""
    Public Property KdnName2 As String = ""
    Public Property KdnName3 As String = ""
    Public Property KdnStrasse As String = ""
    Public Property KdnPLZ As String = ""
    Public Property KdnOrt As String = ""
    Public Property KdnTel1 As String = ""
    Public Property KdnTel2 As String = ""
    Public Property KdnTel3 As String = ""
    Public Property KdnMail As String = ""
    Public Property KdnAnsprechpartner As String = ""
    Public Property KdnBemerkungen As String = ""
    Public Property KdnHinweis As String = ""

    Public Sub New()
        Try

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Legge il set di dati di Clienti.
    ''' </summary>
    ''' <param name="row"></param>
    Public Sub New(ByRef row As DataRow)
        Dim strFunc As String = "Sub Mob_Kdn.new "
        Try
            ' Legge i dati dei clienti.
            FillFromDataRow(row)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Legge il set di dati di Clienti.
    ''' </summary>
    ''' <param name="ds"></param>
    Public Sub New(ByRef ds As DataSet)
        Dim strFunc As String = "Sub Mob_Kdn.new "
        Try
            ' Legge i dati dei clienti.
            FillFromDataSet(ds)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Legge il set di dati di Clienti.
    ''' </summary>
    ''' <param name="ds"></param>
    ''' <returns></returns>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strFunc As String = "Function Mob_Kdn.FillFromDataSet "

        Dim dt As DataTable

        Try
            ' Legge i dati dei clienti.
            dt = ds.Tables("Kdn")
            ' Rows come from the table named "Kdn". Tables(name) returns Nothing when no
            ' such table exists, and the loop then throws into the Catch.
            For Each rc As DataRow In dt.Rows
                ' Every row overwrites this same object, so afterwards the properties hold the
                ' last row and FillOK reflects only that row. With no rows, FillOK keeps its
                ' previous value.
                FillOK = FillFromDataRow(rc)
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK

    End Function
    ''' <summary>
    ''' Copies the sixteen Kdn columns of one row into the properties and returns FillOK.
    ''' </summary>
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim strFunc As String = "Function Mob_Kdn.FillFromDataRow "

        ' FillOK is reset before reading, so a failure part way leaves False. Properties
        ' assigned before the failing column keep their new values, and the rest keep their
        ' old ones.
        FillOK = False
        Try
            ' Legge i dati del mob_kdn.
            KdnNr = col_Str(row, "KdnNr")
            KdnSuchbegriff = col_Str(row, "KdnSuchbegriff")
            KdnAnrede = col_Str(row, "KdnAnrede")
            KdnName1 = col_Str(row, "KdnName1")
            KdnName2 = col_Str(row, "KdnName2")
            KdnName3 = col_Str(row, "KdnName3")
            KdnStrasse = col_Str(row, "KdnStrasse")
            KdnPLZ = col_Str(row, "KdnPLZ")
            KdnOrt = col_Str(row, "KdnOrt")
            KdnTel1 = col_Str(row, "KdnTel1")
            KdnTel2 = col_Str(row, "KdnTel2")
            KdnTel3 = col_Str(row, "KdnTel3")
            KdnMail = col_Str(row, "KdnMail")
            KdnAnsprechpartner = col_Str(row, "KdnAnsprechpartner")
            KdnBemerkungen = col_Str(row, "KdnBemerkungen")
            KdnHinweis = col_Str(row, "KdnHinweis")
            ' This line is reached only when every column above was read without an exception.
            FillOK = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK

    End Function

End Class

''' <summary>
''' La classe Mob_KdnDT crea la DataTable per memorizzare le informazioni dei clienti
''' </summary>
Public Class Mob_KdnDT

    ''' <summary>
    ''' Holds the result of Create_DataTable. When it is False, dt may lack columns and AddRow
    ''' will fail.
    ''' </summary>
    Public Property OK As Boolean = False

    Public Property dt As DataTable

    Public Sub New()
        Try

            ' The schema is built in the constructor, so dt is ready for AddRow right after
            ' New.
            OK = Create_DataTable()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Crea la DataTable
    ''' </summary>
    Public Function Create_DataTable() As Boolean
        Dim strFunc As String = "Function MobKdnDT.Create "

        Dim Ok As Boolean = False
        ' Column names here must match those written in AddRow. The order fixes the column
        ' layout of the table returned to the app.
        Try
            ' Creo la DataTable
            dt = New DataTable("Kdn")

            ' aggiungo le colonne alla DataTable
            dt.Columns.Add("KdnNr", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnSuchbegriff", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnAnrede", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnName1", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnName2", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnName3", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnStrasse", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnPLZ", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnOrt", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnTel1", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnTel2", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnTel3", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnMail", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnAnsprechpartner", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnBemerkungen", System.Type.GetType("System.String"))
            dt.Columns.Add("KdnHinweis", System.Type.GetType("System.String"))

            Ok = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok

    End Function

    ''' <summary>
    ''' Aggiunge la riga con le informazioni del cliente alla DataTable
    ''' </summary>
    ''' <param name="mobKdn">Dati cliente da aggiungere</param>
    ''' <returns></returns>
    Public Function AddRow(ByVal mobKdn As Mob_Kdn) As Boolean
        Dim strFunc As String = "Function MobKdnDT.Add "

        Dim Ok As Boolean = False
        ' A Nothing mobKdn fails at the first property read, and no row is added.
        Try
            ' Aggiunge la riga
            Dim newRow As DataRow
            ' NewRow gives a row with this table's columns that is not part of dt until
            ' Rows.Add. An exception before that leaves dt unchanged.
            newRow = dt.NewRow()

            ' Indexing by a name that is not a column of dt throws, so renaming a column needs
            ' the same change in Create_DataTable.
            newRow("KdnNr") = mobKdn.KdnNr
            newRow("KdnSuchbegriff") = mobKdn.KdnSuchbegriff
            newRow("KdnAnrede") = mobKdn.KdnAnrede
            newRow("KdnName1") = mobKdn.KdnName1
            newRow("KdnName2") = mobKdn.KdnName2
            newRow("KdnName3") = mobKdn.KdnName3
            newRow("KdnStrasse") = mobKdn.KdnStrasse
            newRow("KdnPLZ") = mobKdn.KdnPLZ
            newRow("KdnOrt") = mobKdn.KdnOrt
            newRow("KdnTel1") = mobKdn.KdnTel1
            newRow("KdnTel2") = mobKdn.KdnTel2
            newRow("KdnTel3") = mobKdn.KdnTel3
            newRow("KdnMail") = mobKdn.KdnMail
            newRow("KdnAnsprechpartner") = mobKdn.KdnAnsprechpartner
            newRow("KdnBemerkungen") = mobKdn.KdnBemerkungen
            newRow("KdnHinweis") = mobKdn.KdnHinweis

            dt.Rows.Add(newRow)
            Ok = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok

    End Function

End Class
