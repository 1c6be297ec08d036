''' <summary>
''' Loads order position rows into Items as Tab_BuO_AuftragPos objects. The filter constructor sets
''' up the database group, then calls Fill. Fill picks the MySQL or the Access path from
''' dbAuftrag.IsMySQL. Each path builds the same SELECT with its own identifier quoting, then hands
''' it to its _U method, which turns every DataTable row into an item. Errors are passed to
''' msgError, so callers learn of failure only through the returned False or through OK.
''' </summary>
Public Class Tab_BuO_AuftragPosList
    Inherits Tab_BuO_AuftragPosList_Base

    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class

Public MustInherit Class Tab_BuO_AuftragPosList_Base

    ''' <summary>
    ''' VB runs this initialiser before the constructor bodies, so DB_Check_Init already sees
    ''' "AUFTRAG".
    ''' </summary>
    Public Property DBGrp As String = "AUFTRAG"
    ''' <summary>
    ''' Fill_MySQL and Fill_Access reset this to False first and then set it to their result;
    ''' calling Fill_MySQL_U or Fill_Access_U directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Only the Fill_MySQL and Fill_Access paths clear this list; the _U methods append, so calling
    ''' them directly adds to whatever rows are already loaded.
    ''' </summary>
    Public Property Items As New List(Of Tab_BuO_AuftragPos)

    Public Sub New()
        Dim sActProcName As String = "Sub Tab_BuO_AuftragPosList.new "

        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

    End Sub


    ''' <summary>
    ''' Exceptions are swallowed here, so a caller must check OK or Items rather than rely on the
    ''' constructor throwing.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim sActProcName As String = "Sub Tab_BuO_AuftragPosList.new " & sFilter

        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)

        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' rc stays False when the chosen path throws, so the return value matches OK after a failed
    ''' load.
    ''' </summary>
    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sActProcName As String = "Function Tab_BuO_AuftragPosList.Fill "
        Dim rc As Boolean = False

        Try
            If dbAuftrag.IsMySQL Then
                rc = Fill_MySQL(sFilter, sOrderBy)
            Else
                rc = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return rc
    End Function


    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sActProcName As String = "Function Tab_BuO_AuftragPosList.Fill " & sFilter
        Dim rc As Boolean = False

        Try
            OK = False
            Items.Clear()

            Dim SQL As String = "SELECT `PosiD`, `Nr`, `SchadenLfdNr`, `PosNrInt`, `PosNr`, `IdentNr`, `Text`, `TextSpeicher`, `VK`, `PosVK`, `ME`, `PE`, `VPE`, `Menge`, `PosAufschlag`, `posGUID`  FROM BuO_AuftragPos "
            ' The filter is inserted verbatim, so callers must quote their own values, as
            ' Read_ByPosGUID does. For example, "Nr = 5" yields "... FROM BuO_AuftragPos  WHERE Nr
            ' = 5"; an empty filter loads the whole table.
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

            ' A query that returns no rows still counts as success, giving OK = True with an empty
            ' Items.
            rc = Fill_MySQL_U(SQL)
            OK = rc

        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Accepts complete SQL, which must return all sixteen columns under these names. A missing
    ''' column makes row(...) throw, the error is reported and False is returned, while items added
    ''' before that row stay in the list.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sActProcName As String = "Function Tab_BuO_AuftragPosList.Fill_U "
        Dim rc As Boolean = False

        Try
            Dim dt As New DataTable

            Dim conn = dbAuftrag.getConnMySQL
            ' Without a connection the method returns False and leaves Items untouched.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "BuO_AuftragPos") Then

                    For Each row As Object In dt.Rows
                        Dim it As New Tab_BuO_AuftragPos
                        it.PosiD = c_int(row("PosiD"))
                        it.Nr = c_int(row("Nr"))
                        it.SchadenLfdNr = c_int(row("SchadenLfdNr"))
                        it.PosNrInt = c_int(row("PosNrInt"))
                        it.PosNr = c_str(row("PosNr"))
                        it.IdentNr = c_str(row("IdentNr"))
                        it.Text = c_str(row("Text"))
                        it.TextSpeicher = c_str(row("TextSpeicher"))
                        it.VK = c_dbl(row("VK"))
                        it.PosVK = c_dbl(row("PosVK"))
                        ' The database column ME is stored in the property pME.
                        it.pME = c_str(row("ME"))
                        it.PE = c_int(row("PE"))
                        it.VPE = c_dbl(row("VPE"))
                        it.Menge = c_dbl(row("Menge"))
                        it.PosAufschlag = c_dbl(row("PosAufschlag"))
                        it.posGUID = c_str(row("posGUID"))
                        Items.Add(it)
                    Next

                    rc = True

                End If

            End If


        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return rc
    End Function


    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sActProcName As String = "Function Tab_BuO_AuftragPosList.Fill_Access " & sFilter
        Dim rc As Boolean = False

        Try
            OK = False
            Items.Clear()

            ' Same columns and order as the MySQL query, quoted with brackets instead of
            ' backticks, so both paths produce identical items.
            Dim SQL As String = "SELECT [PosiD], [Nr], [SchadenLfdNr], [PosNrInt], [PosNr], [IdentNr], [Text], [TextSpeicher], [VK], [PosVK], [ME], [PE], [VPE], [Menge], [PosAufschlag], [posGUID]  FROM BuO_AuftragPos "
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

            rc = Fill_Access_U(SQL)
            OK = rc

        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return rc
    End Function

    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sActProcName As String = "Function Tab_BuO_AuftragPosList.Fill_Access_U "
        Dim rc As Boolean = False

        Try
            Dim dt As New DataTable

            ' Works like Fill_MySQL_U, but over the OleDb connection and DT_FromSQL_Access.
            Dim conn = dbAuftrag.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "BuO_AuftragPos") Then

                    For Each row As Object In dt.Rows
                        Dim it As New Tab_BuO_AuftragPos
                        it.PosiD = c_int(row("PosiD"))
                        it.Nr = c_int(row("Nr"))
                        it.SchadenLfdNr = c_int(row("SchadenLfdNr"))
                        it.PosNrInt = c_int(row("PosNrInt"))
                        it.PosNr = c_str(row("PosNr"))
                        it.IdentNr = c_str(row("IdentNr"))
                        it.Text = c_str(row("Text"))
                        it.TextSpeicher = c_str(row("TextSpeicher"))
                        it.VK = c_dbl(row("VK"))
                        it.PosVK = c_dbl(row("PosVK"))
                        it.pME = c_str(row("ME"))
                        it.PE = c_int(row("PE"))
                        it.VPE = c_dbl(row("VPE"))
                        it.Menge = c_dbl(row("Menge"))
                        it.PosAufschlag = c_dbl(row("PosAufschlag"))
                        it.posGUID = c_str(row("posGUID"))
                        Items.Add(it)
                    Next

                    rc = True

                End If

            End If


        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return rc
    End Function

End Class
