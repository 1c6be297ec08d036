''' <summary>
''' Adds JSON loading to the order-title entity, whose properties and DataRow/DataSet loading come
''' from Mob_AuftragTitel_Base. It also provides Mob_AuftragTitelDT, which builds an AuftragTitel
''' table and appends entity instances to it as rows. The DataSet and DataRow constructors pass
''' straight to the base. The JObject constructor runs the base's empty constructor first and then
''' fills from JSON. The table's name and column names match those the base class reads, so a table
''' built here can be loaded back into entities.
''' </summary>
Public Class Mob_AuftragTitel
    Inherits Mob_AuftragTitel_Base

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
    End Sub
    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub

    ''' <summary>
    ''' Initiate new Object from jObj (coming from Javascript Mobile)
    ''' </summary>
    ''' <param name="jObj">Newtonsoft JSON Object</param>
    Public Sub New(ByRef jObj As Newtonsoft.Json.Linq.JObject)
        ' MyBase.New() runs implicitly before this block, so all properties start from their
        ' defaults before the JSON values are applied.
        Try
            FillFromJObj(jObj)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same eleven keys that the base reads as columns; KzMobilEdit is the only
    ''' non-string field. FillOK is reset first, so a failure on any key leaves it False while keys
    ''' read earlier keep their new values.
    ''' </summary>
    Public Function FillFromJObj(ByRef jObj As Newtonsoft.Json.Linq.JObject) As Boolean
        Dim SubName As String = "Function Mob_Auftrag.FillFromJObj "
        FillOK = False
        Try
            TitelID = jObj_getStr(jObj, "TitelID")
            ParentID = jObj_getStr(jObj, "ParentID")
            TitelGUID = jObj_getStr(jObj, "TitelGUID")
            AuftragNr = jObj_getStr(jObj, "AuftragNr")
            Titelart = jObj_getStr(jObj, "Titelart")
            TitelNr = jObj_getStr(jObj, "TitelNr")
            TitelBez = jObj_getStr(jObj, "TitelBez")
            TitelText = jObj_getStr(jObj, "TitelText")
            KzMobilEdit = jObj_getBool(jObj, "KzMobilEdit")
            TitelStatusAbarbeitung = jObj_getStr(jObj, "TitelStatusAbarbeitung")
            TitelZusWerte = jObj_getStr(jObj, "TitelZusWerte")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function
End Class
'Zum Abspeichern in DataTable
Public Class Mob_AuftragTitelDT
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
    ''' Defines the table that the base class's FillFromDataSet looks for by name, and each column
    ''' must keep the name used by FillFromDataRow. Calling it again discards the current table and
    ''' its rows.
    ''' </summary>
    Public Function Create_DataTable() As Boolean
        Dim SubName As String = "Function MobAuftragTitelDT.Create "
        Dim RetVal As Boolean = False
        Try
            dt = New DataTable("AuftragTitel")

            dt.Columns.Add("TitelID", Type.GetType("System.String"))
            dt.Columns.Add("ParentID", Type.GetType("System.String"))
            dt.Columns.Add("TitelGUID", Type.GetType("System.String"))
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            dt.Columns.Add("Titelart", Type.GetType("System.String"))
            dt.Columns.Add("TitelNr", Type.GetType("System.String"))
            dt.Columns.Add("TitelBez", Type.GetType("System.String"))
            dt.Columns.Add("TitelText", Type.GetType("System.String"))
            dt.Columns.Add("KzMobilEdit", Type.GetType("System.Boolean"))
            dt.Columns.Add("TitelStatusAbarbeitung", Type.GetType(("System.String")))
            dt.Columns.Add("TitelZusWerte", Type.GetType(("System.String")))

            RetVal = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return RetVal
    End Function

    Public Function AddRow(mobAuftragTitel As Mob_AuftragTitel) As Boolean
        Dim SubName As String = "Function MobAuftragTitelDT.Add "
        Dim RetVal As Boolean = False
        Try
            ' If dt was never created, this fails with a logged exception and returns False. The
            ' row is only added to the table after all eleven fields are set.
            Dim row As DataRow = dt.NewRow

            row.Item("TitelID") = mobAuftragTitel.TitelID
            row.Item("ParentID") = mobAuftragTitel.ParentID
            row.Item("TitelGUID") = mobAuftragTitel.TitelGUID
            row.Item("AuftragNr") = mobAuftragTitel.AuftragNr
            row.Item("Titelart") = mobAuftragTitel.Titelart
            row.Item("TitelNr") = mobAuftragTitel.TitelNr
            row.Item("TitelBez") = mobAuftragTitel.TitelBez
            row.Item("TitelText") = mobAuftragTitel.TitelText
            row.Item("KzMobilEdit") = mobAuftragTitel.KzMobilEdit
            row.Item("TitelStatusAbarbeitung") = mobAuftragTitel.TitelStatusAbarbeitung
            row.Item("TitelZusWerte") = mobAuftragTitel.TitelZusWerte

            dt.Rows.Add(row)
            RetVal = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return RetVal
    End Function

End Class
