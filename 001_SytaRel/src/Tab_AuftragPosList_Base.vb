Option Compare Text

''' <summary>
'''   Auftragspositionen 
''' </summary>
Public MustInherit Class Tab_AuftragPosList_Base
    ''' <summary>
    ''' Document type key for the list; Init sets it, it forms the table name together with Zus, and
    ''' it is passed to every Tab_AuftragPos this list creates.
    ''' </summary>
    Public Property Belegart As String = ""
    Public Property dbBeleg As DB
    ''' <summary>
    ''' Suffix appended to Belegart to get the table name, e.g. "Auftrag" &amp; "Pos" gives
    ''' "AuftragPos". It is read only inside Init, so a change after Init has no effect until Init
    ''' runs again.
    ''' </summary>
    Public Property Zus As String = "Pos"
    ''' <summary>
    ''' Set to "Auftrag" or "Wartung" for the two known Belegart values; for any other value Init
    ''' leaves it unchanged.
    ''' </summary>
    Public Property DBGrp As String = ""
    ''' <summary>
    ''' Table queried by both fill paths and passed to the DataTable loaders; Init sets it for every
    ''' Belegart, including unknown ones.
    ''' </summary>
    Public Property TableName As String = ""
    ''' <summary>
    ''' True only after Fill_MySQL or Fill_Access succeeds. Calling Fill_MySQL_U or Fill_Access_U
    ''' directly leaves this flag as it was.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    '''  The Auftragspositionen
    ''' </summary>
    Public Property Items As New List(Of Tab_AuftragPos)

    ''' <summary>
    ''' The Auftragspositionen
    ''' </summary>
    Public Sub New(ByVal sBelegart As String, ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        ' Init must run before Fill, because Fill reads dbBeleg and TableName, which Init sets.
        ' Errors are reported through msgError and not rethrown, so a failed constructor still
        ' returns an object, with Items empty and OK False.
        Dim sFunk As String = "Sub Tab_AuftragPosList_Base.new " & sFilter
        Try
            ' If Init fails or the Belegart is unknown, dbBeleg stays Nothing. Fill then throws on
            ' dbBeleg.IsMySQL, catches the error itself and returns False.
            Init(sBelegart)
            Fill(sFilter, sOrderBy)

        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Sub

    Public Sub Init(ByVal sBelegart As String)
        Dim sFunk As String = "Sub Tab_AuftragList_Base.Init " & sBelegart
        Try
            ' The key is stored before the Select, so Belegart and TableName are set even when the
            ' value matches neither case.
            Belegart = sBelegart
            TableName = Belegart & Zus
            ' Under Option Compare Text this Select matches without regard to case, so "auftrag"
            ' selects the first branch. The table name keeps the caller's spelling.
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    ' The group check runs before the global database object is read. dbBeleg
                    ' takes whatever dbAuftrag holds once that call returns.
                    Call DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    Call DB_Check_Init(DBGrp)
                    ' Same order as the Auftrag branch: check the Wartung group first, then take
                    ' dbWartung.
                    dbBeleg = dbWartung
            End Select
        Catch ex As Exception
            Call msgError(ex)
        End Try
    End Sub

    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_AuftragPosList_Base.Fill "
        Dim b As Boolean = False
        Try
            ' The dialect is chosen per call from the database object, so each Fill goes to
            ' exactly one of the two query builders.
            If dbBeleg.IsMySQL Then
                b = Fill_MySQL(sFilter, sOrderBy)
            Else
                b = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            Call msgError(ex)
        End Try
        ' False if the query failed, if the connection was missing, or if anything threw before or
        ' during the fill, including a Nothing dbBeleg.
        Return b
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_AuftragPosList.Fill " & sFilter
        Dim b As Boolean = False
        Try
            ' OK is reset and Items cleared before the query runs. A failed reload therefore
            ' leaves an empty list with OK False, never stale rows.
            Me.OK = False
            Me.Items.Clear()

            ' Column names are quoted with backticks for MySQL. Every column listed here is read
            ' by name in Fill_MySQL_U, so the two lists must stay in step.
            Dim SQL As String = "SELECT `PosiD`, `TiteliD`, `PosNrInt`, `UPosNr`, `ParentID`, `KzKalk`, `PosNr`, `PosArt`, `IdentNr`, `ArtikelNr`, `Text`, `TextSpeicher`, `KzText`, `LohnGrp`, `LohnProStd`, `LohnMin`, `CuRel`, `CuGewicht`, `EKohneCU`, `EKMat`, `EKLohn`, `EK`, `AufschlagMat`, `AufschlagLohn`, `Aufschlag`, `VKMat`, `VKLohn`, `VK`, `VKinclMwSt`, `ME`, `PE`, `VPE`, `Menge`, `Kostenart`, `KzCuAufschlag`, `VKListe`, `RG`, `KdnRabatt`, `FormelID`, `BildID`, `BildSize`, `KzAufm`, `LfKennz`, `VKinclMwStListe`, `WerkzeugNr`, `WerkzeugKosten`, `A`, `B`, `C`, `D`, `VKListe2`, `CuBasis`, `PosAufschlag`, `PosUmsatzMitarbeiter`, `Zeile`, `EKFremd`, `EKMasch`, `AufschlagFremd`, `AufschlagMasch`, `VKFremd`, `VKMasch`, `MaschNr`, `MaschMin`, `EKMaschProStd`, `KzPos35a`, `PosBetrag35a`, `Betrag35a`, `RabattMat1`, `posGUID` " &
                          " FROM " & TableName
            ' The filter and the sort order are appended verbatim, so the caller must write them
            ' in MySQL syntax. For example, sFilter "TiteliD = 5" and sOrderBy "PosNrInt" give
            ' "... FROM AuftragPos WHERE TiteliD = 5 ORDER BY PosNrInt".
            If c_len(sFilter) Then SQL &= " WHERE " & sFilter
            ' Len returns 0 for an empty or Nothing string, which converts to False, so the clause
            ' is left out. Any non-zero length counts as True.
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy

            b = Fill_MySQL_U(SQL)
            ' OK mirrors the loader's result, so it becomes True even when the query returned no
            ' rows.
            Me.OK = b

        Catch ex As Exception
            Call msgError(ex)
        End Try
        Return b
    End Function

    ''' <summary>
    ''' Public so callers can run their own SELECT. It neither clears Items nor touches OK, so rows
    ''' are appended to any already in the list. The result set must contain every column read
    ''' below, or the row indexer throws.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunk As String = "Function Tab_AuftragPosList.Fill_U "
        Dim b As Boolean = False
        Try
            Dim DT As New Data.DataTable
            ' If no connection is returned, the function returns False without reporting an error.
            Dim conn = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                ' Returns False and adds nothing if the query helper reports failure. TableName is
                ' passed along with the SQL.
                If DT_FromSQL_MySQL(conn, DT, SQL, TableName) Then
                    ' DataRowCollection is not generic, so row is typed Object and each row("...")
                    ' call is a late-bound DataRow indexer access.
                    For Each row In DT.Rows
                        ' Each position gets the list's own Belegart, so every item carries the
                        ' same document type as the list.
                        Dim oItem As New Tab_AuftragPos(Belegart)
                        oItem.PosiD = c_int(row("PosiD"))
                        oItem.TiteliD = c_int(row("TiteliD"))
                        oItem.PosNrInt = c_int(row("PosNrInt"))
                        oItem.UPosNr = c_int(row("UPosNr"))
                        oItem.ParentID = c_int(row("ParentID"))
                        oItem.KzKalk = c_bool(row("KzKalk"))
                        oItem.PosNr = c_str(row("PosNr"))
                        oItem.PosArt = c_str(row("PosArt"))
                        oItem.IdentNr = c_str(row("IdentNr"))
                        oItem.ArtikelNr = c_str(row("ArtikelNr"))
                        oItem.Text = c_str(row("Text"))
                        oItem.TextSpeicher = c_str(row("TextSpeicher"))
                        oItem.KzText = c_bool(row("KzText"))
                        oItem.LohnGrp = c_int(row("LohnGrp"))
                        oItem.LohnProStd = c_dbl(row("LohnProStd"))
                        oItem.LohnMin = c_dbl(row("LohnMin"))
                        oItem.CuRel = c_int(row("CuRel"))
                        oItem.CuGewicht = c_dbl(row("CuGewicht"))
                        oItem.EKohneCU = c_dbl(row("EKohneCU"))
                        oItem.EKMat = c_dbl(row("EKMat"))
                        oItem.EKLohn = c_dbl(row("EKLohn"))
                        oItem.EK = c_dbl(row("EK"))
                        oItem.AufschlagMat = c_dbl(row("AufschlagMat"))
                        oItem.AufschlagLohn = c_dbl(row("AufschlagLohn"))
                        oItem.Aufschlag = c_dbl(row("Aufschlag"))
                        oItem.VKMat = c_dbl(row("VKMat"))
                        oItem.VKLohn = c_dbl(row("VKLohn"))
                        oItem.VK = c_dbl(row("VK"))
                        oItem.VKinclMwSt = c_dbl(row("VKinclMwSt"))
                        ' The column is named ME, but the value is stored in pME.
                        oItem.pME = c_str(row("ME"))
                        oItem.PE = c_int(row("PE"))
                        oItem.VPE = c_dbl(row("VPE"))
                        oItem.Menge = c_dbl(row("Menge"))
                        oItem.Kostenart = c_int(row("Kostenart"))
                        oItem.KzCuAufschlag = c_bool(row("KzCuAufschlag"))
                        oItem.VKListe = c_dbl(row("VKListe"))
                        oItem.RG = c_str(row("RG"))
                        oItem.KdnRabatt = c_dbl(row("KdnRabatt"))
                        oItem.FormelID = c_int(row("FormelID"))
                        oItem.BildID = c_int(row("BildID"))
                        oItem.BildSize = c_dbl(row("BildSize"))
                        oItem.KzAufm = c_bool(row("KzAufm"))
                        oItem.LfKennz = c_str(row("LfKennz"))
                        oItem.VKinclMwStListe = c_dbl(row("VKinclMwStListe"))
                        oItem.WerkzeugNr = c_str(row("WerkzeugNr"))
                        oItem.WerkzeugKosten = c_dbl(row("WerkzeugKosten"))
                        oItem.A = c_dbl(row("A"))
                        oItem.B = c_dbl(row("B"))
                        oItem.C = c_dbl(row("C"))
                        oItem.D = c_dbl(row("D"))
                        oItem.VKListe2 = c_dbl(row("VKListe2"))
                        oItem.CuBasis = c_dbl(row("CuBasis"))
                        oItem.PosAufschlag = c_dbl(row("PosAufschlag"))
                        oItem.PosUmsatzMitarbeiter = c_dbl(row("PosUmsatzMitarbeiter"))
                        oItem.Zeile = c_str(row("Zeile"))
                        oItem.EKFremd = c_dbl(row("EKFremd"))
                        oItem.EKMasch = c_dbl(row("EKMasch"))
                        oItem.AufschlagFremd = c_dbl(row("AufschlagFremd"))
                        oItem.AufschlagMasch = c_dbl(row("AufschlagMasch"))
                        oItem.VKFremd = c_dbl(row("VKFremd"))
                        oItem.VKMasch = c_dbl(row("VKMasch"))
                        oItem.MaschNr = c_str(row("MaschNr"))
                        oItem.MaschMin = c_dbl(row("MaschMin"))
                        oItem.EKMaschProStd = c_dbl(row("EKMaschProStd"))
                        oItem.KzPos35a = c_bool(row("KzPos35a"))
                        oItem.PosBetrag35a = c_dbl(row("PosBetrag35a"))
                        oItem.Betrag35a = c_dbl(row("Betrag35a"))
                        oItem.RabattMat1 = c_dbl(row("RabattMat1"))
                        oItem.posGUID = c_str(row("posGUID"))
                        ' An item is added only after all of its fields are converted. If a later
                        ' row throws, the items already added stay in the list, while the function
                        ' returns False.
                        Me.Items.Add(oItem)
                    Next
                    ' True as soon as the query succeeds, even when DT had no rows and Items stays
                    ' unchanged.
                    b = True
                End If
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try
        Return b
    End Function

    ''' <summary>
    ''' Access counterpart of Fill_MySQL. It resets state the same way and differs only in the
    ''' identifier quoting and the loader it calls.
    ''' </summary>
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_AuftragPosList.Fill_Access " & sFilter
        Dim b As Boolean = False
        Try
            Me.OK = False
            Me.Items.Clear()

            ' Column names are quoted with square brackets for Access/OLE DB. Keep this list
            ' identical to the MySQL one and to the reads in Fill_Access_U.
            Dim SQL As String = "SELECT [PosiD], [TiteliD], [PosNrInt], [UPosNr], [ParentID], [KzKalk], [PosNr], [PosArt], [IdentNr], [ArtikelNr], [Text], [TextSpeicher], [KzText], [LohnGrp], [LohnProStd], [LohnMin], [CuRel], [CuGewicht], [EKohneCU], [EKMat], [EKLohn], [EK], [AufschlagMat], [AufschlagLohn], [Aufschlag], [VKMat], [VKLohn], [VK], [VKinclMwSt], [ME], [PE], [VPE], [Menge], [Kostenart], [KzCuAufschlag], [VKListe], [RG], [KdnRabatt], [FormelID], [BildID], [BildSize], [KzAufm], [LfKennz], [VKinclMwStListe], [WerkzeugNr], [WerkzeugKosten], [A], [B], [C], [D], [VKListe2], [CuBasis], [PosAufschlag], [PosUmsatzMitarbeiter], [Zeile], [EKFremd], [EKMasch], [AufschlagFremd], [AufschlagMasch], [VKFremd], [VKMasch], [MaschNr], [MaschMin], [EKMaschProStd], [KzPos35a], [PosBetrag35a], [Betrag35a], [RabattMat1], [posGUID] " &
                          " FROM " & TableName
            ' As on the MySQL path, the filter and order are inserted as written, so they must use
            ' Access syntax, such as bracketed names.
            If c_len(sFilter) Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy

            b = Fill_Access_U(SQL)
            Me.OK = b

        Catch ex As Exception
            Call msgError(ex)
        End Try
        Return b
    End Function

    ''' <summary>
    ''' Same contract as Fill_MySQL_U: it appends without clearing, leaves OK alone, and returns
    ''' True for a successful query even if it returned zero rows.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunk As String = "Function Tab_AuftragPosList.Fill_Access_U "
        Dim b As Boolean = False
        Try
            Dim DT As New Data.DataTable
            ' Uses the OLE DB connection of the same database object. A Nothing connection makes
            ' the function return False without a message.
            Dim conn = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, DT, SQL, TableName) Then
                    For Each row In DT.Rows
                        Dim oItem As New Tab_AuftragPos(Belegart)
                        oItem.PosiD = c_int(row("PosiD"))
                        oItem.TiteliD = c_int(row("TiteliD"))
                        oItem.PosNrInt = c_int(row("PosNrInt"))
                        oItem.UPosNr = c_int(row("UPosNr"))
                        oItem.ParentID = c_int(row("ParentID"))
                        oItem.KzKalk = c_bool(row("KzKalk"))
                        oItem.PosNr = c_str(row("PosNr"))
                        oItem.PosArt = c_str(row("PosArt"))
                        oItem.IdentNr = c_str(row("IdentNr"))
                        oItem.ArtikelNr = c_str(row("ArtikelNr"))
                        oItem.Text = c_str(row("Text"))
                        oItem.TextSpeicher = c_str(row("TextSpeicher"))
                        oItem.KzText = c_bool(row("KzText"))
                        oItem.LohnGrp = c_int(row("LohnGrp"))
                        oItem.LohnProStd = c_dbl(row("LohnProStd"))
                        oItem.LohnMin = c_dbl(row("LohnMin"))
                        oItem.CuRel = c_int(row("CuRel"))
                        oItem.CuGewicht = c_dbl(row("CuGewicht"))
                        oItem.EKohneCU = c_dbl(row("EKohneCU"))
                        oItem.EKMat = c_dbl(row("EKMat"))
                        oItem.EKLohn = c_dbl(row("EKLohn"))
                        oItem.EK = c_dbl(row("EK"))
                        oItem.AufschlagMat = c_dbl(row("AufschlagMat"))
                        oItem.AufschlagLohn = c_dbl(row("AufschlagLohn"))
                        oItem.Aufschlag = c_dbl(row("Aufschlag"))
                        oItem.VKMat = c_dbl(row("VKMat"))
                        oItem.VKLohn = c_dbl(row("VKLohn"))
                        oItem.VK = c_dbl(row("VK"))
                        oItem.VKinclMwSt = c_dbl(row("VKinclMwSt"))
                        ' As on the MySQL path, the ME column is stored in pME.
                        oItem.pME = c_str(row("ME"))
                        oItem.PE = c_int(row("PE"))
                        oItem.VPE = c_dbl(row("VPE"))
                        oItem.Menge = c_dbl(row("Menge"))
                        oItem.Kostenart = c_int(row("Kostenart"))
                        oItem.KzCuAufschlag = c_bool(row("KzCuAufschlag"))
                        oItem.VKListe = c_dbl(row("VKListe"))
                        oItem.RG = c_str(row("RG"))
                        oItem.KdnRabatt = c_dbl(row("KdnRabatt"))
                        oItem.FormelID = c_int(row("FormelID"))
                        oItem.BildID = c_int(row("BildID"))
                        oItem.BildSize = c_dbl(row("BildSize"))
                        oItem.KzAufm = c_bool(row("KzAufm"))
                        oItem.LfKennz = c_str(row("LfKennz"))
                        oItem.VKinclMwStListe = c_dbl(row("VKinclMwStListe"))
                        oItem.WerkzeugNr = c_str(row("WerkzeugNr"))
                        oItem.WerkzeugKosten = c_dbl(row("WerkzeugKosten"))
                        oItem.A = c_dbl(row("A"))
                        oItem.B = c_dbl(row("B"))
                        oItem.C = c_dbl(row("C"))
                        oItem.D = c_dbl(row("D"))
                        oItem.VKListe2 = c_dbl(row("VKListe2"))
                        oItem.CuBasis = c_dbl(row("CuBasis"))
                        oItem.PosAufschlag = c_dbl(row("PosAufschlag"))
                        oItem.PosUmsatzMitarbeiter = c_dbl(row("PosUmsatzMitarbeiter"))
                        oItem.Zeile = c_str(row("Zeile"))
                        oItem.EKFremd = c_dbl(row("EKFremd"))
                        oItem.EKMasch = c_dbl(row("EKMasch"))
                        oItem.AufschlagFremd = c_dbl(row("AufschlagFremd"))
                        oItem.AufschlagMasch = c_dbl(row("AufschlagMasch"))
                        oItem.VKFremd = c_dbl(row("VKFremd"))
                        oItem.VKMasch = c_dbl(row("VKMasch"))
                        oItem.MaschNr = c_str(row("MaschNr"))
                        oItem.MaschMin = c_dbl(row("MaschMin"))
                        oItem.EKMaschProStd = c_dbl(row("EKMaschProStd"))
                        oItem.KzPos35a = c_bool(row("KzPos35a"))
                        oItem.PosBetrag35a = c_dbl(row("PosBetrag35a"))
                        oItem.Betrag35a = c_dbl(row("Betrag35a"))
                        oItem.RabattMat1 = c_dbl(row("RabattMat1"))
                        oItem.posGUID = c_str(row("posGUID"))
                        Me.Items.Add(oItem)
                    Next
                    ' Reached only when the Access query helper succeeded and every row converted
                    ' without an exception.
                    b = True
                End If
            End If

        Catch ex As Exception
            Call msgError(ex)
        End Try
        Return b
    End Function

End Class
