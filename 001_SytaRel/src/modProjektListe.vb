''' <summary>
''' La classe Mob_ProjektListe modella i dati dei Progetti.
''' </summary>
Public Class Mob_ProjektListe
    Inherits Mob_ProjektListe_Base

    ''' <summary>
    ''' Each constructor forwards to the matching one in Mob_ProjektListe_Base.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Legge il set di dati di Progetto.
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
''' La classe Mob_ProjektListeDT crea la DataTable per memorizzare le informazioni dei Progetti
''' </summary>
Public Class Mob_ProjektListeDT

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
        Dim strFunc As String = "Function MobProjektListeDT.Create "

        Dim Ok As Boolean = False
        ' These four names must match those written in AddRow. Their order is the column
        ' layout returned to the app.
        Try
            ' Creo la DataTable
            dt = New DataTable("ProjektListe")

            ' aggiungo le colonne alla DataTable
            dt.Columns.Add("Projekt", System.Type.GetType("System.String"))
            dt.Columns.Add("Suchwort", System.Type.GetType("System.String"))
            dt.Columns.Add("Zeile1", System.Type.GetType("System.String"))
            dt.Columns.Add("Zeile2", System.Type.GetType("System.String"))

            Ok = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok

    End Function

    ''' <summary>
    ''' Aggiunge la riga con le informazioni del Progetto alla DataTable
    ''' </summary>
    ''' <param name="mobProjektListe">Dati Progetto da aggiungere</param>
    ''' <returns></returns>
    Public Function AddRow(ByVal mobProjektListe As Mob_ProjektListe) As Boolean
        Dim strFunc As String = "Function MobProjektListeDT.Add "

        Dim Ok As Boolean = False
        Try
            ' Aggiunge la riga
            Dim newRow As DataRow
            ' The row joins dt only at Rows.Add. A Nothing argument or an unknown column name
            ' throws before that, so dt stays unchanged.
            newRow = dt.NewRow()

            newRow("Projekt") = mobProjektListe.Projekt
            newRow("Suchwort") = mobProjektListe.Suchwort
            newRow("Zeile1") = mobProjektListe.Zeile1
            newRow("Zeile2") = mobProjektListe.Zeile2

            dt.Rows.Add(newRow)

            Ok = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok

    End Function

End Class
