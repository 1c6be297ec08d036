Option Explicit On

''' <summary>
''' Holds one row of the project table as public properties and moves it between those properties
''' and the database; being MustInherit, it is used through a derived class. Each public operation
''' (ReadByFilter, Insert, Update, DeleteByFilter) checks dbProjekt.IsMySQL on every call and hands
''' off to an OleDb twin or a MySQL twin that build the same statement in their own quoting and
''' parameter style. Errors go to msgError rather than being thrown, so callers learn the outcome
''' only from the Boolean results and NoMatch.
''' </summary>
Public MustInherit Class Tab_Projekt_Base

#Region "Properties"
    ''' <summary>
    ''' Group name handed to DB_Check_Init in both constructors; property initializers run before
    ''' the constructor body, so it already holds "PROJEKT" when that call is made.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Spliced into every SELECT, INSERT, UPDATE and DELETE built below; the column lists in those
    ''' statements are fixed, so a different table name must offer the same columns.
    ''' </summary>
    Public Property TableName As String = "Projekt"
    ''' <summary>
    ''' Read result flag: each reader sets it True before querying and False only after copying a
    ''' row, so a missing connection, an empty result or an exception all leave it True. Read and
    ''' ReadByFilter return its negation.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key of the loaded row. Update uses it in its WHERE clause, while Insert leaves it out of the
    ''' column list and reads no new value back, so after Insert it still holds whatever it held
    ''' before.
    ''' </summary>
    Public Property ProjektID As Integer = 0
    Public Property Bez As String = ""
    Public Property Suchwort As String = ""
    Public Property Beschreibung As String = ""
    ''' <summary>
    ''' Has no initializer, so it keeps the Date default (1 January of year 1) until a read fills
    ''' it; that is the value Insert or Update pass to cmdPars_AddDate if it is never set.
    ''' </summary>
    Public Property Datum As DateTime
    Public Property KundenNr As Integer = 0
    Public Property Name1 As String = ""
    Public Property Name2 As String = ""
    Public Property Name3 As String = ""
    ''' <summary>
    ''' Property names drop the ß and hyphens of the database columns: Strasse maps to Straße, SPLZ
    ''' to S-PLZ, SOrt to S-Ort, and the Obj address properties likewise. Every reader and writer
    ''' below depends on this mapping.
    ''' </summary>
    Public Property Strasse As String = ""
    Public Property SPLZ As String = ""
    Public Property SOrt As String = ""
    Public Property ObjID As Integer = 0
    Public Property Objekt As String = ""
    Public Property ObjMatchcode As String = ""
    Public Property ObjName1 As String = ""
    Public Property ObjName2 As String = ""
    Public Property ObjName3 As String = ""
    Public Property ObjPostfach As String = ""
    Public Property ObjStrasse As String = ""
    Public Property ObjSPLZ As String = ""
    Public Property ObjSOrt As String = ""
    Public Property ObjAnsprechpartner As String = ""
    Public Property Kostenstelle As String = ""

#End Region

#Region "DB-Functions"
    'Konstruktor
    Sub New()
        ' Prepares the database group before any read or write; the other methods do not repeat
        ' this step, and every instance passes through one of the two constructors, so it has run
        ' before they are called.
        DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Constructs and loads in one step. Exceptions are reported through msgError and not rethrown,
    ''' so a caller checks NoMatch to learn whether the row was found.
    ''' </summary>
    Sub New(_ProjektID As Integer)
        Dim fNam As String = "Sub Tab_Projekt_Base.new "
        Try
            DB_Check_Init(DBGrp)

            ' ProjektID is set before the read, so it keeps the requested value even when no row
            ' matches; New(17) with no row 17 leaves ProjektID = 17 and NoMatch = True.
            ProjektID = _ProjektID
            Dim sFilter As String = "ProjektID = " & ProjektID
            Call ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    'Einen Datensatz laden
    Function Read(_ProjektID As Integer) As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.Read "
        Try
            ' Same filter as the constructor: Read(17) builds "ProjektID = 17" with no ORDER BY;
            ' the integer is concatenated, so no quoting is needed.
            ProjektID = _ProjektID
            Dim sFilter As String = "ProjektID = " & ProjektID
            Call ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' The value returned by ReadByFilter is ignored and NoMatch is read instead; both carry
        ' the same information, since ReadByFilter itself returns Not NoMatch.
        Return Not NoMatch
    End Function

    'Satz durch Filter bestimmen
    Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.ReadByFilter " & sFilter
        Try
            ' The backend is chosen per call from dbProjekt.IsMySQL; both branches fill the same
            ' properties from the same column names.
            If dbProjekt.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' If the chosen branch threw before resetting NoMatch, the flag would keep its value from
        ' an earlier read; both branches catch their own exceptions, so in practice the branch's
        ' own NoMatch is what is returned here.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' OleDb reader: builds SELECT * FROM TableName, adds the optional WHERE and ORDER BY, and
    ''' copies the first row returned into the properties.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set first so that every early exit (no connection, open failure, empty result)
            ' reports no match.
            NoMatch = True
            Using myConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB
                ' When dbProjekt hands back Nothing, the query is skipped without any message and
                ' the method returns False.
                If IsNothing(myConn) = False Then
                    ' use the connection myconn
                    Dim sql As String = "SELECT * FROM " & TableName
                    ' Len returns an Integer that VB converts to Boolean here, so any non-empty
                    ' filter counts as True and an empty one leaves the WHERE clause out.
                    If Len(sFilter) Then
                        ' Lets callers write * as a LIKE wildcard: "Suchwort LIKE 'Bau*'" becomes
                        ' "Suchwort LIKE 'Bau%'". Every asterisk in the filter is replaced,
                        ' including any inside a quoted value.
                        sFilter = Replace(sFilter, "*", "%", compare:=CompareMethod.Text)
                        sql = sql & " WHERE " & sFilter
                    End If
                    ' sOrderBy is appended verbatim; because only the first row is kept, it
                    ' decides which of several matching rows ends up in the properties.
                    If Len(sOrderBy) Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If
                    ' The connection is handed to the command before it is opened; both are
                    ' released by their Using blocks even when an exception leaves the inner Try.
                    Using myCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, myConn)
                        Try
                            myConn.Open()

                            Dim myReader As OleDb.OleDbDataReader = myCommand.ExecuteReader()
                            ' Only one row is ever consumed: the loop body ends with Exit While,
                            ' so for a filter matching rows 3, 8 and 12 ordered by ProjektID, only
                            ' row 3 is loaded.
                            While myReader.Read
                                ProjektID = col_int(myReader, "ProjektID")
                                Bez = col_Str(myReader, "Bez", 0)
                                Suchwort = col_Str(myReader, "Suchwort", 0)
                                Beschreibung = col_Str(myReader, "Beschreibung", 0)
                                ' The result of col_date goes through CDate, so a value CDate
                                ' cannot convert raises an exception here; it is caught below,
                                ' with the properties before it already overwritten and NoMatch
                                ' still True.
                                Datum = CDate(col_date(myReader, "Datum"))
                                KundenNr = col_int(myReader, "KundenNr")
                                Name1 = col_Str(myReader, "Name1", 0)
                                Name2 = col_Str(myReader, "Name2", 0)
                                Name3 = col_Str(myReader, "Name3", 0)
                                Strasse = col_Str(myReader, "Straße", 0)
                                SPLZ = col_Str(myReader, "S-PLZ", 0)
                                SOrt = col_Str(myReader, "S-Ort", 0)
                                ObjID = col_int(myReader, "ObjID")
                                Objekt = col_Str(myReader, "Objekt", 0)
                                ObjMatchcode = col_Str(myReader, "ObjMatchcode", 0)
                                ObjName1 = col_Str(myReader, "ObjName1", 0)
                                ObjName2 = col_Str(myReader, "ObjName2", 0)
                                ObjName3 = col_Str(myReader, "ObjName3", 0)
                                ObjPostfach = col_Str(myReader, "ObjPostfach", 0)
                                ObjStrasse = col_Str(myReader, "ObjStraße", 0)
                                ObjSPLZ = col_Str(myReader, "ObjS-PLZ", 0)
                                ObjSOrt = col_Str(myReader, "ObjS-Ort", 0)
                                ObjAnsprechpartner = col_Str(myReader, "ObjAnsprechpartner", 0)
                                Kostenstelle = col_Str(myReader, "Kostenstelle", 0)
                                ' Cleared only after all columns are copied, so a failure part-way
                                ' through the row still reports no match.
                                NoMatch = False
                                Exit While
                            End While
                            myConn.Close()

                        Catch ex As Exception
                            ' Errors from opening, executing or reading end up here; the enclosing
                            ' Using still disposes the connection.
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' This result mirrors NoMatch; the public ReadByFilter ignores it and reads NoMatch
        ' itself.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' MySQL twin of ReadByFilterAccess: same SQL text, same * to % replacement, same
    ''' first-row-only copy and the same NoMatch handling; only the connection, command and reader
    ''' types differ.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.Read "
        Try
            NoMatch = True
            Using myConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL
                If IsNothing(myConn) = False Then
                    ' use the connection myconn
                    Dim sql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%", compare:=CompareMethod.Text)
                        sql = sql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If
                    Using myCommand As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, myConn)
                        Try
                            myConn.Open()

                            Dim myReader As MySql.Data.MySqlClient.MySqlDataReader = myCommand.ExecuteReader()
                            ' As in the OleDb reader, columns with ß and hyphens are read by their
                            ' exact database names, and the loop stops after the first row.
                            While myReader.Read
                                ProjektID = col_int(myReader, "ProjektID")
                                Bez = col_Str(myReader, "Bez", 0)
                                Suchwort = col_Str(myReader, "Suchwort", 0)
                                Beschreibung = col_Str(myReader, "Beschreibung", 0)
                                Datum = CDate(col_date(myReader, "Datum"))
                                KundenNr = col_int(myReader, "KundenNr")
                                Name1 = col_Str(myReader, "Name1", 0)
                                Name2 = col_Str(myReader, "Name2", 0)
                                Name3 = col_Str(myReader, "Name3", 0)
                                Strasse = col_Str(myReader, "Straße", 0)
                                SPLZ = col_Str(myReader, "S-PLZ", 0)
                                SOrt = col_Str(myReader, "S-Ort", 0)
                                ObjID = col_int(myReader, "ObjID")
                                Objekt = col_Str(myReader, "Objekt", 0)
                                ObjMatchcode = col_Str(myReader, "ObjMatchcode", 0)
                                ObjName1 = col_Str(myReader, "ObjName1", 0)
                                ObjName2 = col_Str(myReader, "ObjName2", 0)
                                ObjName3 = col_Str(myReader, "ObjName3", 0)
                                ObjPostfach = col_Str(myReader, "ObjPostfach", 0)
                                ObjStrasse = col_Str(myReader, "ObjStraße", 0)
                                ObjSPLZ = col_Str(myReader, "ObjS-PLZ", 0)
                                ObjSOrt = col_Str(myReader, "ObjS-Ort", 0)
                                ObjAnsprechpartner = col_Str(myReader, "ObjAnsprechpartner", 0)
                                Kostenstelle = col_Str(myReader, "Kostenstelle", 0)
                                NoMatch = False
                                Exit While
                            End While
                            myConn.Close()

                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    'Satz anfügen
    Function Insert() As Boolean
        ' Returns True only when the chosen backend's INSERT ran without an exception; it does not
        ' report the new key, and ProjektID is not changed.
        Dim fNam As String = "Function Tab_Projekt_Base.Insert "
        Dim bOK As Boolean = False

        Try
            If dbProjekt.IsMySQL Then
                bOK = InsertMySQL()
            Else
                bOK = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' bOK stays False when the dispatch itself throws.
        Return bOK
    End Function
    ''' <summary>
    ''' OleDb insert. OleDb binds ? placeholders by position and ignores the parameter names, so the
    ''' Add calls below must stay in exactly the order of the 23 columns in the INSERT list.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.InsertAccess "
        Dim bOK As Boolean = False

        Try
            'Mit SQL updaten
            Using myConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB
                If Not IsNothing(myConn) Then
                    ' Square brackets let the column names containing ß and hyphens pass as
                    ' identifiers; ProjektID is not in the list.
                    Dim sql As String = "INSERT INTO " & TableName &
              " ([Bez], [Suchwort], [Beschreibung], [Datum], [KundenNr], [Name1], [Name2], [Name3], [Straße], [S-PLZ], [S-Ort], [ObjID], [Objekt], [ObjMatchcode], [ObjName1], [ObjName2], [ObjName3], [ObjPostfach], [ObjStraße], [ObjS-PLZ], [ObjS-Ort], [ObjAnsprechpartner], [Kostenstelle])" &
              " VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                    Using myCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, myConn)
                        ' Each text value goes through c_left with a per-column number (50 for Bez
                        ' and Objekt, 40 for names, streets and towns, 30 for ObjMatchcode, 20 for
                        ' ObjPostfach, 10 for postal codes and Kostenstelle); Beschreibung is the
                        ' only text passed without it.
                        myCommand.Parameters.Add("@Bez", OleDb.OleDbType.VarChar).Value = c_left(Bez, 50)
                        myCommand.Parameters.Add("@Suchwort", OleDb.OleDbType.VarChar).Value = c_left(Suchwort, 40)
                        myCommand.Parameters.Add("@Beschreibung", OleDb.OleDbType.VarChar).Value = Beschreibung
                        ' cmdPars_AddDate fills the fourth placeholder, so it has to add exactly
                        ' one parameter at this point for the positional binding to line up with
                        ' [Datum].
                        cmdPars_AddDate(myCommand, "Datum", Datum)
                        ' Integer columns take the property value directly, so 0 is written for a
                        ' property that was never set.
                        myCommand.Parameters.Add("@KundenNr", OleDb.OleDbType.Integer).Value = KundenNr
                        myCommand.Parameters.Add("@Name1", OleDb.OleDbType.VarChar).Value = c_left(Name1, 40)
                        myCommand.Parameters.Add("@Name2", OleDb.OleDbType.VarChar).Value = c_left(Name2, 40)
                        myCommand.Parameters.Add("@Name3", OleDb.OleDbType.VarChar).Value = c_left(Name3, 40)
                        myCommand.Parameters.Add("@Strasse", OleDb.OleDbType.VarChar).Value = c_left(Strasse, 40)
                        myCommand.Parameters.Add("@SPLZ", OleDb.OleDbType.VarChar).Value = c_left(SPLZ, 10)
                        myCommand.Parameters.Add("@SOrt", OleDb.OleDbType.VarChar).Value = c_left(SOrt, 40)
                        myCommand.Parameters.Add("@ObjID", OleDb.OleDbType.Integer).Value = ObjID
                        myCommand.Parameters.Add("@Objekt", OleDb.OleDbType.VarChar).Value = c_left(Objekt, 50)
                        myCommand.Parameters.Add("@ObjMatchcode", OleDb.OleDbType.VarChar).Value = c_left(ObjMatchcode, 30)
                        myCommand.Parameters.Add("@ObjName1", OleDb.OleDbType.VarChar).Value = c_left(ObjName1, 40)
                        myCommand.Parameters.Add("@ObjName2", OleDb.OleDbType.VarChar).Value = c_left(ObjName2, 40)
                        myCommand.Parameters.Add("@ObjName3", OleDb.OleDbType.VarChar).Value = c_left(ObjName3, 40)
                        myCommand.Parameters.Add("@ObjPostfach", OleDb.OleDbType.VarChar).Value = c_left(ObjPostfach, 20)
                        myCommand.Parameters.Add("@ObjStrasse", OleDb.OleDbType.VarChar).Value = c_left(ObjStrasse, 40)
                        myCommand.Parameters.Add("@ObjSPLZ", OleDb.OleDbType.VarChar).Value = c_left(ObjSPLZ, 10)
                        myCommand.Parameters.Add("@ObjSOrt", OleDb.OleDbType.VarChar).Value = c_left(ObjSOrt, 40)
                        myCommand.Parameters.Add("@ObjAnsprechpartner", OleDb.OleDbType.VarChar).Value = c_left(ObjAnsprechpartner, 50)
                        myCommand.Parameters.Add("@Kostenstelle", OleDb.OleDbType.VarChar).Value = c_left(Kostenstelle, 10)
                        Try
                            myConn.Open()
                            ' ExecuteScalar runs the INSERT; its return value is discarded, and
                            ' any database failure surfaces as an exception caught below.
                            myCommand.ExecuteScalar()
                            myConn.Close()
                            ' Reached only after execute and close both succeed.
                            bOK = True
                        Catch ex As Exception
                            ' Closes the connection if Open succeeded but execution failed, before
                            ' the error is reported; the Using block then disposes it.
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function
    Private Function InsertMySQL() As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.InsertMySQL "
        Dim bOK As Boolean = False

        Try
            'Mit SQL updaten
            Using myConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL
                If Not IsNothing(myConn) Then
                    ' Backticks quote the column names with ß and hyphens; parameter names follow
                    ' the property names, so @Strasse is bound to the Straße column and @SPLZ to
                    ' S-PLZ.
                    Dim sql As String = "INSERT INTO " & TableName &
              " (`Bez`, `Suchwort`, `Beschreibung`, `Datum`, `KundenNr`, `Name1`, `Name2`, `Name3`, `Straße`, `S-PLZ`, `S-Ort`, `ObjID`, `Objekt`, `ObjMatchcode`, `ObjName1`, `ObjName2`, `ObjName3`, `ObjPostfach`, `ObjStraße`, `ObjS-PLZ`, `ObjS-Ort`, `ObjAnsprechpartner`, `Kostenstelle`) VALUES (@Bez, @Suchwort, @Beschreibung, @Datum, @KundenNr, @Name1, @Name2, @Name3, @Strasse, @SPLZ, @SOrt, @ObjID, @Objekt, @ObjMatchcode, @ObjName1, @ObjName2, @ObjName3, @ObjPostfach, @ObjStrasse, @ObjSPLZ, @ObjSOrt, @ObjAnsprechpartner, @Kostenstelle)"

                    Using myCommand As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, myConn)
                        ' AddWithValue takes the parameter type from the .NET value: strings after
                        ' c_left, Integer for KundenNr and ObjID. The length numbers are the same
                        ' as in the OleDb insert.
                        myCommand.Parameters.AddWithValue("@Bez", c_left(Bez, 50))
                        myCommand.Parameters.AddWithValue("@Suchwort", c_left(Suchwort, 40))
                        myCommand.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        ' Datum is the only value added through cmdPars_AddDate, with the same
                        ' call as in the OleDb path; the SQL expects it under @Datum.
                        cmdPars_AddDate(myCommand, "Datum", Datum)
                        myCommand.Parameters.AddWithValue("@KundenNr", KundenNr)
                        myCommand.Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                        myCommand.Parameters.AddWithValue("@Name2", c_left(Name2, 40))
                        myCommand.Parameters.AddWithValue("@Name3", c_left(Name3, 40))
                        myCommand.Parameters.AddWithValue("@Strasse", c_left(Strasse, 40))
                        myCommand.Parameters.AddWithValue("@SPLZ", c_left(SPLZ, 10))
                        myCommand.Parameters.AddWithValue("@SOrt", c_left(SOrt, 40))
                        myCommand.Parameters.AddWithValue("@ObjID", ObjID)
                        myCommand.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                        myCommand.Parameters.AddWithValue("@ObjMatchcode", c_left(ObjMatchcode, 30))
                        myCommand.Parameters.AddWithValue("@ObjName1", c_left(ObjName1, 40))
                        myCommand.Parameters.AddWithValue("@ObjName2", c_left(ObjName2, 40))
                        myCommand.Parameters.AddWithValue("@ObjName3", c_left(ObjName3, 40))
                        myCommand.Parameters.AddWithValue("@ObjPostfach", c_left(ObjPostfach, 20))
                        myCommand.Parameters.AddWithValue("@ObjStrasse", c_left(ObjStrasse, 40))
                        myCommand.Parameters.AddWithValue("@ObjSPLZ", c_left(ObjSPLZ, 10))
                        myCommand.Parameters.AddWithValue("@ObjSOrt", c_left(ObjSOrt, 40))
                        myCommand.Parameters.AddWithValue("@ObjAnsprechpartner", c_left(ObjAnsprechpartner, 50))
                        myCommand.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                        Try
                            myConn.Open()
                            myCommand.ExecuteScalar()
                            myConn.Close()
                            bOK = True
                        Catch ex As Exception
                            ' Same cleanup as the OleDb insert: close if still open, then report;
                            ' bOK stays False.
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    'Satz updaten
    Function Update() As Boolean
        ' Writes all 23 data columns of the row identified by ProjektID, so ProjektID must hold
        ' the target key, usually from Read or the loading constructor, before this is called.
        ' True means the statement ran without exception; the number of affected rows is not
        ' checked, so a ProjektID with no row still yields True.
        Dim fNam As String = "Function Tab_Projekt_Base.Update "
        Dim bOK As Boolean = False

        Try
            If dbProjekt.IsMySQL Then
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
    ''' OleDb update. As in InsertAccess, the ? placeholders in the SET list are bound by position,
    ''' so the Add calls must follow the SET order; ProjektID is not a parameter but is concatenated
    ''' into the WHERE clause as an integer.
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.Update "
        Dim bOK As Boolean = False
        Try
            'Mit SQL updaten
            Using myConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB
                If Not IsNothing(myConn) Then
                    ' With ProjektID = 42 the statement ends in "WHERE ProjektID = 42"; with the
                    ' default 0 it ends in "WHERE ProjektID = 0".
                    Dim sql As String = "UPDATE " & TableName & " SET " &
              " [Bez] = ?, [Suchwort] = ?, [Beschreibung] = ?, [Datum] = ?, [KundenNr] = ?, [Name1] = ?, [Name2] = ?, [Name3] = ?, [Straße] = ?, [S-PLZ] = ?, [S-Ort] = ?, [ObjID] = ?, [Objekt] = ?, [ObjMatchcode] = ?, [ObjName1] = ?, [ObjName2] = ?, [ObjName3] = ?, [ObjPostfach] = ?, [ObjStraße] = ?, [ObjS-PLZ] = ?, [ObjS-Ort] = ?, [ObjAnsprechpartner] = ?, [Kostenstelle] = ? " &
              " WHERE ProjektID = " & ProjektID

                    Using myCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, myConn)
                        myCommand.Parameters.Add("@Bez", OleDb.OleDbType.VarChar).Value = c_left(Bez, 50)
                        myCommand.Parameters.Add("@Suchwort", OleDb.OleDbType.VarChar).Value = c_left(Suchwort, 40)
                        myCommand.Parameters.Add("@Beschreibung", OleDb.OleDbType.VarChar).Value = Beschreibung
                        ' The fourth SET placeholder is [Datum]; cmdPars_AddDate must add one
                        ' parameter here to keep the positions aligned.
                        cmdPars_AddDate(myCommand, "Datum", Datum)
                        myCommand.Parameters.Add("@KundenNr", OleDb.OleDbType.Integer).Value = KundenNr
                        myCommand.Parameters.Add("@Name1", OleDb.OleDbType.VarChar).Value = c_left(Name1, 40)
                        myCommand.Parameters.Add("@Name2", OleDb.OleDbType.VarChar).Value = c_left(Name2, 40)
                        myCommand.Parameters.Add("@Name3", OleDb.OleDbType.VarChar).Value = c_left(Name3, 40)
                        myCommand.Parameters.Add("@Strasse", OleDb.OleDbType.VarChar).Value = c_left(Strasse, 40)
                        myCommand.Parameters.Add("@SPLZ", OleDb.OleDbType.VarChar).Value = c_left(SPLZ, 10)
                        myCommand.Parameters.Add("@SOrt", OleDb.OleDbType.VarChar).Value = c_left(SOrt, 40)
                        myCommand.Parameters.Add("@ObjID", OleDb.OleDbType.Integer).Value = ObjID
                        myCommand.Parameters.Add("@Objekt", OleDb.OleDbType.VarChar).Value = c_left(Objekt, 50)
                        myCommand.Parameters.Add("@ObjMatchcode", OleDb.OleDbType.VarChar).Value = c_left(ObjMatchcode, 30)
                        myCommand.Parameters.Add("@ObjName1", OleDb.OleDbType.VarChar).Value = c_left(ObjName1, 40)
                        myCommand.Parameters.Add("@ObjName2", OleDb.OleDbType.VarChar).Value = c_left(ObjName2, 40)
                        myCommand.Parameters.Add("@ObjName3", OleDb.OleDbType.VarChar).Value = c_left(ObjName3, 40)
                        myCommand.Parameters.Add("@ObjPostfach", OleDb.OleDbType.VarChar).Value = c_left(ObjPostfach, 20)
                        myCommand.Parameters.Add("@ObjStrasse", OleDb.OleDbType.VarChar).Value = c_left(ObjStrasse, 40)
                        myCommand.Parameters.Add("@ObjSPLZ", OleDb.OleDbType.VarChar).Value = c_left(ObjSPLZ, 10)
                        myCommand.Parameters.Add("@ObjSOrt", OleDb.OleDbType.VarChar).Value = c_left(ObjSOrt, 40)
                        myCommand.Parameters.Add("@ObjAnsprechpartner", OleDb.OleDbType.VarChar).Value = c_left(ObjAnsprechpartner, 50)
                        myCommand.Parameters.Add("@Kostenstelle", OleDb.OleDbType.VarChar).Value = c_left(Kostenstelle, 10)

                        Try
                            myConn.Open()
                            ' Every column is overwritten, including empty strings and zeros for
                            ' properties never filled, so load the row first when only a few
                            ' fields should change.
                            myCommand.ExecuteScalar()
                            myConn.Close()
                            bOK = True
                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function
    ''' <summary>
    ''' MySQL update: named parameters bound through AddWithValue, the same per-column length
    ''' numbers, and the same integer WHERE on ProjektID.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.Update "
        Dim bOK As Boolean = False

        Try
            'Mit SQL updaten
            Using myConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL
                If Not IsNothing(myConn) Then
                    Dim sql As String = "UPDATE " & TableName & " SET " &
              " `Bez`=@Bez, `Suchwort`=@Suchwort, `Beschreibung`=@Beschreibung, `Datum`=@Datum, `KundenNr`=@KundenNr, `Name1`=@Name1, `Name2`=@Name2, `Name3`=@Name3, `Straße`=@Strasse, `S-PLZ`=@SPLZ, `S-Ort`=@SOrt, `ObjID`=@ObjID, `Objekt`=@Objekt, `ObjMatchcode`=@ObjMatchcode, `ObjName1`=@ObjName1, `ObjName2`=@ObjName2, `ObjName3`=@ObjName3, `ObjPostfach`=@ObjPostfach, `ObjStraße`=@ObjStrasse, `ObjS-PLZ`=@ObjSPLZ, `ObjS-Ort`=@ObjSOrt, `ObjAnsprechpartner`=@ObjAnsprechpartner, `Kostenstelle`=@Kostenstelle " &
              " WHERE ProjektID = " & ProjektID

                    Using myCommand As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, myConn)
                        myCommand.Parameters.AddWithValue("@Bez", c_left(Bez, 50))
                        myCommand.Parameters.AddWithValue("@Suchwort", c_left(Suchwort, 40))
                        myCommand.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmdPars_AddDate(myCommand, "Datum", Datum)
                        myCommand.Parameters.AddWithValue("@KundenNr", KundenNr)
                        myCommand.Parameters.AddWithValue("@Name1", c_left(Name1, 40))
                        myCommand.Parameters.AddWithValue("@Name2", c_left(Name2, 40))
                        myCommand.Parameters.AddWithValue("@Name3", c_left(Name3, 40))
                        myCommand.Parameters.AddWithValue("@Strasse", c_left(Strasse, 40))
                        myCommand.Parameters.AddWithValue("@SPLZ", c_left(SPLZ, 10))
                        myCommand.Parameters.AddWithValue("@SOrt", c_left(SOrt, 40))
                        myCommand.Parameters.AddWithValue("@ObjID", ObjID)
                        myCommand.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                        myCommand.Parameters.AddWithValue("@ObjMatchcode", c_left(ObjMatchcode, 30))
                        myCommand.Parameters.AddWithValue("@ObjName1", c_left(ObjName1, 40))
                        myCommand.Parameters.AddWithValue("@ObjName2", c_left(ObjName2, 40))
                        myCommand.Parameters.AddWithValue("@ObjName3", c_left(ObjName3, 40))
                        myCommand.Parameters.AddWithValue("@ObjPostfach", c_left(ObjPostfach, 20))
                        myCommand.Parameters.AddWithValue("@ObjStrasse", c_left(ObjStrasse, 40))
                        myCommand.Parameters.AddWithValue("@ObjSPLZ", c_left(ObjSPLZ, 10))
                        myCommand.Parameters.AddWithValue("@ObjSOrt", c_left(ObjSOrt, 40))
                        myCommand.Parameters.AddWithValue("@ObjAnsprechpartner", c_left(ObjAnsprechpartner, 50))
                        myCommand.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                        Try
                            myConn.Open()
                            myCommand.ExecuteScalar()
                            myConn.Close()
                            ' As elsewhere, True reports that no exception occurred, not that a
                            ' row was changed.
                            bOK = True
                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

    'Satz löschen
    Function DeleteByFilter(ByVal sFilter As String) As Boolean
        ' Deletes every row matching sFilter, which forms the whole WHERE clause. Unlike
        ' ReadByFilter, no * to % replacement is done, so wildcards must already be in the
        ' database's syntax, such as "Suchwort LIKE 'Bau%'". An empty filter leaves "where" with
        ' nothing after it; the statement then fails, msgError is called and False is returned.
        Dim fNam As String = "Function Tab_Projekt_Base.DeleteByFilter "
        Dim bOK As Boolean = False

        Try
            If dbProjekt.IsMySQL Then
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
    ''' OleDb delete: opens the connection, runs the statement through ExecuteScalar and closes it;
    ''' True means no exception, whatever the number of deleted rows.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.DeleteByFilterMySQL "
        Dim bOK As Boolean = False
        Try
            'Mit SQL löschen
            Using myConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB
                If Not IsNothing(myConn) Then
                    ' With the default TableName, sFilter "ProjektID = 5" gives "Delete from
                    ' Projekt where ProjektID = 5".
                    Dim sql As String = "Delete from " & TableName & " where " & sFilter

                    Using myCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, myConn)
                        Try
                            myConn.Open()
                            myCommand.ExecuteScalar()
                            myConn.Close()
                            bOK = True
                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function
    ''' <summary>
    ''' MySQL twin of DeleteByFilterAccess with the same statement shape and the same result rule.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim fNam As String = "Function Tab_Projekt_Base.DeleteByFilterAccess "
        Dim bOK As Boolean = False
        Try
            'Mit SQL löschen
            Using myConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL
                If Not IsNothing(myConn) Then
                    ' The double space after Delete has no effect on the SQL.
                    Dim sql As String = "Delete  from " & TableName & " where " & sFilter

                    Using myCommand As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(sql, myConn)
                        Try
                            ' Same open, execute, close sequence as the OleDb delete; a failure
                            ' closes the connection if still open and leaves bOK False.
                            myConn.Open()
                            myCommand.ExecuteScalar()
                            myConn.Close()
                            bOK = True
                        Catch ex As Exception
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bOK
    End Function

#End Region 'DB-Function

End Class
