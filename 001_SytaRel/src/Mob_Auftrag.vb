' Converts a mobile order between three forms: a Newtonsoft JObject, the inherited
' Mob_Auftrag_Base fields that the DataSet and DataRow constructors hand to the base class, and a
' DataTable named Auftrag. Mob_Auftrag reads sixty fields from JSON by key with the typed modAf
' jObj_get helpers, then derives Nr from AuftragNr with modAf.ExtractNum. Mob_AuftragDT builds the
' matching table schema in its constructor, and AddRow copies one Mob_Auftrag into a new row. The
' JSON keys, the column names and the AddRow assignments all use the same sixty names, so a field
' added or renamed in one place must change in all three. Errors are caught and passed to
' modSonst.msgError, so callers see failure only as a False result or through the OK and FillOK
' flags.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient

Public Class Mob_Auftrag
    Inherits Mob_Auftrag_Base
    ''' <summary>
    ''' Numeric form of AuftragNr, set by each non-default constructor after the fields are loaded.
    ''' It stays 0 after the parameterless constructor, and it is neither a JSON key nor a table
    ''' column.
    ''' </summary>
    Public Property Nr As Long = 0

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
        ' Runs after the base constructor so that it reads AuftragNr as that constructor left it.
        Nr = modAf.ExtractNum(Me.AuftragNr)
    End Sub
    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
        Nr = modAf.ExtractNum(Me.AuftragNr)
    End Sub

    ''' <summary>
    ''' VB calls the parameterless base constructor before this body. FillFromJObj catches its own
    ''' exceptions, so the Catch here mainly covers ExtractNum.
    ''' </summary>
    Public Sub New(ByRef jObj As Newtonsoft.Json.Linq.JObject)
        Try
            FillFromJObj(jObj)
            ' Runs even when FillFromJObj returned False, so Nr reflects whatever AuftragNr held
            ' when the fill stopped.
            Nr = modAf.ExtractNum(Me.AuftragNr)
        Catch ex As Exception
            Call modSonst.msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies each JSON key into the property of the same name. Each key goes through the typed
    ''' getter that matches its column type in Mob_AuftragDT: string, date, int or bool. Returns
    ''' FillOK, which is True only when every assignment completed.
    ''' </summary>
    Public Function FillFromJObj(ByRef jObj As JObject) As Boolean
        Dim errLoc As String = "Function Mob_Auftrag.FillFromJObj "
        ' Reset first so that a failed fill never keeps a True from an earlier call.
        FillOK = False
        ' Assignments run in order and are not rolled back. If the getter for Datum throws, for
        ' example, AuftragNr, AuftragTyp and NrTempMobil keep their new values, while Datum and
        ' every later field keep their old ones.
        Try
            Me.AuftragNr = modAf.jObj_getStr(jObj, "AuftragNr")
            Me.AuftragTyp = modAf.jObj_getStr(jObj, "AuftragTyp")
            Me.NrTempMobil = modAf.jObj_getStr(jObj, "NrTempMobil")
            ' Six fields are read as dates: Datum, AbgeschlossenDat, StatusDatumZeit,
            ' Wiedervorlage, LastUpdateFirma and LastUpdateMobil. These match the six DateTime
            ' columns.
            Me.Datum = modAf.jObj_getDate(jObj, "Datum")
            Me.AbgeschlossenDat = modAf.jObj_getDate(jObj, "AbgeschlossenDat")
            Me.Kategorie = modAf.jObj_getStr(jObj, "Kategorie")
            Me.Sachbearbeiter = modAf.jObj_getStr(jObj, "Sachbearbeiter")
            Me.SachbearbeiterTel = modAf.jObj_getStr(jObj, "SachbearbeiterTel")
            Me.MitarbNr = modAf.jObj_getStr(jObj, "MitarbNr")
            Me.MitarbText = modAf.jObj_getStr(jObj, "MitarbText")
            Me.Projekt = modAf.jObj_getStr(jObj, "Projekt")
            ' ArtikelTreeID and RptNr are the only integer fields, matching the two Int32 columns.
            Me.ArtikelTreeID = modAf.jObj_getInt(jObj, "ArtikelTreeID")
            Me.AuftragErteiltdurch = modAf.jObj_getStr(jObj, "AuftragErteiltdurch")
            Me.Status = modAf.jObj_getStr(jObj, "Status")
            Me.StatusU = modAf.jObj_getStr(jObj, "StatusU")
            Me.StatusDatumZeit = modAf.jObj_getDate(jObj, "StatusDatumZeit")
            ' KzNotfall is the only boolean field and pairs with the single Boolean column.
            Me.KzNotfall = modAf.jObj_getBool(jObj, "KzNotfall")
            Me.Notiz = modAf.jObj_getStr(jObj, "Notiz")
            Me.AuftragText = modAf.jObj_getStr(jObj, "AuftragText")
            Me.AuftragTextDurchgef = modAf.jObj_getStr(jObj, "AuftragTextDurchgef")
            Me.KdnNr = modAf.jObj_getStr(jObj, "KdnNr")
            Me.KdnName1 = modAf.jObj_getStr(jObj, "KdnName1")
            Me.KdnSuchbegriff = modAf.jObj_getStr(jObj, "KdnSuchbegriff")
            Me.KdnName2 = modAf.jObj_getStr(jObj, "KdnName2")
            Me.KdnName3 = modAf.jObj_getStr(jObj, "KdnName3")
            Me.KdnStrasse = modAf.jObj_getStr(jObj, "KdnStrasse")
            Me.KdnPLZ = modAf.jObj_getStr(jObj, "KdnPLZ")
            Me.KdnOrt = modAf.jObj_getStr(jObj, "KdnOrt")
            Me.KdnAnsprechpartner = modAf.jObj_getStr(jObj, "KdnAnsprechpartner")
            Me.KdnAnrede = modAf.jObj_getStr(jObj, "KdnAnrede")
            Me.KdnTel1 = modAf.jObj_getStr(jObj, "KdnTel1")
            Me.KdnTel2 = modAf.jObj_getStr(jObj, "KdnTel2")
            Me.KdnTel3 = modAf.jObj_getStr(jObj, "KdnTel3")
            Me.KdnMail = modAf.jObj_getStr(jObj, "KdnMail")
            Me.RptNr = modAf.jObj_getInt(jObj, "RptNr")
            Me.Wiedervorlage = modAf.jObj_getDate(jObj, "Wiedervorlage")
            Me.LastUpdateFirma = modAf.jObj_getDate(jObj, "LastUpdateFirma")
            Me.LastUpdateMobil = modAf.jObj_getDate(jObj, "LastUpdateMobil")
            Me.AuftragGUID = modAf.jObj_getStr(jObj, "AuftragGUID")
            Me.AuftragErteiltdurchTel = modAf.jObj_getStr(jObj, "AuftragErteiltdurchTel")
            Me.Objekt = modAf.jObj_getStr(jObj, "Objekt")
            Me.Montagestelle = modAf.jObj_getStr(jObj, "Montagestelle")
            Me.ObjSuchbegriff = modAf.jObj_getStr(jObj, "ObjSuchbegriff")
            Me.ObjName1 = modAf.jObj_getStr(jObj, "ObjName1")
            Me.ObjName2 = modAf.jObj_getStr(jObj, "ObjName2")
            Me.ObjAnrede = modAf.jObj_getStr(jObj, "ObjAnrede")
            Me.ObjName3 = modAf.jObj_getStr(jObj, "ObjName3")
            Me.ObjStrasse = modAf.jObj_getStr(jObj, "ObjStrasse")
            Me.ObjPLZ = modAf.jObj_getStr(jObj, "ObjPLZ")
            Me.ObjOrt = modAf.jObj_getStr(jObj, "ObjOrt")
            Me.ObjAnsprechpartner = modAf.jObj_getStr(jObj, "ObjAnsprechpartner")
            Me.ObjTel1 = modAf.jObj_getStr(jObj, "ObjTel1")
            Me.ObjTel2 = modAf.jObj_getStr(jObj, "ObjTel2")
            Me.ObjTel3 = modAf.jObj_getStr(jObj, "ObjTel3")
            Me.ObjMail = modAf.jObj_getStr(jObj, "ObjMail")
            Me.ObjLaengengrad = modAf.jObj_getStr(jObj, "ObjLaengengrad")
            Me.ObjBreitengrad = modAf.jObj_getStr(jObj, "ObjBreitengrad")
            Me.AnlGUID = modAf.jObj_getStr(jObj, "AnlGUID")
            Me.Nachtext = modAf.jObj_getStr(jObj, "Nachtext")
            Me.Buchungskreis = modAf.jObj_getStr(jObj, "Buchungskreis")
            ' Reached only when all sixty assignments ran without an exception.
            FillOK = True
        Catch ex As Exception
            Call modSonst.msgError(ex, "")
        End Try
        Return FillOK
    End Function
End Class

''' <summary>
''' Holds a DataTable whose columns mirror the Mob_Auftrag fields, so that orders can be collected
''' row by row through AddRow.
''' </summary>
Public Class Mob_AuftragDT
    ''' <summary>
    ''' True only when Create_DataTable succeeded in the constructor, so callers should check it
    ''' before using dt.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Replaced on every Create_DataTable call. If a column add fails, dt keeps only the columns
    ''' added before it.
    ''' </summary>
    Public Property dt As DataTable
    Public Sub New()
        Try
            ' Create_DataTable catches its own exceptions, so a failure shows up as OK = False
            ' rather than reaching this Catch.
            OK = Create_DataTable()
        Catch ex As Exception
            ' mit Fehler weiter machen ...
        End Try
    End Sub
    ''' <summary>
    ''' Builds a new empty table each time it is called, so calling it again drops any rows already
    ''' added through AddRow.
    ''' </summary>
    Public Function Create_DataTable() As Boolean
        Dim errLoc As String = "Function MobAuftragDT.Create "
        Dim ret As Boolean = False
        Try
            ' Column names must match the indexer names used in AddRow. Each column type must
            ' accept the value that AddRow copies from the matching property, otherwise that
            ' assignment throws.
            dt = New DataTable("Auftrag")
            ' Type.GetType with the full System name gives the same Type as GetType(String).
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("AuftragTyp", Type.GetType("System.String"))
            dt.Columns.Add("NrTempMobil", Type.GetType("System.String"))
            dt.Columns.Add("Datum", Type.GetType("System.DateTime"))
            dt.Columns.Add("AbgeschlossenDat", Type.GetType("System.DateTime"))
            dt.Columns.Add("Kategorie", Type.GetType("System.String"))
            dt.Columns.Add("Sachbearbeiter", Type.GetType("System.String"))
            dt.Columns.Add("SachbearbeiterTel", Type.GetType("System.String"))
            dt.Columns.Add("MitarbNr", Type.GetType("System.String"))
            dt.Columns.Add("MitarbText", Type.GetType("System.String"))
            dt.Columns.Add("Projekt", Type.GetType("System.String"))
            dt.Columns.Add("ArtikelTreeID", Type.GetType("System.Int32"))
            dt.Columns.Add("AuftragErteiltdurch", Type.GetType("System.String"))
            dt.Columns.Add("Status", Type.GetType("System.String"))
            dt.Columns.Add("StatusU", Type.GetType("System.String"))
            dt.Columns.Add("StatusDatumZeit", Type.GetType("System.DateTime"))
            dt.Columns.Add("KzNotfall", Type.GetType("System.Boolean"))
            dt.Columns.Add("Notiz", Type.GetType("System.String"))
            dt.Columns.Add("AuftragText", Type.GetType("System.String"))
            dt.Columns.Add("AuftragTextDurchgef", Type.GetType("System.String"))
            dt.Columns.Add("KdnNr", Type.GetType("System.String"))
            dt.Columns.Add("KdnName1", Type.GetType("System.String"))
            dt.Columns.Add("KdnSuchbegriff", Type.GetType("System.String"))
            dt.Columns.Add("KdnName2", Type.GetType("System.String"))
            dt.Columns.Add("KdnName3", Type.GetType("System.String"))
            dt.Columns.Add("KdnStrasse", Type.GetType("System.String"))
            dt.Columns.Add("KdnPLZ", Type.GetType("System.String"))
            dt.Columns.Add("KdnOrt", Type.GetType("System.String"))
            dt.Columns.Add("KdnAnsprechpartner", Type.GetType("System.String"))
            dt.Columns.Add("KdnAnrede", Type.GetType("System.String"))
            dt.Columns.Add("KdnTel1", Type.GetType("System.String"))
            dt.Columns.Add("KdnTel2", Type.GetType("System.String"))
            dt.Columns.Add("KdnTel3", Type.GetType("System.String"))
            dt.Columns.Add("KdnMail", Type.GetType("System.String"))
            ' RptNr is the second of the two Int32 columns, after ArtikelTreeID.
            dt.Columns.Add("RptNr", Type.GetType("System.Int32"))
            dt.Columns.Add("Wiedervorlage", Type.GetType("System.DateTime"))
            dt.Columns.Add("LastUpdateFirma", Type.GetType("System.DateTime"))
            dt.Columns.Add("LastUpdateMobil", Type.GetType("System.DateTime"))
            dt.Columns.Add("AuftragGUID", Type.GetType("System.String"))
            dt.Columns.Add("AuftragErteiltdurchTel", Type.GetType("System.String"))
            dt.Columns.Add("Objekt", Type.GetType("System.String"))
            dt.Columns.Add("Montagestelle", Type.GetType("System.String"))
            dt.Columns.Add("ObjSuchbegriff", Type.GetType("System.String"))
            dt.Columns.Add("ObjName1", Type.GetType("System.String"))
            dt.Columns.Add("ObjName2", Type.GetType("System.String"))
            dt.Columns.Add("ObjAnrede", Type.GetType("System.String"))
            dt.Columns.Add("ObjName3", Type.GetType("System.String"))
            dt.Columns.Add("ObjStrasse", Type.GetType("System.String"))
            dt.Columns.Add("ObjPLZ", Type.GetType("System.String"))
            dt.Columns.Add("ObjOrt", Type.GetType("System.String"))
            dt.Columns.Add("ObjAnsprechpartner", Type.GetType("System.String"))
            dt.Columns.Add("ObjTel1", Type.GetType("System.String"))
            dt.Columns.Add("ObjTel2", Type.GetType("System.String"))
            dt.Columns.Add("ObjTel3", Type.GetType("System.String"))
            dt.Columns.Add("ObjMail", Type.GetType("System.String"))
            dt.Columns.Add("ObjLaengengrad", Type.GetType("System.String"))
            dt.Columns.Add("ObjBreitengrad", Type.GetType("System.String"))
            dt.Columns.Add("AnlGUID", Type.GetType("System.String"))
            dt.Columns.Add("Nachtext", Type.GetType("System.String"))
            dt.Columns.Add("Buchungskreis", Type.GetType("System.String"))

            ' Reached only after all sixty columns were added.
            ret = True
        Catch ex As Exception
            Call modSonst.msgError(ex, "")
        End Try
        ' False when any column add failed, and the constructor stores this value in OK.
        Return ret
    End Function
    ''' <summary>
    ''' Copies one order into a new row of dt and appends it. Returns True only when the row was
    ''' added.
    ''' </summary>
    Public Function AddRow(mobAuftrag As Mob_Auftrag) As Boolean
        Dim errLoc As String = "Function MobAuftragDT.Add "
        Dim ret As Boolean = False
        Try
            ' NewRow gives a row with dt's schema that is not yet in the table. If any assignment
            ' below throws, for example for a column name missing from dt, the row is dropped and
            ' dt is unchanged. If dt is Nothing, this line throws and AddRow returns False.
            Dim newRow As DataRow = Me.dt.NewRow

            ' Nr is not copied into the row.
            newRow("AuftragNr") = mobAuftrag.AuftragNr
            newRow("AuftragTyp") = mobAuftrag.AuftragTyp
            newRow("NrTempMobil") = mobAuftrag.NrTempMobil
            newRow("Datum") = mobAuftrag.Datum
            newRow("AbgeschlossenDat") = mobAuftrag.AbgeschlossenDat
            newRow("Kategorie") = mobAuftrag.Kategorie
            newRow("Sachbearbeiter") = mobAuftrag.Sachbearbeiter
            newRow("SachbearbeiterTel") = mobAuftrag.SachbearbeiterTel
            newRow("MitarbNr") = mobAuftrag.MitarbNr
            newRow("MitarbText") = mobAuftrag.MitarbText
            newRow("Projekt") = mobAuftrag.Projekt
            newRow("ArtikelTreeID") = mobAuftrag.ArtikelTreeID
            newRow("AuftragErteiltdurch") = mobAuftrag.AuftragErteiltdurch
            newRow("Status") = mobAuftrag.Status
            newRow("StatusU") = mobAuftrag.StatusU
            newRow("StatusDatumZeit") = mobAuftrag.StatusDatumZeit
            ' KzNotfall goes into the single Boolean column.
            newRow("KzNotfall") = mobAuftrag.KzNotfall
            newRow("Notiz") = mobAuftrag.Notiz
            newRow("AuftragText") = mobAuftrag.AuftragText
            newRow("AuftragTextDurchgef") = mobAuftrag.AuftragTextDurchgef
            newRow("KdnNr") = mobAuftrag.KdnNr
            newRow("KdnName1") = mobAuftrag.KdnName1
            newRow("KdnSuchbegriff") = mobAuftrag.KdnSuchbegriff
            newRow("KdnName2") = mobAuftrag.KdnName2
            newRow("KdnName3") = mobAuftrag.KdnName3
            newRow("KdnStrasse") = mobAuftrag.KdnStrasse
            newRow("KdnPLZ") = mobAuftrag.KdnPLZ
            newRow("KdnOrt") = mobAuftrag.KdnOrt
            newRow("KdnAnsprechpartner") = mobAuftrag.KdnAnsprechpartner
            newRow("KdnAnrede") = mobAuftrag.KdnAnrede
            newRow("KdnTel1") = mobAuftrag.KdnTel1
            newRow("KdnTel2") = mobAuftrag.KdnTel2
            newRow("KdnTel3") = mobAuftrag.KdnTel3
            newRow("KdnMail") = mobAuftrag.KdnMail
            ' RptNr and ArtikelTreeID must hold values that the Int32 columns accept.
            newRow("RptNr") = mobAuftrag.RptNr
            newRow("Wiedervorlage") = mobAuftrag.Wiedervorlage
            newRow("LastUpdateFirma") = mobAuftrag.LastUpdateFirma
            newRow("LastUpdateMobil") = mobAuftrag.LastUpdateMobil
            newRow("AuftragGUID") = mobAuftrag.AuftragGUID
            newRow("AuftragErteiltdurchTel") = mobAuftrag.AuftragErteiltdurchTel
            newRow("Objekt") = mobAuftrag.Objekt
            newRow("Montagestelle") = mobAuftrag.Montagestelle
            newRow("ObjSuchbegriff") = mobAuftrag.ObjSuchbegriff
            newRow("ObjName1") = mobAuftrag.ObjName1
            newRow("ObjName2") = mobAuftrag.ObjName2
            newRow("ObjAnrede") = mobAuftrag.ObjAnrede
            newRow("ObjName3") = mobAuftrag.ObjName3
            newRow("ObjStrasse") = mobAuftrag.ObjStrasse
            newRow("ObjPLZ") = mobAuftrag.ObjPLZ
            newRow("ObjOrt") = mobAuftrag.ObjOrt
            newRow("ObjAnsprechpartner") = mobAuftrag.ObjAnsprechpartner
            newRow("ObjTel1") = mobAuftrag.ObjTel1
            newRow("ObjTel2") = mobAuftrag.ObjTel2
            newRow("ObjTel3") = mobAuftrag.ObjTel3
            newRow("ObjMail") = mobAuftrag.ObjMail
            newRow("ObjLaengengrad") = mobAuftrag.ObjLaengengrad
            newRow("ObjBreitengrad") = mobAuftrag.ObjBreitengrad
            newRow("AnlGUID") = mobAuftrag.AnlGUID
            newRow("Nachtext") = mobAuftrag.Nachtext
            ' Last of the sixty assignments, in the same order as the columns and the JSON keys.
            ' Keeping that order makes it easy to check the three lists against each other.
            newRow("Buchungskreis") = mobAuftrag.Buchungskreis

            'row hinzufügen
            Me.dt.Rows.Add(newRow)
            ' Set only after Rows.Add, so True means the row is now part of dt.
            ret = True

        Catch ex As Exception
            ' Reports the error without rethrowing, so the caller sees only the False result.
            Call modSonst.msgError(ex, "")
        End Try
        Return ret
    End Function
End Class
