' Converts plant measurement records and plant type definitions between ADO.NET DataRows or
' DataSets, Json.NET JObjects and in-memory objects. Mob_AnlagenMesswerte holds one measurement
' with up to 60 string values. It can be filled from a row, a whole DataSet or a JObject, and
' written back out as a JObject. Mob_AnlagenMesswerteDT builds a DataTable whose name and columns
' match what FillFromDataSet reads, and appends such objects to it as rows. Mob_AnlagenTypen reads
' a type description plus 60 plant-field and 60 measurement-field labels from an "AnlagenTypen"
' table and emits them as JSON. Each slot is named by a prefix plus a two-digit index, so every
' side must use the same naming, and errors go to msgError instead of propagating.
Imports Newtonsoft.Json.Linq

Public Class Mob_AnlagenMesswerte
    ''' <summary>
    ''' Result of the latest fill: FillFromJObj and FillFromDataRow reset it to False first, so it
    ''' is True only if that fill finished without an exception.
    ''' </summary>
    Public Property FillOK As Boolean = False
    ''' <summary>
    ''' Has no As clause, so it is typed Object; it sizes the array below and bounds the loops in
    ''' every fill and export method, so it must not exceed the array's upper bound once the
    ''' instance exists.
    ''' </summary>
    Public Property MesswCount = 60
    ''' <summary>
    ''' Sized from MesswCount when the instance is initialised, giving 61 elements for 60; the
    ''' methods here use indices 1 to MesswCount and never touch element 0.
    ''' </summary>
    Public Messw(MesswCount) As String
    Public Property MesswGUID As String = ""
    Public Property MesswAnlGUID As String = ""
    Public Property MesswDatum As Date
    Public Property MesswBemerkung As String = ""
    Public Property MesswKurzBemerkung As String = ""
    Public Property MesswMitarbeiterNr As String = ""


    ''' <summary>
    ''' Leaves every field at its default, so FillOK stays False until a fill method succeeds.
    ''' </summary>
    Public Sub New()
        Try
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByRef row As DataRow)
        Dim MyFctName As String = "Sub Mob_AnlagenMesswerte.new "
        Try
            FillFromDataRow(row)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    Public Sub New(ByRef jObj As Newtonsoft.Json.Linq.JObject)
        Try
            FillFromJObj(jObj)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    Public Function FillFromJObj(ByRef jObj As Newtonsoft.Json.Linq.JObject) As Boolean
        Dim MyFctName As String = "Function Mob_Auftrag.FillFromJObj "
        ' Cleared before reading so a failure partway through reports False even if an earlier
        ' fill succeeded.
        FillOK = False
        Try

            MesswGUID = jObj_getStr(jObj, "MesswGUID")
            MesswAnlGUID = jObj_getStr(jObj, "MesswAnlGUID")
            MesswDatum = jObj_getDate(jObj, "MesswDatum")
            MesswBemerkung = jObj_getStr(jObj, "MesswBemerkung")
            MesswKurzBemerkung = jObj_getStr(jObj, "MesswKurzBemerkung")
            MesswMitarbeiterNr = jObj_getStr(jObj, "MesswMitarbeiterNr")
            ' Reads keys Messw01 to Messw60; Format with "00" pads the index, e.g. ix = 7 gives
            ' "Messw07", matching the DataTable column names.
            For ix = 1 To MesswCount
                Messw(ix) = jObj_getStr(jObj, "Messw" & Format(ix, "00"))
            Next
            FillOK = True
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return FillOK
    End Function
    Public Sub New(ByRef ds As DataSet)
        Dim MyFctName As String = "Sub Mob_AnlagenMesswerte.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim MyFctName As String = "Function Mob_AnlagenMesswerte.FillFromDataSet "
        Try
            ' If the DataSet has no such table this is Nothing, the loop throws, and the catch
            ' leaves FillOK unchanged.
            Dim dt As DataTable = ds.Tables("AnlagenMesswerte")
            ' Every row overwrites the same fields, so with several rows the object ends up
            ' holding the last one and FillOK reflects only that row; an empty table leaves FillOK
            ' as it was before the call.
            For Each row As DataRow In dt.Rows
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return FillOK
    End Function
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim MyFctName As String = "Function Mob_AnlagenMesswerte.FillFromDataRow "
        FillOK = False
        Try
            MesswGUID = col_Str(row, "MesswGUID")
            MesswAnlGUID = col_Str(row, "MesswAnlGUID")
            MesswDatum = col_date(row, "MesswDatum")
            MesswBemerkung = col_Str(row, "MesswBemerkung")
            MesswKurzBemerkung = col_Str(row, "MesswKurzBemerkung")
            MesswMitarbeiterNr = col_Str(row, "MesswMitarbeiterNr")
            For ix = 1 To MesswCount
                Messw(ix) = col_Str(row, "Messw" & Format(ix, "00"))
            Next
            FillOK = True
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return FillOK

    End Function
    ''' <summary>
    ''' Uses the same keys FillFromJObj reads, so the output can be loaded into a new instance; if
    ''' an Add throws, the partly built object is still returned.
    ''' </summary>
    Public Function GetJObj() As JObject
        Dim jObj As New JObject
        Try
            jObj.Add("MesswGUID", MesswGUID)
            jObj.Add("MesswAnlGUID", MesswAnlGUID)
            ' Added as a Date value, so the JSON carries a date token rather than a preformatted
            ' string.
            jObj.Add("MesswDatum", MesswDatum)
            jObj.Add("MesswBemerkung", MesswBemerkung)
            jObj.Add("MesswKurzBemerkung", MesswKurzBemerkung)
            jObj.Add("MesswMitarbeiterNr", MesswMitarbeiterNr)
            For ix = 1 To MesswCount
                jObj.Add("Messw" & Format(ix, "00"), Messw(ix))
            Next
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return jObj
    End Function
End Class
Public Class Mob_AnlagenMesswerteDT
    ''' <summary>
    ''' Independent of the MesswCount property of Mob_AnlagenMesswerte; AddRow reads Messw(1) to
    ''' Messw(60) of the passed object, so both counts must match the column layout.
    ''' </summary>
    Public Const MesswCount = 60
    Public Property OK As Boolean = False
    Public Property dt As DataTable
    Public Sub New()
        Try
            ' Any failure here leaves OK False and dt possibly Nothing, which makes later AddRow
            ' calls fail.
            OK = Create_DataTable()
        Catch ex As Exception
        End Try
    End Sub
    Public Function Create_DataTable() As Boolean
        Dim MyFctName As String = "Function MobAnlagenMesswerteDT.Create "
        Dim Funktion As Boolean = False
        Try
            ' Table name is the one FillFromDataSet looks up, so a DataSet holding this table can
            ' be read back into Mob_AnlagenMesswerte objects.
            dt = New DataTable("AnlagenMesswerte")
            dt.Columns.Add("MesswGUID", Type.GetType("System.String"))
            dt.Columns.Add("MesswAnlGUID", Type.GetType("System.String"))
            dt.Columns.Add("MesswDatum", Type.GetType("System.DateTime"))
            dt.Columns.Add("MesswBemerkung", Type.GetType("System.String"))
            dt.Columns.Add("MesswKurzBemerkung", Type.GetType("System.String"))
            dt.Columns.Add("MesswMitarbeiterNr", Type.GetType("System.String"))
            For ix = 1 To MesswCount
                dt.Columns.Add("Messw" & Format(ix, "00"), Type.GetType("System.String"))
            Next
            Funktion = True
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return Funktion
    End Function
    ''' <summary>
    ''' Needs Create_DataTable to have succeeded; with dt Nothing, NewRow throws and the method
    ''' returns False.
    ''' </summary>
    Public Function AddRow(ByVal mobAnlagenMesswerte As Mob_AnlagenMesswerte) As Boolean
        Dim MyFctName As String = "Function MobAnlagenMesswerteDT.Add "
        Dim Erfolg As Boolean = False
        Try
            Dim row As DataRow = dt.NewRow()
            row.Item("MesswGUID") = mobAnlagenMesswerte.MesswGUID
            row.Item("MesswAnlGUID") = mobAnlagenMesswerte.MesswAnlGUID
            row.Item("MesswDatum") = mobAnlagenMesswerte.MesswDatum
            row.Item("MesswBemerkung") = mobAnlagenMesswerte.MesswBemerkung
            row.Item("MesswKurzBemerkung") = mobAnlagenMesswerte.MesswKurzBemerkung
            row.Item("MesswMitarbeiterNr") = mobAnlagenMesswerte.MesswMitarbeiterNr
            For ix = 1 To MesswCount
                row.Item("Messw" & Format(ix, "00")) = mobAnlagenMesswerte.Messw(ix)
            Next
            ' The row is attached only after all columns are set, so an exception during the copy
            ' leaves the table unchanged.
            dt.Rows.Add(row)
            Erfolg = True
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return Erfolg
    End Function
End Class
Public Class Mob_AnlagenTypen
    Public Property FillOK As Boolean = False
    Public Property AnlFldCount = 60
    Public Property MesswFldCount = 60
    ''' <summary>
    ''' Like Messw, these arrays get 61 elements, and the methods here fill only indices 1 to 60.
    ''' </summary>
    Public AnlFld(AnlFldCount) As String
    Public MesswFld(MesswFldCount) As String
    Public Property AnlTypeBez As String = ""
    Public Sub New()
        Try
        Catch ex As Exception
        End Try
    End Sub
    Public Sub New(ByRef row As DataRow)
        Dim MyFctName As String = "Sub Mob_AnlagenTypen.new "
        Try
            FillFromDataRow(row)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    Public Sub New(ByRef ds As DataSet)
        Dim MyFctName As String = "Sub Mob_AnlagenTypen.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim MyFctName As String = "Function Mob_AnlagenTypen.FillFromDataSet "
        Try
            ' Same pattern as the measurement class: each row overwrites the fields, so only the
            ' last row remains and FillOK reflects that row.
            Dim dt As DataTable = ds.Tables("AnlagenTypen")
            For Each row As DataRow In dt.Rows
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return FillOK
    End Function
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim MyFctName As String = "Function Mob_AnlagenTypen.FillFromDataRow "
        FillOK = False
        Try
            AnlTypeBez = col_Str(row, "AnlTypeBez")
            ' Column names run AnlFld01 to AnlFld60, then MesswFld01 to MesswFld60, padded by
            ' Format as in the measurement class.
            For ix = 1 To AnlFldCount
                AnlFld(ix) = col_Str(row, "AnlFld" & Format(ix, "00"))
            Next
            For ix = 1 To MesswFldCount
                MesswFld(ix) = col_Str(row, "MesswFld" & Format(ix, "00"))
            Next
            FillOK = True
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return FillOK

    End Function
    ''' <summary>
    ''' Emits AnlTypeBez, then AnlFld01 to AnlFld60, then MesswFld01 to MesswFld60; an exception
    ''' returns whatever has been added so far.
    ''' </summary>
    Public Function GetJObj() As JObject
        Dim jObj As New JObject
        Try
            jObj.Add("AnlTypeBez", AnlTypeBez)
            For ix = 1 To AnlFldCount
                Dim jName As String = "AnlFld" & Format(ix, "00")
                Dim jValue As String = AnlFld(ix)
                jObj.Add(jName, jValue)
            Next
            For ix = 1 To MesswFldCount
                Dim jName As String = "MesswFld" & Format(ix, "00")
                Dim jValue As String = MesswFld(ix)
                jObj.Add(jName, jValue)
            Next
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return jObj
    End Function
    Public Function GetJObj_versuch() As JObject
        Dim jObj As New JObject
        Try
            jObj.Add("AnlTypeBez", AnlTypeBez)
            For ix = 1 To AnlFldCount
                jObj.Add("AnlFld" & Format(ix, "00"), "A" & ix)
            Next
            For ix = 1 To MesswFldCount
                jObj.Add("MesswFld" & Format(ix, "00"), "M" & ix)
            Next
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return jObj
    End Function
    ''' <summary>
    ''' Unlike GetJObj, it serialises only the description and the AnlFld labels, not MesswFld.
    ''' Json.NET's ToString produces indented text, and on an exception the initial value of str is
    ''' returned.
    ''' </summary>
    Function GetJsonStr() As String
        Dim str As String = ""
        Dim jObj As New JObject

        Try
            jObj.Add("AnlTypeBez", AnlTypeBez)
            For ix = 1 To AnlFldCount
                jObj.Add("AnlFld" & Format(ix, "00"), AnlFld(ix))
            Next
            str = jObj.ToString()
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return str
    End Function
End Class
