' Maps one order-position material record between typed properties and two sources, a JSON object
' or a DataRow (directly or from a DataSet table named "AuftragPosAufschlag"), and builds that
' same table shape back from objects. Each constructor resets every property to zero or empty and
' then hands off to one Fill method. Errors are reported through msgError and leave FillOK False
' instead of escaping the constructor. Mob_AuftragPosAufschlagDT creates a table whose name and
' columns match what FillFromDataSet and FillFromDataRow read, so rows added with AddRow can be
' read back once the table sits in a DataSet.
Imports Newtonsoft.Json.Linq

Public Class Mob_AuftragPosAufschlag
    ''' <summary>
    ''' True only after the most recent Fill call read every field without an exception;
    ''' constructors catch errors, so callers must check this flag rather than rely on an exception.
    ''' </summary>
    Public Property FillOK As Boolean
    Public Property PosAufschlagID As Integer
    Public Property PosGUID As String
    Public Property AuftragNr As String
    Public Property AufschlagNr As String
    Public Property Text As String
    Public Property Aufschlagsatz As Double
    Public Property Aufschlag As Double

    Sub New()
        FillOK = False
        PosAufschlagID = 0
        PosGUID = ""
        AuftragNr = ""
        AufschlagNr = ""
        Text = ""
        Aufschlagsatz = 0
        Aufschlag = 0


        Try
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Defaults are set first, so if the row read fails partway, fields read before the failure
    ''' keep their row values and the rest keep these defaults.
    ''' </summary>
    Sub New(ByRef row As DataRow)
        FillOK = False
        PosAufschlagID = 0
        PosGUID = ""
        AuftragNr = ""
        AufschlagNr = ""
        Text = ""
        Aufschlagsatz = 0
        Aufschlag = 0

        Dim sSub As String = "Sub Mob_AuftragPosAufschlag.new "
        Try
            FillFromDataRow(row)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' If the DataSet holds no rows in the expected table, FillOK stays at the False set here.
    ''' </summary>
    Sub New(ByRef ds As DataSet)
        FillOK = False
        PosAufschlagID = 0
        PosGUID = ""
        AuftragNr = ""
        AufschlagNr = ""
        Text = ""
        Aufschlagsatz = 0
        Aufschlag = 0


        Dim sSub As String = "Sub Mob_AuftragPosAufschlag.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Sub New(ByRef jObj As JObject)
        FillOK = False
        PosAufschlagID = 0
        PosGUID = ""
        AuftragNr = ""
        AufschlagNr = ""
        Text = ""
        Aufschlagsatz = 0
        Aufschlag = 0


        Try
            FillFromJObj(jObj)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' FillOK is cleared before reading so that a failure on any key leaves it False even after an
    ''' earlier successful fill; properties assigned before the failing key keep their new values.
    ''' </summary>
    Public Function FillFromJObj(ByRef jObj As JObject) As Boolean
        Dim sFunc As String = "Function Mob_Auftrag.FillFromJObj "
        FillOK = False

        Try
            PosAufschlagID = jObj_getInt(jObj, "PosAufschlagID")
            PosGUID = jObj_getStr(jObj, "PosGUID")
            AuftragNr = jObj_getStr(jObj, "AuftragNr")
            AufschlagNr = jObj_getStr(jObj, "AufschlagNr")
            Text = jObj_getStr(jObj, "Text")
            Aufschlagsatz = jObj_getdbl(jObj, "Aufschlagsatz")
            Aufschlag = jObj_getdbl(jObj, "Aufschlag")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function
    ''' <summary>
    ''' Each row of the table is read into this same object in turn, so afterwards the properties
    ''' hold the last row and FillOK reflects only that row: with three rows where only the second
    ''' fails, FillOK ends True. With zero rows the loop never runs and FillOK keeps its previous
    ''' value.
    ''' </summary>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim sFunc As String = "Function Mob_AuftragPosAufschlag.FillFromDataSet "
        Dim dt As DataTable
        Dim row As DataRow

        Try
            ' The name lookup returns Nothing for an unknown table, so a missing table throws at
            ' dt.Rows below and is reported through msgError.
            dt = ds.Tables("AuftragPosAufschlag")

            For Each row In dt.Rows
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function
    ''' <summary>
    ''' Unlike FillFromJObj, FillOK is not cleared up front; the catch sets it False, giving the
    ''' same outcome on failure.
    ''' </summary>
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim sFunc As String = "Function Mob_AuftragPosAufschlag.FillFromDataRow "


        Try
            PosAufschlagID = col_int(row, "PosAufschlagID")
            PosGUID = col_Str(row, "PosGUID")
            AuftragNr = col_Str(row, "AuftragNr")
            AufschlagNr = col_Str(row, "AufschlagNr")
            Text = col_Str(row, "Text")
            Aufschlagsatz = col_dbl(row, "Aufschlagsatz")
            Aufschlag = col_dbl(row, "Aufschlag")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
            FillOK = False
        End Try

        Return FillOK
    End Function
End Class
''' <summary>
''' Owns a DataTable built at construction; OK records whether creation succeeded, and if it failed
''' dt stays Nothing so every AddRow call returns False.
''' </summary>
Public Class Mob_AuftragPosAufschlagDT
    Public Property OK As Boolean
    Public Property dt As DataTable
    Sub New()
        OK = False
        Try
            OK = Create_DataTable()
        Catch ex As Exception
        End Try
    End Sub
    Public Function Create_DataTable() As Boolean
        Dim sFunc As String = "Function MobAuftragPosAufschlagDT.Create "
        Dim b As Boolean = False
        Dim row As DataRow

        Try

            ' The table name must stay "AuftragPosAufschlag" because FillFromDataSet looks the
            ' table up by exactly this name.
            dt = New DataTable("AuftragPosAufschlag")

            dt.Columns.Add("PosAufschlagID", Type.GetType("System.Int32"))
            dt.Columns.Add("PosGUID", Type.GetType("System.String"))
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("AufschlagNr", Type.GetType("System.String"))
            dt.Columns.Add("Text", Type.GetType("System.String"))
            dt.Columns.Add("Aufschlagsatz", Type.GetType("System.Double"))
            dt.Columns.Add("Aufschlag", Type.GetType("System.Double"))
            b = True
        Catch ex As Exception
            msgError(ex, "")
        End Try


        Return b
    End Function
    ''' <summary>
    ''' Copies each property into a new row under the column names created in Create_DataTable and
    ''' appends it; renaming a column on only one side makes the row assignment throw, which is
    ''' reported and returns False with no row added.
    ''' </summary>
    Public Function AddRow(ByVal mobAuftragPosAufschlag As Mob_AuftragPosAufschlag) As Boolean
        Dim sFunc As String = "Function MobAuftragPosAufschlagDT.Add "
        Dim b As Boolean = False

        Dim dtr As DataRow

        Try

            dtr = dt.NewRow
            dtr("PosAufschlagID") = mobAuftragPosAufschlag.PosAufschlagID
            dtr("PosGUID") = mobAuftragPosAufschlag.PosGUID
            dtr("AuftragNr") = mobAuftragPosAufschlag.AuftragNr
            dtr("AufschlagNr") = mobAuftragPosAufschlag.AufschlagNr
            dtr("Text") = mobAuftragPosAufschlag.Text
            dtr("Aufschlagsatz") = mobAuftragPosAufschlag.Aufschlagsatz
            dtr("Aufschlag") = mobAuftragPosAufschlag.Aufschlag

            dt.Rows.Add(dtr)
            b = True

        Catch ex As Exception
            msgError(ex, "")
        End Try


        Return b
    End Function

End Class
