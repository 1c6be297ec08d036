''' <summary> Eine Auftragsliste die für die MobileAuftragsliste übergeben wird </summary>
Public Class Mob_AuftragListe
    Inherits Mob_AuftragListe_Base

    ''' <summary>
    ''' These constructors only forward to Mob_AuftragListe_Base, which holds all fields and fill
    ''' logic.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
    End Sub

    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub
End Class


''' <summary> Mit diser Klasse wird eine DataTable verwaltet 
''' </summary>
Public Class Mob_AuftragListeDT
    ''' <summary>
    ''' OK tells whether Create_DataTable finished. When it is False, dt may be Nothing and AddRow
    ''' only passes the error to msgError.
    ''' </summary>
    Public Property OK As Boolean
    Public Property dt As DataTable

    Public Sub New()
        OK = False
        Try
            OK = Create_DataTable()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary> Fügt spalten und name zum dt hinzu </summary>
    ''' <returns></returns>
    Public Function Create_DataTable() As Boolean
        Dim strFnName As String = "Function MobAuftragListeDT.Create "
        Dim FncOK As Boolean = False

        Try
            ' Mob_AuftragListe_Base.FillFromDataSet reads this exact table name. FillFromDataRow
            ' reads these exact column names, so both must change together.
            dt = New DataTable("AuftragListe")
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("ProjektBez", Type.GetType("System.String"))
            dt.Columns.Add("Zeile1", Type.GetType("System.String"))
            dt.Columns.Add("Zeile2", Type.GetType("System.String"))

            FncOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FncOK
    End Function


    ''' <summary> Fügt eine Zeile zum dt hinzu </summary>
    ''' <param name="mobAuftragListe"></param>
    ''' <returns></returns>
    Public Function AddRow(mobAuftragListe As Mob_AuftragListe) As Boolean
        Dim strFnName As String = "Function MobAuftragListeDT.Add "
        Dim FncOK As Boolean = False

        Try
            Dim row As DataRow = dt.NewRow

            row("AuftragNr") = mobAuftragListe.AuftragNr
            row("ProjektBez") = mobAuftragListe.ProjektBez
            row("Zeile1") = mobAuftragListe.Zeile1
            row("Zeile2") = mobAuftragListe.Zeile2

            dt.Rows.Add(row)

            FncOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FncOK
    End Function
End Class

''' <summary>
''' Holds one job-list entry as four strings. FillOK is True only after FillFromDataRow read all
''' four columns without an exception.
''' </summary>
Public Class Mob_AuftragListe_Base
    Public Property FillOK As Boolean
    Public Property AuftragNr As String
    Public Property ProjektBez As String
    Public Property Zeile1 As String
    Public Property Zeile2 As String

    ''' <summary> MobAuftrag </summary>
    Public Sub New()
        FillOK = False
        AuftragNr = "" 'Auftragsnummer
        ProjektBez = "" 'Projektbezeichnung
        Zeile1 = "" 'Zeile1
        Zeile2 = "" 'Zeile2

        Try

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary> Eine Klasseninstanz durch eine DatenRow mit Werten füllen </summary>
    Public Sub New(ByRef row As DataRow)
        FillOK = False 'Kennung, ob Klasse reell gefüllt ist
        AuftragNr = "" 'Auftragsnummer
        ProjektBez = "" 'Projektbezeichnung
        Zeile1 = "" 'Zeile1
        Zeile2 = "" 'Zeile2

        Dim strFnName As String = "Sub Mob_AuftragListe.new "
        Try
            FillFromDataRow(row)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary> Eine Klasseninstanz durch die Elemente eines DataSets mit Werten füllen </summary>
    Public Sub New(ByRef ds As DataSet)
        FillOK = False 'Kennung, ob Klasse reell gefüllt ist
        AuftragNr = "" 'Auftragsnummer
        ProjektBez = "" 'Projektbezeichnung
        Zeile1 = "" 'Zeile1
        Zeile2 = "" 'Zeile2

        Dim strFnName As String = "Sub Mob_AuftragListe.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary> Klasseninstanz aus den Elementen eines DataSets füllen </summary>
    ''' <param name="ds"></param>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strFnName As String = "Function Mob_AuftragListe.FillFromDataSet "

        Try
            Dim dt As DataTable = ds.Tables("AuftragListe")
            ' Each row overwrites the fields, so the last row wins. An empty table leaves FillOK
            ' unchanged. A missing table makes dt Nothing, and the exception goes to msgError.
            For Each row As DataRow In dt.Rows
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function


    ''' <summary> Klasseninstanz aus DataRow füllen </summary>
    ''' <param name="row"></param>
    ''' <returns></returns>
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim strFnName As String = "Function Mob_AuftragListe.FillFromDataRow "

        ' FillOK is cleared first, so a failed refill returns False. Strings read before the
        ' failing column keep their new values.
        FillOK = False
        Try
            AuftragNr = col_Str(row, "AuftragNr") 'Auftragnummer
            ProjektBez = col_Str(row, "ProjektBez") 'Projektbezeichung
            Zeile1 = col_Str(row, "Zeile1") ' Zeile1
            Zeile2 = col_Str(row, "Zeile2") ' Zeile2

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function
End Class
