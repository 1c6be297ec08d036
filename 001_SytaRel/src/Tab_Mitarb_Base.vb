Option Compare Text
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

''' <summary>
''' Holds one row of the Mitarb table as public properties and moves it to and from the database.
''' Every public operation checks dbAdressen.IsMySQL and forwards to a MySQL twin or an OLE DB twin.
''' The twins share the column list, truncation widths and error handling, so a new column must be
''' added in all six read, insert and update bodies. Being MustInherit, the class is only used
''' through a derived class.
''' </summary>
Public MustInherit Class Tab_Mitarb_Base

    'TableDef
    Public Property DBGrp As String = "ADRESSEN"

    ''' <summary>
    ''' Spliced unquoted into every SELECT, INSERT, UPDATE and DELETE string, so it must be a plain
    ''' table name that both back ends accept as written.
    ''' </summary>
    Public Property TableName As String = "Mitarb"
    '------------------------------------------------
    '   FIELDs
    '------------------------------------------------
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Serves as the row key: Read filters on it, Update uses its current value both in the WHERE
    ''' clause and as the new Nr column value, and Insert writes it as given, so the caller supplies
    ''' the number for a new row.
    ''' </summary>
    Public Property Nr As Integer = 0  'Zaehler

    Public Property Grp As String = ""  'Kurzzeichen
    Public Property LohnHptGrp As Integer = 0  'Lohnkonto
    Public Property LohnGrp As Integer = 0  'Lohnkonto
    Public Property Matchcode As String = ""
    Public Property Name1 As String = ""
    Public Property Strasse As String = ""
    Public Property SPLZ As String = ""
    Public Property SOrt As String = ""
    Public Property Tel1 As String = ""
    Public Property Tel2 As String = ""
    Public Property Tel3 As String = ""
    Public Property Tel4 As String = ""
    ''' <summary>
    ''' Date properties without an initializer keep Date's default value until a read fills them,
    ''' and that value is what Insert and Update hand to cmdPars_AddDate when the caller never set
    ''' one.
    ''' </summary>
    Public Property Austrittsdatum As Date
    Public Property Eintrittsdatum As Date
    ''' <summary>
    ''' The GoogleCal* values are only stored and loaded here. On write, each string is cut by
    ''' c_left to its column width (email 100, password 50, both tokens 250), while
    ''' GoogleCalNextSyncToken is written uncut.
    ''' </summary>
    Public Property GoogleCalEmail As String = ""
    Public Property GoogleCalPasswd As String = ""
    Public Property GoogleCalReToken As String = ""
    Public Property GoogleCalToken As String = ""
    Public Property GoogleCalTokenEndTime As Date
    Public Property GoogleCalLastSyncTime As Date ' letzte Synchronisierung
    Public Property GoogleCalVersion As Integer = 0
    Public Property GoogleCalNextSyncToken As String = ""
    ''' <summary>
    ''' Only runs DB_Check_Init; all properties keep their initial values and no row is read.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Sets Nr and loads that row at once through ReadByFilter. Errors go to msgError and are not
    ''' rethrown, so a caller must check NoMatch to know whether the object now holds database
    ''' values.
    ''' </summary>
    Public Sub New(ByVal _Nr As Integer)
        Dim sFctName As String
        Dim sFilter As String
        sFctName = "Sub Tab_Mitarb_Base.new "
        Try
            Call DB_Check_Init(DBGrp)
            Nr = _Nr
            ' Nr is an Integer, so the concatenation yields an unquoted numeric filter such as "Nr
            ' = 17".
            sFilter = "Nr = " & Me.Nr
            Call ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Mitarbeiter lesen
    ''' </summary>
    Public Function Read(ByVal _Nr As Integer) As Boolean
        ' Does the same load as the numbered constructor, but on an existing object, and returns
        ' Not NoMatch. When no row has that number, Nr keeps the requested value and every other
        ' property keeps what it held before. For example, Read(17) on an object last loaded with
        ' row 5 returns False, with Nr = 17 and the rest still from row 5.
        Dim sFctName As String
        Dim sFilter As String

        sFctName = "Function Tab_Mitarb_Base.Read "
        Try
            Me.Nr = _Nr
            sFilter = "Nr = " & Me.Nr
            Call ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch

    End Function

    ''' <summary>
    ''' Mitarbeiter lesen via Filter
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        ' Public entry for arbitrary conditions: sFilter becomes the WHERE text and sOrderBy the
        ' ORDER BY text, both raw SQL for the active back end. An empty filter reads the whole
        ' table, and only the first row returned is kept.
        Dim sFctName As String
        sFctName = "Function Tab_Mitarb_Base.ReadByFilter " & sFilter
        Try

            ' The back end is decided on each call, so the same object follows whatever dbAdressen
            ' reports at that moment.
            If dbAdressen.IsMySQL Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch

    End Function


    ''' <summary>
    ''' DB lesen nach Filter
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        ' Builds the SELECT, opens the connection, copies the first row into the properties and
        ' returns Not NoMatch. Any exception goes to msgError, and the result is then False unless
        ' the row had already been copied.
        Dim sFctName As String
        sFctName = "Function Tab_Mitarb_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before the connection is even fetched, so a missing connection, a failing query
            ' and an empty result all end with NoMatch True.
            NoMatch = True
            Dim myConn As OleDbConnection = dbAdressen.getConnOleDB
            ' When getConnOleDB gives Nothing, nothing is queried or reported; the method returns
            ' False through the NoMatch set above.
            If IsNothing(myConn) Then
                'FEHLER
            Else
                ' The connection from getConnOleDB is disposed when this block ends, so the getter
                ' is asked again on every call.
                Using (myConn)
                    Dim sSQL As String
                    sSQL = "SELECT * FROM " & Me.TableName
                    'Filter 
                    If Len(sFilter) Then
                        ' Turns the asterisk wildcard into the % that LIKE expects, e.g. "Name1
                        ' LIKE 'A*'" becomes "Name1 LIKE 'A%'". Every asterisk in the filter is
                        ' replaced, not only those inside patterns.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    'Ordnung
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using Cmd As New OleDbCommand(sSQL, myConn)
                        Try
                            myConn.Open()

                            Dim reader As OleDbDataReader = Cmd.ExecuteReader()

                            ' The body runs at most once: Exit While after the first row means
                            ' later rows are never read. With no rows the body is skipped and
                            ' NoMatch stays True.
                            While (reader.Read())
                                'geht in EINEM
                                Me.Nr = col_int(reader, "Nr")  'Zaehler
                                Me.Grp = col_Str(reader, "Grp", 0)
                                Me.LohnHptGrp = col_int(reader, "LohnHptGrp")  'Lohnkonto
                                Me.LohnGrp = col_int(reader, "LohnGrp")  'Lohnkonto
                                Me.Matchcode = col_Str(reader, "Matchcode", 0)
                                Me.Name1 = col_Str(reader, "Name1", 0)
                                ' Three property names differ from their columns: Strasse reads
                                ' "Straße", SPLZ reads "S-PLZ" and SOrt reads "S-Ort". The same
                                ' spellings, bracketed or back-quoted, appear in the insert and
                                ' update statements.
                                Me.Strasse = col_Str(reader, "Straße", 0)
                                Me.SPLZ = col_Str(reader, "S-PLZ", 0)
                                Me.SOrt = col_Str(reader, "S-Ort", 0)
                                Me.Tel1 = col_Str(reader, "Tel1", 0)
                                Me.Tel2 = col_Str(reader, "Tel2", 0)
                                Me.Tel3 = col_Str(reader, "Tel3", 0)
                                Me.Tel4 = col_Str(reader, "Tel4", 0)
                                Me.Austrittsdatum = col_date(reader, "Austrittsdatum")
                                Me.Eintrittsdatum = col_date(reader, "Eintrittsdatum")
                                Me.GoogleCalEmail = col_Str(reader, "GoogleCalEmail", 0)
                                Me.GoogleCalPasswd = col_Str(reader, "GoogleCalPasswd", 0)
                                Me.GoogleCalReToken = col_Str(reader, "GoogleCalReToken", 0)
                                Me.GoogleCalToken = col_Str(reader, "GoogleCalToken", 0)
                                Me.GoogleCalTokenEndTime = col_date(reader, "GoogleCalTokenEndTime")
                                Me.GoogleCalLastSyncTime = col_date(reader, "GoogleCalLastSyncTime")
                                Me.GoogleCalVersion = col_int(reader, "GoogleCalVersion")
                                Me.GoogleCalNextSyncToken = col_Str(reader, "GoogleCalNextSyncToken", 0)
                                ' Cleared only after all columns are copied, so if any col_ call
                                ' throws mid-row, NoMatch stays True even though some properties
                                ' were already overwritten.
                                Me.NoMatch = False
                                Exit While
                            End While

                            myConn.Close()
                        Catch ex As Exception
                            ' Query errors are reported here and swallowed; the outer Catch only
                            ' sees errors from fetching the connection or building the command.
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch

    End Function


    ''' <summary>
    ''' DB lesen nach Filter
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        ' Mirrors ReadByFilterAccess over MySqlClient, with the same SQL construction, the same
        ' one-row copy and the same NoMatch rules; only the connection, command and reader types
        ' differ.
        Dim sFctName As String

        sFctName = "Function Tab_Mitarb_Base.Read "
        Try
            NoMatch = True
            Dim myConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If IsNothing(myConn) Then
                'FEHLER
            Else
                Using (myConn)
                    Dim sSQL As String
                    sSQL = "SELECT * FROM " & Me.TableName
                    'Filter 
                    If Len(sFilter) Then
                        ' Same asterisk-to-% rewrite as the OLE DB path, so one filter serves both
                        ' back ends as long as the rest of it is valid in both.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    'Ordnung
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using Cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, myConn)
                        Try
                            myConn.Open()

                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = Cmd.ExecuteReader()

                            ' As in the OLE DB path, only the first row is copied; keep both
                            ' column lists in step when adding a field.
                            While (reader.Read())
                                'geht in EINEM
                                Me.Nr = col_int(reader, "Nr")  'Zaehler
                                Me.Grp = col_Str(reader, "Grp", 0)
                                Me.LohnHptGrp = col_int(reader, "LohnHptGrp")  'Lohnkonto
                                Me.LohnGrp = col_int(reader, "LohnGrp")  'Lohnkonto
                                Me.Matchcode = col_Str(reader, "Matchcode", 0)
                                Me.Name1 = col_Str(reader, "Name1", 0)
                                Me.Strasse = col_Str(reader, "Straße", 0)
                                Me.SPLZ = col_Str(reader, "S-PLZ", 0)
                                Me.SOrt = col_Str(reader, "S-Ort", 0)
                                Me.Tel1 = col_Str(reader, "Tel1", 0)
                                Me.Tel2 = col_Str(reader, "Tel2", 0)
                                Me.Tel3 = col_Str(reader, "Tel3", 0)
                                Me.Tel4 = col_Str(reader, "Tel4", 0)
                                Me.Austrittsdatum = col_date(reader, "Austrittsdatum")
                                Me.Eintrittsdatum = col_date(reader, "Eintrittsdatum")
                                Me.GoogleCalEmail = col_Str(reader, "GoogleCalEmail", 0)
                                Me.GoogleCalPasswd = col_Str(reader, "GoogleCalPasswd", 0)
                                Me.GoogleCalReToken = col_Str(reader, "GoogleCalReToken", 0)
                                Me.GoogleCalToken = col_Str(reader, "GoogleCalToken", 0)
                                Me.GoogleCalTokenEndTime = col_date(reader, "GoogleCalTokenEndTime")
                                Me.GoogleCalLastSyncTime = col_date(reader, "GoogleCalLastSyncTime")
                                Me.GoogleCalVersion = col_int(reader, "GoogleCalVersion")
                                Me.GoogleCalNextSyncToken = col_Str(reader, "GoogleCalNextSyncToken", 0)
                                Me.NoMatch = False
                                Exit While
                            End While

                            myConn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not Me.NoMatch

    End Function

    ''' <summary>
    ''' Einfügen
    ''' </summary>
    Public Function Insert() As Boolean
        ' Returns True only when the chosen back-end insert ran without an exception; it neither
        ' reloads the row nor changes NoMatch.
        Dim sFctName As String
        Dim bOK As Boolean = False
        sFctName = "Function Tab_Mitarb_Base.Insert "
        Try
            If dbAdressen.IsMySQL Then
                bOK = InsertMySQL()
            Else
                bOK = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Einfügen
    ''' </summary>
    Private Function InsertAccess() As Boolean
        ' Writes every property, Nr included, as a new row and returns True once ExecuteScalar
        ' completes. Errors are reported through msgError and yield False.
        Dim sFctName As String
        Dim bOK As Boolean = False
        sFctName = "Function Tab_Mitarb_Base.InsertAccess "
        Try
            Dim myConn As OleDbConnection = dbAdressen.getConnOleDB
            If IsNothing(myConn) Then
                'FEHLER
            Else
                Using (myConn)
                    Dim sSQL As String
                    ' OLE DB binds the ? markers by position, not by name, so the 23 parameters
                    ' below must be added in exactly the order of this column list; the names
                    ' given to Parameters.Add are only labels.
                    sSQL = "INSERT INTO " & Me.TableName & " ([Nr], [Grp], [LohnHptGrp], [LohnGrp], [Matchcode], [Name1], [Straße], [S-PLZ], [S-Ort], [Tel1], [Tel2], [Tel3], [Tel4], [Austrittsdatum], [Eintrittsdatum], [GoogleCalEmail], [GoogleCalPasswd], [GoogleCalReToken], [GoogleCalToken], [GoogleCalTokenEndTime], [GoogleCalLastSyncTime], [GoogleCalVersion], [GoogleCalNextSyncToken]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using Cmd As New OleDbCommand(sSQL, myConn)

                        Cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Me.Nr
                        ' Each string passes through c_left with its column width: Grp 50,
                        ' Matchcode 30, Name1 40, Straße 40, S-PLZ 10, S-Ort 40 and Tel1 to Tel4
                        ' 50. The other three write bodies repeat the same widths, and all four
                        ' must agree.
                        Cmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = c_left(Me.Grp, 50)
                        Cmd.Parameters.Add("@LohnHptGrp", OleDbType.Integer).Value = Me.LohnHptGrp
                        Cmd.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = Me.LohnGrp
                        Cmd.Parameters.Add("@Matchcode", OleDbType.VarChar).Value = c_left(Me.Matchcode, 30)
                        Cmd.Parameters.Add("@Name1", OleDbType.VarChar).Value = c_left(Me.Name1, 40)
                        Cmd.Parameters.Add("@Strasse", OleDbType.VarChar).Value = c_left(Me.Strasse, 40)
                        Cmd.Parameters.Add("@SPLZ", OleDbType.VarChar).Value = c_left(Me.SPLZ, 10)
                        Cmd.Parameters.Add("@SOrt", OleDbType.VarChar).Value = c_left(Me.SOrt, 40)
                        Cmd.Parameters.Add("@Tel1", OleDbType.VarChar).Value = c_left(Me.Tel1, 50)
                        Cmd.Parameters.Add("@Tel2", OleDbType.VarChar).Value = c_left(Me.Tel2, 50)
                        Cmd.Parameters.Add("@Tel3", OleDbType.VarChar).Value = c_left(Me.Tel3, 50)
                        Cmd.Parameters.Add("@Tel4", OleDbType.VarChar).Value = c_left(Me.Tel4, 50)
                        ' Dates go through cmdPars_AddDate rather than Parameters.Add. Because
                        ' binding is positional, each call must add exactly one parameter here,
                        ' between Tel4 and GoogleCalEmail, to keep the order aligned.
                        cmdPars_AddDate(Cmd, "Austrittsdatum", Me.Austrittsdatum)
                        cmdPars_AddDate(Cmd, "Eintrittsdatum", Me.Eintrittsdatum)
                        Cmd.Parameters.Add("@GoogleCalEmail", OleDbType.VarChar).Value = c_left(Me.GoogleCalEmail, 100)
                        Cmd.Parameters.Add("@GoogleCalPasswd", OleDbType.VarChar).Value = c_left(Me.GoogleCalPasswd, 50)
                        Cmd.Parameters.Add("@GoogleCalReToken", OleDbType.VarChar).Value = c_left(Me.GoogleCalReToken, 250)
                        Cmd.Parameters.Add("@GoogleCalToken", OleDbType.VarChar).Value = c_left(Me.GoogleCalToken, 250)
                        cmdPars_AddDate(Cmd, "GoogleCalTokenEndTime", Me.GoogleCalTokenEndTime)
                        cmdPars_AddDate(Cmd, "GoogleCalLastSyncTime", Me.GoogleCalLastSyncTime)
                        Cmd.Parameters.Add("@GoogleCalVersion", OleDbType.Integer).Value = Me.GoogleCalVersion
                        ' Bound as LongVarChar and not passed through c_left, so this text value
                        ' is written at full length.
                        Cmd.Parameters.Add("@GoogleCalNextSyncToken", OleDbType.LongVarChar).Value = Me.GoogleCalNextSyncToken

                        Try
                            ' bOK is set only after Open, ExecuteScalar and Close all succeed; the
                            ' value ExecuteScalar returns is not used.
                            myConn.Open()
                            Cmd.ExecuteScalar()
                            myConn.Close()
                            bOK = True

                        Catch ex As Exception
                            ' Closes the connection only if the failure came after Open succeeded;
                            ' the enclosing Using disposes it in any case.
                            If myConn.State <> ConnectionState.Closed Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using

                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Einfügen
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        ' Does the same row write as InsertAccess through MySqlClient, with named @ parameters
        ' instead of positional markers. Parameter order does not matter here, but every name in
        ' the VALUES list must be added exactly once.
        Dim sFctName As String
        Dim bOK As Boolean = False
        sFctName = "Function Tab_Mitarb_Base.InsertMySQL "
        Try
            Dim myConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If IsNothing(myConn) Then
                'FEHLER
            Else
                Using (myConn)
                    Dim sSQL As String
                    sSQL = "INSERT INTO " & Me.TableName & " (`Nr`, `Grp`, `LohnHptGrp`, `LohnGrp`, `Matchcode`, `Name1`, `Straße`, `S-PLZ`, `S-Ort`, `Tel1`, `Tel2`, `Tel3`, `Tel4`, `Austrittsdatum`, `Eintrittsdatum`, `GoogleCalEmail`, `GoogleCalPasswd`, `GoogleCalReToken`, `GoogleCalToken`, `GoogleCalTokenEndTime`, `GoogleCalLastSyncTime`, `GoogleCalVersion`, `GoogleCalNextSyncToken`) VALUES (@Nr, @Grp, @LohnHptGrp, @LohnGrp, @Matchcode, @Name1, @Strasse, @SPLZ, @SOrt, @Tel1, @Tel2, @Tel3, @Tel4, @Austrittsdatum, @Eintrittsdatum, @GoogleCalEmail, @GoogleCalPasswd, @GoogleCalReToken, @GoogleCalToken, @GoogleCalTokenEndTime, @GoogleCalLastSyncTime, @GoogleCalVersion, @GoogleCalNextSyncToken)"
                    Using Cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, myConn)

                        ' AddWithValue takes the parameter type from the .NET value, so Integer
                        ' properties go in as integers and the c_left results as strings.
                        Cmd.Parameters.AddWithValue("@Nr", Me.Nr)
                        Cmd.Parameters.AddWithValue("@Grp", c_left(Me.Grp, 50))
                        Cmd.Parameters.AddWithValue("@LohnHptGrp", Me.LohnHptGrp)
                        Cmd.Parameters.AddWithValue("@LohnGrp", Me.LohnGrp)
                        Cmd.Parameters.AddWithValue("@Matchcode", c_left(Me.Matchcode, 30))
                        Cmd.Parameters.AddWithValue("@Name1", c_left(Me.Name1, 40))
                        Cmd.Parameters.AddWithValue("@Strasse", c_left(Me.Strasse, 40))
                        Cmd.Parameters.AddWithValue("@SPLZ", c_left(Me.SPLZ, 10))
                        Cmd.Parameters.AddWithValue("@SOrt", c_left(Me.SOrt, 40))
                        Cmd.Parameters.AddWithValue("@Tel1", c_left(Me.Tel1, 50))
                        Cmd.Parameters.AddWithValue("@Tel2", c_left(Me.Tel2, 50))
                        Cmd.Parameters.AddWithValue("@Tel3", c_left(Me.Tel3, 50))
                        Cmd.Parameters.AddWithValue("@Tel4", c_left(Me.Tel4, 50))
                        cmdPars_AddDate(Cmd, "Austrittsdatum", Me.Austrittsdatum)
                        cmdPars_AddDate(Cmd, "Eintrittsdatum", Me.Eintrittsdatum)
                        Cmd.Parameters.AddWithValue("@GoogleCalEmail", c_left(Me.GoogleCalEmail, 100))
                        Cmd.Parameters.AddWithValue("@GoogleCalPasswd", c_left(Me.GoogleCalPasswd, 50))
                        Cmd.Parameters.AddWithValue("@GoogleCalReToken", c_left(Me.GoogleCalReToken, 250))
                        Cmd.Parameters.AddWithValue("@GoogleCalToken", c_left(Me.GoogleCalToken, 250))
                        cmdPars_AddDate(Cmd, "GoogleCalTokenEndTime", Me.GoogleCalTokenEndTime)
                        cmdPars_AddDate(Cmd, "GoogleCalLastSyncTime", Me.GoogleCalLastSyncTime)
                        Cmd.Parameters.AddWithValue("@GoogleCalVersion", Me.GoogleCalVersion)
                        Cmd.Parameters.AddWithValue("@GoogleCalNextSyncToken", Me.GoogleCalNextSyncToken)

                        Try
                            myConn.Open()
                            Cmd.ExecuteScalar()
                            myConn.Close()
                            bOK = True

                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using

                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Forwards to the back-end update for the row whose key equals the current Nr. It returns True
    ''' when the statement ran without an exception, even if no row had that key.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFctName As String
        Dim bOK As Boolean = False
        sFctName = "Function Tab_Mitarb_Base.Update "
        Try

            If dbAdressen.IsMySQL Then
                bOK = UpdateMySQL()
            Else
                bOK = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Unlike its MySQL twin this one is Public, so a caller can reach the OLE DB update directly
    ''' without the IsMySQL switch in Update.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sFctName As String
        Dim bOK As Boolean = False
        sFctName = "Function Tab_Mitarb_Base.Update "
        Try
            Dim myConn As OleDbConnection = dbAdressen.getConnOleDB
            If IsNothing(myConn) Then
                'FEHLER
            Else
                Using (myConn)
                    Dim sSQL As String
                    'FUNKTIONIERT
                    sSQL = "UPDATE " & Me.TableName & " SET  [Nr] = ?, [Grp] = ?, [LohnHptGrp] = ?, [LohnGrp] = ?, [Matchcode] = ?, [Name1] = ?, [Straße] = ?, [S-PLZ] = ?, [S-Ort] = ?, [Tel1] = ?, [Tel2] = ?, [Tel3] = ?, [Tel4] = ?, [Austrittsdatum] = ?, [Eintrittsdatum] = ?, [GoogleCalEmail] = ?, [GoogleCalPasswd] = ?, [GoogleCalReToken] = ?, [GoogleCalToken] = ?, [GoogleCalTokenEndTime] = ?, [GoogleCalLastSyncTime] = ?, [GoogleCalVersion] = ?, [GoogleCalNextSyncToken] = ?  WHERE Nr = " & Nr
                    Using Cmd As New OleDbCommand(sSQL, myConn)

                        ' Binding is positional here too: these 23 additions must follow the SET
                        ' list exactly, including the single parameter each cmdPars_AddDate call
                        ' contributes.
                        Cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Me.Nr
                        Cmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = c_left(Me.Grp, 50)
                        Cmd.Parameters.Add("@LohnHptGrp", OleDbType.Integer).Value = Me.LohnHptGrp
                        Cmd.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = Me.LohnGrp
                        Cmd.Parameters.Add("@Matchcode", OleDbType.VarChar).Value = c_left(Me.Matchcode, 30)
                        Cmd.Parameters.Add("@Name1", OleDbType.VarChar).Value = c_left(Me.Name1, 40)
                        Cmd.Parameters.Add("@Strasse", OleDbType.VarChar).Value = c_left(Me.Strasse, 40)
                        Cmd.Parameters.Add("@SPLZ", OleDbType.VarChar).Value = c_left(Me.SPLZ, 10)
                        Cmd.Parameters.Add("@SOrt", OleDbType.VarChar).Value = c_left(Me.SOrt, 40)
                        Cmd.Parameters.Add("@Tel1", OleDbType.VarChar).Value = c_left(Me.Tel1, 50)
                        Cmd.Parameters.Add("@Tel2", OleDbType.VarChar).Value = c_left(Me.Tel2, 50)
                        Cmd.Parameters.Add("@Tel3", OleDbType.VarChar).Value = c_left(Me.Tel3, 50)
                        Cmd.Parameters.Add("@Tel4", OleDbType.VarChar).Value = c_left(Me.Tel4, 50)
                        cmdPars_AddDate(Cmd, "Austrittsdatum", Me.Austrittsdatum)
                        cmdPars_AddDate(Cmd, "Eintrittsdatum", Me.Eintrittsdatum)
                        Cmd.Parameters.Add("@GoogleCalEmail", OleDbType.VarChar).Value = c_left(Me.GoogleCalEmail, 100)
                        Cmd.Parameters.Add("@GoogleCalPasswd", OleDbType.VarChar).Value = c_left(Me.GoogleCalPasswd, 50)
                        Cmd.Parameters.Add("@GoogleCalReToken", OleDbType.VarChar).Value = c_left(Me.GoogleCalReToken, 250)
                        Cmd.Parameters.Add("@GoogleCalToken", OleDbType.VarChar).Value = c_left(Me.GoogleCalToken, 250)
                        cmdPars_AddDate(Cmd, "GoogleCalTokenEndTime", Me.GoogleCalTokenEndTime)
                        cmdPars_AddDate(Cmd, "GoogleCalLastSyncTime", Me.GoogleCalLastSyncTime)
                        Cmd.Parameters.Add("@GoogleCalVersion", OleDbType.Integer).Value = Me.GoogleCalVersion
                        Cmd.Parameters.Add("@GoogleCalNextSyncToken", OleDbType.LongVarChar).Value = Me.GoogleCalNextSyncToken

                        Try
                            myConn.Open()
                            Cmd.ExecuteScalar()
                            myConn.Close()
                            ' ExecuteScalar on an UPDATE returns no row, so bOK records only that
                            ' no exception occurred, not how many rows changed.
                            bOK = True

                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using

                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' MySqlClient version of the update with named parameters; the same Nr key rule and the same
    ''' truncation widths apply.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFctName As String
        Dim bOK As Boolean = False
        sFctName = "Function Tab_Mitarb_Base.Update "
        Try
            Dim myConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If IsNothing(myConn) Then
                'FEHLER
            Else
                Using (myConn)
                    Dim sSQL As String
                    'FUNKTIONIERT
                    sSQL = "UPDATE " & Me.TableName & " SET  `Nr`=@Nr, `Grp`=@Grp, `LohnHptGrp`=@LohnHptGrp, `LohnGrp`=@LohnGrp, `Matchcode`=@Matchcode, `Name1`=@Name1, `Straße`=@Strasse, `S-PLZ`=@SPLZ, `S-Ort`=@SOrt, `Tel1`=@Tel1, `Tel2`=@Tel2, `Tel3`=@Tel3, `Tel4`=@Tel4, `Austrittsdatum`=@Austrittsdatum, `Eintrittsdatum`=@Eintrittsdatum, `GoogleCalEmail`=@GoogleCalEmail, `GoogleCalPasswd`=@GoogleCalPasswd, `GoogleCalReToken`=@GoogleCalReToken, `GoogleCalToken`=@GoogleCalToken, `GoogleCalTokenEndTime`=@GoogleCalTokenEndTime, `GoogleCalLastSyncTime`=@GoogleCalLastSyncTime, `GoogleCalVersion`=@GoogleCalVersion, `GoogleCalNextSyncToken`=@GoogleCalNextSyncToken  WHERE Nr = " & Nr
                    Using Cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, myConn)

                        Cmd.Parameters.AddWithValue("@Nr", Me.Nr)
                        Cmd.Parameters.AddWithValue("@Grp", c_left(Me.Grp, 50))
                        Cmd.Parameters.AddWithValue("@LohnHptGrp", Me.LohnHptGrp)
                        Cmd.Parameters.AddWithValue("@LohnGrp", Me.LohnGrp)
                        Cmd.Parameters.AddWithValue("@Matchcode", c_left(Me.Matchcode, 30))
                        Cmd.Parameters.AddWithValue("@Name1", c_left(Me.Name1, 40))
                        Cmd.Parameters.AddWithValue("@Strasse", c_left(Me.Strasse, 40))
                        Cmd.Parameters.AddWithValue("@SPLZ", c_left(Me.SPLZ, 10))
                        Cmd.Parameters.AddWithValue("@SOrt", c_left(Me.SOrt, 40))
                        Cmd.Parameters.AddWithValue("@Tel1", c_left(Me.Tel1, 50))
                        Cmd.Parameters.AddWithValue("@Tel2", c_left(Me.Tel2, 50))
                        Cmd.Parameters.AddWithValue("@Tel3", c_left(Me.Tel3, 50))
                        Cmd.Parameters.AddWithValue("@Tel4", c_left(Me.Tel4, 50))
                        cmdPars_AddDate(Cmd, "Austrittsdatum", Me.Austrittsdatum)
                        cmdPars_AddDate(Cmd, "Eintrittsdatum", Me.Eintrittsdatum)
                        Cmd.Parameters.AddWithValue("@GoogleCalEmail", c_left(Me.GoogleCalEmail, 100))
                        Cmd.Parameters.AddWithValue("@GoogleCalPasswd", c_left(Me.GoogleCalPasswd, 50))
                        Cmd.Parameters.AddWithValue("@GoogleCalReToken", c_left(Me.GoogleCalReToken, 250))
                        Cmd.Parameters.AddWithValue("@GoogleCalToken", c_left(Me.GoogleCalToken, 250))
                        cmdPars_AddDate(Cmd, "GoogleCalTokenEndTime", Me.GoogleCalTokenEndTime)
                        cmdPars_AddDate(Cmd, "GoogleCalLastSyncTime", Me.GoogleCalLastSyncTime)
                        Cmd.Parameters.AddWithValue("@GoogleCalVersion", Me.GoogleCalVersion)
                        Cmd.Parameters.AddWithValue("@GoogleCalNextSyncToken", Me.GoogleCalNextSyncToken)

                        Try
                            myConn.Open()
                            Cmd.ExecuteScalar()
                            myConn.Close()
                            bOK = True

                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using

                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Removes every row that matches sFilter on the active back end. It returns True when the
    ''' DELETE ran without an exception, whether or not any row matched.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim sFctName As String
        Dim bOK As Boolean = False

        sFctName = "Function Tab_Mitarb_Base.DeleteByFilter "
        Try

            If dbAdressen.IsMySQL Then
                bOK = DeleteByFilterMySQL(sFilter)
            Else
                bOK = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bOK

    End Function

    ''' <summary>
    ''' sFilter follows WHERE as given. Unlike ReadByFilter, asterisks are not turned into %, so any
    ''' wildcards must already use the syntax the OLE DB provider expects.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim sFctName As String
        Dim bOK As Boolean = False

        sFctName = "Function Tab_Mitarb_Base.DeleteByFilterMySQL "
        Try

            Dim myConn As OleDbConnection = dbAdressen.getConnOleDB
            If IsNothing(myConn) Then
                'FEHLER
            Else
                Using (myConn)
                    Dim sSQL As String
                    ' All rows chosen by sFilter go in one statement, e.g. "Nr = 17" removes one
                    ' row, while "Grp = 'X'" removes every row of that group.
                    sSQL = "Delete from " & Me.TableName & " where " & sFilter

                    Using Cmd As New OleDbCommand(sSQL, myConn)
                        Try
                            myConn.Open()
                            ' A DELETE yields no result set, so success is judged only by the
                            ' absence of an exception.
                            Cmd.ExecuteScalar()
                            myConn.Close()
                            bOK = True
                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bOK

    End Function


    ''' <summary>
    ''' MySqlClient twin of DeleteByFilterAccess, with the same verbatim WHERE text and the same
    ''' True-on-no-exception result.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim sFctName As String
        Dim bOK As Boolean = False

        sFctName = "Function Tab_Mitarb_Base.DeleteByFilterAccess "
        Try

            Dim myConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If IsNothing(myConn) Then
                'FEHLER
            Else
                Using (myConn)
                    Dim sSQL As String
                    sSQL = "Delete  from " & Me.TableName & " where " & sFilter

                    Using Cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, myConn)
                        Try
                            myConn.Open()
                            Cmd.ExecuteScalar()
                            myConn.Close()
                            bOK = True
                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bOK

    End Function

End Class
