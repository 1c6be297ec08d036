' Loads rows of the StatusAbarbeitung table into a list of Tab_StatusAbarbeitung objects. Fill
' picks the backend from dbProjekt.IsMySQL, a private method builds the SELECT from a filter and
' sort order, and a public _U method runs it and maps each row. OK and Items are shared state: the
' private builders reset OK and clear Items, and Fill then stores its result in OK. Errors go to
' msgError and become a False result.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports SytaRel.modSonst
Imports SytaRel.modDB

Public MustInherit Class Tab_StatusAbarbeitungList_Base

    ''' <summary>
    ''' DB_Check_Init uses this database group in both constructors. The property initializer runs
    ''' before the constructor bodies, so the value is already Projekt when it is checked.
    ''' </summary>
    Public Property DBGrp As String = "Projekt"
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Items are filled in the row order of the query result. Each Fill call empties the list
    ''' first, but the public _U methods do not, so calling them directly appends.
    ''' </summary>
    Public Property Items As List(Of Tab_StatusAbarbeitung) = New List(Of Tab_StatusAbarbeitung)

    Public Sub New()

        Dim sSub As String = "Sub Tab_StatusAbarbeitungList.new "

        Try
            DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Checks the database group and loads at once. A constructor returns nothing, so callers read
    ''' the outcome from OK.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_StatusAbarbeitungList.new " & sFilter

        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_StatusAbarbeitungList.Fill "
        Dim bResult As Boolean = False

        Try
            ' Only the MySQL branch runs when IsMySQL is true; every other case goes through
            ' OleDb.
            If (dbProjekt.IsMySQL) Then
                bResult = Fill_MySQL(sFilter, sOrderBy)
            Else
                bResult = Fill_Access(sFilter, sOrderBy)
            End If
            OK = bResult

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bResult
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSQL As String
        Dim sFunc As String = "Function Tab_StatusAbarbeitungList.Fill " & sFilter
        Dim bResult As Boolean = False

        Try
            OK = False
            Items.Clear()

            ' Backticks quote the column names for MySQL. The selected names must match the
            ' columns read in Fill_MySQL_U.
            sSQL = "SELECT `Status`, `Beschreibung`, `KzAuthFirma`, " &
                "`KzAuthMitarbeiter`, `IconIsFile`, `IconName`, `IconFileBase64`, `MasterStatus` " &
                " FROM StatusAbarbeitung "

            ' The filter is appended verbatim, so it must be a complete condition in MySQL syntax.
            ' Example: filter MasterStatus = '05 Berechnet' with sort order Status gives the query
            ' ending FROM StatusAbarbeitung WHERE MasterStatus = '05 Berechnet' ORDER BY Status.
            If (c_len(sFilter) <> 0) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If

            ' An empty sort order leaves the row order to the database.
            If (Len(sOrderBy) <> 0) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            bResult = Fill_MySQL_U(sSQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' Returns False without touching Items when no connection is available or the query fails.
    ''' Otherwise it appends one object per row and returns True, even for zero rows. It does not
    ''' set OK.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_StatusAbarbeitungList.Fill_U "
        Dim bResult As Boolean = False
        Dim dt As DataTable
        Dim conn As MySql.Data.MySqlClient.MySqlConnection
        Dim oTemp As Tab_StatusAbarbeitung

        Try
            dt = New DataTable

            conn = dbProjekt.getConnMySQL()
            If (Not IsNothing(conn)) Then

                If (DT_FromSQL_MySQL(conn, dt, SQL, "StatusAbarbeitung")) Then

                    ' Each object is built with the parameterless constructor and filled column by
                    ' column through the c_str and c_bool converters.
                    For Each row In dt.Rows
                        oTemp = New Tab_StatusAbarbeitung
                        oTemp.Status = c_str(row("Status"))
                        oTemp.Beschreibung = c_str(row("Beschreibung"))
                        oTemp.KzAuthFirma = c_bool(row("KzAuthFirma"))
                        oTemp.KzAuthMitarbeiter = c_bool(row("KzAuthMitarbeiter"))
                        oTemp.IconIsFile = c_bool(row("IconIsFile"))
                        oTemp.IconName = c_str(row("IconName"))
                        oTemp.IconFileBase64 = c_str(row("IconFileBase64"))
                        oTemp.MasterStatus = c_str(row("MasterStatus"))
                        Items.Add(oTemp)
                    Next
                    bResult = True
                End If

            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Builds the same SQL as Fill_MySQL, but square brackets quote the names for Access, and the
    ''' filter must use Access syntax.
    ''' </summary>
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSQL As String
        Dim sFunc As String = "Function Tab_StatusAbarbeitungList.Fill_Access " & sFilter
        Dim bResult As Boolean = False

        Try
            OK = False
            Items.Clear()

            sSQL = "SELECT [Status], [Beschreibung], [KzAuthFirma], " &
                "[KzAuthMitarbeiter], [IconIsFile], [IconName], [IconFileBase64], [MasterStatus] " &
                " FROM StatusAbarbeitung "

            If (c_len(sFilter) <> 0) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If

            If (Len(sOrderBy) <> 0) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            bResult = Fill_Access_U(sSQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' Does the same mapping as Fill_MySQL_U over an OleDb connection. It returns False when the
    ''' connection or query fails, and True with appended rows otherwise.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_StatusAbarbeitungList.Fill_Access_U "
        Dim bResult As Boolean = False
        Dim dt As DataTable
        Dim conn As OleDbConnection
        Dim oTemp As Tab_StatusAbarbeitung

        Try
            dt = New DataTable

            conn = dbProjekt.getConnOleDB()
            If (Not IsNothing(conn)) Then

                If (DT_FromSQL_Access(conn, dt, SQL, "StatusAbarbeitung")) Then

                    For Each row In dt.Rows
                        oTemp = New Tab_StatusAbarbeitung
                        oTemp.Status = c_str(row("Status"))
                        oTemp.Beschreibung = c_str(row("Beschreibung"))
                        oTemp.KzAuthFirma = c_bool(row("KzAuthFirma"))
                        oTemp.KzAuthMitarbeiter = c_bool(row("KzAuthMitarbeiter"))
                        oTemp.IconIsFile = c_bool(row("IconIsFile"))
                        oTemp.IconName = c_str(row("IconName"))
                        oTemp.IconFileBase64 = c_str(row("IconFileBase64"))
                        oTemp.MasterStatus = c_str(row("MasterStatus"))
                        Items.Add(oTemp)
                    Next
                    bResult = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bResult
    End Function

End Class
