Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Decides for each database group whether to use a MySQL catalog or an Access .MDB file. It builds
''' the matching connection string once, in the constructor, and sends each query to that back end.
''' </summary>
Public Class DB

    Public Property DBGrp As String = ""
    Public Property IsMySQL As Boolean = False
    Public Property PathMDB As String = ""
    Public Property MySQL_DB As String = ""
    Public Property ConnStr As String = ""
    Public Property IsInit As Boolean = False

    ''' <summary>
    ''' Init runs at once, so every property is set when construction returns. Changing DBGrp
    ''' afterwards does not rebuild ConnStr.
    ''' </summary>
    Public Sub New(sDBGrp As String)
        DBGrp = sDBGrp
        Init()
    End Sub
    Private Sub Init()
        Try
            Dim bMDBNehmen As Boolean = True
            ' "HWINI" and "STRUKTUR" are matched case-insensitively and skip the INI lookups. They
            ' take the Handwerk path, so they never become MySQL, even when MySQL is enabled.
            If DBGrp.Equals("HWINI", StringComparison.CurrentCultureIgnoreCase) Then
                bMDBNehmen = False
                PathMDB = cEinst.PathHandwerk
                IsInit = True
            End If
            If DBGrp.Equals("STRUKTUR", StringComparison.CurrentCultureIgnoreCase) Then
                bMDBNehmen = False
                PathMDB = cEinst.PathHandwerk
                IsInit = True
            End If
            If bMDBNehmen Then
                If cEinst.MySQL_Aktiviert Then
                    MySQL_DB = cIniFile.ReadValue("SQLServerKataloge", DBGrp, "", 1024)
                    ' Len returns an Integer, and any nonzero length converts to True. So any
                    ' non-empty catalog entry switches the group to MySQL.
                    If Len(MySQL_DB) Then
                        IsMySQL = True
                    End If
                End If
                ' The MDB path is read even when MySQL was chosen, because rs_open uses PathMDB
                ' whatever IsMySQL says. An empty entry falls back to the data folder.
                PathMDB = cIniFile.ReadValue("Datenbanken", DBGrp & ".MDB", "", 1024)
                If c_len(PathMDB) = 0 Then
                    PathMDB = cEinst.PathDaten
                End If
            End If

            If IsMySQL Then
                ConnStr = "server=" & cEinst.MySQL_Server & ";user=" & cEinst.MySQL_User & ";pwd=" & cEinst.MySQL_PW & ";database=" & MySQL_DB & ";port=" & cEinst.MySQL_Port & ";"
                IsInit = True
            Else
                ' The group name and ".MDB" are appended straight onto PathMDB, so PathMDB must
                ' end with a separator. For example, "C:\Daten\" and group "Kunden" give
                ' "C:\Daten\Kunden.MDB".
                ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & PathMDB & DBGrp & ".MDB"
                IsInit = True
            End If

        Catch ex As Exception
            ' If an exception occurs before IsInit is set, IsInit stays False and both connection
            ' getters return Nothing.
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Each call returns a new connection that is not yet opened, or Nothing when Init did not
    ''' finish. The caller owns the connection and must dispose it.
    ''' </summary>
    Public Function getConnOleDB() As OleDbConnection
        Dim rc As OleDbConnection = Nothing
        Try
            If IsInit Then
                rc = New OleDbConnection(ConnStr)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function
    Public Function getConnMySQL() As MySqlConnection
        Dim rc As MySqlConnection = Nothing
        Try
            If IsInit Then
                rc = New MySqlConnection(ConnStr)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function
    ''' <summary>
    ''' Chooses the back end from IsMySQL. Both paths yield Nothing on failure, so callers must
    ''' check the result for Nothing.
    ''' </summary>
    Public Function FillDataTable(sTblname As String, sql As String, sFilter As String, Optional sOrderBy As String = "", Optional iLimit As Integer = 0) As DataTable
        Dim rc As DataTable = Nothing
        Try
            If IsMySQL Then
                rc = GetDatatable_MySQL(sTblname, sql, sFilter, sOrderBy, iLimit)
            Else
                rc = GetDataTable_Access(sTblname, sql, sFilter, sOrderBy, iLimit)
            End If
        Catch ex As Exception
            msgError(ex, "")
            Return Nothing
        End Try
        Return rc
    End Function
    Private Function GetDatatable_MySQL(sTblname As String, SQL As String, sFilter As String, sOrderBy As String, iLimit As Integer) As DataTable
        Dim rc As DataTable = Nothing
        Try
            ' The filter is adapted for MySQL before it is appended. ORDER BY is added first and
            ' LIMIT last, because MySQL requires LIMIT to follow ORDER BY.
            sFilter = c_MySQLFilter(sFilter)
            SQL = sql_addFilter(SQL, sFilter)
            If Len(sOrderBy) Then
                SQL = SQL & " Order By " & sOrderBy
            End If

            If iLimit > 0 Then
                SQL = SQL & " LIMIT " & CStr(iLimit)
            End If

            Dim conn As MySqlConnection = getConnMySQL()
            If Not IsNothing(conn) Then
                DT_FromSQL_MySQL(conn, rc, SQL, sTblname)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function
    Private Function GetDataTable_Access(sTblname As String, SQL As String, sFilter As String, sOrderBy As String, iTop As Integer) As DataTable
        Dim rc As DataTable = Nothing
        Try
            ' Option Compare Text makes this test case-insensitive. When it matches, every * and ?
            ' in the filter becomes % and _, the wildcards the OLE DB provider expects in LIKE.
            If sFilter Like "*Like*" Then
                sFilter = sFilter.Replace("*", "%")
                sFilter = sFilter.Replace("?", "_")
            End If

            SQL = sql_addFilter(SQL, sFilter)
            If Len(sOrderBy) Then
                SQL = SQL & " Order By " & sOrderBy
            End If

            If iTop > 0 Then
                ' Access has no LIMIT, so TOP n goes into only the first "SELECT", matched in any
                ' case. For example, iTop 10 turns "select a from t" into "SELECT TOP 10 a from
                ' t".
                SQL = Replace(SQL, "SELECT", "SELECT TOP " & CStr(iTop), 1, 1, vbTextCompare)
            End If

            Dim conn As OleDbConnection = getConnOleDB()
            If Not IsNothing(conn) Then
                DT_FromSQL_Access(conn, rc, SQL, sTblname)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' Opens a recordset through late-bound DAO on the group's MDB file, even when IsMySQL is True.
    ''' It returns True only when rs was assigned, and the database object is left open.
    ''' </summary>
    Public Function rs_open(ByRef rs As Object, sql As String) As Boolean
        Dim rc As Boolean = False
        Dim sInfo As String = "SQL = " & sql
        Try
            Dim conn As Object = CreateObject("DAO.DBEngine.120", "")
            Dim oDatabase As Object = conn.OpenDatabase(PathMDB & DBGrp & ".MDB")
            rs = oDatabase.OpenRecordset(sql, 2)
            rc = True
        Catch ex As Exception
            ' The SQL text goes along with the error so that the message shows the failing
            ' statement.
            msgError(ex, sInfo)
        End Try
        Return rc
    End Function
End Class
