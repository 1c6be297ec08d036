''' <summary>
''' Fills an ID/ParentID/Text record from one DataRow or from the "ArtsetTree" table of a DataSet,
''' logging exceptions through WriteErrorLog and cWSLog instead of throwing. Both constructors hand
''' off to the matching fill method and discard its result, so FillOK is the only success signal.
''' FillFromDataSet calls FillFromDataRow once per row, and each call overwrites the three values.
''' </summary>
Public Class Mob_ArtsetTree_Base
    '-----------------------------------------------------------------------------------
    Public Property FillOK() As Boolean = False
    Public Property ID As Integer = 0
    Public Property ParentID As Integer = 0
    Public Property Text As String = ""
    '-----------------------------------------------------------------------------------
    Public Sub New() ' empty constructor
        Try
            ' init class variables
        Catch ex As Exception

        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Sub New(ByRef row As DataRow) ' constructor with row
        Dim strErrLoc As String = "Sub Mob_ArtsetTree.new "
        Try
            'init class variables
            FillFromDataRow(row)
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog(, strErrLoc, , 1, ex.Message, ex.StackTrace)
        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Sub New(ByRef ds As DataSet) ' constructor with ds
        Dim strErrLoc As String = "Sub Mob_ArtsetTree.new "
        Try
            'init class variables
            FillFromDataSet(ds)
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog(, strErrLoc, , 1, ex.Message, ex.StackTrace)
        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strErrLoc As String = "Function Mob_ArtsetTree.FillFromDataSet "
        Dim dt As DataTable
        Try
            ' With no "ArtsetTree" table this is Nothing, dt.Rows then throws, the error is
            ' logged, and FillOK keeps whatever value it had.
            dt = ds.Tables("ArtsetTree")
            For Each dr As DataRow In dt.Rows
                ' With rows of ID 1, 2 and 3 the object ends with ID 3 and the FillOK of that last
                ' row; an empty table leaves all values untouched.
                FillOK = FillFromDataRow(dr)
            Next
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog(, strErrLoc, , 1, ex.Message, ex.StackTrace)
        End Try
        Return FillOK
    End Function
    '-----------------------------------------------------------------------------------
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim strErrLoc As String = "Function Mob_ArtsetTree.FillFromDataRow "
        ' Cleared first so a failure reading ID, ParentID or Text returns False, though fields set
        ' before the failure keep their new values.
        FillOK = False
        Try
            ID = col_int(row, "ID")
            ParentID = col_int(row, "ParentID")
            Text = col_Str(row, "Text")
            FillOK = True
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog(, strErrLoc, , 1, ex.Message, ex.StackTrace)
        End Try
        Return FillOK
    End Function

    '-----------------------------------------------------------------------------------
End Class
'=======================================================================================
