' Holds one record as six text fields, a last-maintenance date and a numbered array of 60 more
' text values, and moves it between a DataRow, a DataSet table named "Anlagen" and a JSON object.
' The DataSet path loops over the rows and hands each one to FillFromDataRow. GetJObj writes the
' same key names that FillFromJObj reads, so a JObject from one instance can fill another. Each
' fill method resets FillOK first and sets it True only after every field was read.
Imports System.Data
Imports Newtonsoft.Json.Linq

Public Class Mob_Anlagen
    ''' <summary>
    ''' Each fill method sets this to False on entry and to True only once all fields were read, so
    ''' it reflects the most recent fill attempt.
    ''' </summary>
    Public Property FillOK As Boolean = False
    Public Property AnlCount As Integer = 60
    ''' <summary>
    ''' The array is sized once from AnlCount's initial value, giving indices 0 to 60. Index 0 is
    ''' never used, and AnlCount must stay at or below 60 because the loops index up to it.
    ''' </summary>
    Public Anl(AnlCount) As String
    Public Property AnlGUID As String = ""
    Public Property AnlKdnNr As String = ""
    Public Property AnlObjekt As String = ""
    Public Property AnlTypeBez As String = ""
    Public Property AnlHinweis As String = ""
    Public Property AnlSpezielles As String = ""
    Public Property AnlLetzteWartung As Date

    Public Sub New()
        Try

        Catch ex As Exception

        End Try
    End Sub
    Public Sub New(ByRef row As DataRow)
        Dim sSub As String = "Sub Mob_Anlagen.new "
        Try
            FillFromDataRow(row)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Public Sub New(ByRef ds As DataSet)
        Dim sSub As String = "Sub Mob_Anlagen.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Public Sub New(ByRef jObj As JObject)
        Try
            FillFromJObj(jObj)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim sFunc As String = "Function Mob_Anlagen.FillFromDataSet "
        FillOK = False
        Try
            ' Tables("Anlagen") returns Nothing when the set has no such table, so reading its
            ' Rows throws, the error is reported and False is returned.
            Dim dt As DataTable = ds.Tables("Anlagen")
            ' Each row overwrites the fields, so the object ends up holding the last row; with no
            ' rows FillOK stays False.
            For Each row As DataRow In dt.Rows
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function
    ''' <summary>
    ''' A failure part way through leaves FillOK False, but fields assigned before the failing
    ''' column keep their new values.
    ''' </summary>
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim sFunc As String = "Function Mob_Anlagen.FillFromDataRow "
        FillOK = False
        Try
            AnlGUID = col_Str(row, "AnlGUID")
            AnlKdnNr = col_Str(row, "AnlKdnNr")
            AnlObjekt = col_Str(row, "AnlObjekt")
            AnlTypeBez = col_Str(row, "AnlTypeBez")
            AnlHinweis = col_Str(row, "AnlHinweis")
            AnlSpezielles = col_Str(row, "AnlSpezielles")
            AnlLetzteWartung = col_date(row, "AnlLetzteWartung")
            ' Column names use two digits, so i = 7 reads column "Anl07" and i = 60 reads "Anl60",
            ' matching the columns that Mob_AnlagenDT creates.
            For i = 1 To AnlCount
                Anl(i) = col_Str(row, "Anl" & Format(i, "00"))
            Next
            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function
    Public Function FillFromJObj(ByRef jObj As JObject) As Boolean
        Dim sFunc As String = "Function Mob_Auftrag.FillFromJObj "
        FillOK = False
        Try
            AnlGUID = jObj_getStr(jObj, "AnlGUID")
            AnlKdnNr = jObj_getStr(jObj, "AnlKdnNr")
            AnlObjekt = jObj_getStr(jObj, "AnlObjekt")
            AnlTypeBez = jObj_getStr(jObj, "AnlTypeBez")
            AnlHinweis = jObj_getStr(jObj, "AnlHinweis")
            AnlSpezielles = jObj_getStr(jObj, "AnlSpezielles")
            AnlLetzteWartung = jObj_getDate(jObj, "AnlLetzteWartung")
            For i = 1 To AnlCount
                Anl(i) = jObj_getStr(jObj, "Anl" & Format(i, "00"))
            Next
            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function
    ''' <summary>
    ''' If an Add throws, the error is reported and the partly built object is still returned,
    ''' holding only the keys added so far.
    ''' </summary>
    Public Function GetJObj() As JObject
        Dim jObj As New JObject
        Try
            jObj.Add("AnlGUID", AnlGUID)
            jObj.Add("AnlKdnNr", AnlKdnNr)
            jObj.Add("AnlObjekt", AnlObjekt)
            jObj.Add("AnlTypeBez", AnlTypeBez)
            jObj.Add("AnlHinweis", AnlHinweis)
            jObj.Add("AnlSpezielles", AnlSpezielles)
            jObj.Add("AnlLetzteWartung", AnlLetzteWartung)
            For i = 1 To AnlCount
                jObj.Add("Anl" & Format(i, "00"), Anl(i))
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
        GetJObj = jObj
    End Function

End Class
