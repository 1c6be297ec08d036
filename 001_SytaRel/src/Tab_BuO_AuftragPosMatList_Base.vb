Imports MySql.Data.MySqlClient
Public MustInherit Class Tab_BuO_AuftragPosMatList_Base
    '	Tab_BuO_AuftragPosMat
    Public Property DBGrp As String = "AUFTRAG"
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_BuO_AuftragPosMat)

    ''' <summary>
    ''' Property initializers run before this body, so DB_Check_Init always receives the "AUFTRAG"
    ''' default unless a subclass changes DBGrp later; any exception is passed to msgError instead
    ''' of being thrown.
    ''' </summary>
    Sub New()
        Dim sSub As String = "Sub Tab_BuO_AuftragPosMatList.new "
        Try
            modDB.DB_Check_Init(DBGrp)
        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Connects like the parameterless constructor, then loads at once, so Items and OK reflect the
    ''' query result as soon as construction finishes.
    ''' </summary>
    Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_BuO_AuftragPosMatList.new " & sFilter
        Try
            modDB.DB_Check_Init(DBGrp)
            Call Fill(sFilter, sOrderBy)
        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Alle Tab_BuO_AuftragPosMat-Eintraege abhaengig WHERE holen und in Items ablegen
    ''' </summary>
    Public Function Fill(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_BuO_AuftragPosMatList.Fill "
        ' Stays False if the backend call throws, because msgError handles the exception and
        ' nothing reassigns the result.
        Fill = False

        Try
            ' The backend is chosen on every call from dbAuftrag.IsMySQL, so the same list type
            ' serves both MySQL and Access databases.
            If dbAuftrag.IsMySQL Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Function
    Private Function Fill_MySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_BuO_AuftragPosMatList.Fill " & sFilter
        Fill_MySQL = False
        Try
            ' OK and Items are reset before the query runs, so a failed load leaves an empty list
            ' with OK False rather than stale rows.
            OK = False
            Items.Clear()
            ' Columns are quoted with backticks for MySQL; this list must contain every name the
            ' row loop in Fill_MySQL_U reads by name.
            Dim sSQL As String = "SELECT `iD`, `Nr`, `SchadenLfdNr`, `IdentNr`, `Text`, `TextSpeicher`, `PosArt`, `EKMat`, `PosEKMat`, `ME`, `PE`, `VPE`, `Menge`, `MitarbNr`, `NUMatchcode`, `posGUID`  FROM BuO_AuftragPosMat "
            ' The filter and order clauses are appended as raw text, so callers pass valid SQL
            ' fragments. For example, sFilter "Nr = 5" and sOrderBy "SchadenLfdNr" give "... FROM
            ' BuO_AuftragPosMat  WHERE Nr = 5 ORDER BY SchadenLfdNr". An empty string skips its
            ' clause.
            If c_len(sFilter) Then sSQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then sSQL &= " ORDER BY " & sOrderBy
            Fill_MySQL = Fill_MySQL_U(sSQL)
            OK = Fill_MySQL
        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Function
    ''' <summary>
    ''' Runs any caller-supplied SELECT and appends one item per row. It neither clears Items nor
    ''' sets OK, so direct callers get rows added after existing ones.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_BuO_AuftragPosMatList.Fill_U "
        Fill_MySQL_U = False
        Try
            Dim MyDataTable As New DataTable
            Dim cnn As MySqlConnection = dbAuftrag.getConnMySQL
            If IsNothing(cnn) = False Then
                ' Returns True only when a connection exists and the query succeeds; a query with
                ' zero rows still returns True with nothing added.
                If DT_FromSQL_MySQL(cnn, MyDataTable, SQL, "BuO_AuftragPosMat") Then
                    Dim Tab_BuO_AuftragPosMat As Tab_BuO_AuftragPosMat
                    For Each dr In MyDataTable.Rows
                        Tab_BuO_AuftragPosMat = New Tab_BuO_AuftragPosMat
                        Tab_BuO_AuftragPosMat.iD = c_int(dr("iD"))
                        Tab_BuO_AuftragPosMat.Nr = c_int(dr("Nr"))
                        Tab_BuO_AuftragPosMat.SchadenLfdNr = c_int(dr("SchadenLfdNr"))
                        Tab_BuO_AuftragPosMat.IdentNr = c_str(dr("IdentNr"))
                        Tab_BuO_AuftragPosMat.Text = c_str(dr("Text"))
                        Tab_BuO_AuftragPosMat.TextSpeicher = c_str(dr("TextSpeicher"))
                        Tab_BuO_AuftragPosMat.PosArt = c_str(dr("PosArt"))
                        Tab_BuO_AuftragPosMat.EKMat = c_dbl(dr("EKMat"))
                        Tab_BuO_AuftragPosMat.PosEKMat = c_dbl(dr("PosEKMat"))
                        ' The database column ME is stored in the property pME; every other column
                        ' keeps its own name.
                        Tab_BuO_AuftragPosMat.pME = c_str(dr("ME"))
                        Tab_BuO_AuftragPosMat.PE = c_int(dr("PE"))
                        Tab_BuO_AuftragPosMat.VPE = c_dbl(dr("VPE"))
                        Tab_BuO_AuftragPosMat.Menge = c_dbl(dr("Menge"))
                        Tab_BuO_AuftragPosMat.MitarbNr = c_int(dr("MitarbNr"))
                        Tab_BuO_AuftragPosMat.NUMatchcode = c_str(dr("NUMatchcode"))
                        Tab_BuO_AuftragPosMat.posGUID = c_str(dr("posGUID"))

                        ' If a conversion throws partway through, the rows added before it stay in
                        ' Items while the function still returns False.
                        Items.Add(Tab_BuO_AuftragPosMat)
                    Next
                    Fill_MySQL_U = True
                End If
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_BuO_AuftragPosMatList.Fill_Access " & sFilter
        Fill_Access = False
        Try
            OK = False
            Items.Clear()
            ' Same query as the MySQL path, but with Access-style square-bracket quoting. The
            ' column list must match the names read in Fill_Access_U.
            Dim sSQL As String = "SELECT [iD], [Nr], [SchadenLfdNr], [IdentNr], [Text], [TextSpeicher], [PosArt], [EKMat], [PosEKMat], [ME], [PE], [VPE], [Menge], [MitarbNr], [NUMatchcode], [posGUID]  FROM BuO_AuftragPosMat "
            If c_len(sFilter) Then sSQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then sSQL &= " ORDER BY " & sOrderBy
            Fill_Access = Fill_Access_U(sSQL)
            OK = Fill_Access
        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors Fill_MySQL_U over the OleDB connection: it appends without clearing Items, leaves OK
    ''' unchanged, and is True only when the connection and query both succeed.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_BuO_AuftragPosMatList.Fill_Access_U "
        Fill_Access_U = False
        Try
            Dim MyDataTable As New DataTable
            ' If getConnOleDB yields Nothing, nothing is read and the result stays False without
            ' an error message.
            Dim conn = dbAuftrag.getConnOleDB
            If IsNothing(conn) = False Then
                If DT_FromSQL_Access(conn, MyDataTable, SQL, "BuO_AuftragPosMat") Then
                    Dim Tab_BuO_AuftragPosMat As Tab_BuO_AuftragPosMat
                    For Each dr In MyDataTable.Rows
                        Tab_BuO_AuftragPosMat = New Tab_BuO_AuftragPosMat
                        Tab_BuO_AuftragPosMat.iD = c_int(dr("iD"))
                        Tab_BuO_AuftragPosMat.Nr = c_int(dr("Nr"))
                        Tab_BuO_AuftragPosMat.SchadenLfdNr = c_int(dr("SchadenLfdNr"))
                        Tab_BuO_AuftragPosMat.IdentNr = c_str(dr("IdentNr"))
                        Tab_BuO_AuftragPosMat.Text = c_str(dr("Text"))
                        Tab_BuO_AuftragPosMat.TextSpeicher = c_str(dr("TextSpeicher"))
                        Tab_BuO_AuftragPosMat.PosArt = c_str(dr("PosArt"))
                        Tab_BuO_AuftragPosMat.EKMat = c_dbl(dr("EKMat"))
                        Tab_BuO_AuftragPosMat.PosEKMat = c_dbl(dr("PosEKMat"))
                        ' As on the MySQL path, column ME feeds pME, so a change to either mapping
                        ' must be made in both loops.
                        Tab_BuO_AuftragPosMat.pME = c_str(dr("ME"))
                        Tab_BuO_AuftragPosMat.PE = c_int(dr("PE"))
                        Tab_BuO_AuftragPosMat.VPE = c_dbl(dr("VPE"))
                        Tab_BuO_AuftragPosMat.Menge = c_dbl(dr("Menge"))
                        Tab_BuO_AuftragPosMat.MitarbNr = c_int(dr("MitarbNr"))
                        Tab_BuO_AuftragPosMat.NUMatchcode = c_str(dr("NUMatchcode"))
                        Tab_BuO_AuftragPosMat.posGUID = c_str(dr("posGUID"))

                        Items.Add(Tab_BuO_AuftragPosMat)
                    Next
                    Fill_Access_U = True
                End If
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Function
End Class
