' Loads status-history rows of orders into Items, reading from MySQL or from Access through OleDb
' depending on dbAuftrag.IsMySQL. The filter constructor initialises the database group and then
' calls Fill. Fill dispatches to Fill_MySQL or Fill_Access, which reset state, build a SELECT for
' the ten columns with the dialect's quoting, and pass it to the matching _U method. Each _U
' method maps every DataTable row to a Tab_BuO_AuftragStatusHistorie. Filter and sort text are
' inserted into the SQL verbatim, so callers must supply valid SQL fragments for the active
' database.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_BuO_AuftragStatusHistorieList_Base

    ''' <summary>
    ''' Property initialisers run before the constructor bodies, so DB_Check_Init always receives
    ''' this value unless a subclass changes it later.
    ''' </summary>
    Public Property DBGrp As String = "AUFTRAG"
    ''' <summary>
    ''' Set False at the start of Fill_MySQL and Fill_Access and to their result at the end, so it
    ''' stays False after an exception. The public _U methods do not touch it.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' The private fill methods clear this list first, but Fill_MySQL_U and Fill_Access_U only
    ''' append, so calling them directly adds to any entries already present.
    ''' </summary>
    Public Property Items As List(Of Tab_BuO_AuftragStatusHistorie) = New List(Of Tab_BuO_AuftragStatusHistorie)

    ''' <summary>
    ''' Only prepares the database group, so the caller must call Fill before Items holds anything.
    ''' </summary>
    Public Sub New()
        Dim cFunc As String = "Sub Tab_BuO_AuftragStatusHistorieList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Errors from initialisation or filling are reported through msgError instead of being thrown,
    ''' so callers should check OK.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim cFunc As String = "Sub Tab_BuO_AuftragStatusHistorieList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim cFunc As String = "Function Tab_BuO_AuftragStatusHistorieList.Fill "
        Dim bRet As Boolean = False
        Try
            If dbAuftrag.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim cFunc As String = "Function Tab_BuO_AuftragStatusHistorieList.Fill " & sFilter
        Dim bRet As Boolean = False
        Try
            OK = False
            Items.Clear()
            Dim sSQL As String = "SELECT `ID`, `Nr`, `StatusAbarbeitung`, `Status`, `StatusDatumZeit`, `Sachbearbeiter`, `StatusBemerkungen`, `Wiedervorlage`, `Stoerungsart`, `AnSAPGesendet`  FROM BuO_AuftragStatusHistorie "
            ' For example, filter "Nr = 5" and sort "StatusDatumZeit" yield the base SELECT
            ' followed by " WHERE Nr = 5 ORDER BY StatusDatumZeit". An empty filter reads the
            ' whole table.
            If c_len(sFilter) <> 0 Then sSQL = sSQL & " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then sSQL = sSQL & " ORDER BY " & sOrderBy
            bRet = Fill_MySQL_U(sSQL)
            OK = bRet
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Returns True only when a connection is obtained and DT_FromSQL_MySQL succeeds, even if no
    ''' rows come back. A missing connection yields False without any message.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim cFunc As String = "Function Tab_BuO_AuftragStatusHistorieList.Fill_U "
        Dim bRet As Boolean = False
        Dim dt As DataTable
        Dim conn As MySqlConnection
        Try
            dt = New DataTable()
            conn = dbAuftrag.getConnMySQL()
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "BuO_AuftragStatusHistorie") Then
                    For Each oRow As Object In dt.Rows
                        Dim oH As New Tab_BuO_AuftragStatusHistorie()
                        ' Each column goes through a c_ conversion helper rather than a direct
                        ' cast, so the row's raw values are not assigned as they stand.
                        oH.ID = c_int(oRow("ID"))
                        oH.Nr = c_int(oRow("Nr"))
                        oH.StatusAbarbeitung = c_str(oRow("StatusAbarbeitung"))
                        oH.Status = c_str(oRow("Status"))
                        oH.StatusDatumZeit = c_Date(oRow("StatusDatumZeit"))
                        oH.Sachbearbeiter = c_str(oRow("Sachbearbeiter"))
                        oH.StatusBemerkungen = c_str(oRow("StatusBemerkungen"))
                        oH.Wiedervorlage = c_Date(oRow("Wiedervorlage"))
                        oH.Stoerungsart = c_str(oRow("Stoerungsart"))
                        oH.AnSAPGesendet = c_Date(oRow("AnSAPGesendet"))
                        Items.Add(oH)
                    Next
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim cFunc As String = "Function Tab_BuO_AuftragStatusHistorieList.Fill_Access " & sFilter
        Dim bRet As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' Same column list as the MySQL query but quoted with brackets for Access. Any column
            ' change must be made in both SELECTs and in both mapping loops.
            Dim sSQL As String = "SELECT [ID], [Nr], [StatusAbarbeitung], [Status], [StatusDatumZeit], [Sachbearbeiter], [StatusBemerkungen], [Wiedervorlage], [Stoerungsart], [AnSAPGesendet]  FROM BuO_AuftragStatusHistorie "
            If c_len(sFilter) <> 0 Then sSQL = sSQL & " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then sSQL = sSQL & " ORDER BY " & sOrderBy
            bRet = Fill_Access_U(sSQL)
            OK = bRet
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Mirrors Fill_MySQL_U over an OleDb connection, with the same True-on-success rule and the
    ''' same append-only behaviour.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim cFunc As String = "Function Tab_BuO_AuftragStatusHistorieList.Fill_Access_U "
        Dim bRet As Boolean = False
        Dim dt As DataTable
        Dim conn As OleDbConnection
        Try
            dt = New DataTable()
            conn = dbAuftrag.getConnOleDB()
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "BuO_AuftragStatusHistorie") Then
                    For Each oRow As Object In dt.Rows
                        Dim oH As New Tab_BuO_AuftragStatusHistorie()
                        oH.ID = c_int(oRow("ID"))
                        oH.Nr = c_int(oRow("Nr"))
                        oH.StatusAbarbeitung = c_str(oRow("StatusAbarbeitung"))
                        oH.Status = c_str(oRow("Status"))
                        oH.StatusDatumZeit = c_Date(oRow("StatusDatumZeit"))
                        oH.Sachbearbeiter = c_str(oRow("Sachbearbeiter"))
                        oH.StatusBemerkungen = c_str(oRow("StatusBemerkungen"))
                        oH.Wiedervorlage = c_Date(oRow("Wiedervorlage"))
                        oH.Stoerungsart = c_str(oRow("Stoerungsart"))
                        oH.AnSAPGesendet = c_Date(oRow("AnSAPGesendet"))
                        Items.Add(oH)
                    Next
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

End Class
