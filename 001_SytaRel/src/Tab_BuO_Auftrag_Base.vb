Option Compare Text
Imports SytaRel.modDB
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
''' <summary>
''' Diese Typklasse basiert auf der Tabelle BuO_Auftrag.
''' </summary>
Public MustInherit Class Tab_BuO_Auftrag_Base


    ''' <summary>
    ''' Maps one row of the BuO_Auftrag table onto public properties, and reads, inserts, updates
    ''' and deletes that row in either a MySQL database or an OleDb database. Each public operation
    ''' (ReadByFilter, Insert, Update, DeleteByFilter) asks dbAuftrag.IsMySQL on every call and
    ''' forwards to a MySQL or an Access variant; the two variants build the same statement with the
    ''' quoting and parameter style of their provider. A read copies the first matching row into the
    ''' properties and records in NoMatch whether anything was found. Insert and Update send the
    ''' current property values back. Every variant hands exceptions to msgError and reports only a
    ''' Boolean to the caller.
    ''' </summary>
    Public Property DBGrp As String = "AUFTRAG"
    ''' <summary>
    ''' Every SELECT, INSERT, UPDATE and DELETE in this class is built by concatenating this value,
    ''' so changing it on an instance redirects all of that instance's statements to another table.
    ''' </summary>
    Public Property TableName As String = "BuO_Auftrag"

    ''' <summary>
    ''' Set to True at the start of each read and back to False only once a row has been copied. A
    ''' failed connection, an empty result or an exception before the first row therefore leaves it
    ''' True. A freshly constructed object that has not read yet reports False.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key of the row. Read and the numbered constructor set it before querying. Update puts it
    ''' directly into its WHERE clause, and Insert writes it as an explicit column value, so it must
    ''' be set before either call.
    ''' </summary>
    Public Property Nr As Integer = 0
    ''' <summary>
    ''' Date properties have no initializer, so until a read assigns them they hold the default Date
    ''' value, and that value is what Insert and Update pass to cmdPars_AddDate.
    ''' </summary>
    Public Property DatumEingang As Date
    Public Property TerminEnde As Date
    Public Property objName1 As String = ""
    Public Property objTel1 As String = ""
    Public Property objTel2 As String = ""
    Public Property objTel4 As String = ""
    Public Property objStrasse As String = ""
    Public Property objSPlz As String = ""
    Public Property objSOrt As String = ""
    Public Property BelegEKMat As Double = 0 'Einkaufspreis Material
    Public Property BelegEKFremd As Double = 0 'Einkaufspreis Fremdleistung
    Public Property BelegEKLohn As Double = 0 'Einkaufspreis Lohn
    Public Property Status As String = ""
    Public Property Stoerungsart As String = ""
    Public Property StatusAbarbeitung As String = ""
    Public Property BelegVK As Double = 0
    Public Property BelegStunden As Double = 0
    ''' <summary>
    ''' This class reads and writes BelegEK as a column of its own. It is never computed here from
    ''' BelegEKMat, BelegEKFremd and BelegEKLohn.
    ''' </summary>
    Public Property BelegEK As Double = 0
    Public Property ObjID As Integer = 0
    Public Property AnlID As Integer = 0
    Public Property Objekt As String = ""
    Public Property ObjMatchcode As String = ""
    Public Property objName2 As String = ""
    Public Property objName3 As String = ""
    Public Property ObjAnsprechpartner As String = ""
    Public Property ObjAnrede As String = ""
    Public Property KundenNr As Integer = 0
    Public Property Matchcode As String = ""
    Public Property Anrede As String = ""
    Public Property Name1 As String = ""
    Public Property Name2 As String = ""
    Public Property Name3 As String = ""
    Public Property Strasse As String = ""
    Public Property SPLZ As String = ""
    Public Property SOrt As String = ""
    Public Property Ansprechpartner As String = ""
    Public Property Tel1 As String = ""
    Public Property MitarbNr As Integer = 0
    Public Property PlanDatum As Date
    Public Property PlanZeit As String = ""
    ''' <summary>
    ''' Unlike most text properties, Bemerkungen is written without passing through c_left, so
    ''' Insert and Update apply no length limit to it.
    ''' </summary>
    Public Property Bemerkungen As String = ""
    Public Property objBriefanrede As String = ""
    Public Property Sachbearbeiter As String = ""
    Public Property MobilStatus As String = ""
    Public Property MobilStatusDatumZeit As Date
    Public Property Bereich As String = ""
    Public Property Raum As String = ""
    Public Property Inventar As String = ""
    Public Property Schaden As String = ""
    Public Property Etage As String = ""
    ''' <summary>
    ''' Read through col_bool and, on the Access path, bound as OleDbType.Boolean. On the MySQL path
    ''' the Boolean is passed as is through AddWithValue.
    ''' </summary>
    Public Property KzNotfall As Boolean = False
    Public Property StatusDatumZeit As Date
    ''' <summary>
    ''' Like Bemerkungen, StatusBemerkungen goes to the database without c_left in both Insert and
    ''' Update.
    ''' </summary>
    Public Property StatusBemerkungen As String = ""
    Public Property Wiedervorlage As Date
    Public Property StoerKatNr As Integer = 0
    Public Property AnfName As String = ""
    Public Property AnfTel As String = ""
    Public Property KostenGesamt As Double = 0
    Public Property Kostenstelle As String = ""
    Public Property MitarbNrVerantwortlich As Integer = 0
    Public Property MandantErloese As Integer = 0
    Public Property Buchungskreis As String = ""
    Public Property MitarbNrMobil As Integer = 0

    ''' <summary>
    ''' initialisiert eine Objekt dieser Typklasse
    ''' </summary> 
    Public Sub New()
        ' Only prepares the database group. Nothing is read, so every property keeps its
        ' initializer and NoMatch stays False until a Read or ReadByFilter call.
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' initialisiert eine Objekt dieser Typklasse und liest den Datensatz mit der angegebenen Nr
    ''' </summary> 
    Public Sub New(ByVal _Nr As Integer)
        ' The numbered constructor differs from the parameterless one in that it also loads the
        ' row. The caller learns whether a row was found only by checking NoMatch afterwards,
        ' because a constructor cannot return the Boolean.
        Dim msTHIS = "Sub Tab_BuO_Auftrag_Base.new "
        Try
            ' Must run before the read so the group the read depends on has been prepared. Read
            ' and ReadByFilter do not call it themselves and rely on a constructor having done so.
            DB_Check_Init(DBGrp)
            ' Nr is assigned before the query. If no row matches, the object still carries the
            ' requested number while every other property keeps its initializer.
            Nr = _Nr
            ' For _Nr = 42 the filter becomes "Nr = 42", and ReadByFilter turns it into SELECT *
            ' FROM BuO_Auftrag WHERE Nr = 42.
            Dim sFilter As String = "Nr = " & Nr
            ' Any error is caught by the surrounding Try and handed to msgError, so construction
            ' itself never throws from here.
            Call ReadByFilter(sFilter)
        Catch ex As Exception : Call msgError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' liest einen Datensatz einer Objekt dieser Typklasse
    ''' </summary> 
    Public Function Read(ByVal _Nr As Integer) As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.Read "
        Try
            ' Nr changes even when the read then finds nothing. Because properties are not reset
            ' beforehand, after a miss the remaining fields still hold whatever the object held
            ' before this call.
            Nr = _Nr
            Dim sFilter As String = "Nr = " & Nr
            ' ReadByFilter returns its own Boolean, which is ignored here. The result is taken
            ' from NoMatch instead, and ReadByFilter sets that flag in both variants.
            Call ReadByFilter(sFilter)
        Catch ex As Exception : Call msgError(ex)
        End Try
        ' Returns True only when a row was copied. If the Try block threw before the read began,
        ' NoMatch keeps its earlier value, so the return then reflects the previous read.
        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' liest einen Datensatz einer Objekt dieser Typklasse auf einen ByFilter
    ''' </summary> 
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        ' sFilter is inserted after WHERE as written, so it must be a complete SQL condition valid
        ' for the active provider. sOrderBy is inserted after ORDER BY, and only the first row of
        ' the ordered result is used.
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.ReadByFilter " & sFilter
        Try
            ' The backend is decided on every call, so one instance follows whichever database
            ' dbAuftrag currently points at.
            If dbAuftrag.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' liest einen Datensatz einer Objekt dieser Typklasse auf einen ByFilter
    ''' </summary> 
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.ReadByFilterAccess " & sFilter
        Try
            ' Reset first so that every path that ends without copying a row (no connection, empty
            ' result, exception) reports a miss.
            NoMatch = True
            ' When getConnOleDB returns Nothing, nothing is queried and the method returns False
            ' without a message from this code.
            Dim cn As OleDb.OleDbConnection = dbAuftrag.getConnOleDB()
            If Not (IsNothing(cn)) Then
                Using (cn)
                    ' Selects every column, and the copy loop below picks columns by name. A
                    ' column missing from the table is therefore met only when the matching col_
                    ' call runs.
                    Dim sql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Every asterisk in the filter, including any inside quoted values, is
                        ' turned into the SQL wildcard %. For example, Name1 LIKE 'Mei*' is sent
                        ' as Name1 LIKE 'Mei%'.
                        sFilter = Replace(sFilter, "*", "%")
                        sql = sql & " WHERE " & sFilter
                    End If
                    ' An empty sOrderBy adds no ORDER BY clause, so the provider decides which row
                    ' comes first.
                    If Len(sOrderBy) <> 0 Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If
                    ' The OleDbCommand and the connection are both disposed by the Using blocks,
                    ' so the explicit Close below only ends the work early on success.
                    Using cmd As OleDbCommand = New OleDbCommand(sql, cn)
                        Try
                            cn.Open()
                            ' The reader is not closed on its own here; it is left to the
                            ' connection's Close and Dispose.
                            Dim Reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                            ' The loop body runs at most once because of the Exit While at its
                            ' end, so with several matching rows only the first is taken.
                            While Reader.Read
                                Me.Nr = col_int(Reader, "Nr")
                                Me.DatumEingang = col_date(Reader, "DatumEingang")
                                Me.TerminEnde = col_date(Reader, "TerminEnde")
                                Me.objName1 = col_Str(Reader, "objName1")
                                Me.objTel1 = col_Str(Reader, "objTel1")
                                Me.objTel2 = col_Str(Reader, "objTel2")
                                Me.objTel4 = col_Str(Reader, "objTel4")
                                Me.objStrasse = col_Str(Reader, "objStrasse")
                                ' Several table columns have names that differ from their
                                ' properties, such as objS-Plz to objSPlz, Straße to Strasse, and
                                ' S-PLZ to SPLZ. The string here has to match the column and not
                                ' the property name.
                                Me.objSPlz = col_Str(Reader, "objS-Plz")
                                Me.objSOrt = col_Str(Reader, "objS-Ort")
                                Me.BelegEKMat = col_dbl(Reader, "BelegEKMat")
                                Me.BelegEKFremd = col_dbl(Reader, "BelegEKFremd")
                                Me.BelegEKLohn = col_dbl(Reader, "BelegEKLohn")
                                Me.Status = col_Str(Reader, "Status")
                                Me.Stoerungsart = col_Str(Reader, "Stoerungsart")
                                Me.StatusAbarbeitung = col_Str(Reader, "StatusAbarbeitung")
                                Me.BelegVK = col_dbl(Reader, "BelegVK")
                                Me.BelegStunden = col_dbl(Reader, "BelegStunden")
                                Me.BelegEK = col_dbl(Reader, "BelegEK")
                                Me.ObjID = col_int(Reader, "ObjID")
                                Me.AnlID = col_int(Reader, "AnlID")
                                Me.Objekt = col_Str(Reader, "Objekt")
                                Me.ObjMatchcode = col_Str(Reader, "ObjMatchcode")
                                Me.objName2 = col_Str(Reader, "objName2")
                                Me.objName3 = col_Str(Reader, "objName3")
                                Me.ObjAnsprechpartner = col_Str(Reader, "ObjAnsprechpartner")
                                Me.ObjAnrede = col_Str(Reader, "ObjAnrede")
                                Me.KundenNr = col_int(Reader, "KundenNr")
                                Me.Matchcode = col_Str(Reader, "Matchcode")
                                Me.Anrede = col_Str(Reader, "Anrede")
                                Me.Name1 = col_Str(Reader, "Name1")
                                Me.Name2 = col_Str(Reader, "Name2")
                                Me.Name3 = col_Str(Reader, "Name3")
                                Me.Strasse = col_Str(Reader, "Straße")
                                Me.SPLZ = col_Str(Reader, "S-PLZ")
                                Me.SOrt = col_Str(Reader, "S-Ort")
                                Me.Ansprechpartner = col_Str(Reader, "Ansprechpartner")
                                Me.Tel1 = col_Str(Reader, "Tel1")
                                Me.MitarbNr = col_int(Reader, "MitarbNr")
                                Me.PlanDatum = col_date(Reader, "PlanDatum")
                                Me.PlanZeit = col_Str(Reader, "PlanZeit")
                                Me.Bemerkungen = col_Str(Reader, "Bemerkungen")
                                Me.objBriefanrede = col_Str(Reader, "objBriefanrede")
                                Me.Sachbearbeiter = col_Str(Reader, "Sachbearbeiter")
                                Me.MobilStatus = col_Str(Reader, "MobilStatus")
                                Me.MobilStatusDatumZeit = col_date(Reader, "MobilStatusDatumZeit")
                                Me.Bereich = col_Str(Reader, "Bereich")
                                Me.Raum = col_Str(Reader, "Raum")
                                Me.Inventar = col_Str(Reader, "Inventar")
                                Me.Schaden = col_Str(Reader, "Schaden")
                                Me.Etage = col_Str(Reader, "Etage")
                                Me.KzNotfall = col_bool(Reader, "KzNotfall")
                                Me.StatusDatumZeit = col_date(Reader, "StatusDatumZeit")
                                Me.StatusBemerkungen = col_Str(Reader, "StatusBemerkungen")
                                Me.Wiedervorlage = col_date(Reader, "Wiedervorlage")
                                Me.StoerKatNr = col_int(Reader, "StoerKatNr")
                                Me.AnfName = col_Str(Reader, "AnfName")
                                Me.AnfTel = col_Str(Reader, "AnfTel")
                                Me.KostenGesamt = col_dbl(Reader, "KostenGesamt")
                                Me.Kostenstelle = col_Str(Reader, "Kostenstelle")
                                Me.MitarbNrVerantwortlich = col_int(Reader, "MitarbNrVerantwortlich")
                                Me.MandantErloese = col_int(Reader, "MandantErloese")
                                Me.Buchungskreis = col_Str(Reader, "Buchungskreis")
                                Me.MitarbNrMobil = col_int(Reader, "MitarbNrMobil")
                                ' Set only after all columns have been copied, so an exception in
                                ' the middle of the copy leaves NoMatch True although some
                                ' properties have already been overwritten.
                                NoMatch = False
                                Exit While
                            End While
                            ' Skipped when an exception occurs. In that case the inner Catch
                            ' reports the error and the Using block disposes the connection.
                            cn.Close()
                        Catch ex As Exception : Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' liest einen Datensatz einer Objekt dieser Typklasse und liefert dieses Objekt 
    ''' </summary> 
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        ' Mirrors ReadByFilterAccess step by step, including the * to % replacement, the
        ' first-row-only copy and the NoMatch handling. Only the connection, command and reader
        ' types come from MySql.Data.
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.Read "
        Try
            NoMatch = True
            Dim cn As mysqlConnection = dbAuftrag.getConnMySQL()
            If Not (IsNothing(cn)) Then
                Using (cn)
                    Dim sql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' The same asterisk replacement as on the Access path, so a filter written
                        ' with * behaves alike on both backends.
                        sFilter = Replace(sFilter, "*", "%")
                        sql = sql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As mysqlCommand = New mysqlCommand(sql, cn)
                        Try
                            cn.Open()
                            Dim Reader As mysqlDataReader = cmd.ExecuteReader()
                            While Reader.Read
                                ' The column names and conversions here must stay in step with the
                                ' Access variant, because callers do not know which backend filled
                                ' the object.
                                Me.Nr = col_int(Reader, "Nr")
                                Me.DatumEingang = col_date(Reader, "DatumEingang")
                                Me.TerminEnde = col_date(Reader, "TerminEnde")
                                Me.objName1 = col_Str(Reader, "objName1")
                                Me.objTel1 = col_Str(Reader, "objTel1")
                                Me.objTel2 = col_Str(Reader, "objTel2")
                                Me.objTel4 = col_Str(Reader, "objTel4")
                                Me.objStrasse = col_Str(Reader, "objStrasse")
                                Me.objSPlz = col_Str(Reader, "objS-Plz")
                                Me.objSOrt = col_Str(Reader, "objS-Ort")
                                Me.BelegEKMat = col_dbl(Reader, "BelegEKMat")
                                Me.BelegEKFremd = col_dbl(Reader, "BelegEKFremd")
                                Me.BelegEKLohn = col_dbl(Reader, "BelegEKLohn")
                                Me.Status = col_Str(Reader, "Status")
                                Me.Stoerungsart = col_Str(Reader, "Stoerungsart")
                                Me.StatusAbarbeitung = col_Str(Reader, "StatusAbarbeitung")
                                Me.BelegVK = col_dbl(Reader, "BelegVK")
                                Me.BelegStunden = col_dbl(Reader, "BelegStunden")
                                Me.BelegEK = col_dbl(Reader, "BelegEK")
                                Me.ObjID = col_int(Reader, "ObjID")
                                Me.AnlID = col_int(Reader, "AnlID")
                                Me.Objekt = col_Str(Reader, "Objekt")
                                Me.ObjMatchcode = col_Str(Reader, "ObjMatchcode")
                                Me.objName2 = col_Str(Reader, "objName2")
                                Me.objName3 = col_Str(Reader, "objName3")
                                Me.ObjAnsprechpartner = col_Str(Reader, "ObjAnsprechpartner")
                                Me.ObjAnrede = col_Str(Reader, "ObjAnrede")
                                Me.KundenNr = col_int(Reader, "KundenNr")
                                Me.Matchcode = col_Str(Reader, "Matchcode")
                                Me.Anrede = col_Str(Reader, "Anrede")
                                Me.Name1 = col_Str(Reader, "Name1")
                                Me.Name2 = col_Str(Reader, "Name2")
                                Me.Name3 = col_Str(Reader, "Name3")
                                Me.Strasse = col_Str(Reader, "Straße")
                                Me.SPLZ = col_Str(Reader, "S-PLZ")
                                Me.SOrt = col_Str(Reader, "S-Ort")
                                Me.Ansprechpartner = col_Str(Reader, "Ansprechpartner")
                                Me.Tel1 = col_Str(Reader, "Tel1")
                                Me.MitarbNr = col_int(Reader, "MitarbNr")
                                Me.PlanDatum = col_date(Reader, "PlanDatum")
                                Me.PlanZeit = col_Str(Reader, "PlanZeit")
                                Me.Bemerkungen = col_Str(Reader, "Bemerkungen")
                                Me.objBriefanrede = col_Str(Reader, "objBriefanrede")
                                Me.Sachbearbeiter = col_Str(Reader, "Sachbearbeiter")
                                Me.MobilStatus = col_Str(Reader, "MobilStatus")
                                Me.MobilStatusDatumZeit = col_date(Reader, "MobilStatusDatumZeit")
                                Me.Bereich = col_Str(Reader, "Bereich")
                                Me.Raum = col_Str(Reader, "Raum")
                                Me.Inventar = col_Str(Reader, "Inventar")
                                Me.Schaden = col_Str(Reader, "Schaden")
                                Me.Etage = col_Str(Reader, "Etage")
                                Me.KzNotfall = col_bool(Reader, "KzNotfall")
                                Me.StatusDatumZeit = col_date(Reader, "StatusDatumZeit")
                                Me.StatusBemerkungen = col_Str(Reader, "StatusBemerkungen")
                                Me.Wiedervorlage = col_date(Reader, "Wiedervorlage")
                                Me.StoerKatNr = col_int(Reader, "StoerKatNr")
                                Me.AnfName = col_Str(Reader, "AnfName")
                                Me.AnfTel = col_Str(Reader, "AnfTel")
                                Me.KostenGesamt = col_dbl(Reader, "KostenGesamt")
                                Me.Kostenstelle = col_Str(Reader, "Kostenstelle")
                                Me.MitarbNrVerantwortlich = col_int(Reader, "MitarbNrVerantwortlich")
                                Me.MandantErloese = col_int(Reader, "MandantErloese")
                                Me.Buchungskreis = col_Str(Reader, "Buchungskreis")
                                Me.MitarbNrMobil = col_int(Reader, "MitarbNrMobil")
                                NoMatch = False
                                Exit While
                            End While
                            cn.Close()
                        Catch ex As Exception : Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        Return Not (NoMatch)
    End Function

    ''' <summary>
    '''  fügt einen Datensatz einer Objekt dieser Typklasse dieser Typklasse ein
    ''' </summary> 
    Public Function Insert() As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.Insert "
        Dim Success As Boolean = False
        Try
            ' Dispatch on the backend. Both variants write every property from Nr to MitarbNrMobil
            ' in the same column order.
            If dbAuftrag.IsMySQL Then
                Success = InsertMySQL()
            Else
                Success = InsertAccess()
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        ' False if the variant failed or if the dispatch itself threw. Either way the error has
        ' already gone to msgError.
        Return Success
    End Function

    ''' <summary>
    ''' fügt einen Datensatz einer Objekt dieser Typklasse dieser Typklasse ein
    ''' </summary> 
    Private Function InsertAccess() As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.InsertAccess "
        Dim success As Boolean = False
        Try
            ' Without a connection, nothing is inserted and the method returns False.
            Dim cn As OleDbConnection = dbAuftrag.getConnOleDB()
            If Not (IsNothing(cn)) Then
                Using (cn)
                    ' Column names are enclosed in square brackets because several contain a
                    ' hyphen or ß. The OleDb provider binds the ? markers by position, so the
                    ' parameters below must be added in exactly this column order.
                    Dim sql As String = "INSERT INTO " & TableName & " ([Nr], [DatumEingang], [TerminEnde], [objName1], [objTel1], [objTel2], [objTel4], [objStrasse], [objS-Plz], [objS-Ort], [BelegEKMat], [BelegEKFremd], [BelegEKLohn], [Status], [Stoerungsart], [StatusAbarbeitung], [BelegVK], [BelegStunden], [BelegEK], [ObjID], [AnlID], [Objekt], [ObjMatchcode], [objName2], [objName3], [ObjAnsprechpartner], [ObjAnrede], [KundenNr], [Matchcode], [Anrede], [Name1], [Name2], [Name3], [Straße], [S-PLZ], [S-Ort], [Ansprechpartner], [Tel1], [MitarbNr], [PlanDatum], [PlanZeit], [Bemerkungen], [objBriefanrede], [Sachbearbeiter], [MobilStatus], [MobilStatusDatumZeit], [Bereich], [Raum], [Inventar], [Schaden], [Etage], [KzNotfall], [StatusDatumZeit], [StatusBemerkungen], [Wiedervorlage], [StoerKatNr], [AnfName], [AnfTel], [KostenGesamt], [Kostenstelle], [MitarbNrVerantwortlich], [MandantErloese], [Buchungskreis], [MitarbNrMobil]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using cmd As OleDbCommand = New OleDbCommand(sql, cn)
                        ' With OleDb the "@Nr" name is only a label, and binding follows the order
                        ' of Add calls. Inserting, removing or moving one parameter shifts every
                        ' later value into the wrong column.
                        cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
                        ' Date columns go through cmdPars_AddDate, and each call sits at that
                        ' column's place in the sequence so the positional order stays intact.
                        cmdPars_AddDate(cmd, "DatumEingang", DatumEingang)
                        cmdPars_AddDate(cmd, "TerminEnde", TerminEnde)
                        ' Text values pass through c_left with a per-column number (50 here, 40,
                        ' 30, 20 or 10 elsewhere, 80 for objBriefanrede, 250 for Schaden). The
                        ' MySQL variant uses the same numbers for the same columns.
                        cmd.Parameters.Add("@objName1", OleDbType.VarChar).Value = c_left(objName1, 50)
                        cmd.Parameters.Add("@objTel1", OleDbType.VarChar).Value = c_left(objTel1, 50)
                        cmd.Parameters.Add("@objTel2", OleDbType.VarChar).Value = c_left(objTel2, 50)
                        cmd.Parameters.Add("@objTel4", OleDbType.VarChar).Value = c_left(objTel4, 50)
                        cmd.Parameters.Add("@objStrasse", OleDbType.VarChar).Value = c_left(objStrasse, 40)
                        cmd.Parameters.Add("@objSPlz", OleDbType.VarChar).Value = c_left(objSPlz, 10)
                        cmd.Parameters.Add("@objSOrt", OleDbType.VarChar).Value = c_left(objSOrt, 40)
                        cmd.Parameters.Add("@BelegEKMat", OleDbType.Double).Value = BelegEKMat
                        cmd.Parameters.Add("@BelegEKFremd", OleDbType.Double).Value = BelegEKFremd
                        cmd.Parameters.Add("@BelegEKLohn", OleDbType.Double).Value = BelegEKLohn
                        cmd.Parameters.Add("@Status", OleDbType.VarChar).Value = c_left(Status, 50)
                        cmd.Parameters.Add("@Stoerungsart", OleDbType.VarChar).Value = c_left(Stoerungsart, 50)
                        cmd.Parameters.Add("@StatusAbarbeitung", OleDbType.VarChar).Value = c_left(StatusAbarbeitung, 50)
                        cmd.Parameters.Add("@BelegVK", OleDbType.Double).Value = BelegVK
                        cmd.Parameters.Add("@BelegStunden", OleDbType.Double).Value = BelegStunden
                        cmd.Parameters.Add("@BelegEK", OleDbType.Double).Value = BelegEK
                        cmd.Parameters.Add("@ObjID", OleDbType.Integer).Value = ObjID
                        cmd.Parameters.Add("@AnlID", OleDbType.Integer).Value = AnlID
                        cmd.Parameters.Add("@Objekt", OleDbType.VarChar).Value = c_left(Objekt, 50)
                        cmd.Parameters.Add("@ObjMatchcode", OleDbType.VarChar).Value = c_left(ObjMatchcode, 30)
                        cmd.Parameters.Add("@objName2", OleDbType.VarChar).Value = c_left(objName2, 50)
                        cmd.Parameters.Add("@objName3", OleDbType.VarChar).Value = c_left(objName3, 50)
                        cmd.Parameters.Add("@ObjAnsprechpartner", OleDbType.VarChar).Value = c_left(ObjAnsprechpartner, 50)
                        cmd.Parameters.Add("@ObjAnrede", OleDbType.VarChar).Value = c_left(ObjAnrede, 40)
                        cmd.Parameters.Add("@KundenNr", OleDbType.Integer).Value = KundenNr
                        cmd.Parameters.Add("@Matchcode", OleDbType.VarChar).Value = c_left(Matchcode, 30)
                        cmd.Parameters.Add("@Anrede", OleDbType.VarChar).Value = c_left(Anrede, 40)
                        cmd.Parameters.Add("@Name1", OleDbType.VarChar).Value = c_left(Name1, 40)
                        cmd.Parameters.Add("@Name2", OleDbType.VarChar).Value = c_left(Name2, 40)
                        cmd.Parameters.Add("@Name3", OleDbType.VarChar).Value = c_left(Name3, 40)
                        cmd.Parameters.Add("@Strasse", OleDbType.VarChar).Value = c_left(Strasse, 40)
                        cmd.Parameters.Add("@SPLZ", OleDbType.VarChar).Value = c_left(SPLZ, 10)
                        cmd.Parameters.Add("@SOrt", OleDbType.VarChar).Value = c_left(SOrt, 40)
                        cmd.Parameters.Add("@Ansprechpartner", OleDbType.VarChar).Value = c_left(Ansprechpartner, 50)
                        cmd.Parameters.Add("@Tel1", OleDbType.VarChar).Value = c_left(Tel1, 50)
                        cmd.Parameters.Add("@MitarbNr", OleDbType.Integer).Value = MitarbNr
                        cmdPars_AddDate(cmd, "PlanDatum", PlanDatum)
                        cmd.Parameters.Add("@PlanZeit", OleDbType.VarChar).Value = c_left(PlanZeit, 40)
                        ' Bemerkungen is bound without c_left.
                        cmd.Parameters.Add("@Bemerkungen", OleDbType.VarChar).Value = Bemerkungen
                        cmd.Parameters.Add("@objBriefanrede", OleDbType.VarChar).Value = c_left(objBriefanrede, 80)
                        cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 20)
                        cmd.Parameters.Add("@MobilStatus", OleDbType.VarChar).Value = c_left(MobilStatus, 50)
                        cmdPars_AddDate(cmd, "MobilStatusDatumZeit", MobilStatusDatumZeit)
                        cmd.Parameters.Add("@Bereich", OleDbType.VarChar).Value = c_left(Bereich, 50)
                        cmd.Parameters.Add("@Raum", OleDbType.VarChar).Value = c_left(Raum, 50)
                        cmd.Parameters.Add("@Inventar", OleDbType.VarChar).Value = c_left(Inventar, 50)
                        cmd.Parameters.Add("@Schaden", OleDbType.VarChar).Value = c_left(Schaden, 250)
                        cmd.Parameters.Add("@Etage", OleDbType.VarChar).Value = c_left(Etage, 50)
                        ' KzNotfall is the only parameter typed OleDbType.Boolean.
                        cmd.Parameters.Add("@KzNotfall", OleDbType.Boolean).Value = KzNotfall
                        cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                        cmd.Parameters.Add("@StatusBemerkungen", OleDbType.VarChar).Value = StatusBemerkungen
                        cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                        cmd.Parameters.Add("@StoerKatNr", OleDbType.Integer).Value = StoerKatNr
                        cmd.Parameters.Add("@AnfName", OleDbType.VarChar).Value = c_left(AnfName, 50)
                        cmd.Parameters.Add("@AnfTel", OleDbType.VarChar).Value = c_left(AnfTel, 50)
                        cmd.Parameters.Add("@KostenGesamt", OleDbType.Double).Value = KostenGesamt
                        cmd.Parameters.Add("@Kostenstelle", OleDbType.VarChar).Value = c_left(Kostenstelle, 10)
                        cmd.Parameters.Add("@MitarbNrVerantwortlich", OleDbType.Integer).Value = MitarbNrVerantwortlich
                        cmd.Parameters.Add("@MandantErloese", OleDbType.Integer).Value = MandantErloese
                        cmd.Parameters.Add("@Buchungskreis", OleDbType.VarChar).Value = c_left(Buchungskreis, 10)
                        cmd.Parameters.Add("@MitarbNrMobil", OleDbType.Integer).Value = MitarbNrMobil
                        Try
                            cn.Open()
                            ' ExecuteScalar runs the INSERT and its result is discarded. No
                            ' generated key is read back, so the row gets exactly the Nr the
                            ' object holds.
                            cmd.ExecuteScalar()
                            cn.Close()
                            ' Reached only when Open, the INSERT and Close all succeeded. Any
                            ' exception jumps to the Catch, which closes a still-open connection
                            ' before calling msgError, so success stays False.
                            success = True
                        Catch ex As Exception : If (cn.State <> Data.ConnectionState.Closed) Then cn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        Return success
    End Function
    ''' <summary>
    '''  fügt einen Datensatz einer Objekt dieser Typklasse dieser Typklasse ein
    ''' </summary> 
    Private Function InsertMySQL() As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.InsertMySQL "
        Dim success As Boolean = False
        Try
            Dim cn As mysqlConnection = dbAuftrag.getConnMySQL()
            If Not (IsNothing(cn)) Then
                Using (cn)
                    ' Identifiers are quoted with backticks because of the hyphens and ß. Values
                    ' are bound through named @ placeholders, so for this provider the parameter
                    ' names must match the placeholders, for example @objSPlz feeding `objS-Plz`.
                    Dim sql As String = "INSERT INTO " & TableName & " (`Nr`, `DatumEingang`, `TerminEnde`, `objName1`, `objTel1`, `objTel2`, `objTel4`, `objStrasse`, `objS-Plz`, `objS-Ort`, `BelegEKMat`, `BelegEKFremd`, `BelegEKLohn`, `Status`, `Stoerungsart`, `StatusAbarbeitung`, `BelegVK`, `BelegStunden`, `BelegEK`, `ObjID`, `AnlID`, `Objekt`, `ObjMatchcode`, `objName2`, `objName3`, `ObjAnsprechpartner`, `ObjAnrede`, `KundenNr`, `Matchcode`, `Anrede`, `Name1`, `Name2`, `Name3`, `Straße`, `S-PLZ`, `S-Ort`, `Ansprechpartner`, `Tel1`, `MitarbNr`, `PlanDatum`, `PlanZeit`, `Bemerkungen`, `objBriefanrede`, `Sachbearbeiter`, `MobilStatus`, `MobilStatusDatumZeit`, `Bereich`, `Raum`, `Inventar`, `Schaden`, `Etage`, `KzNotfall`, `StatusDatumZeit`, `StatusBemerkungen`, `Wiedervorlage`, `StoerKatNr`, `AnfName`, `AnfTel`, `KostenGesamt`, `Kostenstelle`, `MitarbNrVerantwortlich`, `MandantErloese`, `Buchungskreis`, `MitarbNrMobil`) VALUES (@Nr, @DatumEingang, @TerminEnde, @objName1, @objTel1, @objTel2, @objTel4, @objStrasse, @objSPlz, @objSOrt, @BelegEKMat, @BelegEKFremd, @BelegEKLohn, @Status, @Stoerungsart, @StatusAbarbeitung, @BelegVK, @BelegStunden, @BelegEK, @ObjID, @AnlID, @Objekt, @ObjMatchcode, @objName2, @objName3, @ObjAnsprechpartner, @ObjAnrede, @KundenNr, @Matchcode, @Anrede, @Name1, @Name2, @Name3, @Strasse, @SPLZ, @SOrt, @Ansprechpartner, @Tel1, @MitarbNr, @PlanDatum, @PlanZeit, @Bemerkungen, @objBriefanrede, @Sachbearbeiter, @MobilStatus, @MobilStatusDatumZeit, @Bereich, @Raum, @Inventar, @Schaden, @Etage, @KzNotfall, @StatusDatumZeit, @StatusBemerkungen, @Wiedervorlage, @StoerKatNr, @AnfName, @AnfTel, @KostenGesamt, @Kostenstelle, @MitarbNrVerantwortlich, @MandantErloese, @Buchungskreis, @MitarbNrMobil)"
                    Using cmd As mysqlCommand = New mysqlCommand(sql, cn)
                        ' AddWithValue lets the provider infer each parameter type from the .NET
                        ' value, Integer, Double, Boolean or String, instead of the explicit
                        ' OleDbType used on the Access path.
                        cmd.Parameters.AddWithValue("@Nr", Nr)
                        ' The same cmdPars_AddDate helper serves both command types, given the
                        ' name without the @ prefix used by the other parameters.
                        cmdPars_AddDate(cmd, "DatumEingang", DatumEingang)
                        cmdPars_AddDate(cmd, "TerminEnde", TerminEnde)
                        cmd.Parameters.AddWithValue("@objName1", c_left(objName1, 50))
                        cmd.Parameters.AddWithValue("@objTel1", c_left(objTel1, 50))
                        cmd.Parameters.AddWithValue("@objTel2", c_left(objTel2, 50))
                        cmd.Parameters.AddWithValue("@objTel4", c_left(objTel4, 50))
                        cmd.Parameters.AddWithValue("@objStrasse", c_left(objStrasse, 40))
                        cmd.Parameters.AddWithValue("@objSPlz", c_left(objSPlz, 10))
                        cmd.Parameters.AddWithValue("@objSOrt", c_left(objSOrt, 40))
                        cmd.Parameters.AddWithValue("@BelegEKMat", BelegEKMat)
                        cmd.Parameters.AddWithValue("@BelegEKFremd", BelegEKFremd)
                        cmd.Parameters.AddWithValue("@BelegEKLohn", BelegEKLohn)
                        cmd.Parameters.AddWithValue("@Status", c_left(Status, 50))
                        cmd.Parameters.AddWithValue("@Stoerungsart", c_left(Stoerungsart, 50))
                        cmd.Parameters.AddWithValue("@StatusAbarbeitung", c_left(StatusAbarbeitung, 50))
                        cmd.Parameters.AddWithValue("@BelegVK", BelegVK)
                        cmd.Parameters.AddWithValue("@BelegStunden", BelegStunden)
                        cmd.Parameters.AddWithValue("@BelegEK", BelegEK)
                        cmd.Parameters.AddWithValue("@ObjID", ObjID)
                        cmd.Parameters.AddWithValue("@AnlID", AnlID)
                        cmd.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                        cmd.Parameters.AddWithValue("@ObjMatchcode", c_left(ObjMatchcode, 30))
                        cmd.Parameters.AddWithValue("@objName2", c_left(objName2, 50))
                        cmd.Parameters.AddWithValue("@objName3", c_left(objName3, 50))
                        cmd.Parameters.AddWithValue("@ObjAnsprechpartner", c_left(ObjAnsprechpartner, 50))
                        cmd.Parameters.AddWithValue("@ObjAnrede", c_left(ObjAnrede, 40))
                        cmd.Parameters.AddWithValue("@KundenNr", KundenNr)
                        cmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 30))
                        cmd.Parameters.AddWithValue("@Anrede", c_left(Anrede, 40))
                        cmd.Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                        cmd.Parameters.AddWithValue("@Name2", c_left(Name2, 40))
                        cmd.Parameters.AddWithValue("@Name3", c_left(Name3, 40))
                        cmd.Parameters.AddWithValue("@Strasse", c_left(Strasse, 40))
                        cmd.Parameters.AddWithValue("@SPLZ", c_left(SPLZ, 10))
                        cmd.Parameters.AddWithValue("@SOrt", c_left(SOrt, 40))
                        cmd.Parameters.AddWithValue("@Ansprechpartner", c_left(Ansprechpartner, 50))
                        cmd.Parameters.AddWithValue("@Tel1", c_left(Tel1, 50))
                        cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        cmdPars_AddDate(cmd, "PlanDatum", PlanDatum)
                        cmd.Parameters.AddWithValue("@PlanZeit", c_left(PlanZeit, 40))
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        cmd.Parameters.AddWithValue("@objBriefanrede", c_left(objBriefanrede, 80))
                        cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 20))
                        cmd.Parameters.AddWithValue("@MobilStatus", c_left(MobilStatus, 50))
                        cmdPars_AddDate(cmd, "MobilStatusDatumZeit", MobilStatusDatumZeit)
                        cmd.Parameters.AddWithValue("@Bereich", c_left(Bereich, 50))
                        cmd.Parameters.AddWithValue("@Raum", c_left(Raum, 50))
                        cmd.Parameters.AddWithValue("@Inventar", c_left(Inventar, 50))
                        cmd.Parameters.AddWithValue("@Schaden", c_left(Schaden, 250))
                        cmd.Parameters.AddWithValue("@Etage", c_left(Etage, 50))
                        cmd.Parameters.AddWithValue("@KzNotfall", KzNotfall)
                        cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                        cmd.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
                        cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                        cmd.Parameters.AddWithValue("@StoerKatNr", StoerKatNr)
                        cmd.Parameters.AddWithValue("@AnfName", c_left(AnfName, 50))
                        cmd.Parameters.AddWithValue("@AnfTel", c_left(AnfTel, 50))
                        cmd.Parameters.AddWithValue("@KostenGesamt", KostenGesamt)
                        cmd.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                        cmd.Parameters.AddWithValue("@MitarbNrVerantwortlich", MitarbNrVerantwortlich)
                        cmd.Parameters.AddWithValue("@MandantErloese", MandantErloese)
                        cmd.Parameters.AddWithValue("@Buchungskreis", c_left(Buchungskreis, 10))
                        cmd.Parameters.AddWithValue("@MitarbNrMobil", MitarbNrMobil)
                        Try
                            cn.Open()
                            ' As on the Access path, ExecuteScalar only executes the statement and
                            ' its return value is ignored.
                            cmd.ExecuteScalar()
                            cn.Close()
                            success = True
                        Catch ex As Exception : If (cn.State <> Data.ConnectionState.Closed) Then cn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        Return success
    End Function
    ''' <summary>
    ''' aktualisiert einen Datensatz einer Objekt dieser Typklasse
    ''' </summary> 
    Public Function Update() As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.Update "
        Dim Success As Boolean = False
        Try
            ' Update writes only a subset of the properties. Changes to fields such as Name1,
            ' KundenNr, Stoerungsart, Schaden or Kostenstelle stay in the object and are not
            ' stored by this call.
            If dbAuftrag.IsMySQL Then
                Success = UpdateMySQL()
            Else
                Success = UpdateAccess()
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        ' True means only that the statement ran without an exception. Neither variant checks how
        ' many rows were affected, so an Nr with no matching row still returns True.
        Return Success
    End Function
    ''' <summary>
    ''' aktualisiert einen Datensatz einer Objekt dieser Typklasse
    ''' </summary> 
    Public Function UpdateAccess() As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.Update "
        Dim success As Boolean = False
        Try
            ' UpdateAccess is Public, so it can be called directly and bypass the backend dispatch
            ' in Update.
            Dim cn As OleDbConnection = dbAuftrag.getConnOleDB()
            If Not (IsNothing(cn)) Then
                Using (cn)
                    ' Updates 23 columns of the row whose Nr equals the property. Nr is appended
                    ' as an integer literal, for example WHERE Nr = 42, while every other value is
                    ' bound to a ? placeholder in the order listed here.
                    Dim sql As String = "UPDATE " & TableName & " SET  [TerminEnde] = ?, [objTel1] = ?, [objTel2] = ?, [objTel4] = ?, [BelegEKMat] = ?, [BelegEKFremd] = ?, [BelegEKLohn] = ?, [Status] = ?, [StatusAbarbeitung] = ?, [BelegVK] = ?, [BelegStunden] = ?, [BelegEK] = ?, [AnlID] = ?, [PlanDatum] = ?, [PlanZeit] = ?, [Bemerkungen] = ?, [Sachbearbeiter] = ?, [MobilStatus] = ?, [MobilStatusDatumZeit] = ?, [StatusDatumZeit] = ?, [StatusBemerkungen] = ?, [Wiedervorlage] = ?, [KostenGesamt] = ?  WHERE Nr = " & Nr
                    Using cmd As OleDbCommand = New OleDbCommand(sql, cn)
                        ' The parameter order below must follow the SET list exactly (TerminEnde
                        ' first, KostenGesamt last), because OleDb binds the ? markers by
                        ' position.
                        cmdPars_AddDate(cmd, "TerminEnde", TerminEnde)
                        cmd.Parameters.Add("@objTel1", OleDbType.VarChar).Value = c_left(objTel1, 50)
                        cmd.Parameters.Add("@objTel2", OleDbType.VarChar).Value = c_left(objTel2, 50)
                        cmd.Parameters.Add("@objTel4", OleDbType.VarChar).Value = c_left(objTel4, 50)
                        cmd.Parameters.Add("@BelegEKMat", OleDbType.Double).Value = BelegEKMat
                        cmd.Parameters.Add("@BelegEKFremd", OleDbType.Double).Value = BelegEKFremd
                        cmd.Parameters.Add("@BelegEKLohn", OleDbType.Double).Value = BelegEKLohn
                        cmd.Parameters.Add("@Status", OleDbType.VarChar).Value = c_left(Status, 50)
                        cmd.Parameters.Add("@StatusAbarbeitung", OleDbType.VarChar).Value = c_left(StatusAbarbeitung, 50)
                        cmd.Parameters.Add("@BelegVK", OleDbType.Double).Value = BelegVK
                        cmd.Parameters.Add("@BelegStunden", OleDbType.Double).Value = BelegStunden
                        cmd.Parameters.Add("@BelegEK", OleDbType.Double).Value = BelegEK
                        cmd.Parameters.Add("@AnlID", OleDbType.Integer).Value = AnlID
                        cmdPars_AddDate(cmd, "PlanDatum", PlanDatum)
                        cmd.Parameters.Add("@PlanZeit", OleDbType.VarChar).Value = c_left(PlanZeit, 40)
                        ' Bemerkungen and StatusBemerkungen are again bound without c_left.
                        cmd.Parameters.Add("@Bemerkungen", OleDbType.VarChar).Value = Bemerkungen
                        cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 20)
                        cmd.Parameters.Add("@MobilStatus", OleDbType.VarChar).Value = c_left(MobilStatus, 50)
                        cmdPars_AddDate(cmd, "MobilStatusDatumZeit", MobilStatusDatumZeit)
                        cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                        cmd.Parameters.Add("@StatusBemerkungen", OleDbType.VarChar).Value = StatusBemerkungen
                        cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                        cmd.Parameters.Add("@KostenGesamt", OleDbType.Double).Value = KostenGesamt
                        Try
                            cn.Open()
                            ' The non-query UPDATE is executed through ExecuteScalar, and the
                            ' returned value is ignored.
                            cmd.ExecuteScalar()
                            cn.Close()
                            ' Set whether zero, one or several rows matched, because the
                            ' affected-row count is not examined.
                            success = True
                        Catch ex As Exception : If (cn.State <> Data.ConnectionState.Closed) Then cn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        Return success
    End Function
    ''' <summary>
    ''' aktualisiert einen Datensatz einer Objekt dieser Typklasse
    ''' </summary> 
    Private Function UpdateMySQL() As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.Update "
        Dim success As Boolean = False
        Try
            Dim cn As mysqlConnection = dbAuftrag.getConnMySQL()
            If Not (IsNothing(cn)) Then
                Using (cn)
                    ' Same columns and WHERE Nr literal as UpdateAccess, but with named
                    ' placeholders. Here the order of AddWithValue calls does not matter, while
                    ' each name must match its placeholder.
                    Dim sql As String = "UPDATE " & TableName & " SET  `TerminEnde`=@TerminEnde, `objTel1`=@objTel1, `objTel2`=@objTel2, `objTel4`=@objTel4, `BelegEKMat`=@BelegEKMat, `BelegEKFremd`=@BelegEKFremd, `BelegEKLohn`=@BelegEKLohn, `Status`=@Status, `StatusAbarbeitung`=@StatusAbarbeitung, `BelegVK`=@BelegVK, `BelegStunden`=@BelegStunden, `BelegEK`=@BelegEK, `AnlID`=@AnlID, `PlanDatum`=@PlanDatum, `PlanZeit`=@PlanZeit, `Bemerkungen`=@Bemerkungen, `Sachbearbeiter`=@Sachbearbeiter, `MobilStatus`=@MobilStatus, `MobilStatusDatumZeit`=@MobilStatusDatumZeit, `StatusDatumZeit`=@StatusDatumZeit, `StatusBemerkungen`=@StatusBemerkungen, `Wiedervorlage`=@Wiedervorlage, `KostenGesamt`=@KostenGesamt  WHERE Nr = " & Nr
                    Using cmd As mysqlCommand = New mysqlCommand(sql, cn)
                        ' Column set and c_left lengths match UpdateAccess, so both backends store
                        ' the same subset with the same limits.
                        cmdPars_AddDate(cmd, "TerminEnde", TerminEnde)
                        cmd.Parameters.AddWithValue("@objTel1", c_left(objTel1, 50))
                        cmd.Parameters.AddWithValue("@objTel2", c_left(objTel2, 50))
                        cmd.Parameters.AddWithValue("@objTel4", c_left(objTel4, 50))
                        cmd.Parameters.AddWithValue("@BelegEKMat", BelegEKMat)
                        cmd.Parameters.AddWithValue("@BelegEKFremd", BelegEKFremd)
                        cmd.Parameters.AddWithValue("@BelegEKLohn", BelegEKLohn)
                        cmd.Parameters.AddWithValue("@Status", c_left(Status, 50))
                        cmd.Parameters.AddWithValue("@StatusAbarbeitung", c_left(StatusAbarbeitung, 50))
                        cmd.Parameters.AddWithValue("@BelegVK", BelegVK)
                        cmd.Parameters.AddWithValue("@BelegStunden", BelegStunden)
                        cmd.Parameters.AddWithValue("@BelegEK", BelegEK)
                        cmd.Parameters.AddWithValue("@AnlID", AnlID)
                        cmdPars_AddDate(cmd, "PlanDatum", PlanDatum)
                        cmd.Parameters.AddWithValue("@PlanZeit", c_left(PlanZeit, 40))
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 20))
                        cmd.Parameters.AddWithValue("@MobilStatus", c_left(MobilStatus, 50))
                        cmdPars_AddDate(cmd, "MobilStatusDatumZeit", MobilStatusDatumZeit)
                        cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
                        cmd.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
                        cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
                        cmd.Parameters.AddWithValue("@KostenGesamt", KostenGesamt)
                        Try
                            cn.Open()
                            cmd.ExecuteScalar()
                            cn.Close()
                            success = True
                        Catch ex As Exception : If (cn.State <> Data.ConnectionState.Closed) Then cn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        Return success
    End Function
    ''' <summary>
    ''' löscht einen Datensätze einer Objekt dieser Typklasse
    ''' </summary> 
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.DeleteByFilter "
        Dim Success As Boolean = False
        Try
            ' Dispatch for deleting. Unlike reading, the filter is used without the * to %
            ' replacement, so wildcards must already be written as %.
            If dbAuftrag.IsMySQL Then
                Success = DeleteByFilterMySQL(sFilter)
            Else
                Success = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        ' False when the variant failed or when dispatch threw, with the error already passed to
        ' msgError.
        Return Success
    End Function
    ''' <summary>
    ''' löscht einen Datensätze einer Objekt dieser Typklasse
    ''' </summary> 
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.DeleteByFilterMySQL "
        Dim success As Boolean = False
        Try
            Dim cn As OleDbConnection = dbAuftrag.getConnOleDB()
            If Not (IsNothing(cn)) Then
                Using (cn)
                    ' The filter is placed after WHERE as written and is required. An empty
                    ' sFilter produces a statement ending in "where ", which the database rejects;
                    ' that error goes to msgError and the method returns False. Every row matching
                    ' the condition is deleted, not only the first.
                    Dim sql As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As OleDbCommand = New OleDbCommand(sql, cn)
                        Try
                            cn.Open()
                            ' Executes the DELETE, and the number of removed rows is not
                            ' inspected, so a filter that matches nothing still counts as success.
                            cmd.ExecuteScalar()
                            cn.Close()
                            ' Only reached when the statement ran without an exception.
                            success = True
                        Catch ex As Exception : If (cn.State <> Data.ConnectionState.Closed) Then cn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        Return success
    End Function
    ''' <summary>
    ''' löscht einen Datensätze einer Objekt dieser Typklasse
    ''' </summary> 
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim msTHIS = "Function Tab_BuO_Auftrag_Base.DeleteByFilterAccess "
        Dim success As Boolean = False
        Try
            Dim cn As mysqlConnection = dbAuftrag.getConnMySQL()
            If Not (IsNothing(cn)) Then
                Using (cn)
                    ' Same statement shape as the Access variant: no wildcard replacement, every
                    ' matching row deleted, and success meaning only that no exception occurred.
                    Dim sql As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As mysqlCommand = New mysqlCommand(sql, cn)
                        Try
                            cn.Open()
                            cmd.ExecuteScalar()
                            cn.Close()
                            success = True
                        Catch ex As Exception : If (cn.State <> Data.ConnectionState.Closed) Then cn.Close()
                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception : Call msgError(ex)
        End Try
        ' Returns False when no connection was available or when Open or the DELETE threw, and
        ' True otherwise, regardless of how many rows were removed.
        Return success
    End Function

End Class
