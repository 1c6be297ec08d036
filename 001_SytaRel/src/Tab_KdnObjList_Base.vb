Imports MySql.Data.MySqlClient

''' <summary>
''' Loads rows of the KdnObj table into the Items list as Tab_KdnObj objects, from either MySQL or
''' Access depending on dbAdressen.IsMySQL. Fill picks the backend. The private Fill_MySQL or
''' Fill_Access then clears Items, builds a SELECT from the filter and sort order, and calls the
''' matching public _U method. That _U method runs the SQL and maps each row onto a new object. OK
''' records whether the last filtered fill succeeded. Every method catches its own exceptions,
''' reports them through msgError and returns False rather than throwing.
''' </summary>
Public MustInherit Class Tab_KdnObjList_Base
    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors; the initializer has already run when the
    ''' constructor body executes.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Only Fill_MySQL and Fill_Access set this; calling a _U method directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Shared by all fill paths; the _U methods append to it, while the filtered fills clear it
    ''' first.
    ''' </summary>
    Public Property Items As New List(Of Tab_KdnObj)

    Public Sub New()
        Dim sSub As String = "Sub Tab_KdnObjList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch vbEx As Exception : msgError(vbEx, "")
        End Try
    End Sub
    ''' <summary>
    ''' Fills immediately, but errors are only reported, so callers must check OK or Items rather
    ''' than rely on an exception.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_KdnObjList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch vbEx As Exception : msgError(vbEx, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False both when the backend reports failure and when an exception is caught here.
    ''' </summary>
    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KdnObjList.Fill "
        Dim bDone As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                bDone = Fill_MySQL(sFilter, sOrderBy)
            Else
                bDone = Fill_Access(sFilter, sOrderBy)
            End If
        Catch vbEx As Exception : msgError(vbEx, "")
        End Try
        Return bDone
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KdnObjList.Fill " & sFilter
        Dim bDone As Boolean = False
        Try
            OK = False
            ' Clearing before the query means a failed fill leaves Items empty instead of holding
            ' rows from an earlier call.
            Items.Clear()
            '---------------------------------------------------
            Dim SQL As String = "SELECT `ObjID`, `KundenNr`, `GUID`, `Objekt`, `ObjAnrede`, `ObjBriefanrede`, `ObjMatchcode`, `ObjAnsprechpartner`, `ObjName1`, `ObjName2`, `ObjName3`, `ObjStraße`, `ObjS-PLZ`, `ObjS-Ort`, `ObjTel1`, `ObjTel2`, `ObjTel3`, `ObjTel4`, `ObjFax`, `Objwww`, `ObjBemerkungen`, `ObjHinweis`, `ObjLaengengrad`, `ObjBreitengrad` " & " FROM KdnObj "
            ' The filter and order text are appended verbatim: sFilter "KundenNr = 5" with
            ' sOrderBy "ObjName1" gives "... FROM KdnObj  WHERE KundenNr = 5 ORDER BY ObjName1",
            ' and an empty filter selects every row.
            If c_len(sFilter) <> 0 Then SQL += " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL += " ORDER BY " & sOrderBy
            bDone = Fill_MySQL_U(SQL)
            OK = bDone
            '---------------------------------------------------
        Catch vbEx As Exception : msgError(vbEx, "")
        End Try
        Return bDone
    End Function
    ''' <summary>
    ''' The SQL must return every column read below; a missing column throws inside the loop, so the
    ''' method returns False while the rows added before it stay in Items.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_KdnObjList.Fill_U "
        Dim bDone As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As MySqlConnection = dbAdressen.getConnMySQL
            If Not IsNothing(conn) Then
                ' When the table cannot be filled, no rows are added and the result stays False.
                If DT_FromSQL_MySQL(conn, dt, SQL, "KdnObj") Then
                    ' The row is typed Object, so rDataRow("…") is resolved at run time as a
                    ' DataRow column lookup by name.
                    For Each rDataRow As Object In dt.Rows
                        Dim x As New Tab_KdnObj
                        x.ObjID = c_int(rDataRow("ObjID"))
                        x.KundenNr = c_int(rDataRow("KundenNr"))
                        x.GUID = c_str(rDataRow("GUID"))
                        x.Objekt = c_str(rDataRow("Objekt"))
                        x.ObjAnrede = c_str(rDataRow("ObjAnrede"))
                        x.ObjBriefanrede = c_str(rDataRow("ObjBriefanrede"))
                        x.ObjMatchcode = c_str(rDataRow("ObjMatchcode"))
                        x.ObjAnsprechpartner = c_str(rDataRow("ObjAnsprechpartner"))
                        x.ObjName1 = c_str(rDataRow("ObjName1"))
                        x.ObjName2 = c_str(rDataRow("ObjName2"))
                        x.ObjName3 = c_str(rDataRow("ObjName3"))
                        ' The three database columns with special characters map to property names
                        ' spelled without them.
                        x.ObjStrasse = c_str(rDataRow("ObjStraße"))
                        x.ObjSPLZ = c_str(rDataRow("ObjS-PLZ"))
                        x.ObjSOrt = c_str(rDataRow("ObjS-Ort"))
                        x.ObjTel1 = c_str(rDataRow("ObjTel1"))
                        x.ObjTel2 = c_str(rDataRow("ObjTel2"))
                        x.ObjTel3 = c_str(rDataRow("ObjTel3"))
                        x.ObjTel4 = c_str(rDataRow("ObjTel4"))
                        x.ObjFax = c_str(rDataRow("ObjFax"))
                        x.Objwww = c_str(rDataRow("Objwww"))
                        x.ObjBemerkungen = c_str(rDataRow("ObjBemerkungen"))
                        x.ObjHinweis = c_str(rDataRow("ObjHinweis"))
                        ' Both coordinates are stored as strings, not converted to numbers.
                        x.ObjLaengengrad = c_str(rDataRow("ObjLaengengrad"))
                        x.ObjBreitengrad = c_str(rDataRow("ObjBreitengrad"))
                        Items.Add(x)
                    Next
                    ' True means the query ran and every row was mapped; a query that returns zero
                    ' rows still yields True.
                    bDone = True
                End If
            End If
        Catch vbEx As Exception : msgError(vbEx, "")
        End Try
        Return bDone
    End Function
    ''' <summary>
    ''' Mirrors Fill_MySQL for the OleDb connection, with the same clearing and OK handling.
    ''' </summary>
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KdnObjList.Fill_Access " & sFilter
        Dim bDone As Boolean = False
        Try
            OK = False
            Items.Clear()
            '---------------------------------------------------
            Dim SQL As String = "SELECT [ObjID], [KundenNr], [GUID], [Objekt], [ObjAnrede], [ObjBriefanrede], [ObjMatchcode], [ObjAnsprechpartner], [ObjName1], [ObjName2], [ObjName3], [ObjStraße], [ObjS-PLZ], [ObjS-Ort], [ObjTel1], [ObjTel2], [ObjTel3], [ObjTel4], [ObjFax], [Objwww], [ObjBemerkungen], [ObjHinweis], [ObjLaengengrad], [ObjBreitengrad] " & " FROM KdnObj "
            If c_len(sFilter) <> 0 Then SQL += " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL += " ORDER BY " & sOrderBy
            bDone = Fill_Access_U(SQL)
            OK = bDone
            '---------------------------------------------------
        Catch vbEx As Exception : msgError(vbEx, "")
        End Try
        Return bDone
    End Function
    ''' <summary>
    ''' The column mapping here must be kept identical to Fill_MySQL_U when fields change, since
    ''' both build the same Tab_KdnObj objects.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_KdnObjList.Fill_Access_U "
        Dim bDone As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "KdnObj") Then
                    For Each rDataRow As Object In dt.Rows
                        Dim x As New Tab_KdnObj
                        x.ObjID = c_int(rDataRow("ObjID"))
                        x.KundenNr = c_int(rDataRow("KundenNr"))
                        x.GUID = c_str(rDataRow("GUID"))
                        x.Objekt = c_str(rDataRow("Objekt"))
                        x.ObjAnrede = c_str(rDataRow("ObjAnrede"))
                        x.ObjBriefanrede = c_str(rDataRow("ObjBriefanrede"))
                        x.ObjMatchcode = c_str(rDataRow("ObjMatchcode"))
                        x.ObjAnsprechpartner = c_str(rDataRow("ObjAnsprechpartner"))
                        x.ObjName1 = c_str(rDataRow("ObjName1"))
                        x.ObjName2 = c_str(rDataRow("ObjName2"))
                        x.ObjName3 = c_str(rDataRow("ObjName3"))
                        x.ObjStrasse = c_str(rDataRow("ObjStraße"))
                        x.ObjSPLZ = c_str(rDataRow("ObjS-PLZ"))
                        x.ObjSOrt = c_str(rDataRow("ObjS-Ort"))
                        x.ObjTel1 = c_str(rDataRow("ObjTel1"))
                        x.ObjTel2 = c_str(rDataRow("ObjTel2"))
                        x.ObjTel3 = c_str(rDataRow("ObjTel3"))
                        x.ObjTel4 = c_str(rDataRow("ObjTel4"))
                        x.ObjFax = c_str(rDataRow("ObjFax"))
                        x.Objwww = c_str(rDataRow("Objwww"))
                        x.ObjBemerkungen = c_str(rDataRow("ObjBemerkungen"))
                        x.ObjHinweis = c_str(rDataRow("ObjHinweis"))
                        x.ObjLaengengrad = c_str(rDataRow("ObjLaengengrad"))
                        x.ObjBreitengrad = c_str(rDataRow("ObjBreitengrad"))
                        Items.Add(x)
                    Next
                    ' As on the MySQL path, the result is True even when no row was returned.
                    bDone = True
                End If
            End If
        Catch vbEx As Exception : msgError(vbEx, "")
        End Try
        Return bDone
    End Function
End Class
