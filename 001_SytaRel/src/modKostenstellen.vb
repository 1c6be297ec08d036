''' <summary>
''' La classe Mob_Kostenstellen modella i dati delle kostenstellen.
''' </summary>
Public Class Mob_Kostenstellen
    Inherits Mob_Kostenstellen_Base

    ''' <summary>
    ''' Mob_Kostenstellen adds nothing of its own. Each constructor forwards to the matching one
    ''' in Mob_Kostenstellen_Base.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Legge il set di dati delle kostenstellen.
    ''' </summary>
    ''' <param name="ds"></param>
    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
    End Sub


    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub


End Class

''' <summary>
''' La classe Mob_KostenstellenDT crea la DataTable per memorizzare le kostenstellen.
''' </summary>
Public Class Mob_KostenstellenDT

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
        Dim strFunc As String = "Function MobKostenstellenDT.Create "

        Dim Ok As Boolean = False
        ' Column names and order here must match the names written in AddRow and fix the
        ' layout returned to the app.
        Try
            ' Creo la DataTable
            dt = New DataTable("Kostenstellen")

            ' aggiungo le colonne alla DataTable
            dt.Columns.Add("Kostenstelle", System.Type.GetType("System.String"))
            dt.Columns.Add("Beschreibung", System.Type.GetType("System.String"))

            Ok = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok

    End Function

    ''' <summary>
    ''' Aggiunge la kostenstelle riga alla DataTable
    ''' </summary>
    ''' <param name="mobKostenstellen">Dati kostenstelle da aggiungere</param>
    ''' <returns></returns>
    Public Function AddRow(ByVal mobKostenstellen As Mob_Kostenstellen) As Boolean
        Dim strFunc As String = "Function MobKostenstellenDT.Add "

        Dim Ok As Boolean = False
        ' A Nothing mobKostenstellen fails at the first property read, and no row is added.
        Try
            ' Aggiunge la riga
            Dim newRow As DataRow
            ' The new row joins dt only at Rows.Add, so an exception while filling it leaves
            ' dt unchanged.
            newRow = dt.NewRow()

            newRow("Kostenstelle") = mobKostenstellen.Kostenstelle
            newRow("Beschreibung") = mobKostenstellen.Beschreibung

            dt.Rows.Add(newRow)

            Ok = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok

    End Function

End Class

''' <summary>
''' La classe Mob_Kostenstellen_Base modella i dati delle kostenstellen.
''' </summary>
Public Class Mob_Kostenstellen_Base

    ''' <summary>
    ''' False until FillFromDataRow has read both columns. The constructors catch exceptions, so
    ''' a failed read shows only here.
    ''' </summary>
    Public Property FillOK As Boolean = False

    ''' <summary>
    ''' The "" defaults mean an unfilled object gives empty cells in AddRow.
    ''' </summary>
    Public Property Kostenstelle As String = ""
    Public Property Beschreibung As String = ""

    Public Sub New()
        Try

        Catch ex As Exception

        End Try
    End Sub
    Public Sub New(ByRef row As DataRow)
        Dim strFunc As String = "Sub Mob_Kostenstellen.new "
        Try
            ' Legge i dati della kostenstelle.
            FillFromDataRow(row)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Legge il set di dati delle kostenstellen.
    ''' </summary>
    ''' <param name="ds"></param>
    Public Sub New(ByRef ds As DataSet)
        Dim strFunc As String = "Sub Mob_Kostenstellen.new "
        Try
            ' Legge i dati delle kostenstellen.
            FillFromDataSet(ds)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strFunc As String = "Function Mob_Kostenstellen.FillFromDataSet "

        Dim dt As DataTable

        Try
            ' Legge i dati dei mob_Kostenstellen.
            dt = ds.Tables("Kostenstellen")
            ' Tables("Kostenstellen") returns Nothing if the DataSet has no such table, and
            ' the loop then throws into the Catch. Each row overwrites this same object, so
            ' only the last row and its FillOK remain.
            For Each rc As DataRow In dt.Rows
                FillOK = FillFromDataRow(rc)
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK

    End Function
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim strFunc As String = "Function Mob_Kostenstellen.FillFromDataRow "

        ' FillOK is reset first so a failed read returns False. Kostenstelle may already hold
        ' the new value when Beschreibung fails.
        FillOK = False
        Try
            ' Legge i dati dei mob_Kostenstellen.
            Kostenstelle = col_Str(row, "Kostenstelle")
            Beschreibung = col_Str(row, "Beschreibung")
            FillOK = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK

    End Function

End Class
