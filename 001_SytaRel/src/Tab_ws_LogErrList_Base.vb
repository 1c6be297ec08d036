''' <summary>
''' Loads rows of the ws_LogErr table into a list of Tab_ws_LogErr objects, from either MySQL or
''' Access (OleDb), depending on dbProjekt.IsMySQL. The filter constructor calls Fill, which picks
''' the backend. The private builder for that backend clears Items, resets OK, composes a SELECT
''' with an optional WHERE and ORDER BY, and passes the text to the matching public _U loader. That
''' loader reads a DataTable and maps each row field by field. Exceptions are caught at every level
''' and handed to msgError, so callers get False or an empty list rather than an exception.
''' </summary>
Public MustInherit Class Tab_ws_LogErrList_Base
    '-------------------------------------------------------------------------------------------------------------
    ' Tabellenklasse : ws_LogErr
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Only the private Fill variants assign OK, so it stays False after the parameterless
    ''' constructor and after any failed load.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Items is reused across loads: the private Fill variants clear it first, but the public _U
    ''' loaders only append.
    ''' </summary>
    Public Property Items As List(Of Tab_ws_LogErr) = New List(Of Tab_ws_LogErr)

    '--------------------------------------------------------------------------------------------------------------------
    ' Konstruktor
    Public Sub New()

        Dim sFunc As String = "Sub Tab_ws_LogErrList.new "

        Try
            ' Property initializers run before the constructor body, so DBGrp already holds
            ' "PROJEKT" here.
            DB_Check_Init(Me.DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")

        Dim sFunc As String = "Sub Tab_ws_LogErrList.new " & sFilter

        Try
            DB_Check_Init(Me.DBGrp)
            ' The result of Fill is discarded, so callers of this constructor check OK or Items to
            ' learn whether loading worked.
            Call Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    '----------------------------------------------------------------------------------------
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc As String = "Function Tab_ws_LogErrList.Fill "
        Dim erg As Boolean = False

        Try
            ' The backend is chosen on every call, because the two dialects quote column names
            ' differently.
            If dbProjekt.IsMySQL Then
                erg = Fill_MySQL(sFilter, sOrderBy)
            Else
                erg = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return erg
    End Function
    '----------------------------------------------------------------------------------------
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc As String = "Function Tab_ws_LogErrList.Fill " & sFilter
        Dim sSQL As String
        Dim erg As Boolean = False

        Try
            OK = False
            Items.Clear()

            sSQL = "SELECT `ID`, `DatumZeit`, `MeldungKurz`, `MeldungLang`, `ZusatzInfo`, `AktionGrp`, `Aktion`, `Tabelle`, `KeyNr`, `GUIDLog`  FROM ws_LogErr "
            ' The filter is inserted verbatim as SQL for the active backend. For example, "KeyNr =
            ' '17'" yields "... FROM ws_LogErr  WHERE KeyNr = '17'".
            If c_len(sFilter) <> 0 Then
                sSQL = sSQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            ' If an exception is thrown before this assignment, OK keeps the False set above.
            erg = Fill_MySQL_U(sSQL)
            OK = erg

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return erg
    End Function
    ''' <summary>
    ''' Runs any SQL text as given and appends to Items without clearing it or touching OK, so
    ''' calling it twice doubles the list. The result set must contain all ten columns read below.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean

        Dim sFunc As String = "Function Tab_ws_LogErrList.Fill_U "
        Dim erg As Boolean = False

        Dim dt As DataTable
        Dim conn As MySql.Data.MySqlClient.MySqlConnection

        Dim ti As Tab_ws_LogErr

        Try

            dt = New DataTable
            conn = dbProjekt.getConnMySQL()

            ' A missing connection returns False with nothing added.
            If IsNothing(conn) = False Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "ws_LogErr") Then
                    For Each row As Object In dt.Rows
                        ti = New Tab_ws_LogErr
                        ' Columns are read by name, so a missing column throws inside the loop.
                        ' Rows already added remain in Items, and the method returns False.
                        ti.ID = c_int(row("ID"))
                        ti.DatumZeit = c_Date(row("DatumZeit"))
                        ti.MeldungKurz = c_str(row("MeldungKurz"))
                        ti.MeldungLang = c_str(row("MeldungLang"))
                        ti.ZusatzInfo = c_str(row("ZusatzInfo"))
                        ti.AktionGrp = c_str(row("AktionGrp"))
                        ti.Aktion = c_str(row("Aktion"))
                        ti.Tabelle = c_str(row("Tabelle"))
                        ti.KeyNr = c_str(row("KeyNr"))
                        ti.GUIDLog = c_str(row("GUIDLog"))
                        Me.Items.Add(ti)
                    Next
                    ' True even when the query returns zero rows, so an empty result counts as
                    ' success.
                    erg = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return erg
    End Function

    '----------------------------------------------------------------------------------------
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc As String = "Function Tab_ws_LogErrList.Fill_Access " & sFilter
        Dim sSQL As String
        Dim erg As Boolean = False

        Try
            OK = False
            Items.Clear()

            ' Same column list as the MySQL query, with Access bracket quoting in place of
            ' backticks.
            sSQL = "SELECT [ID], [DatumZeit], [MeldungKurz], [MeldungLang], [ZusatzInfo], [AktionGrp], [Aktion], [Tabelle], [KeyNr], [GUIDLog]  FROM ws_LogErr "
            If c_len(sFilter) <> 0 Then
                sSQL = sSQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            erg = Fill_Access_U(sSQL)
            OK = erg

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return erg
    End Function
    ''' <summary>
    ''' Works the same way as Fill_MySQL_U but over an OleDb connection. Calling it directly also
    ''' appends without clearing Items.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean

        Dim sFunc As String = "Function Tab_ws_LogErrList.Fill_Access_U "
        Dim erg As Boolean = False

        Dim dt As DataTable
        Dim conn As OleDb.OleDbConnection

        Dim ti As Tab_ws_LogErr

        Try

            dt = New DataTable
            conn = dbProjekt.getConnOleDB()

            If IsNothing(conn) = False Then
                If DT_FromSQL_Access(conn, dt, SQL, "ws_LogErr") Then
                    For Each row As Object In dt.Rows
                        ti = New Tab_ws_LogErr
                        ti.ID = c_int(row("ID"))
                        ti.DatumZeit = c_Date(row("DatumZeit"))
                        ti.MeldungKurz = c_str(row("MeldungKurz"))
                        ti.MeldungLang = c_str(row("MeldungLang"))
                        ti.ZusatzInfo = c_str(row("ZusatzInfo"))
                        ti.AktionGrp = c_str(row("AktionGrp"))
                        ti.Aktion = c_str(row("Aktion"))
                        ti.Tabelle = c_str(row("Tabelle"))
                        ti.KeyNr = c_str(row("KeyNr"))
                        ti.GUIDLog = c_str(row("GUIDLog"))
                        Me.Items.Add(ti)
                    Next
                    erg = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return erg
    End Function


End Class
