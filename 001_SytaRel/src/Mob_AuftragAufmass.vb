' Carries one measurement line of an order between database rows, JSON and a DataTable.
' Mob_AuftragAufmass first resets every property to an empty default. It then copies values by
' fixed key names from a DataRow, a DataSet table or a JObject, and records success in FillOK.
' Mob_AuftragAufmassDT builds a DataTable named "AuftragAufmass" with the same column names and
' types, and AddRow writes an instance into it, so a DataSet holding that table can be read again
' through FillFromDataSet. Each fill and build method catches exceptions, hands them to msgError
' and reports failure through its Boolean result.
Imports System.Data
Imports Newtonsoft.Json.Linq
''' <summary> Eine Auftragsposition die für den Aufmasskabelverteiler für die App übergeben wird </summary>
Public Class Mob_AuftragAufmass
    ''' <summary>
    ''' Stays False until a fill method completes. Callers should check it, because a failed fill
    ''' still leaves the defaults or partly copied values in the other properties.
    ''' </summary>
    Public Property FillOK As Boolean
    Public Property ID As Integer
    Public Property PosGUID As String
    Public Property AuftragNr As String
    Public Property Ort As String
    Public Property ZeilenNr As Integer
    Public Property FormelID As Integer
    ''' <summary>
    ''' The four numeric inputs a to d are only stored alongside FormelID and Ergebnis; this class
    ''' performs no calculation with them.
    ''' </summary>
    Public Property a As Double
    Public Property b As Double
    Public Property c As Double
    Public Property d As Double
    Public Property Zeile As String
    Public Property Ergebnis As Double
    Public Property WerkzeugNr As String

    ''' <summary> Eine Klasseninstanz als leere Daten erstellen </summary>
    Public Sub New()
        FillOK = False 'Kennung, ob Klasse reell gefüllt ist
        ID = 0
        PosGUID = ""
        AuftragNr = ""
        Ort = ""
        ZeilenNr = 0
        FormelID = 0
        a = 0
        b = 0
        c = 0
        d = 0
        Zeile = ""
        Ergebnis = 0
        WerkzeugNr = ""

        Try

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary> Eine Klasseninstanz durch eine DatenRow mit Werten füllen </summary>
    Public Sub New(ByRef row As DataRow)
        ' Defaults are set before the fill so that any property the fill does not reach, for
        ' example after a failing column read, still holds a defined value.
        FillOK = False 'Kennung, ob Klasse reell gefüllt ist
        ID = 0
        PosGUID = ""
        AuftragNr = ""
        Ort = ""
        ZeilenNr = 0
        FormelID = 0
        a = 0
        b = 0
        c = 0
        d = 0
        Zeile = ""
        Ergebnis = 0
        WerkzeugNr = ""

        Dim strFnName As String = "Sub Mob_AuftragAufmass.new "
        Try
            ' The Boolean result is discarded here, so after construction the outcome is visible
            ' only through FillOK.
            FillFromDataRow(row)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary> Eine Klasseninstanz durch das erste Element eines DataSets mit Werten füllen </summary>
    Public Sub New(ByRef ds As DataSet)
        FillOK = False 'Kennung, ob Klasse reell gefüllt ist
        ID = 0
        PosGUID = ""
        AuftragNr = ""
        Ort = ""
        ZeilenNr = 0
        FormelID = 0
        a = 0
        b = 0
        c = 0
        d = 0
        Zeile = ""
        Ergebnis = 0
        WerkzeugNr = ""

        Dim strFnName As String = "Sub Mob_AuftragAufmass.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary> Eine Klasseninstanz durch ein JSon-Object mit Werten füllen </summary>
    Public Sub New(ByRef jObj As JObject)
        FillOK = False 'Kennung, ob Klasse reell gefüllt ist
        ID = 0
        PosGUID = ""
        AuftragNr = ""
        Ort = ""
        ZeilenNr = 0
        FormelID = 0
        a = 0
        b = 0
        c = 0
        d = 0
        Zeile = ""
        Ergebnis = 0
        WerkzeugNr = ""

        Try
            FillFromJObj(jObj)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary> Klasseninstanz aus JSON-Object füllen </summary>
    Public Function FillFromJObj(ByRef jObj As JObject) As Boolean
        Dim strFnName As String = "Function Mob_Auftrag.FillFromJObj "

        ' Reset first so that a repeated call on an existing instance reports False if this
        ' JObject cannot be read, even when an earlier fill succeeded.
        FillOK = False
        Try
            ' The keys match the property names exactly, just as the column names do in
            ' FillFromDataRow.
            ID = jObj_getInt(jObj, "ID")
            PosGUID = jObj_getStr(jObj, "PosGUID")
            AuftragNr = jObj_getStr(jObj, "AuftragNr")
            Ort = jObj_getStr(jObj, "Ort")
            ZeilenNr = jObj_getInt(jObj, "ZeilenNr")
            FormelID = jObj_getInt(jObj, "FormelID")
            a = jObj_getdbl(jObj, "a")
            b = jObj_getdbl(jObj, "b")
            c = jObj_getdbl(jObj, "c")
            d = jObj_getdbl(jObj, "d")
            Zeile = jObj_getStr(jObj, "Zeile")
            Ergebnis = jObj_getdbl(jObj, "Ergebnis")
            WerkzeugNr = jObj_getStr(jObj, "WerkzeugNr")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function


    ''' <summary> Klasseninstanz aus den Elementen eines DataSets füllen </summary>
    ''' <param name="ds"></param>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strFnName As String = "Function Mob_AuftragAufmass.FillFromDataSet "

        Try
            ' Tables returns Nothing when no table has this name; dt.Rows then throws, the Catch
            ' reports it, and FillOK keeps its previous value.
            Dim dt As DataTable = ds.Tables("AuftragAufmass")
            ' Every row is copied into the same instance, so the properties and FillOK end up
            ' describing the last row. With three rows, rows one and two are overwritten. With no
            ' rows nothing is assigned and FillOK keeps its previous value.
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
        Dim strFnName As String = "Function Mob_AuftragAufmass.FillFromDataRow "

        ' Unlike FillFromJObj, FillOK is not reset before the reads, but the Catch sets it to
        ' False, so the result still reflects this call. Properties assigned before a failing
        ' column keep their new values.
        Try
            ID = col_int(row, "ID")
            PosGUID = col_Str(row, "PosGUID")
            AuftragNr = col_Str(row, "AuftragNr")
            Ort = col_Str(row, "Ort")
            ZeilenNr = col_int(row, "ZeilenNr")
            FormelID = col_int(row, "FormelID")
            a = col_dbl(row, "a")
            b = col_dbl(row, "b")
            c = col_dbl(row, "c")
            d = col_dbl(row, "d")
            Zeile = col_Str(row, "Zeile")
            Ergebnis = col_dbl(row, "Ergebnis")
            WerkzeugNr = col_Str(row, "WerkzeugNr")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
            FillOK = False
        End Try

        Return FillOK
    End Function
End Class
''' <summary> Mit diser Klasse wird eine DataTable verwaltet
''' </summary>
Public Class Mob_AuftragAufmassDT
    ''' <summary>
    ''' True only when Create_DataTable succeeded in the constructor; AddRow does not check it.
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
        Dim strFnName As String = "Function MobAuftragAufmassDT.Create "
        Dim FncOK As Boolean = False

        Try
            ' The table name and column names must match the keys read by FillFromDataSet and
            ' FillFromDataRow. Otherwise a round trip through a DataSet finds no table or no
            ' matching columns.
            dt = New DataTable("AuftragAufmass")
            dt.Columns.Add("ID", Type.GetType("System.Int32"))
            dt.Columns.Add("PosGUID", Type.GetType("System.String"))
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("Ort", Type.GetType("System.String"))
            dt.Columns.Add("ZeilenNr", Type.GetType("System.Int32"))
            dt.Columns.Add("FormelID", Type.GetType("System.Int32"))
            dt.Columns.Add("a", Type.GetType("System.Double"))
            dt.Columns.Add("b", Type.GetType("System.Double"))
            dt.Columns.Add("c", Type.GetType("System.Double"))
            dt.Columns.Add("d", Type.GetType("System.Double"))
            dt.Columns.Add("Zeile", Type.GetType("System.String"))
            dt.Columns.Add("Ergebnis", Type.GetType("System.Double"))
            dt.Columns.Add("WerkzeugNr", Type.GetType("System.String"))

            FncOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FncOK
    End Function


    ''' <summary> Fügt eine Zeile zum dt hinzu </summary>
    ''' <param name="mobAuftragAufmass"></param>
    ''' <returns></returns>
    Public Function AddRow(mobAuftragAufmass As Mob_AuftragAufmass) As Boolean
        Dim strFnName As String = "Function MobAuftragAufmassDT.Add "
        Dim FncOK As Boolean = False

        Try
            ' If the table was never created, dt is Nothing and this call throws; the Catch turns
            ' that into a False result. The row is attached to dt.Rows only after all thirteen
            ' columns are set, so a failing assignment adds nothing to the table.
            Dim row As DataRow = dt.NewRow

            row("ID") = mobAuftragAufmass.ID
            row("PosGUID") = mobAuftragAufmass.PosGUID
            row("AuftragNr") = mobAuftragAufmass.AuftragNr
            row("Ort") = mobAuftragAufmass.Ort
            row("ZeilenNr") = mobAuftragAufmass.ZeilenNr
            row("FormelID") = mobAuftragAufmass.FormelID
            row("a") = mobAuftragAufmass.a
            row("b") = mobAuftragAufmass.b
            row("c") = mobAuftragAufmass.c
            row("d") = mobAuftragAufmass.d
            row("Zeile") = mobAuftragAufmass.Zeile
            row("Ergebnis") = mobAuftragAufmass.Ergebnis
            row("WerkzeugNr") = mobAuftragAufmass.WerkzeugNr

            dt.Rows.Add(row)
            FncOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FncOK
    End Function
End Class
