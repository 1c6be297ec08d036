' Holds one customer-object record as nineteen string properties whose names match the columns of
' a "KdnObj" table, and loads them from that table. The DataRow and DataSet constructors hand off
' to FillFromDataRow and FillFromDataSet, and the DataSet path calls the DataRow path once for
' each row. Exceptions inside these methods go to msgError and are not passed to the caller, so
' callers check FillOK or the returned Boolean to learn whether loading worked.
Imports System.Data

Public Class Mob_KdnObj

    ''' <summary>
    ''' True only after the most recent FillFromDataRow call assigned all nineteen columns without
    ''' an exception, and False on a new object and after a failed row.
    ''' </summary>
    Public Property FillOK As Boolean = False

    Property ObjKdnNr As String = ""

    Property Objekt As String = ""

    Property ObjSuchbegriff As String = ""

    Property ObjAnrede As String = ""

    Property ObjName1 As String = ""

    Property ObjName2 As String = ""

    Property ObjName3 As String = ""

    Property ObjStrasse As String = ""

    Property ObjPLZ As String = ""

    Property ObjOrt As String = ""

    Property ObjAnsprechpartner As String = ""

    Property ObjTel1 As String = ""

    Property ObjTel2 As String = ""

    Property ObjTel3 As String = ""

    Property ObjMail As String = ""

    Property ObjBemerkungen As String = ""

    Property ObjHinweis As String = ""

    Property ObjBreitengrad As String = ""

    Property ObjLaengengrad As String = ""


    ''' <summary>
    ''' Leaves every property at its empty-string default and FillOK False, so the object can be
    ''' filled later by calling either Fill method.
    ''' </summary>
    Public Sub New()

        Try


        Catch ex As Exception

        End Try

    End Sub

    Public Sub New(ByRef row As DataRow)
        Dim strFktName As String = "Sub Mob_Anlagen.new "

        Try
            FillFromDataRow(row)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    Public Sub New(ByRef ds As DataSet)
        Dim strFktName As String = "Sub Mob_Anlagen.new "

        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub
    ''' <summary>
    ''' Reads the "KdnObj" table. Each row overwrites the same properties, so after several rows
    ''' only the last row's values remain, and FillOK reflects that row alone. An empty table leaves
    ''' FillOK unchanged.
    ''' </summary>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strFktName As String = "Function Mob_Anlagen.FillFromDataSet "

        Try
            ' The table is looked up by name, so a DataSet without a "KdnObj" table yields Nothing
            ' here and the loop below throws into the Catch, leaving FillOK at its prior value.
            Dim dt As DataTable = ds.Tables("KdnObj")

            For Each row As DataRow In dt.Rows
                FillOK = FillFromDataRow(row)
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK

    End Function

    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim strFktName As String = "Function Mob_Anlagen.FillFromDataRow "

        ' FillOK is cleared before the Try so that a failure on any column returns False.
        ' Properties assigned before the failing column keep their new values, while later ones
        ' keep their old ones.
        FillOK = False
        Try
            ObjKdnNr = col_Str(row, "ObjKdnNr")
            Objekt = col_Str(row, "Objekt")
            ObjSuchbegriff = col_Str(row, "ObjSuchbegriff")
            ObjAnrede = col_Str(row, "ObjAnrede")
            ObjName1 = col_Str(row, "ObjName1")
            ObjName2 = col_Str(row, "ObjName2")
            ObjName3 = col_Str(row, "ObjName3")
            ObjStrasse = col_Str(row, "ObjStrasse")
            ObjPLZ = col_Str(row, "ObjPLZ")
            ObjOrt = col_Str(row, "ObjOrt")
            ObjAnsprechpartner = col_Str(row, "ObjAnsprechpartner")
            ObjTel1 = col_Str(row, "ObjTel1")
            ObjTel2 = col_Str(row, "ObjTel2")
            ObjTel3 = col_Str(row, "ObjTel3")
            ObjMail = col_Str(row, "ObjMail")
            ObjBemerkungen = col_Str(row, "ObjBemerkungen")
            ObjHinweis = col_Str(row, "ObjHinweis")
            ObjBreitengrad = col_Str(row, "ObjBreitengrad")
            ObjLaengengrad = col_Str(row, "ObjLaengengrad")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function

End Class
