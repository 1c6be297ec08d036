Option Compare Text

Imports SytaRel.modDB
Imports SytaRel.modGlobals
Imports SytaRel.modSonst


''' <summary>
''' Holds one record of the Kdn table in public properties and moves it between those properties and
''' the database. Each call chooses between an OLE DB path and a MySQL path by checking
''' dbAdressen.IsMySQL. Reads fill the properties from the first matching row, Insert and Update
''' write all properties back, and DeleteByFilter removes rows without touching the properties. The
''' class is MustInherit, so it is only used through a derived class.
''' </summary>
Public MustInherit Class Tab_Kdn_Base

    ''' <summary>
    ''' Group name passed to DB_Check_Init by both constructors; property initializers run before
    ''' the constructor body, so it already holds "ADRESSEN" there.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Every statement in this class builds its SQL from this value, so assigning another name
    ''' sends reads, inserts, updates and deletes to that table, which then needs the same column
    ''' names.
    ''' </summary>
    Public Property TableName As String = "Kdn"


    ''' <summary>
    ''' Set to True at the start of each provider read and back to False only once a row has been
    ''' copied in; Read and ReadByFilter return its negation. A freshly built empty object starts
    ''' with False.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Record key: it is the WHERE value for Update and an inserted column for Insert. Read and the
    ''' Nr constructor overwrite it with the requested number even when no row is found.
    ''' </summary>
    Public Property Nr As Integer = 0
    Public Property Grp As String = ""
    Public Property Matchcode As String = ""
    Public Property Anrede As String = ""
    Public Property Name1 As String = ""
    Public Property Name2 As String = ""
    Public Property Name3 As String = ""
    ''' <summary>
    ''' Several properties differ from their column names: Strasse is Straße, SPLZ is S-PLZ, SOrt is
    ''' S-Ort and FibuKonto is Fibu-Konto. The SQL below delimits column names with brackets for OLE
    ''' DB and backticks for MySQL because of the hyphen and ß.
    ''' </summary>
    Public Property Strasse As String = ""
    Public Property SPLZ As String = ""
    Public Property SOrt As String = ""
    Public Property Ansprechpartner As String = ""
    Public Property Briefanrede As String = ""
    Public Property Tel1 As String = ""
    Public Property Tel2 As String = ""
    Public Property Tel3 As String = ""
    Public Property Tel4 As String = ""
    Public Property Fax As String = ""
    Public Property Bemerkungen As String = ""
    Public Property RabattHptGrp As String = ""
    Public Property LohnHptGrp As Integer = 0
    Public Property PreislisteNr As Double = 0
    Public Property Hinweis As String = ""
    Public Property MwSt As Double = 0
    Public Property KzMwStAnwenden As Boolean = False
    Public Property FibuKonto As String = ""
    Public Property ArtikelTreeID As Integer = 0


    ''' <summary>
    ''' Creates an empty record with default values and only prepares the database group; nothing is
    ''' read.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the record with the given Nr. A constructor cannot return a value, so the caller
    ''' checks NoMatch afterwards, and errors are shown through msgError instead of being thrown.
    ''' </summary>
    Public Sub New(_Nr As Integer)
        Dim sFunc = "Sub Tab_Kdn_Base.new "
        Try
            DB_Check_Init(DBGrp)
            Nr = _Nr
            ' For _Nr = 1042 the filter is "Nr = 1042", so ReadByFilter runs "SELECT * FROM Kdn
            ' WHERE Nr = 1042".
            Dim sFilter = "Nr = " & Nr
            ReadByFilter(sFilter)
        Catch ex As Exception
            ' A failure is only displayed; the object is still constructed with whatever NoMatch
            ' and property values the read left behind.
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Loads the record with the given Nr and returns True when a row was found. Properties are not
    ''' reset first, so after a miss every property except Nr still holds the values loaded earlier.
    ''' </summary>
    Public Function Read(_Nr As Integer) As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.Read "
        Try
            ' Nr is assigned before the lookup, so it keeps the requested number even when no row
            ' matches.
            Nr = _Nr
            Dim sFilter = "Nr = " & Nr
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' Taken from NoMatch rather than from ReadByFilter's return value; the two agree, because
        ' ReadByFilter also returns Not NoMatch.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Dispatches to the provider-specific reader. sFilter is a SQL condition without the WHERE
    ''' keyword and sOrderBy a column list without ORDER BY; both are appended to the query text as
    ''' given. Only the first returned row is loaded.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.ReadByFilter " & sFilter
        Try
            ' The backend is chosen on every call, so the same object works against whichever
            ' database dbAdressen is set to.
            If dbAdressen.IsMySQL = True Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' If an exception arises before either private reader runs, NoMatch keeps its value from
        ' the previous read.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Runs the SELECT over OLE DB and copies the first row of the result into the properties.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set first so that every early exit (no connection, a failed Open, an empty result or
            ' an exception) leaves the object reporting no match.
            NoMatch = True
            ' When no connection is returned, the block is skipped and the method returns False
            ' without a message.
            Dim dbConn = dbAdressen.getConnOleDB()
            If Not IsNothing(dbConn) Then
                ' The Using block disposes the connection when the method leaves it, including
                ' when it leaves through an exception.
                Using dbConn
                    Dim sQuery As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Asterisks become SQL LIKE wildcards, so a caller can write "Matchcode
                        ' LIKE 'MU*'" and the query receives "Matchcode LIKE 'MU%'". The
                        ' replacement covers the whole filter, so every asterisk in it is changed.
                        sFilter = Replace(sFilter, "*", "%")
                        sQuery += " WHERE " & sFilter
                    End If
                    ' An empty filter and an empty order give "SELECT * FROM Kdn", and the first
                    ' row the provider returns is loaded; with sOrderBy = "Nr DESC" that is the
                    ' row with the highest Nr.
                    If Len(sOrderBy) <> 0 Then
                        sQuery += " ORDER BY " & sOrderBy
                    End If
                    Using sqlCmd As New Data.OleDb.OleDbCommand(sQuery, dbConn)
                        Try
                            dbConn.Open()
                            Dim reader = sqlCmd.ExecuteReader()
                            ' The loop body runs at most once because of Exit While; an empty
                            ' result never enters it, and NoMatch stays True.
                            While reader.Read()
                                ' Columns are read by name through col_int, col_Str, col_dbl and
                                ' col_bool, so renaming a table column needs the same change here
                                ' and in the MySQL reader.
                                Nr = col_int(reader, "Nr")
                                Grp = col_Str(reader, "Grp", 0)
                                Matchcode = col_Str(reader, "Matchcode", 0)
                                Anrede = col_Str(reader, "Anrede", 0)
                                Name1 = col_Str(reader, "Name1", 0)
                                Name2 = col_Str(reader, "Name2", 0)
                                Name3 = col_Str(reader, "Name3", 0)
                                Strasse = col_Str(reader, "Straße", 0)
                                SPLZ = col_Str(reader, "S-PLZ", 0)
                                SOrt = col_Str(reader, "S-Ort", 0)
                                Ansprechpartner = col_Str(reader, "Ansprechpartner", 0)
                                Briefanrede = col_Str(reader, "Briefanrede", 0)
                                Tel1 = col_Str(reader, "Tel1", 0)
                                Tel2 = col_Str(reader, "Tel2", 0)
                                Tel3 = col_Str(reader, "Tel3", 0)
                                Tel4 = col_Str(reader, "Tel4", 0)
                                Fax = col_Str(reader, "Fax", 0)
                                Bemerkungen = col_Str(reader, "Bemerkungen", 0)
                                RabattHptGrp = col_Str(reader, "RabattHptGrp", 0)
                                LohnHptGrp = col_int(reader, "LohnHptGrp")
                                PreislisteNr = col_dbl(reader, "PreislisteNr")
                                Hinweis = col_Str(reader, "Hinweis", 0)
                                MwSt = col_dbl(reader, "MwSt")
                                KzMwStAnwenden = col_bool(reader, "KzMwStAnwenden")
                                FibuKonto = col_Str(reader, "Fibu-Konto", 0)
                                ArtikelTreeID = col_int(reader, "ArtikelTreeID")


                                ' Cleared only after all 26 columns were copied; if reading a
                                ' column throws, the inner catch reports it and NoMatch stays
                                ' True, although some properties have already changed.
                                NoMatch = False
                                ' Leaves after the first row and ignores the rest, so the filter
                                ' or ORDER BY decides which record is loaded.
                                Exit While
                            End While
                            ' Reached only when the loop finished without an exception; otherwise
                            ' the Using block disposes the connection.
                            dbConn.Close()
                        Catch ex As Exception
                            ' Errors from Open, the query or a column read are shown here, and the
                            ' method goes on to return False because NoMatch is still True.
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            ' Catches failures outside the inner block, for example while creating the command;
            ' NoMatch is already True by then, so False is returned.
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' MySQL counterpart of ReadByFilterAccess, with the same query building, asterisk replacement,
    ''' first-row rule and column mapping; a change to one reader has to be repeated in the other.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.Read "
        Try
            ' Same early reset as in the OLE DB reader, so a missing connection or a failed query
            ' reports no match.
            NoMatch = True
            Dim dbConn = dbAdressen.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    Dim sQuery As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        sFilter = Replace(sFilter, "*", "%")
                        sQuery += " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        sQuery += " ORDER BY " & sOrderBy
                    End If
                    ' The SQL text is built exactly as in the OLE DB variant, so a filter passed
                    ' in has to be valid for both dialects.
                    Using sqlCmd As New MySql.Data.MySqlClient.MySqlCommand(sQuery, dbConn)
                        Try
                            dbConn.Open()
                            Dim reader = sqlCmd.ExecuteReader()
                            While reader.Read()
                                Nr = col_int(reader, "Nr")
                                Grp = col_Str(reader, "Grp", 0)
                                Matchcode = col_Str(reader, "Matchcode", 0)
                                Anrede = col_Str(reader, "Anrede", 0)
                                Name1 = col_Str(reader, "Name1", 0)
                                Name2 = col_Str(reader, "Name2", 0)
                                Name3 = col_Str(reader, "Name3", 0)
                                Strasse = col_Str(reader, "Straße", 0)
                                SPLZ = col_Str(reader, "S-PLZ", 0)
                                SOrt = col_Str(reader, "S-Ort", 0)
                                Ansprechpartner = col_Str(reader, "Ansprechpartner", 0)
                                Briefanrede = col_Str(reader, "Briefanrede", 0)
                                Tel1 = col_Str(reader, "Tel1", 0)
                                Tel2 = col_Str(reader, "Tel2", 0)
                                Tel3 = col_Str(reader, "Tel3", 0)
                                Tel4 = col_Str(reader, "Tel4", 0)
                                Fax = col_Str(reader, "Fax", 0)
                                Bemerkungen = col_Str(reader, "Bemerkungen", 0)
                                RabattHptGrp = col_Str(reader, "RabattHptGrp", 0)
                                LohnHptGrp = col_int(reader, "LohnHptGrp")
                                PreislisteNr = col_dbl(reader, "PreislisteNr")
                                Hinweis = col_Str(reader, "Hinweis", 0)
                                MwSt = col_dbl(reader, "MwSt")
                                KzMwStAnwenden = col_bool(reader, "KzMwStAnwenden")
                                FibuKonto = col_Str(reader, "Fibu-Konto", 0)
                                ArtikelTreeID = col_int(reader, "ArtikelTreeID")

                                ' As in the OLE DB reader, an exception while copying a column
                                ' leaves NoMatch True with part of the properties already
                                ' overwritten.
                                NoMatch = False
                                Exit While
                            End While
                            dbConn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' Writes the current properties as a new row and returns True when the statement ran without
    ''' an exception. Nr is sent as it stands (0 unless set), so the caller has to supply the key
    ''' before calling.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.Insert "
        Dim bOk = False
        Try
            ' Same backend switch as ReadByFilter; the private methods report their own errors, so
            ' this catch only sees failures of the dispatch itself.
            If dbAdressen.IsMySQL = True Then
                bOk = InsertMySQL()
            Else
                bOk = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOk
    End Function

    ''' <summary>
    ''' OLE DB insert of all 26 columns, Nr included.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.InsertAccess "
        Dim bOk = False
        Try
            Dim dbConn = dbAdressen.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    ' OLE DB binds "?" placeholders by position, not by name, so the
                    ' Parameters.Add calls below must stay in exactly the order of this column
                    ' list. The @ names serve only as labels.
                    Dim sQuery As String = "INSERT INTO " & TableName & " ([Nr], [Grp], [Matchcode], [Anrede], [Name1], [Name2], [Name3], [Straße], [S-PLZ], [S-Ort], [Ansprechpartner], [Briefanrede], [Tel1], [Tel2], [Tel3], [Tel4], [Fax], [Bemerkungen], [RabattHptGrp], [LohnHptGrp], [PreislisteNr], [Hinweis], [MwSt], [KzMwStAnwenden], [Fibu-Konto], [ArtikelTreeID]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using sqlCmd As New Data.OleDb.OleDbCommand(sQuery, dbConn)
                        With sqlCmd
                            .Parameters.Add("@Nr", Data.OleDb.OleDbType.Integer).Value = Nr
                            ' Text values pass through c_left with a per-column count (50, 30, 40,
                            ' 10 or 80) before binding. The same counts appear in all four write
                            ' methods and have to be kept in step.
                            .Parameters.Add("@Grp", Data.OleDb.OleDbType.VarChar).Value = c_left(Grp, 50)
                            .Parameters.Add("@Matchcode", Data.OleDb.OleDbType.VarChar).Value = c_left(Matchcode, 30)
                            .Parameters.Add("@Anrede", Data.OleDb.OleDbType.VarChar).Value = c_left(Anrede, 40)
                            .Parameters.Add("@Name1", Data.OleDb.OleDbType.VarChar).Value = c_left(Name1, 40)
                            .Parameters.Add("@Name2", Data.OleDb.OleDbType.VarChar).Value = c_left(Name2, 40)
                            .Parameters.Add("@Name3", Data.OleDb.OleDbType.VarChar).Value = c_left(Name3, 40)
                            .Parameters.Add("@Strasse", Data.OleDb.OleDbType.VarChar).Value = c_left(Strasse, 40)
                            .Parameters.Add("@SPLZ", Data.OleDb.OleDbType.VarChar).Value = c_left(SPLZ, 10)
                            .Parameters.Add("@SOrt", Data.OleDb.OleDbType.VarChar).Value = c_left(SOrt, 40)
                            .Parameters.Add("@Ansprechpartner", Data.OleDb.OleDbType.VarChar).Value = c_left(Ansprechpartner, 40)
                            .Parameters.Add("@Briefanrede", Data.OleDb.OleDbType.VarChar).Value = c_left(Briefanrede, 80)
                            .Parameters.Add("@Tel1", Data.OleDb.OleDbType.VarChar).Value = c_left(Tel1, 50)
                            .Parameters.Add("@Tel2", Data.OleDb.OleDbType.VarChar).Value = c_left(Tel2, 50)
                            .Parameters.Add("@Tel3", Data.OleDb.OleDbType.VarChar).Value = c_left(Tel3, 50)
                            .Parameters.Add("@Tel4", Data.OleDb.OleDbType.VarChar).Value = c_left(Tel4, 50)
                            .Parameters.Add("@Fax", Data.OleDb.OleDbType.VarChar).Value = c_left(Fax, 50)
                            ' Bemerkungen and Hinweis are bound as LongVarChar and passed without
                            ' c_left.
                            .Parameters.Add("@Bemerkungen", Data.OleDb.OleDbType.LongVarChar).Value = Bemerkungen
                            .Parameters.Add("@RabattHptGrp", Data.OleDb.OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
                            .Parameters.Add("@LohnHptGrp", Data.OleDb.OleDbType.Integer).Value = LohnHptGrp
                            .Parameters.Add("@PreislisteNr", Data.OleDb.OleDbType.Double).Value = PreislisteNr
                            .Parameters.Add("@Hinweis", Data.OleDb.OleDbType.LongVarChar).Value = Hinweis
                            .Parameters.Add("@MwSt", Data.OleDb.OleDbType.Double).Value = MwSt
                            ' KzMwStAnwenden is bound as an OLE DB Boolean; the readers load it
                            ' back with col_bool.
                            .Parameters.Add("@KzMwStAnwenden", Data.OleDb.OleDbType.Boolean).Value = KzMwStAnwenden
                            .Parameters.Add("@FibuKonto", Data.OleDb.OleDbType.VarChar).Value = c_left(FibuKonto, 10)
                            .Parameters.Add("@ArtikelTreeID", Data.OleDb.OleDbType.Integer).Value = ArtikelTreeID

                            Try
                                dbConn.Open()
                                ' ExecuteScalar runs the INSERT and its result is discarded, so
                                ' success here means only that no exception occurred.
                                .ExecuteScalar()
                                dbConn.Close()
                                ' Set after Close, so an exception raised by Close also makes the
                                ' method return False.
                                bOk = True
                            Catch ex As Exception
                                ' The connection may already be open when the command fails, so it
                                ' is closed before the error is shown; when Open itself failed,
                                ' the state is Closed and this step is skipped.
                                If Not dbConn.State = ConnectionState.Closed Then
                                    dbConn.Close()
                                End If
                                msgError(ex, "")
                            End Try
                        End With
                    End Using
                End Using
            End If
        Catch ex As Exception
            ' Reached for failures before the inner Try, such as getConnOleDB throwing or a
            ' parameter value failing to be assigned; bOk is still False then.
            msgError(ex, "")
        End Try
        Return bOk
    End Function


    ''' <summary>
    ''' MySQL insert of the same 26 columns, using named parameters instead of positional ones.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.InsertMySQL "
        Dim bOk = False
        Try
            Dim dbConn = dbAdressen.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    ' MySqlCommand binds @-parameters by name, so the order of the AddWithValue
                    ' calls does not matter, but each placeholder needs a parameter of the same
                    ' name. @Strasse, @SPLZ, @SOrt and @FibuKonto fill the columns Straße, S-PLZ,
                    ' S-Ort and Fibu-Konto.
                    Dim sQuery As String = "INSERT INTO " & TableName & " (`Nr`, `Grp`, `Matchcode`, `Anrede`, `Name1`, `Name2`, `Name3`, `Straße`, `S-PLZ`, `S-Ort`, `Ansprechpartner`, `Briefanrede`, `Tel1`, `Tel2`, `Tel3`, `Tel4`, `Fax`, `Bemerkungen`, `RabattHptGrp`, `LohnHptGrp`, `PreislisteNr`, `Hinweis`, `MwSt`, `KzMwStAnwenden`, `Fibu-Konto`, `ArtikelTreeID`) VALUES (@Nr, @Grp, @Matchcode, @Anrede, @Name1, @Name2, @Name3, @Strasse, @SPLZ, @SOrt, @Ansprechpartner, @Briefanrede, @Tel1, @Tel2, @Tel3, @Tel4, @Fax, @Bemerkungen, @RabattHptGrp, @LohnHptGrp, @PreislisteNr, @Hinweis, @MwSt, @KzMwStAnwenden, @FibuKonto, @ArtikelTreeID)"
                    Using sqlCmd As New MySql.Data.MySqlClient.MySqlCommand(sQuery, dbConn)
                        With sqlCmd
                            ' AddWithValue derives the parameter type from the .NET value, so
                            ' Integer, Double, Boolean and String properties are sent with their
                            ' own types.
                            .Parameters.AddWithValue("@Nr", Nr)
                            .Parameters.AddWithValue("@Grp", c_left(Grp, 50))
                            .Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 30))
                            .Parameters.AddWithValue("@Anrede", c_left(Anrede, 40))
                            .Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                            .Parameters.AddWithValue("@Name2", c_left(Name2, 40))
                            .Parameters.AddWithValue("@Name3", c_left(Name3, 40))
                            .Parameters.AddWithValue("@Strasse", c_left(Strasse, 40))
                            .Parameters.AddWithValue("@SPLZ", c_left(SPLZ, 10))
                            .Parameters.AddWithValue("@SOrt", c_left(SOrt, 40))
                            .Parameters.AddWithValue("@Ansprechpartner", c_left(Ansprechpartner, 40))
                            .Parameters.AddWithValue("@Briefanrede", c_left(Briefanrede, 80))
                            .Parameters.AddWithValue("@Tel1", c_left(Tel1, 50))
                            .Parameters.AddWithValue("@Tel2", c_left(Tel2, 50))
                            .Parameters.AddWithValue("@Tel3", c_left(Tel3, 50))
                            .Parameters.AddWithValue("@Tel4", c_left(Tel4, 50))
                            .Parameters.AddWithValue("@Fax", c_left(Fax, 50))
                            .Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                            .Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
                            .Parameters.AddWithValue("@LohnHptGrp", LohnHptGrp)
                            .Parameters.AddWithValue("@PreislisteNr", PreislisteNr)
                            .Parameters.AddWithValue("@Hinweis", Hinweis)
                            .Parameters.AddWithValue("@MwSt", MwSt)
                            .Parameters.AddWithValue("@KzMwStAnwenden", KzMwStAnwenden)
                            .Parameters.AddWithValue("@FibuKonto", c_left(FibuKonto, 10))
                            .Parameters.AddWithValue("@ArtikelTreeID", ArtikelTreeID)

                            Try
                                dbConn.Open()
                                ' As in the OLE DB insert, the returned value is ignored, and bOk
                                ' reflects only that no exception was raised.
                                .ExecuteScalar()
                                dbConn.Close()
                                bOk = True
                            Catch ex As Exception
                                If Not dbConn.State = ConnectionState.Closed Then
                                    dbConn.Close()
                                End If
                                msgError(ex, "")
                            End Try
                        End With
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOk
    End Function

    ''' <summary>
    ''' Writes every property except Nr back to the row whose key equals Nr. The row is identified
    ''' by Nr alone, so Nr must hold the key of an existing record, such as one set by an earlier
    ''' Read.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.Update "
        Dim bOk = False
        Try
            If dbAdressen.IsMySQL = True Then
                bOk = UpdateMySQL()
            Else
                bOk = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOk
    End Function

    ''' <summary>
    ''' OLE DB update of 25 columns. It is declared Public and can be called directly without the
    ''' backend switch in Update.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.Update "
        Dim bOk = False
        Try

            Dim dbConn = dbAdressen.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    ' Nr is concatenated into the WHERE clause as an integer: Nr = 1042 gives
                    ' "WHERE Nr = 1042". It is therefore not one of the positional "?" values.
                    Dim sQuery As String = "UPDATE " & TableName & " SET  [Grp] = ?, [Matchcode] = ?, [Anrede] = ?, [Name1] = ?, [Name2] = ?, [Name3] = ?, [Straße] = ?, [S-PLZ] = ?, [S-Ort] = ?, [Ansprechpartner] = ?, [Briefanrede] = ?, [Tel1] = ?, [Tel2] = ?, [Tel3] = ?, [Tel4] = ?, [Fax] = ?, [Bemerkungen] = ?, [RabattHptGrp] = ?, [LohnHptGrp] = ?, [PreislisteNr] = ?, [Hinweis] = ?, [MwSt] = ?, [KzMwStAnwenden] = ?, [Fibu-Konto] = ?, [ArtikelTreeID] = ?  WHERE Nr = " & Nr
                    Using sqlCmd As New Data.OleDb.OleDbCommand(sQuery, dbConn)
                        With sqlCmd
                            ' Positional binding again: these 25 Add calls follow the SET list
                            ' order, from Grp first to ArtikelTreeID last.
                            .Parameters.Add("@Grp", Data.OleDb.OleDbType.VarChar).Value = c_left(Grp, 50)
                            .Parameters.Add("@Matchcode", Data.OleDb.OleDbType.VarChar).Value = c_left(Matchcode, 30)
                            .Parameters.Add("@Anrede", Data.OleDb.OleDbType.VarChar).Value = c_left(Anrede, 40)
                            .Parameters.Add("@Name1", Data.OleDb.OleDbType.VarChar).Value = c_left(Name1, 40)
                            .Parameters.Add("@Name2", Data.OleDb.OleDbType.VarChar).Value = c_left(Name2, 40)
                            .Parameters.Add("@Name3", Data.OleDb.OleDbType.VarChar).Value = c_left(Name3, 40)
                            .Parameters.Add("@Strasse", Data.OleDb.OleDbType.VarChar).Value = c_left(Strasse, 40)
                            .Parameters.Add("@SPLZ", Data.OleDb.OleDbType.VarChar).Value = c_left(SPLZ, 10)
                            .Parameters.Add("@SOrt", Data.OleDb.OleDbType.VarChar).Value = c_left(SOrt, 40)
                            .Parameters.Add("@Ansprechpartner", Data.OleDb.OleDbType.VarChar).Value = c_left(Ansprechpartner, 40)
                            .Parameters.Add("@Briefanrede", Data.OleDb.OleDbType.VarChar).Value = c_left(Briefanrede, 80)
                            .Parameters.Add("@Tel1", Data.OleDb.OleDbType.VarChar).Value = c_left(Tel1, 50)
                            .Parameters.Add("@Tel2", Data.OleDb.OleDbType.VarChar).Value = c_left(Tel2, 50)
                            .Parameters.Add("@Tel3", Data.OleDb.OleDbType.VarChar).Value = c_left(Tel3, 50)
                            .Parameters.Add("@Tel4", Data.OleDb.OleDbType.VarChar).Value = c_left(Tel4, 50)
                            .Parameters.Add("@Fax", Data.OleDb.OleDbType.VarChar).Value = c_left(Fax, 50)
                            .Parameters.Add("@Bemerkungen", Data.OleDb.OleDbType.LongVarChar).Value = Bemerkungen
                            .Parameters.Add("@RabattHptGrp", Data.OleDb.OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
                            .Parameters.Add("@LohnHptGrp", Data.OleDb.OleDbType.Integer).Value = LohnHptGrp
                            .Parameters.Add("@PreislisteNr", Data.OleDb.OleDbType.Double).Value = PreislisteNr
                            .Parameters.Add("@Hinweis", Data.OleDb.OleDbType.LongVarChar).Value = Hinweis
                            .Parameters.Add("@MwSt", Data.OleDb.OleDbType.Double).Value = MwSt
                            .Parameters.Add("@KzMwStAnwenden", Data.OleDb.OleDbType.Boolean).Value = KzMwStAnwenden
                            .Parameters.Add("@FibuKonto", Data.OleDb.OleDbType.VarChar).Value = c_left(FibuKonto, 10)
                            .Parameters.Add("@ArtikelTreeID", Data.OleDb.OleDbType.Integer).Value = ArtikelTreeID
                            Try
                                dbConn.Open()
                                .ExecuteScalar()
                                dbConn.Close()
                                ' True whenever the UPDATE ran; when no row has this Nr, nothing
                                ' changes and the result is still True.
                                bOk = True
                            Catch ex As Exception
                                If Not dbConn.State = ConnectionState.Closed Then
                                    dbConn.Close()
                                End If
                                msgError(ex, "")
                            End Try
                        End With
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOk
    End Function

    ''' <summary>
    ''' MySQL update with the same SET list as UpdateAccess, bound by name instead of by position.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.Update "
        Dim bOk = False
        Try

            Dim dbConn = dbAdressen.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    ' The SET list maps @Strasse to Straße, @SPLZ to S-PLZ, @SOrt to S-Ort and
                    ' @FibuKonto to Fibu-Konto; the key is concatenated just as in the OLE DB
                    ' variant.
                    Dim sQuery As String = "UPDATE " & TableName & " SET  `Grp`=@Grp, `Matchcode`=@Matchcode, `Anrede`=@Anrede, `Name1`=@Name1, `Name2`=@Name2, `Name3`=@Name3, `Straße`=@Strasse, `S-PLZ`=@SPLZ, `S-Ort`=@SOrt, `Ansprechpartner`=@Ansprechpartner, `Briefanrede`=@Briefanrede, `Tel1`=@Tel1, `Tel2`=@Tel2, `Tel3`=@Tel3, `Tel4`=@Tel4, `Fax`=@Fax, `Bemerkungen`=@Bemerkungen, `RabattHptGrp`=@RabattHptGrp, `LohnHptGrp`=@LohnHptGrp, `PreislisteNr`=@PreislisteNr, `Hinweis`=@Hinweis, `MwSt`=@MwSt, `KzMwStAnwenden`=@KzMwStAnwenden, `Fibu-Konto`=@FibuKonto, `ArtikelTreeID`=@ArtikelTreeID  WHERE Nr = " & Nr
                    Using sqlCmd As New MySql.Data.MySqlClient.MySqlCommand(sQuery, dbConn)
                        With sqlCmd
                            .Parameters.AddWithValue("@Grp", c_left(Grp, 50))
                            .Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 30))
                            .Parameters.AddWithValue("@Anrede", c_left(Anrede, 40))
                            .Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                            .Parameters.AddWithValue("@Name2", c_left(Name2, 40))
                            .Parameters.AddWithValue("@Name3", c_left(Name3, 40))
                            .Parameters.AddWithValue("@Strasse", c_left(Strasse, 40))
                            .Parameters.AddWithValue("@SPLZ", c_left(SPLZ, 10))
                            .Parameters.AddWithValue("@SOrt", c_left(SOrt, 40))
                            .Parameters.AddWithValue("@Ansprechpartner", c_left(Ansprechpartner, 40))
                            .Parameters.AddWithValue("@Briefanrede", c_left(Briefanrede, 80))
                            .Parameters.AddWithValue("@Tel1", c_left(Tel1, 50))
                            .Parameters.AddWithValue("@Tel2", c_left(Tel2, 50))
                            .Parameters.AddWithValue("@Tel3", c_left(Tel3, 50))
                            .Parameters.AddWithValue("@Tel4", c_left(Tel4, 50))
                            .Parameters.AddWithValue("@Fax", c_left(Fax, 50))
                            .Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                            .Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
                            .Parameters.AddWithValue("@LohnHptGrp", LohnHptGrp)
                            .Parameters.AddWithValue("@PreislisteNr", PreislisteNr)
                            .Parameters.AddWithValue("@Hinweis", Hinweis)
                            .Parameters.AddWithValue("@MwSt", MwSt)
                            .Parameters.AddWithValue("@KzMwStAnwenden", KzMwStAnwenden)
                            .Parameters.AddWithValue("@FibuKonto", c_left(FibuKonto, 10))
                            .Parameters.AddWithValue("@ArtikelTreeID", ArtikelTreeID)
                            ' Same failure handling as the other write methods: an open connection
                            ' is closed, the error shown, and False returned.
                            Try
                                dbConn.Open()
                                .ExecuteScalar()
                                dbConn.Close()
                                bOk = True
                            Catch ex As Exception
                                If Not dbConn.State = ConnectionState.Closed Then
                                    dbConn.Close()
                                End If
                                msgError(ex, "")
                            End Try
                        End With
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOk
    End Function


    ''' <summary>
    ''' Deletes every row matching sFilter and returns True when the statement ran without an
    ''' exception. The properties of the loaded record are left unchanged.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.DeleteByFilter "
        Dim bOk = False
        Try
            If dbAdressen.IsMySQL = True Then
                bOk = DeleteByFilterMySQL(sFilter)
            Else
                bOk = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOk
    End Function

    ''' <summary>
    ''' OLE DB delete. The filter is required, because an empty one produces "Delete from Kdn where
    ''' ", which fails, is shown by msgError and returns False.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.DeleteByFilterMySQL "
        Dim bOk = False
        Try
            Dim dbConn = dbAdressen.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    ' Unlike the readers, this method does not turn asterisks in sFilter into "%",
                    ' so LIKE patterns here must already use the database's own wildcard.
                    Dim sQuery As String = "Delete from " & TableName & " where " & sFilter
                    Using sqlCmd As New Data.OleDb.OleDbCommand(sQuery, dbConn)
                        Try
                            dbConn.Open()
                            ' The number of affected rows is not checked, so a filter that matches
                            ' nothing still yields True.
                            sqlCmd.ExecuteScalar()
                            dbConn.Close()
                            bOk = True
                        Catch ex As Exception
                            If Not dbConn.State = ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOk
    End Function


    ''' <summary>
    ''' MySQL delete with the same rules as DeleteByFilterAccess: the filter is used verbatim and
    ''' must not be empty, and success means only that no exception occurred.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sFunc = "Function Tab_Kdn_Base.DeleteByFilterAccess "
        Dim bOk = False
        Try
            Dim dbConn = dbAdressen.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    ' For sFilter = "Nr = 1042" the statement becomes "Delete  from Kdn where Nr =
                    ' 1042"; the doubled space does not change it.
                    Dim sQuery As String = "Delete  from " & TableName & " where " & sFilter
                    Using sqlCmd As New MySql.Data.MySqlClient.MySqlCommand(sQuery, dbConn)
                        Try
                            dbConn.Open()
                            sqlCmd.ExecuteScalar()
                            dbConn.Close()
                            bOk = True
                        Catch ex As Exception
                            If Not dbConn.State = ConnectionState.Closed Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOk
    End Function
End Class
