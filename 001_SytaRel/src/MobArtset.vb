''' <summary>
''' Maps article-set records between DataRow/DataSet form and typed objects, in both directions.
''' Mob_Artset_Base holds eleven values and fills them from one row or from each row of the "Artset"
''' table, Mob_Artset only passes its constructors through to it, and Mob_ArtsetDT builds an empty
''' "Artset" table and appends one row per object. The table and column names match the ones the
''' fill methods read, so a table built by Mob_ArtsetDT and placed in a DataSet can be read back
''' through the DataSet constructor. Exceptions are caught and logged, not rethrown; success shows
''' only in Boolean results and the FillOK or OK properties.
''' </summary>
Public Class Mob_Artset
    Inherits Mob_Artset_Base
    '-----------------------------------------------------------------------------------
    Public Sub New() ' empty constructor
        MyBase.New()
    End Sub
    '-----------------------------------------------------------------------------------
    Public Sub New(ByRef ds As DataSet) ' constructor with ds
        ' The base constructor fills from table "Artset" and logs failures instead of throwing, so
        ' callers must check FillOK afterward.
        MyBase.New(ds)
    End Sub
    '-----------------------------------------------------------------------------------
    Public Sub New(ByRef row As DataRow) ' constructor with row
        MyBase.New(row)
    End Sub


End Class
'=======================================================================================
Public Class Mob_ArtsetDT
    ''' <summary>
    ''' Holds Create_DataTable's result; False means dt may be Nothing or only partly built, and
    ''' AddRow will then return False.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property dt As DataTable
    '-----------------------------------------------------------------------------------


    Public Sub New() ' empty constructor
        ' Create_DataTable logs its own errors; this handler drops anything else silently, leaving
        ' OK False.
        Try
            OK = Create_DataTable()
        Catch ex As Exception

        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Function Create_DataTable() As Boolean
        Dim strErrLoc As String = "Function MobArtsetDT.Create "
        Dim result As Boolean = False
        Try
            ' Each column name here matches a key that FillFromDataRow reads, and renaming either
            ' side breaks the round trip. A second call replaces dt with a new empty table,
            ' discarding rows added earlier.
            dt = New DataTable("Artset")
            dt.Columns.Add("SetNr", Type.GetType("System.String"))
            dt.Columns.Add("Matchcode", Type.GetType("System.String"))
            dt.Columns.Add("Grp", Type.GetType("System.String"))
            dt.Columns.Add("Kurztext", Type.GetType("System.String"))
            dt.Columns.Add("Langtext", Type.GetType("System.String"))
            dt.Columns.Add("VPE", Type.GetType("System.Double"))
            dt.Columns.Add("ME", Type.GetType("System.String"))
            dt.Columns.Add("Menge", Type.GetType("System.Double"))
            dt.Columns.Add("EK", Type.GetType("System.Double"))
            dt.Columns.Add("Aufschlag", Type.GetType("System.Double"))
            dt.Columns.Add("VK", Type.GetType("System.Double"))
            result = True
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog(, strErrLoc, , 1, ex.Message, ex.StackTrace)
        End Try
        Return result
    End Function
    '-----------------------------------------------------------------------------------
    Public Function AddRow(mobArtset As Mob_Artset) As Boolean
        Dim strErrLoc As String = "Function MobArtsetDT.Add "
        Dim result As Boolean = False
        Try
            ' Goes to the handler and returns False if dt is Nothing or mobArtset is Nothing.
            Dim row As DataRow = dt.NewRow()
            row("SetNr") = mobArtset.SetNr
            row("Matchcode") = mobArtset.Matchcode
            row("Grp") = mobArtset.Grp
            row("Kurztext") = mobArtset.Kurztext
            row("Langtext") = mobArtset.Langtext
            row("VPE") = mobArtset.VPE
            ' The column is "ME" but the property is pME; FillFromDataRow reads "ME" back into
            ' pME.
            row("ME") = mobArtset.pME
            row("Menge") = mobArtset.Menge
            row("EK") = mobArtset.EK
            row("Aufschlag") = mobArtset.Aufschlag
            row("VK") = mobArtset.VK

            ' The row joins the table only here, so a failed assignment above leaves the table
            ' unchanged.
            dt.Rows.Add(row)
            result = True
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog(, strErrLoc, , 1, ex.Message, ex.StackTrace)
        End Try
        Return result
    End Function
End Class
'=======================================================================================
Public Class Mob_Artset_Base
    '-----------------------------------------------------------------------------------
    Public Property FillOK() As Boolean = False
    Public Property SetNr As String = ""
    Public Property Matchcode As String = ""
    Public Property Grp As String = ""
    Public Property Kurztext As String = ""
    Public Property Langtext As String = ""
    Public Property VPE As Double = 0
    Public Property pME As String = ""
    Public Property Menge As Double = 0
    Public Property EK As Double = 0
    Public Property Aufschlag As Double = 0
    Public Property VK As Double = 0
    '-----------------------------------------------------------------------------------
    Public Sub New() ' empty constructor
        Try
            ' init class variables
        Catch ex As Exception

        End Try
    End Sub
    '-----------------------------------------------------------------------------------
    Public Sub New(ByRef row As DataRow) ' constructor with row
        Dim strErrLoc As String = "Sub Mob_Artset.new "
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
        Dim strErrLoc As String = "Sub Mob_Artset.new "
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
        Dim strErrLoc As String = "Function Mob_Artset.FillFromDataSet "
        Dim dt As DataTable
        Try
            ' A DataSet without an "Artset" table yields Nothing here, dt.Rows then throws, the
            ' error is logged, and the previous FillOK is returned.
            dt = ds.Tables("Artset")
            For Each dr As DataRow In dt.Rows
                ' Every row overwrites the same properties, so with rows A, B, C the object ends
                ' with C's values and FillOK reflects only C; an empty table leaves everything
                ' unchanged.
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
        Dim strErrLoc As String = "Function Mob_Artset.FillFromDataRow "
        ' Cleared first so a failure at any column returns False; fields assigned before the
        ' failing column keep their new values, later ones their old ones.
        FillOK = False
        Try
            SetNr = col_Str(row, "SetNr")
            Matchcode = col_Str(row, "Matchcode")
            Grp = col_Str(row, "Grp")
            Kurztext = col_Str(row, "Kurztext")
            Langtext = col_Str(row, "Langtext")
            VPE = col_dbl(row, "VPE")
            pME = col_Str(row, "ME")
            Menge = col_dbl(row, "Menge")
            EK = col_dbl(row, "EK")
            Aufschlag = col_dbl(row, "Aufschlag")
            VK = col_dbl(row, "VK")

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
