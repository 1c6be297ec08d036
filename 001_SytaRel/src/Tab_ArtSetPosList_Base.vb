''' <summary>
''' Loads rows of the ArtSetPos table into Items as Tab_ArtSetPos records, reading from either a
''' MySQL or an OleDb (Access) connection depending on dbSet.IsMySQL. Fill picks the back end. The
''' private Fill_MySQL or Fill_Access then builds a SELECT of a fixed column list with an optional
''' WHERE and ORDER BY, and the matching public _U method runs the SQL and maps each returned row
''' field by field. The filter constructor calls DB_Check_Init for the "SET" group and then Fill,
''' while the parameterless constructor only initialises. Every method catches its own exceptions,
''' reports them through modSonst.msgError and returns False instead of throwing.
''' </summary>
Public MustInherit Class Tab_ArtSetPosList_Base
    '
    '--- local DB-Group
    '
    Public Property DBGrp As String = "SET"
    '
    '--- state after fill
    '
    Public Property OK As Boolean = False
    '
    '--- list of data
    '
    Public Property Items As New List(Of Tab_ArtSetPos)
    '
    '--- Konstruktor
    '
    Public Sub New()
        ' The DBGrp initialiser has already run when this body executes, so DB_Check_Init receives
        ' "SET"; Items stays empty and OK stays False until Fill is called.
        Dim sSub As String = "Sub Tab_ArtSetPosList.new "
        '
        Try
            '
            '--- init
            modDB.DB_Check_Init(DBGrp)
            '
        Catch ex As Exception
            ' A failed initialisation is only reported, so the constructor still completes and the
            ' caller gets an object with an empty Items and OK False.
            modSonst.msgError(ex)
        End Try
        '
    End Sub
    ''' <summary>
    ''' sFilter and sOrderBy are handed to Fill unchanged; because Fill reports its own errors
    ''' instead of raising them, a failed load does not surface here, so callers must check OK after
    ''' construction.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_ArtSetPosList.new " & sFilter
        '
        Try
            '
            '--- init
            modDB.DB_Check_Init(DBGrp)
            '
            '--- Daten laden
            Fill(sFilter, sOrderBy)
            '
        Catch ex As Exception
            ' Exceptions raised inside Fill are already caught there, so this handler only sees
            ' failures of DB_Check_Init.
            modSonst.msgError(ex)
        End Try
        '
    End Sub
    '
    '--- fill class with filtered values from view
    '
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ArtSetPosList.Fill "
        ' bRet starts False, so an exception in either branch makes Fill return False.
        Dim bRet As Boolean = False
        '
        Try
            '
            If dbSet.IsMySQL Then
                ' The back end is chosen on every call from dbSet.IsMySQL; both branches select
                ' the same columns and differ only in identifier quoting (backticks versus square
                ' brackets) and in the connection type used.
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
            '
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        ' True only when the chosen back end connected, ran the query and mapped every row; an
        ' empty result set still returns True with Items empty.
        Return bRet
    End Function
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ArtSetPosList.Fill " & sFilter
        Dim bRet As Boolean = False
        '
        Try
            ' OK is cleared and Items emptied before the query runs, so a failed fill never leaves
            ' the previous result flagged as valid, although rows mapped before an exception
            ' remain in Items.
            OK = False
            '
            '--- preset SQL
            Items.Clear()
            ' The filter and order strings are appended verbatim, so they must be valid MySQL
            ' fragments given without the WHERE or ORDER BY keywords. Example: Fill_MySQL("TiteliD
            ' = 5", "PosNrInt") produces "SELECT … FROM ArtSetPos  WHERE TiteliD = 5 ORDER BY
            ' PosNrInt".
            Dim sSql As String = "SELECT `PosiD`, `TiteliD`, `PosNrInt`, `ParentID`, `KzKalk`, `PosNr`, `Posart`, `IdentNr`, `ArtikelNr`, `Text`, `TextSpeicher`, `KzText`, `LohnGrp`, `LohnProStd`, `LohnMin`, `CuRel`, `CuGewicht`, `EKohneCU`, `EKMat`, `EKLohn`, `EK`, `AufschlagMat`, `AufschlagLohn`, `Aufschlag`, `VKMat`, `VKLohn`, `VK`, `VKinclMwSt`, `ME`, `PE`, `VPE`, `Menge`, `KzCuAufschlag`, `VKListe`, `RG`, `KdnRabatt`, `FormelID`, `BildID`, `BildSize`, `KzAufm`, `LfKennz`, `fwVKinclMwSt`, `WerkzeugNr`, `WerkzeugKosten`, `A`, `B`, `C`, `D`, `VKListe2`, `CuBasis`, `PosAufschlag`, `KzMitarbeiterUmsatz`, `Zeile`, `EKFremd`, `EKMasch`, `AufschlagFremd`, `AufschlagMasch`, `VKFremd`, `VKMasch`, `MaschNr`, `MaschMin`, `EKMaschProStd`, `KzPos35a`, `PosBetrag35a`, `Betrag35a`, `RabattMat1`, `posGUID`  FROM ArtSetPos "
            '
            If c_len(sFilter) Then sSql = sSql & " WHERE " & sFilter
            ' Len of an empty string or of Nothing is 0, which converts to False, so no ORDER BY
            ' is added and the row order is left to the database.
            If Len(sOrderBy) Then sSql = sSql & " ORDER BY " & sOrderBy
            '
            '--- Daten laden
            bRet = Fill_MySQL_U(sSql)
            ' OK is assigned only in Fill_MySQL and Fill_Access, so calling Fill_MySQL_U directly
            ' leaves OK unchanged.
            OK = bRet
            '
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Accepts a complete SQL statement. Unlike Fill, it neither clears Items nor touches OK, so
    ''' repeated calls append records. The result must contain every column read below; a missing
    ''' column makes the row lookup throw, and the method then reports the error and returns False.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_ArtSetPosList.Fill_U "
        Dim bRet As Boolean = False
        '
        Try
            Dim dT As New DataTable
            ' If no connection is returned, the method falls through with bRet still False and
            ' Items untouched.
            Dim dC As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
            '
            If Not IsNothing(dC) Then
                ' When DT_FromSQL_MySQL reports failure, nothing is added and False is returned;
                ' "ArtSetPos" is passed as the name for the filled table.
                If DT_FromSQL_MySQL(dC, dT, SQL, "ArtSetPos") Then
                    '
                    '--- Daten aufbereiten
                    For Each Row In dT.Rows
                        ' One new record is created per row; the c_int, c_dbl, c_bool and c_str
                        ' helpers convert each raw field value to the type of the target property.
                        Dim rec As New Tab_ArtSetPos
                        '
                        rec.PosiD = c_int(Row.Item("PosiD"))
                        rec.TiteliD = c_int(Row.Item("TiteliD"))
                        rec.PosNrInt = c_int(Row.Item("PosNrInt"))
                        rec.ParentID = c_int(Row.Item("ParentID"))
                        rec.KzKalk = c_bool(Row.Item("KzKalk"))
                        rec.PosNr = c_str(Row.Item("PosNr"))
                        rec.Posart = c_str(Row.Item("Posart"))
                        rec.IdentNr = c_str(Row.Item("IdentNr"))
                        rec.ArtikelNr = c_str(Row.Item("ArtikelNr"))
                        rec.Text = c_str(Row.Item("Text"))
                        rec.TextSpeicher = c_str(Row.Item("TextSpeicher"))
                        rec.KzText = c_bool(Row.Item("KzText"))
                        rec.LohnGrp = c_int(Row.Item("LohnGrp"))
                        rec.LohnProStd = c_dbl(Row.Item("LohnProStd"))
                        rec.LohnMin = c_dbl(Row.Item("LohnMin"))
                        rec.CuRel = c_int(Row.Item("CuRel"))
                        rec.CuGewicht = c_dbl(Row.Item("CuGewicht"))
                        rec.EKohneCU = c_dbl(Row.Item("EKohneCU"))
                        rec.EKMat = c_dbl(Row.Item("EKMat"))
                        rec.EKLohn = c_dbl(Row.Item("EKLohn"))
                        rec.EK = c_dbl(Row.Item("EK"))
                        rec.AufschlagMat = c_dbl(Row.Item("AufschlagMat"))
                        rec.AufschlagLohn = c_dbl(Row.Item("AufschlagLohn"))
                        rec.Aufschlag = c_dbl(Row.Item("Aufschlag"))
                        rec.VKMat = c_dbl(Row.Item("VKMat"))
                        rec.VKLohn = c_dbl(Row.Item("VKLohn"))
                        rec.VK = c_dbl(Row.Item("VK"))
                        rec.VKinclMwSt = c_dbl(Row.Item("VKinclMwSt"))
                        ' The column ME is stored in the property pME, not in a property named ME;
                        ' the Access mapping does the same.
                        rec.pME = c_str(Row.Item("ME"))
                        rec.PE = c_int(Row.Item("PE"))
                        rec.VPE = c_dbl(Row.Item("VPE"))
                        rec.Menge = c_dbl(Row.Item("Menge"))
                        rec.KzCuAufschlag = c_bool(Row.Item("KzCuAufschlag"))
                        rec.VKListe = c_dbl(Row.Item("VKListe"))
                        rec.RG = c_str(Row.Item("RG"))
                        rec.KdnRabatt = c_dbl(Row.Item("KdnRabatt"))
                        rec.FormelID = c_int(Row.Item("FormelID"))
                        rec.BildID = c_int(Row.Item("BildID"))
                        rec.BildSize = c_dbl(Row.Item("BildSize"))
                        rec.KzAufm = c_bool(Row.Item("KzAufm"))
                        rec.LfKennz = c_str(Row.Item("LfKennz"))
                        rec.fwVKinclMwSt = c_dbl(Row.Item("fwVKinclMwSt"))
                        rec.WerkzeugNr = c_str(Row.Item("WerkzeugNr"))
                        rec.WerkzeugKosten = c_dbl(Row.Item("WerkzeugKosten"))
                        rec.A = c_dbl(Row.Item("A"))
                        rec.B = c_dbl(Row.Item("B"))
                        rec.C = c_dbl(Row.Item("C"))
                        rec.D = c_dbl(Row.Item("D"))
                        rec.VKListe2 = c_dbl(Row.Item("VKListe2"))
                        rec.CuBasis = c_dbl(Row.Item("CuBasis"))
                        rec.PosAufschlag = c_dbl(Row.Item("PosAufschlag"))
                        rec.KzMitarbeiterUmsatz = c_bool(Row.Item("KzMitarbeiterUmsatz"))
                        rec.Zeile = c_str(Row.Item("Zeile"))
                        rec.EKFremd = c_dbl(Row.Item("EKFremd"))
                        rec.EKMasch = c_dbl(Row.Item("EKMasch"))
                        rec.AufschlagFremd = c_dbl(Row.Item("AufschlagFremd"))
                        rec.AufschlagMasch = c_dbl(Row.Item("AufschlagMasch"))
                        rec.VKFremd = c_dbl(Row.Item("VKFremd"))
                        rec.VKMasch = c_dbl(Row.Item("VKMasch"))
                        rec.MaschNr = c_str(Row.Item("MaschNr"))
                        rec.MaschMin = c_dbl(Row.Item("MaschMin"))
                        rec.EKMaschProStd = c_dbl(Row.Item("EKMaschProStd"))
                        rec.KzPos35a = c_bool(Row.Item("KzPos35a"))
                        rec.PosBetrag35a = c_dbl(Row.Item("PosBetrag35a"))
                        rec.Betrag35a = c_dbl(Row.Item("Betrag35a"))
                        rec.RabattMat1 = c_dbl(Row.Item("RabattMat1"))
                        rec.posGUID = c_str(Row.Item("posGUID"))
                        '
                        Items.Add(rec)
                    Next
                    ' Set only after the loop finishes, so an exception on any row leaves bRet
                    ' False while the records already added stay in Items.
                    bRet = True
                End If
            End If
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Access counterpart of Fill_MySQL with the same column list and the same handling of OK and
    ''' Items. Identifiers are written in square brackets, and the filter and order fragments must
    ''' be written in Access SQL.
    ''' </summary>
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ArtSetPosList.Fill_Access " & sFilter
        Dim bRet As Boolean = False
        '
        Try
            OK = False
            '
            '--- preset SQL
            Items.Clear()
            ' This column list and the row mapping in Fill_Access_U are separate copies of the
            ' MySQL ones; a column added or renamed must be changed in all four places to keep
            ' both back ends consistent.
            Dim sSql As String = "SELECT [PosiD], [TiteliD], [PosNrInt], [ParentID], [KzKalk], [PosNr], [Posart], [IdentNr], [ArtikelNr], [Text], [TextSpeicher], [KzText], [LohnGrp], [LohnProStd], [LohnMin], [CuRel], [CuGewicht], [EKohneCU], [EKMat], [EKLohn], [EK], [AufschlagMat], [AufschlagLohn], [Aufschlag], [VKMat], [VKLohn], [VK], [VKinclMwSt], [ME], [PE], [VPE], [Menge], [KzCuAufschlag], [VKListe], [RG], [KdnRabatt], [FormelID], [BildID], [BildSize], [KzAufm], [LfKennz], [fwVKinclMwSt], [WerkzeugNr], [WerkzeugKosten], [A], [B], [C], [D], [VKListe2], [CuBasis], [PosAufschlag], [KzMitarbeiterUmsatz], [Zeile], [EKFremd], [EKMasch], [AufschlagFremd], [AufschlagMasch], [VKFremd], [VKMasch], [MaschNr], [MaschMin], [EKMaschProStd], [KzPos35a], [PosBetrag35a], [Betrag35a], [RabattMat1], [posGUID]  FROM ArtSetPos "
            '
            If c_len(sFilter) Then sSql = sSql & " WHERE " & sFilter
            If Len(sOrderBy) Then sSql = sSql & " ORDER BY " & sOrderBy
            '
            '--- Daten laden
            bRet = Fill_Access_U(sSql)
            ' As in the MySQL path, OK mirrors the outcome of the load, so a caller can test OK
            ' instead of keeping the return value.
            OK = bRet
            '
        Catch ex As Exception
            modSonst.msgError(ex)
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Mirrors Fill_MySQL_U over the OleDb connection from dbSet.getConnOleDB: it runs any full SQL
    ''' statement, appends to Items without clearing it and leaves OK alone.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_ArtSetPosList.Fill_Access_U "
        Dim bRet As Boolean = False
        '
        Try
            Dim dT As New DataTable
            ' A missing OleDb connection skips the query entirely and the method returns False.
            Dim dC As System.Data.OleDb.OleDbConnection = dbSet.getConnOleDB
            '
            If Not IsNothing(dC) Then
                ' If DT_FromSQL_Access reports failure, the loop is skipped and no records are
                ' added.
                If DT_FromSQL_Access(dC, dT, SQL, "ArtSetPos") Then
                    '
                    '--- Daten aufbereiten
                    For Each Row In dT.Rows
                        Dim rec As New Tab_ArtSetPos
                        '
                        rec.PosiD = c_int(Row.Item("PosiD"))
                        rec.TiteliD = c_int(Row.Item("TiteliD"))
                        rec.PosNrInt = c_int(Row.Item("PosNrInt"))
                        rec.ParentID = c_int(Row.Item("ParentID"))
                        rec.KzKalk = c_bool(Row.Item("KzKalk"))
                        rec.PosNr = c_str(Row.Item("PosNr"))
                        rec.Posart = c_str(Row.Item("Posart"))
                        rec.IdentNr = c_str(Row.Item("IdentNr"))
                        rec.ArtikelNr = c_str(Row.Item("ArtikelNr"))
                        rec.Text = c_str(Row.Item("Text"))
                        rec.TextSpeicher = c_str(Row.Item("TextSpeicher"))
                        rec.KzText = c_bool(Row.Item("KzText"))
                        rec.LohnGrp = c_int(Row.Item("LohnGrp"))
                        rec.LohnProStd = c_dbl(Row.Item("LohnProStd"))
                        rec.LohnMin = c_dbl(Row.Item("LohnMin"))
                        rec.CuRel = c_int(Row.Item("CuRel"))
                        rec.CuGewicht = c_dbl(Row.Item("CuGewicht"))
                        rec.EKohneCU = c_dbl(Row.Item("EKohneCU"))
                        rec.EKMat = c_dbl(Row.Item("EKMat"))
                        rec.EKLohn = c_dbl(Row.Item("EKLohn"))
                        rec.EK = c_dbl(Row.Item("EK"))
                        rec.AufschlagMat = c_dbl(Row.Item("AufschlagMat"))
                        rec.AufschlagLohn = c_dbl(Row.Item("AufschlagLohn"))
                        rec.Aufschlag = c_dbl(Row.Item("Aufschlag"))
                        rec.VKMat = c_dbl(Row.Item("VKMat"))
                        rec.VKLohn = c_dbl(Row.Item("VKLohn"))
                        rec.VK = c_dbl(Row.Item("VK"))
                        rec.VKinclMwSt = c_dbl(Row.Item("VKinclMwSt"))
                        ' Same ME-to-pME mapping as the MySQL path.
                        rec.pME = c_str(Row.Item("ME"))
                        rec.PE = c_int(Row.Item("PE"))
                        rec.VPE = c_dbl(Row.Item("VPE"))
                        rec.Menge = c_dbl(Row.Item("Menge"))
                        rec.KzCuAufschlag = c_bool(Row.Item("KzCuAufschlag"))
                        rec.VKListe = c_dbl(Row.Item("VKListe"))
                        rec.RG = c_str(Row.Item("RG"))
                        rec.KdnRabatt = c_dbl(Row.Item("KdnRabatt"))
                        rec.FormelID = c_int(Row.Item("FormelID"))
                        rec.BildID = c_int(Row.Item("BildID"))
                        rec.BildSize = c_dbl(Row.Item("BildSize"))
                        rec.KzAufm = c_bool(Row.Item("KzAufm"))
                        rec.LfKennz = c_str(Row.Item("LfKennz"))
                        rec.fwVKinclMwSt = c_dbl(Row.Item("fwVKinclMwSt"))
                        rec.WerkzeugNr = c_str(Row.Item("WerkzeugNr"))
                        rec.WerkzeugKosten = c_dbl(Row.Item("WerkzeugKosten"))
                        rec.A = c_dbl(Row.Item("A"))
                        rec.B = c_dbl(Row.Item("B"))
                        rec.C = c_dbl(Row.Item("C"))
                        rec.D = c_dbl(Row.Item("D"))
                        rec.VKListe2 = c_dbl(Row.Item("VKListe2"))
                        rec.CuBasis = c_dbl(Row.Item("CuBasis"))
                        rec.PosAufschlag = c_dbl(Row.Item("PosAufschlag"))
                        rec.KzMitarbeiterUmsatz = c_bool(Row.Item("KzMitarbeiterUmsatz"))
                        rec.Zeile = c_str(Row.Item("Zeile"))
                        rec.EKFremd = c_dbl(Row.Item("EKFremd"))
                        rec.EKMasch = c_dbl(Row.Item("EKMasch"))
                        rec.AufschlagFremd = c_dbl(Row.Item("AufschlagFremd"))
                        rec.AufschlagMasch = c_dbl(Row.Item("AufschlagMasch"))
                        rec.VKFremd = c_dbl(Row.Item("VKFremd"))
                        rec.VKMasch = c_dbl(Row.Item("VKMasch"))
                        rec.MaschNr = c_str(Row.Item("MaschNr"))
                        rec.MaschMin = c_dbl(Row.Item("MaschMin"))
                        rec.EKMaschProStd = c_dbl(Row.Item("EKMaschProStd"))
                        rec.KzPos35a = c_bool(Row.Item("KzPos35a"))
                        rec.PosBetrag35a = c_dbl(Row.Item("PosBetrag35a"))
                        rec.Betrag35a = c_dbl(Row.Item("Betrag35a"))
                        rec.RabattMat1 = c_dbl(Row.Item("RabattMat1"))
                        rec.posGUID = c_str(Row.Item("posGUID"))
                        '
                        Items.Add(rec)
                    Next
                    ' True means the query succeeded and every row was mapped, even when no rows
                    ' came back.
                    bRet = True
                End If
            End If
        Catch ex As Exception
            ' An exception on any row ends the loop early; records added before it remain in
            ' Items, and False is returned.
            modSonst.msgError(ex)
        End Try
        Return bRet
    End Function
    '
End Class
