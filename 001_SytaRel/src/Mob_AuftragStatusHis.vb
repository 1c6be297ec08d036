' Holds one status-history entry of an order and moves it between three shapes: a JSON object from
' the mobile client, a DataRow or a DataSet table named AuftragStatusHis, and a DataTable.
' Mob_AuftragStatusHis is filled through its constructors, which hand off to the FillFrom methods
' and report success only through FillOK. Mob_AuftragStatusHisDT builds a table with the same name
' and column names that FillFromDataSet and FillFromDataRow read. Rows written by AddRow can
' therefore be loaded again with the entity's own methods.
Imports System.Data.SqlClient
Imports System.Data
Imports Newtonsoft.Json.Linq

Public Class Mob_AuftragStatusHis
    ''' <summary>
    ''' Set by each FillFrom method. The constructors discard the Boolean those methods return, so
    ''' callers must check this flag after construction to learn whether filling worked.
    ''' </summary>
    Public Property FillOK As Boolean = False
    Public Property GUID As String = ""
    Public Property Status As String = ""
    Public Property StatusU As String = ""
    ''' <summary>
    ''' Left unset, the Date properties hold Date's default value (MinValue), and AddRow writes that
    ''' value into the table as it is rather than as DBNull.
    ''' </summary>
    Public Property StatusDatumZeit As Date
    Public Property Sachbearbeiter As String = ""
    Public Property StatusBemerkungen As String = ""
    Public Property Wiedervorlage As Date
    Public Property Kategorie As String = ""
    Public Property AuftragNr As String = ""

    ''' <summary>
    ''' Initiate new Object from Scratch
    ''' </summary>
    Sub New()
        Try
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Initiate new Object from Single Datarow 
    ''' </summary>
    ''' <param name="row">Single Datarow</param>
    Sub New(ByRef row As DataRow)
        Dim SubName As String = "Sub MobAuftrag_StatusHis.new "
        Try
            FillFromDataRow(row)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Initiate new Object from AuftragDataSet (1 Schema with Details)
    ''' </summary>
    ''' <param name="ds">DataSet loaded from AuftragDS</param>
    Sub New(ByRef ds As DataSet)
        Dim SubName As String = "Sub MobAuftragStatusHis.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Initiate new Object from jObj (coming from Javascript Mobile)
    ''' </summary>
    ''' <param name="jObj">Newtonsoft JSON Object</param>
    Sub New(ByRef jObj As Newtonsoft.Json.Linq.JObject)
        Try
            FillFromJObj(jObj)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Public Function FillFromJObj(ByRef jObj As Newtonsoft.Json.Linq.JObject) As Boolean
        Dim SubName As String = "Function Mob_Auftrag.FillFromJObj "
        ' Reset first so that an exception part way through leaves FillOK False, although
        ' properties read before the failure keep their new values.
        FillOK = False
        Try
            GUID = jObj_getStr(jObj, "GUID")
            Status = jObj_getStr(jObj, "Status")
            StatusU = jObj_getStr(jObj, "StatusU")
            StatusDatumZeit = jObj_getDate(jObj, "StatusDatumZeit")
            Sachbearbeiter = jObj_getStr(jObj, "Sachbearbeiter")
            StatusBemerkungen = jObj_getStr(jObj, "StatusBemerkungen")
            Wiedervorlage = jObj_getDate(jObj, "Wiedervorlage")
            Kategorie = jObj_getStr(jObj, "Kategorie")
            AuftragNr = jObj_getStr(jObj, "AuftragNr")
            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function
    ' Ende ByJSon


    ''' <summary>
    ''' Load into Auftrag 
    ''' </summary>
    ''' <param name="ds">DataSet loaded from AuftragDS</param>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim SubName As String = "Function MobAuftragStatusHis.FillFromDataSet "
        Dim dt As DataTable
        Try
            ' Tables(name) returns Nothing when the DataSet has no such table. The For Each then
            ' throws, the handler logs it, and FillOK keeps whatever value it had before.
            dt = ds.Tables("AuftragStatusHis")
            ' Every row overwrites all properties, so the object ends up with the last row's
            ' values and FillOK reflects only the last row. With an empty table nothing changes
            ' and FillOK is returned unchanged.
            For Each row As DataRow In dt.Rows
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function


    ''' <summary>
    ''' Load into Auftrag 
    ''' </summary>
    ''' <param name="row">Single Datarow</param>
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim SubName As String = "Function MobAuftragStatusHis.FillFromDataRow "
        ' Unlike FillFromJObj, FillOK is not cleared up front but set False in the handler, which
        ' gives the same result for a single call.
        Try
            GUID = col_Str(row, "GUID")
            Status = col_Str(row, "Status")
            StatusU = col_Str(row, "StatusU")
            StatusDatumZeit = col_date(row, "StatusDatumZeit")
            Sachbearbeiter = col_Str(row, "Sachbearbeiter")
            StatusBemerkungen = col_Str(row, "StatusBemerkungen")
            Wiedervorlage = col_date(row, "Wiedervorlage")
            Kategorie = col_Str(row, "Kategorie")
            AuftragNr = col_Str(row, "AuftragNr")
            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
            FillOK = False
        End Try
        Return FillOK
    End Function
End Class

Public Class Mob_AuftragStatusHisDT
    Public Property OK As Boolean = False
    Public Property dt As DataTable
    'Empty Table
    Sub New()
        Try
            OK = Create_DataTable()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The table name and column names must match what FillFromDataSet and FillFromDataRow look up,
    ''' or loading breaks. Calling this again replaces dt with a new, empty table and drops any rows
    ''' already added.
    ''' </summary>
    Public Function Create_DataTable() As Boolean
        Dim SubName As String = "Function MobAuftragStatusHisDT.Create "
        Dim RetVal As Boolean = False
        Try
            dt = New DataTable("AuftragStatusHis")


            dt.Columns.Add("GUID", Type.GetType("System.String"))
            dt.Columns.Add("Status", Type.GetType("System.String"))
            dt.Columns.Add("StatusU", Type.GetType("System.String"))
            dt.Columns.Add("StatusDatumZeit", Type.GetType("System.DateTime"))
            dt.Columns.Add("Sachbearbeiter", Type.GetType("System.String"))
            dt.Columns.Add("StatusBemerkungen", Type.GetType("System.String"))
            dt.Columns.Add("Wiedervorlage", Type.GetType("System.DateTime"))
            dt.Columns.Add("Kategorie", Type.GetType("System.String"))
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            
            RetVal = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return RetVal
    End Function

    Public Function AddRow(mobAuftragStatusHis As Mob_AuftragStatusHis) As Boolean
        Dim SubName As String = "Function MobAuftragStatusHisDT.Add "
        Dim RetVal As Boolean = False
        Try
            ' NewRow needs dt from Create_DataTable. If dt was never built, the exception is
            ' logged and False is returned without adding a row.
            Dim row As DataRow = dt.NewRow

            row.Item("GUID") = mobAuftragStatusHis.GUID
            row.Item("Status") = mobAuftragStatusHis.Status
            row.Item("StatusU") = mobAuftragStatusHis.StatusU
            row.Item("StatusDatumZeit") = mobAuftragStatusHis.StatusDatumZeit
            row.Item("Sachbearbeiter") = mobAuftragStatusHis.Sachbearbeiter
            row.Item("StatusBemerkungen") = mobAuftragStatusHis.StatusBemerkungen
            row.Item("Wiedervorlage") = mobAuftragStatusHis.Wiedervorlage
            row.Item("Kategorie") = mobAuftragStatusHis.Kategorie
            row.Item("AuftragNr") = mobAuftragStatusHis.AuftragNr

            ' The row only becomes part of the table here, so an exception in the assignments
            ' above leaves the table unchanged.
            dt.Rows.Add(row)
            RetVal = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return RetVal
    End Function

End Class
