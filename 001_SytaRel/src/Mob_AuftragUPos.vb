' Builds an order sub-position from a JSON object, a DataRow or a DataSet. The DataRow and DataSet
' paths go through the base class, while FillFromJObj handles the JSON path here. FillFromJObj
' writes every base-class field apart from FillOK and records its success in the inherited FillOK
' flag.
Imports Newtonsoft.Json.Linq

Public Class Mob_AuftragUPos
    Inherits Mob_AuftragUPos_Base


#Region "Constructor"
    Public Sub New()

    End Sub

    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
    End Sub

    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The base parameterless constructor runs implicitly first, so properties start at their
    ''' defaults. FillFromJObj catches its own exceptions, so a bad object shows up as FillOK being
    ''' False rather than as an exception from this constructor.
    ''' </summary>
    Public Sub New(ByRef jObj As JObject)
        Try
            Me.FillFromJObj(jObj)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
#End Region

#Region "JSon"


    Public Function FillFromJObj(ByRef jObj As JObject) As Boolean
        Dim sFunktion As String = "Function Mob_Auftrag.FillFromJObj "
        ' Reset first so a failed fill reports False even if an earlier fill on this object
        ' succeeded. Fields set before the failing key keep their new values.
        FillOK = False
        Try
            Me.PosID = jObj_getInt(jObj, "PosID")
            Me.ParentGUID = jObj_getStr(jObj, "ParentGUID")
            Me.PosGUID = jObj_getStr(jObj, "PosGUID")

            Me.AuftragNr = jObj_getStr(jObj, "AuftragNr")
            Me.TitelID = jObj_getStr(jObj, "TitelID")
            Me.PosIDFirma = jObj_getInt(jObj, "PosIDFirma")
            Me.PosNrInt = jObj_getInt(jObj, "PosNrInt")
            Me.PosNr = jObj_getStr(jObj, "PosNr")
            Me.PosArt = jObj_getStr(jObj, "PosArt")
            Me.IdentNr = jObj_getStr(jObj, "IdentNr")
            Me.Kurztext = jObj_getStr(jObj, "Kurztext")
            Me.Langtext = jObj_getStr(jObj, "Langtext")
            Me.VPE = jObj_getdbl(jObj, "VPE")
            ' The JSON key is ME but the property is pME, and the DataTable column also uses ME.
            Me.pME = jObj_getStr(jObj, "ME")
            Me.Menge = jObj_getdbl(jObj, "Menge")
            Me.EK = jObj_getdbl(jObj, "EK")
            Me.Aufschlag = jObj_getdbl(jObj, "Aufschlag")
            Me.VK = jObj_getdbl(jObj, "VK")
            Me.KzGesperrt = jObj_getBool(jObj, "KzGesperrt")
            Me.FormelID = jObj_getInt(jObj, "FormelID")
            Me.a = jObj_getdbl(jObj, "a")
            Me.b = jObj_getdbl(jObj, "b")
            Me.c = jObj_getdbl(jObj, "c")
            Me.d = jObj_getdbl(jObj, "d")
            Me.Zeile = jObj_getStr(jObj, "Zeile")
            Me.WerkzeugNr = jObj_getStr(jObj, "WerkzeugNr")
            Me.PosZusWerte = jObj_getStr(jObj, "PosZusWerte")
            Me.PosStatusAbarbeitung = jObj_getStr(jObj, "PosStatusAbarbeitung")

            FillOK = True

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function

#End Region


End Class
