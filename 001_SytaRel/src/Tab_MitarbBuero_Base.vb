Option Compare Text
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
''' <summary>
''' Holds one row of the MitarbBuero table as properties and moves it to and from the database:
''' reads copy the first matching row into the properties, and Insert and Update write the current
''' property values back. Every public operation checks dbAdressen.IsMySQL and then runs either an
''' OleDb variant or a MySqlClient variant with the same logic. Errors are passed to msgError and
''' are not rethrown, so callers learn of failure only through a False return or NoMatch. The class
''' is MustInherit, so it is used through a subclass.
''' </summary>
Public MustInherit Class Tab_MitarbBuero_Base
    ''' <summary>
    ''' Both constructors pass this group name to modDB.DB_Check_Init before any query runs.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Used as-is in every SELECT, INSERT, UPDATE and DELETE statement, so a subclass that changes
    ''' it retargets all of them.
    ''' </summary>
    Public Property TableName As String = "MitarbBuero"
    ''' <summary>
    ''' Each read sets this to True before it connects and to False only after a row has been
    ''' copied. A failed connection, an exception or an empty result therefore all leave it True.
    ''' Read and ReadByFilter return its negation.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False
    ''' <summary>
    ''' Key column: Update and Read match on it in their WHERE clause, and Update never writes it in
    ''' its SET list. To rename an office, use DeleteByFilter and Insert, because Update cannot
    ''' change this value.
    ''' </summary>
    Public Property Buero As [String] = ""
    Public Property Bemerkungen As [String] = ""
    Public Property BueroRueckFax As [String] = ""
    Public Property BueroKostenstelle As [String] = ""
    Public Property BueroMail As [String] = ""
    ''' <summary>
    ''' The numeric and flag properties start at 0 or False, and a read on a NULL column sets
    ''' whatever the col_dbl, col_int or col_bool helpers return.
    ''' </summary>
    Public Property GKZuschlagBuero As Double = 0
    Public Property GKZuschlagServiceCenter As Double = 0
    Public Property GKZuschlagSonst As Double = 0
    Public Property MandantKosten As Integer = 0
    Public Property BueroKostenstelleLW As [String] = ""
    Public Property NULNPosLfKennz As [String] = ""
    Public Property NoTermineAbMorgen As Boolean = False
    Public Property KzTO As Boolean = False
    Public Property KzReTO As Boolean = False
    Public Property BuOJVNr As [String] = ""
    Public Property NoTermineAbHeute As Boolean = False
    ''' <summary>
    ''' Only initialises the database group, so every property keeps its default. This suits filling
    ''' in values and then calling Insert.
    ''' </summary>
    Public Sub New()
        Call modDB.DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Loads the row whose Buero equals _Buero. If no row is found, NoMatch is True, Buero keeps
    ''' _Buero and the other properties keep their defaults. No exception leaves the constructor, so
    ''' callers must check NoMatch.
    ''' </summary>
    Public Sub New(_Buero As String)
        Dim myTag As String = "Sub Tab_MitarbBuero_Base.new "
        Try
            Call modDB.DB_Check_Init(DBGrp)
            Buero = _Buero
            ' Builds an equality filter from the quoted key. For example, O'Hara becomes Buero =
            ' 'O''Hara'. On MySQL, A\B also becomes 'A\\B'.
            Dim sFilter = "Buero = '" & SqlEscape(Buero) & "'"
            ' Keeps any * in the key literal while the filter is read. A key such as Nord* is then
            ' searched as Nord* and not as Nord%.
            bExactKey = True
            Call ReadByFilter(sFilter, "")
            ' ReadByFilter catches its own exceptions, so this reset runs after every lookup and
            ' later filter reads get the wildcard replacement again.
            bExactKey = False
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Same lookup as the key constructor, but on an existing object. When nothing matches, only
    ''' Buero changes and the other properties still hold the previously loaded row. Check the
    ''' result before calling Update, or old values will be written under the new key.
    ''' </summary>
    Public Function Read(_Buero As String) As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.Read "
        Try
            Buero = _Buero
            Dim sFilter = "Buero = '" & SqlEscape(Buero) & "'"
            bExactKey = True
            Call ReadByFilter(sFilter, "")
            bExactKey = False
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (Not NoMatch)
    End Function
    ''' <summary>
    ''' sFilter is raw SQL placed after WHERE, and sOrderBy is raw SQL placed after ORDER BY. Values
    ''' inside them are not escaped here, so the caller must quote them. Each * becomes % unless
    ''' bExactKey is set, so "Buero LIKE 'Nord*'" runs as "Buero LIKE 'Nord%'". Only the first
    ''' returned row is loaded, and sOrderBy decides which row that is. Returns True when a row was
    ''' loaded.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.ReadByFilter " & sFilter
        Try
            ' The same flag chooses the backend in every public method, so both variants must stay
            ' in step when columns change.
            If dbAdressen.IsMySQL Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (Not NoMatch)
    End Function
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before connecting so that every path that does not copy a row, including a
            ' Nothing connection or an exception, reports no match.
            NoMatch = True
            ' The Using block disposes the connection even when an exception skips the explicit
            ' Close below.
            Using dbConn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not IsNothing(dbConn) Then
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    ' An empty filter selects the whole table, and the row loaded is whichever the
                    ' database returns first.
                    If Len(sFilter) > 0 Then
                        ' The replacement covers the whole filter text, including quoted literals,
                        ' so a literal * in a search value also becomes %.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) > 0 Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using comm As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()
                            Dim reader As OleDb.OleDbDataReader = comm.ExecuteReader()
                            ' Call the Read method to obtain each row of the query result
                            '
                            While reader.Read()
                                ' The column helpers convert each field by name, and the trailing
                                ' notes give the column type and width. These same widths are the
                                ' limits passed to c_left on write.
                                Buero = col_Str(reader, "Buero", 0) 'Buero:nvarchar(50) null
                                Bemerkungen = col_Str(reader, "Bemerkungen", 0) 'Bemerkungen:nvarchar(null) null
                                BueroRueckFax = col_Str(reader, "BueroRueckFax", 0) 'BueroRueckFax:nvarchar(50) null
                                BueroKostenstelle = col_Str(reader, "BueroKostenstelle", 0) 'BueroKostenstelle:nvarchar(10) null
                                BueroMail = col_Str(reader, "BueroMail", 0) 'BueroMail:nvarchar(250) null
                                GKZuschlagBuero = col_dbl(reader, "GKZuschlagBuero") 'GKZuschlagBuero:float(null) null
                                GKZuschlagServiceCenter = col_dbl(reader, "GKZuschlagServiceCenter") 'GKZuschlagServiceCenter:float(null) null
                                GKZuschlagSonst = col_dbl(reader, "GKZuschlagSonst") 'GKZuschlagSonst:float(null) null
                                MandantKosten = col_int(reader, "MandantKosten") 'MandantKosten:int(null) null
                                BueroKostenstelleLW = col_Str(reader, "BueroKostenstelleLW", 0) 'BueroKostenstelleLW:nvarchar(10) null
                                NULNPosLfKennz = col_Str(reader, "NULNPosLfKennz", 0) 'NULNPosLfKennz:nvarchar(4) null
                                NoTermineAbMorgen = col_bool(reader, "NoTermineAbMorgen") 'NoTermineAbMorgen:bit(null) null
                                KzTO = col_bool(reader, "KzTO") 'KzTO:bit(null) null
                                KzReTO = col_bool(reader, "KzReTO") 'KzReTO:bit(null) null
                                BuOJVNr = col_Str(reader, "BuOJVNr", 0) 'BuOJVNr:nvarchar(10) null
                                NoTermineAbHeute = col_bool(reader, "NoTermineAbHeute") 'NoTermineAbHeute:bit(null) null
                                ' Reached only after every property has been assigned, so NoMatch
                                ' is False only when a complete row was copied.
                                NoMatch = False
                                ' Leaves after the first row, so at most one row is ever loaded
                                ' even when the filter matches several.
                                Exit While
                            End While
                            ' If an exception is thrown before this line, the connection is closed
                            ' by the surrounding Using disposal instead.
                            dbConn.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (Not NoMatch)
    End Function
    ''' <summary>
    ''' MySqlClient twin of ReadByFilterAccess: the same SQL building, * to % rule, first-row-only
    ''' loading and NoMatch handling, using MySQL connection and reader types.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.Read "
        Try
            NoMatch = True
            Using dbConn As MySqlConnection = dbAdressen.getConnMySQL()
                If Not IsNothing(dbConn) Then
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) > 0 Then
                        ' The wildcard rule must match the Access variant so that one filter
                        ' string behaves the same on both backends.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) > 0 Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using comm As MySqlCommand = New MySqlCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()
                            Dim reader As MySqlDataReader = comm.ExecuteReader()
                            ' Call the Read method to obtain each row of the query result
                            '
                            While reader.Read()
                                ' The column order and helpers here mirror the Access reader. Add
                                ' a new column in both places.
                                Buero = col_Str(reader, "Buero", 0) 'Buero:nvarchar(50) null
                                Bemerkungen = col_Str(reader, "Bemerkungen", 0) 'Bemerkungen:nvarchar(null) null
                                BueroRueckFax = col_Str(reader, "BueroRueckFax", 0) 'BueroRueckFax:nvarchar(50) null
                                BueroKostenstelle = col_Str(reader, "BueroKostenstelle", 0) 'BueroKostenstelle:nvarchar(10) null
                                BueroMail = col_Str(reader, "BueroMail", 0) 'BueroMail:nvarchar(250) null
                                GKZuschlagBuero = col_dbl(reader, "GKZuschlagBuero") 'GKZuschlagBuero:float(null) null
                                GKZuschlagServiceCenter = col_dbl(reader, "GKZuschlagServiceCenter") 'GKZuschlagServiceCenter:float(null) null
                                GKZuschlagSonst = col_dbl(reader, "GKZuschlagSonst") 'GKZuschlagSonst:float(null) null
                                MandantKosten = col_int(reader, "MandantKosten") 'MandantKosten:int(null) null
                                BueroKostenstelleLW = col_Str(reader, "BueroKostenstelleLW", 0) 'BueroKostenstelleLW:nvarchar(10) null
                                NULNPosLfKennz = col_Str(reader, "NULNPosLfKennz", 0) 'NULNPosLfKennz:nvarchar(4) null
                                NoTermineAbMorgen = col_bool(reader, "NoTermineAbMorgen") 'NoTermineAbMorgen:bit(null) null
                                KzTO = col_bool(reader, "KzTO") 'KzTO:bit(null) null
                                KzReTO = col_bool(reader, "KzReTO") 'KzReTO:bit(null) null
                                BuOJVNr = col_Str(reader, "BuOJVNr", 0) 'BuOJVNr:nvarchar(10) null
                                NoTermineAbHeute = col_bool(reader, "NoTermineAbHeute") 'NoTermineAbHeute:bit(null) null
                                ' As in the Access reader, this is cleared only after the full row
                                ' has been copied.
                                NoMatch = False
                                Exit While
                            End While
                            dbConn.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (Not NoMatch)
    End Function

    ''' <summary>
    ''' Writes all sixteen properties as a new row. Returns True only when the statement ran without
    ''' an exception. Any database rejection, such as a refused row, is reported through msgError
    ''' and gives False. It does not read or set NoMatch.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.Insert "
        Dim bReturn As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                bReturn = InsertMySQL()
            Else
                bReturn = InsertAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function
    Private Function InsertAccess() As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.InsertAccess "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As OleDbConnection = dbAdressen.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    ' OleDb binds ? placeholders by position, not by name, so the Parameters.Add
                    ' calls below must follow this column list exactly. The @ names are labels
                    ' only.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([Buero], [Bemerkungen], [BueroRueckFax], [BueroKostenstelle], [BueroMail], [GKZuschlagBuero], [GKZuschlagServiceCenter], [GKZuschlagSonst], [MandantKosten], [BueroKostenstelleLW], [NULNPosLfKennz], [NoTermineAbMorgen], [KzTO], [KzReTO], [BuOJVNr], [NoTermineAbHeute]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using cmd As OleDbCommand = New OleDbCommand(sSQL, dbConn)
                        ' String values go through c_left with the column width from the column
                        ' notes: 50, 50, 10, 250, 10, 4 and 10. Bemerkungen has no width and is
                        ' passed whole.
                        cmd.Parameters.Add("@Buero", OleDbType.VarChar).Value = c_left(Buero, 50)
                        cmd.Parameters.Add("@Bemerkungen", OleDbType.VarChar).Value = Bemerkungen
                        cmd.Parameters.Add("@BueroRueckFax", OleDbType.VarChar).Value = c_left(BueroRueckFax, 50)
                        cmd.Parameters.Add("@BueroKostenstelle", OleDbType.VarChar).Value = c_left(BueroKostenstelle, 10)
                        cmd.Parameters.Add("@BueroMail", OleDbType.VarChar).Value = c_left(BueroMail, 250)
                        cmd.Parameters.Add("@GKZuschlagBuero", OleDbType.Double).Value = GKZuschlagBuero
                        cmd.Parameters.Add("@GKZuschlagServiceCenter", OleDbType.Double).Value = GKZuschlagServiceCenter
                        cmd.Parameters.Add("@GKZuschlagSonst", OleDbType.Double).Value = GKZuschlagSonst
                        cmd.Parameters.Add("@MandantKosten", OleDbType.Integer).Value = MandantKosten
                        cmd.Parameters.Add("@BueroKostenstelleLW", OleDbType.VarChar).Value = c_left(BueroKostenstelleLW, 10)
                        cmd.Parameters.Add("@NULNPosLfKennz", OleDbType.VarChar).Value = c_left(NULNPosLfKennz, 4)
                        cmd.Parameters.Add("@NoTermineAbMorgen", OleDbType.Boolean).Value = NoTermineAbMorgen
                        cmd.Parameters.Add("@KzTO", OleDbType.Boolean).Value = KzTO
                        cmd.Parameters.Add("@KzReTO", OleDbType.Boolean).Value = KzReTO
                        cmd.Parameters.Add("@BuOJVNr", OleDbType.VarChar).Value = c_left(BuOJVNr, 10)
                        cmd.Parameters.Add("@NoTermineAbHeute", OleDbType.Boolean).Value = NoTermineAbHeute
                        Try
                            dbConn.Open()
                            ' ExecuteScalar only runs the statement here, and its result is
                            ' discarded.
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            ' Set only after the statement ran. Any earlier exception leaves
                            ' bReturn False.
                            bReturn = True
                        Catch ex As Exception
                            ' Closes the connection before reporting, because the exception may
                            ' occur after Open succeeded.
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function
    Private Function InsertMySQL() As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.InsertMySQL "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As MySqlConnection = dbAdressen.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    ' MySqlClient uses named @ parameters, and backticks quote the column names.
                    ' Each name in the VALUES list must match one AddWithValue call below.
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`Buero`, `Bemerkungen`, `BueroRueckFax`, `BueroKostenstelle`, `BueroMail`, `GKZuschlagBuero`, `GKZuschlagServiceCenter`, `GKZuschlagSonst`, `MandantKosten`, `BueroKostenstelleLW`, `NULNPosLfKennz`, `NoTermineAbMorgen`, `KzTO`, `KzReTO`, `BuOJVNr`, `NoTermineAbHeute`) VALUES (@Buero, @Bemerkungen, @BueroRueckFax, @BueroKostenstelle, @BueroMail, @GKZuschlagBuero, @GKZuschlagServiceCenter, @GKZuschlagSonst, @MandantKosten, @BueroKostenstelleLW, @NULNPosLfKennz, @NoTermineAbMorgen, @KzTO, @KzReTO, @BuOJVNr, @NoTermineAbHeute)"
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, dbConn)
                        ' AddWithValue infers each parameter type from the .NET value, so Double,
                        ' Integer and Boolean properties are sent with those types. Widths match
                        ' the Access variant.
                        cmd.Parameters.AddWithValue("@Buero", c_left(Buero, 50)) 'Buero:nvarchar(50) null
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen) 'Bemerkungen:nvarchar(null) null
                        cmd.Parameters.AddWithValue("@BueroRueckFax", c_left(BueroRueckFax, 50)) 'BueroRueckFax:nvarchar(50) null
                        cmd.Parameters.AddWithValue("@BueroKostenstelle", c_left(BueroKostenstelle, 10)) 'BueroKostenstelle:nvarchar(10) null
                        cmd.Parameters.AddWithValue("@BueroMail", c_left(BueroMail, 250)) 'BueroMail:nvarchar(250) null
                        cmd.Parameters.AddWithValue("@GKZuschlagBuero", GKZuschlagBuero) 'GKZuschlagBuero:float(null) null
                        cmd.Parameters.AddWithValue("@GKZuschlagServiceCenter", GKZuschlagServiceCenter) 'GKZuschlagServiceCenter:float(null) null
                        cmd.Parameters.AddWithValue("@GKZuschlagSonst", GKZuschlagSonst) 'GKZuschlagSonst:float(null) null
                        cmd.Parameters.AddWithValue("@MandantKosten", MandantKosten) 'MandantKosten:int(null) null
                        cmd.Parameters.AddWithValue("@BueroKostenstelleLW", c_left(BueroKostenstelleLW, 10)) 'BueroKostenstelleLW:nvarchar(10) null
                        cmd.Parameters.AddWithValue("@NULNPosLfKennz", c_left(NULNPosLfKennz, 4)) 'NULNPosLfKennz:nvarchar(4) null
                        cmd.Parameters.AddWithValue("@NoTermineAbMorgen", NoTermineAbMorgen) 'NoTermineAbMorgen:bit(null) null
                        cmd.Parameters.AddWithValue("@KzTO", KzTO) 'KzTO:bit(null) null
                        cmd.Parameters.AddWithValue("@KzReTO", KzReTO) 'KzReTO:bit(null) null
                        cmd.Parameters.AddWithValue("@BuOJVNr", c_left(BuOJVNr, 10)) 'BuOJVNr:nvarchar(10) null
                        cmd.Parameters.AddWithValue("@NoTermineAbHeute", NoTermineAbHeute) 'NoTermineAbHeute:bit(null) null
                        Try
                            dbConn.Open()
                            ' As in the Access variant, this only executes the INSERT. A True
                            ' result confirms that no exception occurred, not a row count.
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function
    ''' <summary>
    ''' Writes every property except Buero to the rows whose Buero equals the current key. Returns
    ''' True whenever the statement runs, even if no row had that key, because the affected-row
    ''' count is not checked.
    ''' </summary>
    Public Function Update() As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.Update "
        Dim bReturn As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                bReturn = UpdateMySQL()
            Else
                bReturn = UpdateAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function
    ''' <summary>
    ''' Public, unlike the other variants, so it can be called directly. When called directly it
    ''' always uses OleDb, whatever IsMySQL says.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.Update "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As OleDbConnection = dbAdressen.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    ' Fifteen SET placeholders come first and the key placeholder comes last, in
                    ' the WHERE clause. Parameters must be added in exactly this order.
                    Dim sSQL As String = "UPDATE " & TableName & " SET  [Bemerkungen] = ?, [BueroRueckFax] = ?, [BueroKostenstelle] = ?, [BueroMail] = ?, [GKZuschlagBuero] = ?, [GKZuschlagServiceCenter] = ?, [GKZuschlagSonst] = ?, [MandantKosten] = ?, [BueroKostenstelleLW] = ?, [NULNPosLfKennz] = ?, [NoTermineAbMorgen] = ?, [KzTO] = ?, [KzReTO] = ?, [BuOJVNr] = ?, [NoTermineAbHeute] = ?  WHERE Buero = ?"
                    Using cmd As OleDbCommand = New OleDbCommand(sSQL, dbConn)
                        ' The SET values are added in the same order as their columns in the
                        ' statement.
                        cmd.Parameters.Add("@Bemerkungen", OleDbType.VarChar).Value = Bemerkungen
                        cmd.Parameters.Add("@BueroRueckFax", OleDbType.VarChar).Value = c_left(BueroRueckFax, 50)
                        cmd.Parameters.Add("@BueroKostenstelle", OleDbType.VarChar).Value = c_left(BueroKostenstelle, 10)
                        cmd.Parameters.Add("@BueroMail", OleDbType.VarChar).Value = c_left(BueroMail, 250)
                        cmd.Parameters.Add("@GKZuschlagBuero", OleDbType.Double).Value = GKZuschlagBuero
                        cmd.Parameters.Add("@GKZuschlagServiceCenter", OleDbType.Double).Value = GKZuschlagServiceCenter
                        cmd.Parameters.Add("@GKZuschlagSonst", OleDbType.Double).Value = GKZuschlagSonst
                        cmd.Parameters.Add("@MandantKosten", OleDbType.Integer).Value = MandantKosten
                        cmd.Parameters.Add("@BueroKostenstelleLW", OleDbType.VarChar).Value = c_left(BueroKostenstelleLW, 10)
                        cmd.Parameters.Add("@NULNPosLfKennz", OleDbType.VarChar).Value = c_left(NULNPosLfKennz, 4)
                        cmd.Parameters.Add("@NoTermineAbMorgen", OleDbType.Boolean).Value = NoTermineAbMorgen
                        cmd.Parameters.Add("@KzTO", OleDbType.Boolean).Value = KzTO
                        cmd.Parameters.Add("@KzReTO", OleDbType.Boolean).Value = KzReTO
                        cmd.Parameters.Add("@BuOJVNr", OleDbType.VarChar).Value = c_left(BuOJVNr, 10)
                        cmd.Parameters.Add("@NoTermineAbHeute", OleDbType.Boolean).Value = NoTermineAbHeute
                        ' Added last because its ? is the final placeholder, in the WHERE clause.
                        ' Moving this line would bind the key to Bemerkungen.
                        cmd.Parameters.Add("@Buero", OleDbType.VarChar).Value = c_left(Buero, 50)
                        Try
                            dbConn.Open()
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function
    ''' <summary>
    ''' MySqlClient twin of UpdateAccess. It uses named parameters, so binding does not depend on
    ''' the order of the AddWithValue calls.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.Update "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As MySqlConnection = dbAdressen.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    ' As in the Access statement, Buero appears only in the WHERE clause and is
                    ' never changed by an update.
                    Dim sSQL As String = "UPDATE " & TableName & " SET  `Bemerkungen`=@Bemerkungen, `BueroRueckFax`=@BueroRueckFax, `BueroKostenstelle`=@BueroKostenstelle, `BueroMail`=@BueroMail, `GKZuschlagBuero`=@GKZuschlagBuero, `GKZuschlagServiceCenter`=@GKZuschlagServiceCenter, `GKZuschlagSonst`=@GKZuschlagSonst, `MandantKosten`=@MandantKosten, `BueroKostenstelleLW`=@BueroKostenstelleLW, `NULNPosLfKennz`=@NULNPosLfKennz, `NoTermineAbMorgen`=@NoTermineAbMorgen, `KzTO`=@KzTO, `KzReTO`=@KzReTO, `BuOJVNr`=@BuOJVNr, `NoTermineAbHeute`=@NoTermineAbHeute  WHERE Buero = @Buero"
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, dbConn)
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen) 'Bemerkungen:nvarchar(null) null
                        cmd.Parameters.AddWithValue("@BueroRueckFax", c_left(BueroRueckFax, 50)) 'BueroRueckFax:nvarchar(50) null
                        cmd.Parameters.AddWithValue("@BueroKostenstelle", c_left(BueroKostenstelle, 10)) 'BueroKostenstelle:nvarchar(10) null
                        cmd.Parameters.AddWithValue("@BueroMail", c_left(BueroMail, 250)) 'BueroMail:nvarchar(250) null
                        cmd.Parameters.AddWithValue("@GKZuschlagBuero", GKZuschlagBuero) 'GKZuschlagBuero:float(null) null
                        cmd.Parameters.AddWithValue("@GKZuschlagServiceCenter", GKZuschlagServiceCenter) 'GKZuschlagServiceCenter:float(null) null
                        cmd.Parameters.AddWithValue("@GKZuschlagSonst", GKZuschlagSonst) 'GKZuschlagSonst:float(null) null
                        cmd.Parameters.AddWithValue("@MandantKosten", MandantKosten) 'MandantKosten:int(null) null
                        cmd.Parameters.AddWithValue("@BueroKostenstelleLW", c_left(BueroKostenstelleLW, 10)) 'BueroKostenstelleLW:nvarchar(10) null
                        cmd.Parameters.AddWithValue("@NULNPosLfKennz", c_left(NULNPosLfKennz, 4)) 'NULNPosLfKennz:nvarchar(4) null
                        cmd.Parameters.AddWithValue("@NoTermineAbMorgen", NoTermineAbMorgen) 'NoTermineAbMorgen:bit(null) null
                        cmd.Parameters.AddWithValue("@KzTO", KzTO) 'KzTO:bit(null) null
                        cmd.Parameters.AddWithValue("@KzReTO", KzReTO) 'KzReTO:bit(null) null
                        cmd.Parameters.AddWithValue("@BuOJVNr", c_left(BuOJVNr, 10)) 'BuOJVNr:nvarchar(10) null
                        cmd.Parameters.AddWithValue("@NoTermineAbHeute", NoTermineAbHeute) 'NoTermineAbHeute:bit(null) null
                        ' The key is limited to 50 characters, as on insert, so a longer in-memory
                        ' Buero matches the stored value.
                        cmd.Parameters.AddWithValue("@Buero", c_left(Buero, 50))
                        Try
                            dbConn.Open()
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function

    ''' <summary>
    ''' Deletes every row that matches sFilter, which is raw SQL after WHERE. No * replacement and
    ''' no escaping are applied. An empty filter leaves a bare WHERE, which the database rejects, so
    ''' the result is False and no rows are deleted. A valid filter that matches nothing still
    ''' returns True.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.DeleteByFilter "
        Dim bReturn As Boolean = False
        Try
            ' Backend chosen the same way as for reads and writes.
            If dbAdressen.IsMySQL Then
                bReturn = DeleteByFilterMySQL(sFilter)
            Else
                bReturn = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.DeleteByFilterMySQL "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As OleDbConnection = dbAdressen.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    ' The filter is appended verbatim, so any quoting inside it is the caller's
                    ' responsibility.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As OleDbCommand = New OleDbCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()
                            ' Executes the DELETE, and the number of removed rows is not examined.
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            ' True means only that the statement ran without an exception.
                            bReturn = True
                        Catch ex As Exception
                            ' Closes a connection left open by a failure before reporting it.
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim myTag As String = "Function Tab_MitarbBuero_Base.DeleteByFilterAccess "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As MySqlConnection = dbAdressen.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    ' Same verbatim filter rule as the Access variant.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()
                            ' As in the Access variant, the deleted-row count is not examined.
                            cmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            Call msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return (bReturn)
    End Function
    ''' <summary>
    ''' Quotes a value for use inside a single-quoted SQL literal by doubling each apostrophe:
    ''' O'Hara becomes O''Hara. On MySQL it also doubles each backslash, because MySQL treats a
    ''' backslash in a string literal as an escape by default: C:\x becomes C:\\x. The Access branch
    ''' leaves backslashes alone. It is used only for the key filters built by the key constructor
    ''' and Read.
    ''' </summary>
    Private Function SqlEscape(sValue As String) As String
        Dim sEscaped As String = Replace(sValue, "'", "''")
        If dbAdressen.IsMySQL Then
            sEscaped = Replace(sEscaped, "\", "\\")
        End If
        Return sEscaped
    End Function
End Class
