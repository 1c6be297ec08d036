' Turns one order position received as a JSON object into a Mob_AuftragPos, adding a JSON reader
' to the DataRow and DataSet loading inherited from Mob_AuftragPos_Base. The DataRow and DataSet
' constructors only pass their argument on to the base constructors. The JObject constructor runs
' FillFromJObj, and its FillOK flag tells the caller whether every field was read.
Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports MySql.Data.MySqlClient

Public Class Mob_AuftragPos
    Inherits Mob_AuftragPos_Base

    Public Sub New()

    End Sub

    Public Sub New(ByRef ds As System.Data.DataSet)
        MyBase.New(ds)
    End Sub

    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' The base parameterless constructor runs implicitly first, so every property starts at its
    ''' declared default before FillFromJObj overwrites it. A failed fill is reported only through
    ''' FillOK and is not thrown to the caller.
    ''' </summary>
    Public Sub New(ByRef jObj As JObject)

        Try

            FillFromJObj(jObj)

        Catch ex As Exception
            msgError(ex)
        End Try

    End Sub

    Public Function FillFromJObj(ByRef jObj As JObject) As Boolean

        Dim METHODE As String = "Function Mob_Auftrag.FillFromJObj "
        ' Cleared before reading, so a repeated call that fails part way reports False even after
        ' an earlier success. Properties assigned before the failure keep their new values, and
        ' later ones keep their previous values.
        FillOK = False

        Try
            With Me

                ' PosiD is filled only on this path, because the base FillFromDataRow does not
                ' read it and Mob_AuftragPosDT has no column for it.
                Me.PosiD = jObj_getInt(jObj, "PosID")
                Me.PosIDFirma = jObj_getInt(jObj, "PosIDFirma")
                Me.PosGUID = jObj_getStr(jObj, "PosGUID")
                Me.AuftragNr = jObj_getStr(jObj, "AuftragNr")
                Me.TitelID = jObj_getStr(jObj, "TitelID")
                Me.TitelGUID = jObj_getStr(jObj, "TitelGUID")
                Me.PosIDFirma = jObj_getInt(jObj, "PosIDFirma")
                Me.PosNrInt = jObj_getInt(jObj, "PosNrInt")
                Me.PosNr = jObj_getStr(jObj, "PosNr")
                Me.PosArt = jObj_getStr(jObj, "PosArt")
                Me.IdentNr = jObj_getStr(jObj, "IdentNr")
                Me.Kurztext = jObj_getStr(jObj, "Kurztext")
                Me.Langtext = jObj_getStr(jObj, "Langtext")
                Me.VPE = jObj_getdbl(jObj, "VPE")
                ' The JSON key is ME but the property is pME, matching the ME column used on the
                ' DataRow path.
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

                Me.FillOK = True

            End With

        Catch ex As Exception
            msgError(ex)
        End Try

        Return FillOK

    End Function
End Class
