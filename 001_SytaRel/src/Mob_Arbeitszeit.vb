' Extends Mob_Arbeitszeit_Base with a JObject constructor and reader, and passes DataSet and
' DataRow input straight to the base constructors. FillFromJObj reads the same key names that
' Mob_ArbeitszeitDT uses as column names.
Imports System.Data
Imports Newtonsoft.Json.Linq

Public Class Mob_Arbeitszeit
    Inherits Mob_Arbeitszeit_Base
    Public Sub New()
    End Sub
    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
    End Sub
    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub
    ''' <summary>
    ''' The parameterless base constructor runs first, implicitly, and then the fields are filled
    ''' from the JSON object.
    ''' </summary>
    Public Sub New(ByRef jObj As JObject)
        Try
            FillFromJObj(jObj)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Public Function FillFromJObj(ByRef jObj As JObject) As Boolean
        Dim sFunc As String = "Function Mob_Auftrag.FillFromJObj "
        ' FillOK is reset first, so a failure on any key leaves it False, while fields read before
        ' that key keep their new values.
        FillOK = False
        Try
            ArbeitszeitGUID = jObj_getStr(jObj, "ArbeitszeitGUID")
            MitarbNr = jObj_getStr(jObj, "MitarbNr")
            VonDatumZeit = jObj_getDate(jObj, "VonDatumZeit")
            BisDatumZeit = jObj_getDate(jObj, "BisDatumZeit")
            ' Pause is read as a date to match its DateTime column, while Stunden is read as a
            ' double.
            Pause = jObj_getDate(jObj, "Pause")
            Stunden = jObj_getdbl(jObj, "Stunden")
            Arbeiten = jObj_getStr(jObj, "Arbeiten")
            LohnartNr = jObj_getStr(jObj, "LohnartNr")
            AuftragNr = jObj_getStr(jObj, "AuftragNr")
            MitarbText = jObj_getStr(jObj, "MitarbText")
            ProjektBez = jObj_getStr(jObj, "ProjektBez")
            Kostenstelle = jObj_getStr(jObj, "Kostenstelle")

            SendenAb = jObj_getDate(jObj, "SendenAb")
            ZuSenden = jObj_getBool(jObj, "ZuSenden")
            SendeDat = jObj_getDate(jObj, "SendeDat")
            UpdateDatumZeit = jObj_getDate(jObj, "UpdateDatumZeit")
            Deleted = jObj_getBool(jObj, "Deleted")
            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function
End Class
