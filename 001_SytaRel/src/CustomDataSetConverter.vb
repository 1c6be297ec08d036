' Serializes a DataSet to a single JSON object for writing only. The columns of the first row of
' table "A" become lowercase string properties, and each row of table "B" becomes an object in a
' "details" array. ReadJson always throws, and CanConvert accepts only the exact DataSet type.
Imports System.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class CustomDataSetConverter
    Inherits JsonConverter

    Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
        Dim cust_ds As DataSet = DirectCast(value, DataSet)

        Dim root As JObject = New JObject()

        Dim master_dt As DataTable = cust_ds.Tables("A")

        For Each col As DataColumn In master_dt.Columns
            ' Only row 0 of table "A" is used, and an empty table makes this index fail. Captions
            ' that match apart from case (such as "Id" and "ID") both map to "id", and JObject.Add
            ' rejects the duplicate.
            root.Add(col.Caption.ToLower, master_dt.Rows(0)(col).ToString)
        Next
        Dim details As JArray = New JArray()
        Dim details_dt As DataTable = cust_ds.Tables("B")
        For Each rw As DataRow In details_dt.Rows
            Dim jObj As JObject = New JObject
            For Each col As DataColumn In details_dt.Columns
                jObj.Add(col.Caption.ToLower, rw(col).ToString)
            Next
            details.Add(jObj)
        Next
        ' This is added after the master columns, so a master column captioned "Details" would
        ' collide with this key.
        root.Add("details", details)
        root.WriteTo(writer)
    End Sub

    Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
        Throw New NotImplementedException()
    End Function

    Public Overrides Function CanConvert(objectType As Type) As Boolean
        Return objectType = GetType(DataSet)
    End Function
End Class
