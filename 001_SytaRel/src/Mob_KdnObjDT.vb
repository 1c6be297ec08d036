' Builds an in-memory DataTable named "KdnObj" whose nineteen string columns carry the same names
' as the properties of Mob_KdnObj, and appends one row for each Mob_KdnObj passed to AddRow. The
' table name and column names match what Mob_KdnObj.FillFromDataSet and FillFromDataRow look up.
' Once placed in a DataSet, a table built here can be read back into Mob_KdnObj objects. The
' constructor creates the table, so AddRow can be called right after construction when OK is True.
Imports System.Data

Public Class Mob_KdnObjDT


    ''' <summary>
    ''' Records whether the constructor's call to Create_DataTable succeeded. It is not updated by
    ''' AddRow or by later calls to Create_DataTable, which return their result through a local
    ''' variable.
    ''' </summary>
    Public Property OK As Boolean = False

    Public Property dt As DataTable

    Public Sub New()

        Try
            OK = Create_DataTable()
        Catch ex As Exception

        End Try

    End Sub


    Public Function Create_DataTable() As Boolean
        Dim strFktName As String = "Function MobKdnObjDT.Create "
        Dim OK As Boolean = False

        Try

            ' Each call replaces dt with a new empty table, so calling this again after AddRow
            ' discards the rows added so far.
            dt = New DataTable("KdnObj")

            dt.Columns.Add("ObjKdnNr", Type.GetType("System.String"))
            dt.Columns.Add("Objekt", Type.GetType("System.String"))
            dt.Columns.Add("ObjSuchbegriff", Type.GetType("System.String"))
            dt.Columns.Add("ObjAnrede", Type.GetType("System.String"))
            dt.Columns.Add("ObjName1", Type.GetType("System.String"))
            dt.Columns.Add("ObjName2", Type.GetType("System.String"))
            dt.Columns.Add("ObjName3", Type.GetType("System.String"))
            dt.Columns.Add("ObjStrasse", Type.GetType("System.String"))
            dt.Columns.Add("ObjPLZ", Type.GetType("System.String"))
            dt.Columns.Add("ObjOrt", Type.GetType("System.String"))
            dt.Columns.Add("ObjAnsprechpartner", Type.GetType("System.String"))
            dt.Columns.Add("ObjTel1", Type.GetType("System.String"))
            dt.Columns.Add("ObjTel2", Type.GetType("System.String"))
            dt.Columns.Add("ObjTel3", Type.GetType("System.String"))
            dt.Columns.Add("ObjMail", Type.GetType("System.String"))
            dt.Columns.Add("ObjBemerkungen", Type.GetType("System.String"))
            dt.Columns.Add("ObjHinweis", Type.GetType("System.String"))
            dt.Columns.Add("ObjBreitengrad", Type.GetType("System.String"))
            dt.Columns.Add("ObjLaengengrad", Type.GetType("System.String"))

            OK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return OK

    End Function

    Public Function AddRow(mobKdnObj As Mob_KdnObj) As Boolean
        Dim strFktName As String = "Function MobKdnObjDT.Add "
        Dim OK As Boolean = False

        Try
            ' NewRow gives a row shaped by dt's columns that is not yet part of the table. It is
            ' added only after every column is set, so an exception partway through leaves dt's
            ' rows unchanged.
            Dim drKdnObj As DataRow = dt.NewRow()
            ' The properties of Mob_KdnObj default to an empty string, so fields never assigned on
            ' the object are stored as an empty string.
            drKdnObj.Item("ObjKdnNr") = mobKdnObj.ObjKdnNr
            drKdnObj.Item("Objekt") = mobKdnObj.Objekt
            drKdnObj.Item("ObjSuchbegriff") = mobKdnObj.ObjSuchbegriff
            drKdnObj.Item("ObjAnrede") = mobKdnObj.ObjAnrede
            drKdnObj.Item("ObjName1") = mobKdnObj.ObjName1
            drKdnObj.Item("ObjName2") = mobKdnObj.ObjName2
            drKdnObj.Item("ObjName3") = mobKdnObj.ObjName3
            drKdnObj.Item("ObjStrasse") = mobKdnObj.ObjStrasse
            drKdnObj.Item("ObjPLZ") = mobKdnObj.ObjPLZ
            drKdnObj.Item("ObjOrt") = mobKdnObj.ObjOrt
            drKdnObj.Item("ObjAnsprechpartner") = mobKdnObj.ObjAnsprechpartner
            drKdnObj.Item("ObjTel1") = mobKdnObj.ObjTel1
            drKdnObj.Item("ObjTel2") = mobKdnObj.ObjTel2
            drKdnObj.Item("ObjTel3") = mobKdnObj.ObjTel3
            drKdnObj.Item("ObjMail") = mobKdnObj.ObjMail
            drKdnObj.Item("ObjBemerkungen") = mobKdnObj.ObjBemerkungen
            drKdnObj.Item("ObjHinweis") = mobKdnObj.ObjHinweis
            drKdnObj.Item("ObjBreitengrad") = mobKdnObj.ObjBreitengrad
            drKdnObj.Item("ObjLaengengrad") = mobKdnObj.ObjLaengengrad

            dt.Rows.Add(drKdnObj)

            OK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return OK

    End Function

End Class
