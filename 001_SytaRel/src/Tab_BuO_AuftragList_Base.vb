Imports MySql.Data.MySqlClient
Imports System.Data.OleDb


''' <summary>
''' Holds the rows of the BuO_Auftrag table as a list of Tab_BuO_Auftrag objects, loaded from either
''' a MySQL or an Access (OleDb) backend; being MustInherit, it is only created through a derived
''' class, whose constructor calls one of the two below.
''' </summary>
Public MustInherit Class Tab_BuO_AuftragList_Base

    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors; property initializers run before the
    ''' constructor body, so the value "AUFTRAG" is already set when that call happens.
    ''' </summary>
    Public Property DBGrp As String = "AUFTRAG"
    ''' <summary>
    ''' Success flag of the last load; Fill_MySQL and Fill_Access set it to False first and then to
    ''' their result, so it stays False after a failure there, while calling Fill_MySQL_U or
    ''' Fill_Access_U directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False

    ''' <summary>
    ''' Result rows in the order the query returned them; created empty at construction, so Count is
    ''' 0 until a load succeeds.
    ''' </summary>
    Public Property Items As List(Of Tab_BuO_Auftrag) = New List(Of Tab_BuO_Auftrag)()

    '---------------------------------------------------------------------------------------------------------------------
    Public Sub New()
        ' Prepares the database group without loading anything; Items stays empty and OK stays
        ' False until Fill is called.
        Dim csFunc As String = "Sub Tab_BuO_AuftragList.new "

        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the database group and loads the matching rows at once; Fill's return value is
    ''' discarded here, so callers read OK to learn whether the load worked, and if DB_Check_Init
    ''' throws, Fill is skipped and the error goes to msgError.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        Dim csFunc As String = "Sub Tab_BuO_AuftragList.new " & sFilter

        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------------------
    Public Function Fill(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim csFunc As String = "Function Tab_BuO_AuftragList.Fill "

        ' Starts False so that an exception in either branch makes Fill return False.
        Dim bRet As Boolean = False

        Try
            ' The backend is chosen on every call from dbAuftrag.IsMySQL; both branches paste
            ' sFilter and sOrderBy into the SQL unchanged, so a caller must write them in the
            ' syntax of the active backend, for example quoting a hyphenated column with backticks
            ' for MySQL and with square brackets for Access.
            If dbAuftrag.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    '---------------------------------------------------------------------------------------------------------------------
    Private Function Fill_MySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim csFunc As String = "Function Tab_BuO_AuftragList.Fill " & sFilter

        Dim bRet As Boolean = False
        Dim SQL As String

        Try
            ' Reset before querying so that a failure before any row is read leaves OK False and
            ' Items empty instead of showing the previous result.
            OK = False
            Items.Clear()

            ' Names every column the loop in Fill_MySQL_U reads; backticks are needed because
            ' several names contain a hyphen or ß. A field added to Tab_BuO_Auftrag must go into
            ' this list, the Access list and both loops.
            SQL =
                "SELECT `Nr`, `DatumEingang`, `TerminEnde`, `objName1`, `objTel1`, `objTel2`, `objTel4`, `objStrasse`, `objS-Plz`, `objS-Ort`, `BelegEKMat`, `BelegEKFremd`, `BelegEKLohn`, `Status`, `Stoerungsart`, `StatusAbarbeitung`, `BelegVK`, `BelegStunden`, `BelegEK`, `ObjID`, `AnlID`, `Objekt`, `ObjMatchcode`, `objName2`, `objName3`, `ObjAnsprechpartner`, `ObjAnrede`, `KundenNr`, `Matchcode`, `Anrede`, `Name1`, `Name2`, `Name3`, `Straße`, `S-PLZ`, `S-Ort`, `Ansprechpartner`, `Tel1`, `MitarbNr`, `PlanDatum`, `PlanZeit`, `Bemerkungen`, `objBriefanrede`, `Sachbearbeiter`, `MobilStatus`, `MobilStatusDatumZeit`, `Bereich`, `Raum`, `Inventar`, `Schaden`, `Etage`, `KzNotfall`, `StatusDatumZeit`, `StatusBemerkungen`, `Wiedervorlage`, `StoerKatNr`, `AnfName`, `AnfTel`, `KostenGesamt`, `Kostenstelle`, `MitarbNrVerantwortlich`, `MandantErloese`, `Buchungskreis`, `MitarbNrMobil` " &
                " FROM BuO_Auftrag "

            ' sFilter is a condition without the WHERE keyword; for example sFilter "Status = 'A'"
            ' with sOrderBy "PlanDatum" yields "... FROM BuO_Auftrag  WHERE Status = 'A' ORDER BY
            ' PlanDatum", while both empty read the whole table in no guaranteed order. Len gives
            ' 0 for Nothing, so a Nothing sOrderBy adds no clause.
            If c_len(sFilter) <> 0 Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL &= " ORDER BY " & sOrderBy

            ' OK mirrors the loader's result, and that result is True for a query that matched no
            ' rows too, so emptiness is judged by Items.Count.
            bRet = Fill_MySQL_U(SQL)
            OK = bRet
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
        End Function

    '---------------------------------------------------------------------------------------------------------------------
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim csFunc As String = "Function Tab_BuO_AuftragList.Fill_U "

        Dim bRet As Boolean = False

        Try
            ' A fresh table for each call, which DT_FromSQL_MySQL fills with the query result
            ' under the name BuO_Auftrag.
            Dim mDT As DataTable = New DataTable
            Dim objConn As MySqlConnection = dbAuftrag.getConnMySQL()
            ' With no connection the method returns False and adds nothing.
            If Not IsNothing(objConn) Then
                ' Public so callers can pass their own SELECT, which must return every column read
                ' below: looking up a missing name on a DataRow raises ArgumentException, which is
                ' caught and turns the result into False. Items is not cleared here, so rows are
                ' appended to whatever the list holds.
                If DT_FromSQL_MySQL(objConn, mDT, SQL, "BuO_Auftrag") Then
                    ' mR is inferred as Object because DataRowCollection enumerates untyped items,
                    ' so each mR("...") lookup below is late-bound.
                    For Each mR In mDT.Rows
                        Dim tabrow As New Tab_BuO_Auftrag
                        ' Each column passes through the c_ helper that matches the property's
                        ' type; property names drop the hyphen or ß of the column, so "objS-Plz"
                        ' fills objSPlz and "Straße" fills Strasse.
                        tabrow.Nr = c_int(mR("Nr"))
                        tabrow.DatumEingang = c_Date(mR("DatumEingang"))
                        tabrow.TerminEnde = c_Date(mR("TerminEnde"))
                        tabrow.objName1 = c_str(mR("objName1"))
                        tabrow.objTel1 = c_str(mR("objTel1"))
                        tabrow.objTel2 = c_str(mR("objTel2"))
                        tabrow.objTel4 = c_str(mR("objTel4"))
                        tabrow.objStrasse = c_str(mR("objStrasse"))
                        tabrow.objSPlz = c_str(mR("objS-Plz"))
                        tabrow.objSOrt = c_str(mR("objS-Ort"))
                        tabrow.BelegEKMat = c_dbl(mR("BelegEKMat"))
                        tabrow.BelegEKFremd = c_dbl(mR("BelegEKFremd"))
                        tabrow.BelegEKLohn = c_dbl(mR("BelegEKLohn"))
                        tabrow.Status = c_str(mR("Status"))
                        tabrow.Stoerungsart = c_str(mR("Stoerungsart"))
                        tabrow.StatusAbarbeitung = c_str(mR("StatusAbarbeitung"))
                        tabrow.BelegVK = c_dbl(mR("BelegVK"))
                        tabrow.BelegStunden = c_dbl(mR("BelegStunden"))
                        tabrow.BelegEK = c_dbl(mR("BelegEK"))
                        tabrow.ObjID = c_int(mR("ObjID"))
                        tabrow.AnlID = c_int(mR("AnlID"))
                        tabrow.Objekt = c_str(mR("Objekt"))
                        tabrow.ObjMatchcode = c_str(mR("ObjMatchcode"))
                        tabrow.objName2 = c_str(mR("objName2"))
                        tabrow.objName3 = c_str(mR("objName3"))
                        tabrow.ObjAnsprechpartner = c_str(mR("ObjAnsprechpartner"))
                        tabrow.ObjAnrede = c_str(mR("ObjAnrede"))
                        tabrow.KundenNr = c_int(mR("KundenNr"))
                        tabrow.Matchcode = c_str(mR("Matchcode"))
                        tabrow.Anrede = c_str(mR("Anrede"))
                        tabrow.Name1 = c_str(mR("Name1"))
                        tabrow.Name2 = c_str(mR("Name2"))
                        tabrow.Name3 = c_str(mR("Name3"))
                        tabrow.Strasse = c_str(mR("Straße"))
                        tabrow.SPLZ = c_str(mR("S-PLZ"))
                        tabrow.SOrt = c_str(mR("S-Ort"))
                        tabrow.Ansprechpartner = c_str(mR("Ansprechpartner"))
                        tabrow.Tel1 = c_str(mR("Tel1"))
                        tabrow.MitarbNr = c_int(mR("MitarbNr"))
                        tabrow.PlanDatum = c_Date(mR("PlanDatum"))
                        tabrow.PlanZeit = c_str(mR("PlanZeit"))
                        tabrow.Bemerkungen = c_str(mR("Bemerkungen"))
                        tabrow.objBriefanrede = c_str(mR("objBriefanrede"))
                        tabrow.Sachbearbeiter = c_str(mR("Sachbearbeiter"))
                        tabrow.MobilStatus = c_str(mR("MobilStatus"))
                        tabrow.MobilStatusDatumZeit = c_Date(mR("MobilStatusDatumZeit"))
                        tabrow.Bereich = c_str(mR("Bereich"))
                        tabrow.Raum = c_str(mR("Raum"))
                        tabrow.Inventar = c_str(mR("Inventar"))
                        tabrow.Schaden = c_str(mR("Schaden"))
                        tabrow.Etage = c_str(mR("Etage"))
                        ' KzNotfall is the one column in this loop converted with c_bool.
                        tabrow.KzNotfall = c_bool(mR("KzNotfall"))
                        tabrow.StatusDatumZeit = c_Date(mR("StatusDatumZeit"))
                        tabrow.StatusBemerkungen = c_str(mR("StatusBemerkungen"))
                        tabrow.Wiedervorlage = c_Date(mR("Wiedervorlage"))
                        tabrow.StoerKatNr = c_int(mR("StoerKatNr"))
                        tabrow.AnfName = c_str(mR("AnfName"))
                        tabrow.AnfTel = c_str(mR("AnfTel"))
                        tabrow.KostenGesamt = c_dbl(mR("KostenGesamt"))
                        tabrow.Kostenstelle = c_str(mR("Kostenstelle"))
                        tabrow.MitarbNrVerantwortlich = c_int(mR("MitarbNrVerantwortlich"))
                        tabrow.MandantErloese = c_int(mR("MandantErloese"))
                        tabrow.Buchungskreis = c_str(mR("Buchungskreis"))
                        tabrow.MitarbNrMobil = c_int(mR("MitarbNrMobil"))
                        ' If a conversion throws partway through, rows added before it remain in
                        ' Items while the method returns False.
                        Items.Add(tabrow)
                    Next
                    ' Reached even when the table has no rows, so True means the query ran, not
                    ' that rows were found.
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
        End Function

    '---------------------------------------------------------------------------------------------------------------------
    Private Function Fill_Access(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim csFunc As String = "Function Tab_BuO_AuftragList.Fill_Access " & sFilter

        Dim bRet As Boolean = False
        Dim SQL As String

        Try
            ' Same reset as in Fill_MySQL, for the same reason.
            OK = False
            Items.Clear()

            ' The same columns as Fill_MySQL in Access's square-bracket quoting; this list and the
            ' loop in Fill_Access_U must name the same columns.
            SQL =
                "SELECT [Nr], [DatumEingang], [TerminEnde], [objName1], [objTel1], [objTel2], [objTel4], [objStrasse], [objS-Plz], [objS-Ort], [BelegEKMat], [BelegEKFremd], [BelegEKLohn], [Status], [Stoerungsart], [StatusAbarbeitung], [BelegVK], [BelegStunden], [BelegEK], [ObjID], [AnlID], [Objekt], [ObjMatchcode], [objName2], [objName3], [ObjAnsprechpartner], [ObjAnrede], [KundenNr], [Matchcode], [Anrede], [Name1], [Name2], [Name3], [Straße], [S-PLZ], [S-Ort], [Ansprechpartner], [Tel1], [MitarbNr], [PlanDatum], [PlanZeit], [Bemerkungen], [objBriefanrede], [Sachbearbeiter], [MobilStatus], [MobilStatusDatumZeit], [Bereich], [Raum], [Inventar], [Schaden], [Etage], [KzNotfall], [StatusDatumZeit], [StatusBemerkungen], [Wiedervorlage], [StoerKatNr], [AnfName], [AnfTel], [KostenGesamt], [Kostenstelle], [MitarbNrVerantwortlich], [MandantErloese], [Buchungskreis], [MitarbNrMobil] " &
                " FROM BuO_Auftrag "

            ' Built exactly as in Fill_MySQL, so here the filter and order fragments must use
            ' Access syntax.
            If c_len(sFilter) <> 0 Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL &= " ORDER BY " & sOrderBy

            ' As on the MySQL path, OK takes the loader's result, True for an empty match as well.
            bRet = Fill_Access_U(SQL)
            OK = bRet
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
        End Function

    '---------------------------------------------------------------------------------------------------------------------
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim csFunc As String = "Function Tab_BuO_AuftragList.Fill_Access_U "

        Dim bRet As Boolean = False

        Try
            Dim mDT As DataTable = New DataTable
            ' Uses the OleDb connection of dbAuftrag instead of the MySQL one; a Nothing
            ' connection gives False and adds no rows.
            Dim objConn As OleDbConnection = dbAuftrag.getConnOleDB()
            If Not IsNothing(objConn) Then
                ' Same contract as Fill_MySQL_U: custom SQL must return every column read below,
                ' and rows are appended to Items without clearing it first.
                If DT_FromSQL_Access(objConn, mDT, SQL, "BuO_Auftrag") Then
                    ' As in the MySQL loop, mR is an untyped Object and each column lookup is
                    ' late-bound.
                    For Each mR In mDT.Rows
                        Dim tabrow As New Tab_BuO_Auftrag
                        ' This mapping repeats the MySQL loop field for field; a change to one
                        ' loop has to be made in the other, or the two backends fill different
                        ' properties.
                        tabrow.Nr = c_int(mR("Nr"))
                        tabrow.DatumEingang = c_Date(mR("DatumEingang"))
                        tabrow.TerminEnde = c_Date(mR("TerminEnde"))
                        tabrow.objName1 = c_str(mR("objName1"))
                        tabrow.objTel1 = c_str(mR("objTel1"))
                        tabrow.objTel2 = c_str(mR("objTel2"))
                        tabrow.objTel4 = c_str(mR("objTel4"))
                        tabrow.objStrasse = c_str(mR("objStrasse"))
                        tabrow.objSPlz = c_str(mR("objS-Plz"))
                        tabrow.objSOrt = c_str(mR("objS-Ort"))
                        tabrow.BelegEKMat = c_dbl(mR("BelegEKMat"))
                        tabrow.BelegEKFremd = c_dbl(mR("BelegEKFremd"))
                        tabrow.BelegEKLohn = c_dbl(mR("BelegEKLohn"))
                        tabrow.Status = c_str(mR("Status"))
                        tabrow.Stoerungsart = c_str(mR("Stoerungsart"))
                        tabrow.StatusAbarbeitung = c_str(mR("StatusAbarbeitung"))
                        tabrow.BelegVK = c_dbl(mR("BelegVK"))
                        tabrow.BelegStunden = c_dbl(mR("BelegStunden"))
                        tabrow.BelegEK = c_dbl(mR("BelegEK"))
                        tabrow.ObjID = c_int(mR("ObjID"))
                        tabrow.AnlID = c_int(mR("AnlID"))
                        tabrow.Objekt = c_str(mR("Objekt"))
                        tabrow.ObjMatchcode = c_str(mR("ObjMatchcode"))
                        tabrow.objName2 = c_str(mR("objName2"))
                        tabrow.objName3 = c_str(mR("objName3"))
                        tabrow.ObjAnsprechpartner = c_str(mR("ObjAnsprechpartner"))
                        tabrow.ObjAnrede = c_str(mR("ObjAnrede"))
                        tabrow.KundenNr = c_int(mR("KundenNr"))
                        tabrow.Matchcode = c_str(mR("Matchcode"))
                        tabrow.Anrede = c_str(mR("Anrede"))
                        tabrow.Name1 = c_str(mR("Name1"))
                        tabrow.Name2 = c_str(mR("Name2"))
                        tabrow.Name3 = c_str(mR("Name3"))
                        tabrow.Strasse = c_str(mR("Straße"))
                        tabrow.SPLZ = c_str(mR("S-PLZ"))
                        tabrow.SOrt = c_str(mR("S-Ort"))
                        tabrow.Ansprechpartner = c_str(mR("Ansprechpartner"))
                        tabrow.Tel1 = c_str(mR("Tel1"))
                        tabrow.MitarbNr = c_int(mR("MitarbNr"))
                        tabrow.PlanDatum = c_Date(mR("PlanDatum"))
                        tabrow.PlanZeit = c_str(mR("PlanZeit"))
                        tabrow.Bemerkungen = c_str(mR("Bemerkungen"))
                        tabrow.objBriefanrede = c_str(mR("objBriefanrede"))
                        tabrow.Sachbearbeiter = c_str(mR("Sachbearbeiter"))
                        tabrow.MobilStatus = c_str(mR("MobilStatus"))
                        tabrow.MobilStatusDatumZeit = c_Date(mR("MobilStatusDatumZeit"))
                        tabrow.Bereich = c_str(mR("Bereich"))
                        tabrow.Raum = c_str(mR("Raum"))
                        tabrow.Inventar = c_str(mR("Inventar"))
                        tabrow.Schaden = c_str(mR("Schaden"))
                        tabrow.Etage = c_str(mR("Etage"))
                        ' As on the MySQL path, KzNotfall is the one column here converted with
                        ' c_bool.
                        tabrow.KzNotfall = c_bool(mR("KzNotfall"))
                        tabrow.StatusDatumZeit = c_Date(mR("StatusDatumZeit"))
                        tabrow.StatusBemerkungen = c_str(mR("StatusBemerkungen"))
                        tabrow.Wiedervorlage = c_Date(mR("Wiedervorlage"))
                        tabrow.StoerKatNr = c_int(mR("StoerKatNr"))
                        tabrow.AnfName = c_str(mR("AnfName"))
                        tabrow.AnfTel = c_str(mR("AnfTel"))
                        tabrow.KostenGesamt = c_dbl(mR("KostenGesamt"))
                        tabrow.Kostenstelle = c_str(mR("Kostenstelle"))
                        tabrow.MitarbNrVerantwortlich = c_int(mR("MitarbNrVerantwortlich"))
                        tabrow.MandantErloese = c_int(mR("MandantErloese"))
                        tabrow.Buchungskreis = c_str(mR("Buchungskreis"))
                        tabrow.MitarbNrMobil = c_int(mR("MitarbNrMobil"))
                        ' A conversion error partway leaves the earlier rows in Items while the
                        ' method returns False.
                        Items.Add(tabrow)
                    Next
                    ' True with an empty Items means the query ran but matched no rows.
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
        End Function

    End Class
