' Holds the fields of one order title and loads them from a DataRow, or from the AuftragTitel
' table of a DataSet, reporting success through FillOK. The constructors hand off to the fill
' methods and ignore their return value, so FillOK is the only sign of whether a constructor's
' load worked. Mob_AuftragTitel derives from this class to add JSON loading.
Imports System.Data
Imports System.Data.SqlClient

Public Class Mob_AuftragTitel_Base
    Public Property FillOK As Boolean = False
    Public Property TitelID As String = ""
    Public Property ParentID As String = ""
    Public Property TitelGUID As String = ""
    Public Property AuftragNr As String = ""
    Public Property Titelart As String = ""
    Public Property TitelNr As String = ""
    Public Property TitelBez As String = ""
    Public Property TitelText As String = ""
    Public Property KzMobilEdit As Boolean = False
    Public Property TitelStatusAbarbeitung As String = ""
    Public Property TitelZusWerte As String = ""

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
        Dim SubName As String = "Sub Mob_AuftragTitel.new "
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
        Dim SubName As String = "Sub Mob_AuftragTitel.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Load into Auftrag 
    ''' </summary>
    ''' <param name="ds">DataSet loaded from AuftragDS</param>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim SubName As String = "Function Mob_AuftragTitel.FillFromDataSet "
        Dim dt As DataTable
        Try
            ' Tables returns Nothing if the DataSet lacks this table. The loop then throws, the
            ' error is logged, and FillOK keeps its earlier value.
            dt = ds.Tables("AuftragTitel")
            ' Each row overwrites every property, so the object keeps the last row's values and
            ' FillOK holds that row's result. An empty table leaves both unchanged.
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
        Dim SubName As String = "Function Mob_AuftragTitel.FillFromDataRow "
        ' Cleared before reading so that a column error leaves FillOK False, while properties
        ' assigned before the failing column keep their new values.
        FillOK = False
        Try
            TitelID = col_Str(row, "TitelID")
            ParentID = col_Str(row, "ParentID")
            TitelGUID = col_Str(row, "TitelGUID")
            AuftragNr = col_Str(row, "AuftragNr")
            Titelart = col_Str(row, "Titelart")
            TitelNr = col_Str(row, "TitelNr")
            TitelBez = col_Str(row, "TitelBez")
            TitelText = col_Str(row, "TitelText")
            KzMobilEdit = col_bool(row, "KzMobilEdit")
            TitelStatusAbarbeitung = col_Str(row, "TitelStatusAbarbeitung")
            TitelZusWerte = col_Str(row, "TitelZusWerte")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return FillOK
    End Function
End Class
