''' <summary>
''' Maps one row of an ArtsetTreeArtset table, with columns ID, ArtsetTreeID and SetNr, onto
''' properties. The subclass only forwards its constructors to Mob_ArtsetTreeArtset_Base. In the
''' base, the row constructor calls FillFromDataRow, and the dataset constructor calls
''' FillFromDataSet, which runs FillFromDataRow once per row. FillOK holds the outcome of the last
''' fill, and exceptions are logged and swallowed rather than rethrown.
''' </summary>
Public Class Mob_ArtsetTreeArtset
    Inherits Global.SytaRel.Mob_ArtsetTreeArtset_Base


    Public Sub New()
    End Sub

    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub

    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
    End Sub

End Class

Public Class Mob_ArtsetTreeArtset_Base
    Public Property FillOK As Boolean = False
    'Feld: ID --> Spaltenname in Datenquelle: ID
    Public Property ID As Int32 = 0
    'Feld: ArtsetTreeID --> Spaltenname in Datenquelle: ArtsetTreeID
    Public Property ArtsetTreeID As Int32 = 0
    'Feld: SetNr --> Spaltenname in Datenquelle: SetNr
    Public Property SetNr As String = ""

    Public Sub New()
        Try


        Catch ex As Exception

        End Try

    End Sub

    Public Sub New(ByRef row As DataRow)
        Dim strFunctionName As String = "Sub Mob_ArtsetTreeArtset.new "
        Try
            ' FillFromDataRow catches its own exceptions, so a bad row shows up as FillOK = False
            ' rather than as an exception here.
            Call FillFromDataRow(row)

        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try
    End Sub

    Public Sub New(ByRef ds As DataSet)
        Dim strFunctionName As String = "Sub Mob_ArtsetTreeArtset.new "
        Try
            Call FillFromDataSet(ds)


        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try
    End Sub

    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strFunctionName As String = "Function Mob_ArtsetTreeArtset.FillFromDataSet "
        Dim dt As DataTable
        Dim row As DataRow

        Try
            dt = ds.Tables("ArtsetTreeArtset")

            ' Each row overwrites the same properties, so the object ends with the last row and
            ' FillOK reports only that row; with three rows where the second fails, FillOK still
            ' ends True. A missing table leaves dt Nothing, so the loop throws and the catch logs
            ' it.
            For Each row In dt.Rows
                FillOK = FillFromDataRow(row)

            Next row


        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return FillOK
    End Function

    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim strFunctionName As String = "Function Mob_ArtsetTreeArtset.FillFromDataRow "
        ' Reset first so a row that throws partway returns False; properties assigned before the
        ' failure keep their new values.
        FillOK = False
        Try

            ID = col_int(row, "ID")
            ArtsetTreeID = col_int(row, "ArtsetTreeID")
            SetNr = col_Str(row, "SetNr")

            FillOK = True


        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return FillOK
    End Function


End Class
