' Loads rows of the Stdrdwerte table (feld, typ, Wert) into Items as Tab_Stdrdwerte objects, from
' MySQL or through OleDb (Access) depending on dbDaten.IsMySQL. Fill picks the backend. The
' private Fill_MySQL or Fill_Access resets OK and Items and builds the SELECT from an optional raw
' WHERE and ORDER BY text. The public Fill_MySQL_U or Fill_Access_U then runs that statement and
' appends one item per row. OK holds the result of the latest Fill.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb


Public MustInherit Class Tab_StdrdwerteList_Base

    ''' <summary>
    ''' Property initializers run before the constructor bodies below, so DB_Check_Init receives
    ''' this value.
    ''' </summary>
    Property DBGrp As String = "DATEN"

    ''' <summary>
    ''' Set to False at the start of each Fill and to Fill's result at its end. Fill_MySQL_U and
    ''' Fill_Access_U called directly leave it untouched.
    ''' </summary>
    Property OK As Boolean = False
    Property Items As New List(Of Tab_Stdrdwerte)

    Sub New()
        Dim sFunc As String = "Sub Tab_StdrdwerteList.new "
        Try
            modDB.DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Errors inside Fill are caught there, so construction still succeeds with a bad filter or no
    ''' connection. Check OK afterwards to know whether Items was loaded.
    ''' </summary>
    Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sFunc As String = "Sub Tab_StdrdwerteList.new " & sFilter
        Try
            modDB.DB_Check_Init(DBGrp)
            Me.Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Both branches clear Items first, so a Fill replaces the list rather than adding to it.
    ''' sFilter and sOrderBy are pasted into the SQL exactly as written.
    ''' </summary>
    Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_StdrdwerteList.Fill "
        Dim Antw As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                Antw = Fill_MySQL(sFilter, sOrderBy)
            Else
                Antw = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_StdrdwerteList.Fill " & sFilter
        Dim Antw As Boolean = False
        Try
            OK = False
            Items.Clear()

            Dim SQL As String

            SQL = "SELECT `feld`, `typ`, `Wert`  " &
                    "FROM Stdrdwerte "
            ' sFilter is raw SQL for after WHERE: "typ = 'X'" gives "... FROM Stdrdwerte  WHERE
            ' typ = 'X'". An empty or Nothing order text adds no ORDER BY, because Len returns 0
            ' for both.
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

            Antw = Fill_MySQL_U(SQL)
            OK = Antw

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    ''' <summary>
    ''' Runs a finished SELECT and appends one Tab_Stdrdwerte per row without clearing Items, so
    ''' calling it directly twice doubles the entries. Once DT_FromSQL_MySQL returns True, the
    ''' result is True even when no rows came back.
    ''' </summary>
    Function Fill_MySQL_U(SQL As String) As Boolean

        Dim sFunc As String = "Function Tab_StdrdwerteList.Fill_U "
        Dim Antw As Boolean = False

        Try
            Dim tbl As New DataTable
            Dim conn As MySqlConnection = dbDaten.getConnMySQL()
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, tbl, SQL, "Stdrdwerte") Then
                    For Each row In tbl.Rows
                        Dim item As New Tab_Stdrdwerte()
                        item.feld = c_str(row("feld"))
                        item.typ = c_str(row("typ"))
                        item.Wert = c_str(row("Wert"))
                        Me.Items.Add(item)
                    Next
                    Antw = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    ''' <summary>
    ''' Same steps as Fill_MySQL, except that the columns are quoted with brackets for Access
    ''' instead of backticks.
    ''' </summary>
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_StdrdwerteList.Fill_Access " & sFilter
        Dim Antw As Boolean = False
        Try
            OK = False
            Items.Clear()

            Dim SQL As String

            SQL = "SELECT [feld], [typ], [Wert]  " &
                    "FROM Stdrdwerte "
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

            Antw = Fill_Access_U(SQL)
            OK = Antw
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function
    ''' <summary>
    ''' Access counterpart of Fill_MySQL_U, reading through the OleDb connection. It likewise
    ''' appends to Items without clearing it, and leaves OK alone.
    ''' </summary>
    Function Fill_Access_U(SQL As String) As Boolean

        Dim sFunc As String = "Function Tab_StdrdwerteList.Fill_Access_U "
        Dim Antw As Boolean = False

        Try
            Dim tbl As New DataTable
            Dim conn As OleDbConnection = dbDaten.getConnOleDB()
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, tbl, SQL, "Stdrdwerte") Then
                    For Each row In tbl.Rows
                        Dim item As New Tab_Stdrdwerte()
                        item.feld = c_str(row("feld"))
                        item.typ = c_str(row("typ"))
                        item.Wert = c_str(row("Wert"))
                        Me.Items.Add(item)
                    Next
                    Antw = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Antw
    End Function

End Class
