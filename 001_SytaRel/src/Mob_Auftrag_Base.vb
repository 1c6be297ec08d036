' Holds one record of the "Auftrag" table as typed properties, with a block of Kdn fields and a
' block of Obj fields beside the head data. The parameterless constructor sets strings to empty
' and the numeric and flag fields to zero or False. The other two constructors run it first, then
' fill the object through FillFromDataSet or FillFromDataRow. FillFromDataSet passes each table
' row to FillFromDataRow, which copies the columns through the col_ helpers and records success in
' FillOK. Errors go to msgError rather than to the caller.
Imports System.ServiceModel

Public Class Mob_Auftrag_Base

    '''Neu -> 2021-02-02
#Region "Properties"

    ''' <summary>
    ''' True only after FillFromDataRow has read every column without an exception. The constructor
    ''' and the start of each FillFromDataRow call reset it to False, so callers can check it after
    ''' any constructor.
    ''' </summary>
    Public Property FillOK As Boolean
    Public Property AuftragNr As String
    Public Property AuftragTyp As String
    Public Property NrTempMobil As String
    ''' <summary>
    ''' Datum and the other DateTime properties are not set by the parameterless constructor, so
    ''' until filled they hold the default DateTime value (DateTime.MinValue).
    ''' </summary>
    Public Property Datum As DateTime
    Public Property AbgeschlossenDat As DateTime
    Public Property Kategorie As String
    Public Property Sachbearbeiter As String
    Public Property SachbearbeiterTel As String

    Public Property MitarbNr As String
    Public Property MitarbText As String
    Public Property Projekt As String
    Public Property ArtikelTreeID As Integer
    Public Property AuftragErteiltdurch As String
    Public Property Status As String
    Public Property StatusU As String
    Public Property StatusDatumZeit As DateTime
    Public Property KzNotfall As Boolean
    Public Property Notiz As String
    Public Property AuftragText As String
    Public Property AuftragTextDurchgef As String
    Public Property KdnNr As String
    Public Property KdnName1 As String
    Public Property KdnSuchbegriff As String
    Public Property KdnName2 As String
    Public Property KdnName3 As String
    Public Property KdnStrasse As String
    Public Property KdnPLZ As String
    Public Property KdnOrt As String
    Public Property KdnAnsprechpartner As String
    Public Property KdnAnrede As String
    Public Property KdnTel1 As String
    Public Property KdnTel2 As String
    Public Property KdnTel3 As String
    Public Property KdnMail As String

    Public Property RptNr As Integer
    Public Property Wiedervorlage As DateTime
    Public Property LastUpdateFirma As DateTime
    Public Property LastUpdateMobil As DateTime
    Public Property AuftragGUID As String
    Public Property AuftragErteiltdurchTel As String
    Public Property Objekt As String
    Public Property Montagestelle As String
    Public Property ObjSuchbegriff As String
    Public Property ObjName1 As String
    Public Property ObjName2 As String
    Public Property ObjAnrede As String
    Public Property ObjName3 As String
    Public Property ObjStrasse As String
    Public Property ObjPLZ As String
    Public Property ObjOrt As String
    Public Property ObjAnsprechpartner As String
    Public Property ObjTel1 As String
    Public Property ObjTel2 As String
    Public Property ObjTel3 As String
    Public Property ObjMail As String
    Public Property ObjLaengengrad As String
    Public Property ObjBreitengrad As String
    Public Property AnlGUID As String
    Public Property Nachtext As String
    Public Property Buchungskreis As String
#End Region


    ''' <summary>
    ''' Gives each String property an empty string instead of Nothing, so code reading an unfilled
    ''' object gets "" on those fields; the DateTime properties are not in this list.
    ''' </summary>
    Public Sub New()
        '''Constructor
        '''Variable und Standardvorgabe Initialisieren

        FillOK = False
        AuftragNr = ""
        AuftragTyp = ""
        NrTempMobil = ""
        Kategorie = ""
        Sachbearbeiter = ""
        SachbearbeiterTel = ""
        MitarbNr = ""
        MitarbText = ""
        Projekt = ""
        ArtikelTreeID = 0
        AuftragErteiltdurch = ""
        Status = ""
        StatusU = ""
        KzNotfall = False
        Notiz = ""
        AuftragText = ""
        AuftragTextDurchgef = ""
        KdnNr = ""
        KdnName1 = ""
        KdnSuchbegriff = ""
        KdnName2 = ""
        KdnName3 = ""
        KdnStrasse = ""
        KdnPLZ = ""
        KdnOrt = ""
        KdnAnsprechpartner = ""
        KdnAnrede = ""
        KdnTel1 = ""
        KdnTel2 = ""
        KdnTel3 = ""
        KdnMail = ""
        RptNr = 0
        AuftragGUID = ""
        AuftragErteiltdurchTel = ""
        Objekt = ""
        Montagestelle = ""
        ObjSuchbegriff = ""
        ObjName1 = ""
        ObjName2 = ""
        ObjAnrede = ""
        ObjName3 = ""
        ObjStrasse = ""
        ObjPLZ = ""
        ObjOrt = ""
        ObjAnsprechpartner = ""
        ObjTel1 = ""
        ObjTel2 = ""
        ObjTel3 = ""
        ObjMail = ""
        ObjLaengengrad = ""
        ObjBreitengrad = ""
        AnlGUID = ""
        Nachtext = ""
        Buchungskreis = ""

        Try

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so any column FillFromDataRow does not reach
    ''' keeps its empty or zero default. FillFromDataRow catches its own errors, so this handler
    ''' only reports what escapes it; check FillOK afterwards to learn whether the row was read
    ''' completely.
    ''' </summary>
    Public Sub New(ByRef row As DataRow)
        '''Constructor
        '''Übergebene Row (Auftrag) bildet eine Auftragsobjekt.

        Me.New()

        Dim fromMeth As String = "Sub Mob_Auftrag.new "

        Try
            Call FillFromDataRow(row)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the row constructor, but reads through FillFromDataSet, so the object ends
    ''' up with the values of the last row of table "Auftrag".
    ''' </summary>
    Public Sub New(ByRef ds As DataSet)
        '''Constructor		
        '''Übergebene Dataset befüllt ein Auftragsobjekt.

        Me.New()

        Dim fromMeth As String = "Sub Mob_Auftrag.new "

        Try
            Call FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub


    ''' <summary>
    ''' Returns FillOK as left by the last row processed. With an empty table the loop does not run,
    ''' and FillOK keeps its earlier value, which is False right after construction.
    ''' </summary>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean

        '''new Funktion 
        '''füllt die Klasse aus Tabelle "Auftrag"

        Dim fromMeth As String = "Function Mob_Auftrag.FillFromDataSet "
        Dim tab As DataTable
        Dim row As DataRow

        Try
            ' DataTableCollection returns Nothing for an unknown table name, so a missing
            ' "Auftrag" table makes the loop throw. The handler reports it and the function
            ' returns the current FillOK.
            tab = ds.Tables("Auftrag")
            For Each row In tab.Rows
                ' Each row overwrites the properties and FillOK, so only the last row survives.
                ' Example: with three rows where the second fails and the third succeeds, the
                ' result is True with third-row values. If the third fails midway, the object
                ' holds third-row values up to the failing column and second-row values after it,
                ' and the result is False.
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK

    End Function

    ''' <summary>
    ''' Each column is read by the same name as the property it fills, in a fixed order.
    ''' </summary>
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        '''Kopfdaten füllen

        Dim fromMeth As String = "Function Mob_Auftrag.FillFromDataRow "

        ' Cleared before reading so any exception below leaves it False. Properties assigned
        ' before the failing column keep their new values and are not rolled back.
        Me.FillOK = False
        Try

            Me.AuftragNr = col_Str(row, "AuftragNr")
            Me.AuftragTyp = col_Str(row, "AuftragTyp")
            Me.NrTempMobil = col_Str(row, "NrTempMobil")
            ' col_date, col_int and col_bool convert their columns to the property types; what
            ' they return for a missing or empty value is decided there.
            Me.Datum = col_date(row, "Datum")
            Me.AbgeschlossenDat = col_date(row, "AbgeschlossenDat")
            Me.Kategorie = col_Str(row, "Kategorie")
            Me.Sachbearbeiter = col_Str(row, "Sachbearbeiter")
            Me.SachbearbeiterTel = col_Str(row, "SachbearbeiterTel")
            Me.MitarbNr = col_Str(row, "MitarbNr")
            Me.MitarbText = col_Str(row, "MitarbText")
            Me.Projekt = col_Str(row, "Projekt")
            Me.ArtikelTreeID = col_int(row, "ArtikelTreeID")
            Me.AuftragErteiltdurch = col_Str(row, "AuftragErteiltdurch")
            Me.Status = col_Str(row, "Status")
            Me.StatusU = col_Str(row, "StatusU")
            Me.StatusDatumZeit = col_date(row, "StatusDatumZeit")
            Me.KzNotfall = col_bool(row, "KzNotfall")
            Me.Notiz = col_Str(row, "Notiz")
            Me.AuftragText = col_Str(row, "AuftragText")
            Me.AuftragTextDurchgef = col_Str(row, "AuftragTextDurchgef")
            Me.KdnNr = col_Str(row, "KdnNr")
            Me.KdnName1 = col_Str(row, "KdnName1")
            Me.KdnSuchbegriff = col_Str(row, "KdnSuchbegriff")
            Me.KdnName2 = col_Str(row, "KdnName2")
            Me.KdnName3 = col_Str(row, "KdnName3")
            Me.KdnStrasse = col_Str(row, "KdnStrasse")
            Me.KdnPLZ = col_Str(row, "KdnPLZ")
            Me.KdnOrt = col_Str(row, "KdnOrt")
            Me.KdnAnsprechpartner = col_Str(row, "KdnAnsprechpartner")
            Me.KdnAnrede = col_Str(row, "KdnAnrede")
            Me.KdnTel1 = col_Str(row, "KdnTel1")
            Me.KdnTel2 = col_Str(row, "KdnTel2")
            Me.KdnTel3 = col_Str(row, "KdnTel3")
            Me.KdnMail = col_Str(row, "KdnMail")
            Me.RptNr = col_int(row, "RptNr")
            Me.Wiedervorlage = col_date(row, "Wiedervorlage")
            Me.LastUpdateFirma = col_date(row, "LastUpdateFirma")
            Me.LastUpdateMobil = col_date(row, "LastUpdateMobil")
            Me.AuftragGUID = col_Str(row, "AuftragGUID")
            Me.AuftragErteiltdurchTel = col_Str(row, "AuftragErteiltdurchTel")
            Me.Objekt = col_Str(row, "Objekt")
            Me.Montagestelle = col_Str(row, "Montagestelle")
            Me.ObjSuchbegriff = col_Str(row, "ObjSuchbegriff")
            Me.ObjName1 = col_Str(row, "ObjName1")
            Me.ObjName2 = col_Str(row, "ObjName2")
            Me.ObjAnrede = col_Str(row, "ObjAnrede")
            Me.ObjName3 = col_Str(row, "ObjName3")
            Me.ObjStrasse = col_Str(row, "ObjStrasse")
            Me.ObjPLZ = col_Str(row, "ObjPLZ")
            Me.ObjOrt = col_Str(row, "ObjOrt")
            Me.ObjAnsprechpartner = col_Str(row, "ObjAnsprechpartner")
            Me.ObjTel1 = col_Str(row, "ObjTel1")
            Me.ObjTel2 = col_Str(row, "ObjTel2")
            Me.ObjTel3 = col_Str(row, "ObjTel3")
            Me.ObjMail = col_Str(row, "ObjMail")
            Me.ObjLaengengrad = col_Str(row, "ObjLaengengrad")
            Me.ObjBreitengrad = col_Str(row, "ObjBreitengrad")
            Me.AnlGUID = col_Str(row, "AnlGUID")
            Me.Nachtext = col_Str(row, "Nachtext")
            Me.Buchungskreis = col_Str(row, "Buchungskreis")

            ' Reached only when every assignment above has run without an exception.
            Me.FillOK = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        ' The returned value equals FillOK, so callers may use either one.
        Return Me.FillOK

    End Function

End Class
