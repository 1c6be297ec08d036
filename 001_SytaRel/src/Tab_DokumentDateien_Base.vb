' Maps one row of the DokumentDateien table to public properties and reads, inserts, updates or
' deletes it in either MySQL or an OleDb database, choosing the branch by dbBriefe.IsMySQL on
' every call. Reads build a SELECT from a caller's filter and load only the first matching row
' into the properties, reporting the outcome through NoMatch. Insert and Update send all
' properties back as bound parameters, and Update finds its row by DateiNr. Each branch takes a
' connection from dbBriefe, disposes it when done and reports exceptions through msgError instead
' of throwing, so callers see failure only as a False result or a True NoMatch.
Imports System.Data.OleDb
Imports AfMod = SytaRel.modAf
Imports MySql.Data.MySqlClient


''' <summary>
''' Declared MustInherit, so it is used through a derived class; the properties act as the single
''' row buffer that every read fills and every write sends.
''' </summary>
Public MustInherit Class Tab_DokumentDateien_Base

    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors, so it must hold the wanted group before
    ''' construction finishes; changing it later does not repeat that call.
    ''' </summary>
    Public Property DBGrp As String = "BRIEFE"
    ''' <summary>
    ''' Inserted as plain text into every SELECT, INSERT, UPDATE and DELETE built below, so it
    ''' decides which table all of them touch.
    ''' </summary>
    Public Property TableName As String = "DokumentDateien"             'Name der Tabelle in der DB
    ''' <summary>
    ''' Starts False, so it means something only after a read; every read sets it True first and
    ''' back to False only once a row is fully loaded.
    ''' </summary>
    Public Property NoMatch As Boolean = False              'false bei GET mit Daten

    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    ''' <summary>
    ''' Key of the row: Read and the second constructor look it up, and Update uses it only in its
    ''' WHERE clause, never in SET.
    ''' </summary>
    Public Property DateiNr As String = ""
    Public Property DateiBez As String = ""
    Public Property Grp As String = ""
    Public Property Suchwort1 As String = ""
    Public Property Suchwort2 As String = ""
    Public Property Suchwort3 As String = ""
    Public Property Beschreibung As String = ""
    Public Property DateiName As String = ""
    Public Property DateiEndung As String = ""
    Public Property DatumZeit As Date
    Public Property DateiKByte As Double = 0
    Public Property ProjektID As Integer = 0
    Public Property Belegart As String = ""
    Public Property BelegNr As Integer = 0
    Public Property Adressart As String = ""
    Public Property AdressNr As Integer = 0
    Public Property ObjID As Integer = 0
    Public Property Objekt As String = ""
    Public Property MitarbNr As Integer = 0
    Public Property KzReadOnly As Boolean = False


    ''' <summary>
    ''' Only prepares the database group; no row is read, so the properties keep their defaults
    ''' until Read or ReadByFilter is called.
    ''' </summary>
    Sub New()

        DB_Check_Init(DBGrp)

    End Sub

    ''' <summary>
    ''' Does the same lookup as Read, but a constructor cannot return the result, so callers must
    ''' test NoMatch afterwards.
    ''' </summary>
    Sub New(ByVal _DateiNr As String)

        Dim strFunc As String = "Sub Tab_DokumentDateien_Base.new "       'Function-Name für Fehlermeldung
        Dim strFilter As String

        Try

            DB_Check_Init(DBGrp)

            DateiNr = _DateiNr
            ' The key is escaped with SqlWert and quoted because this filter is built as SQL text
            ' rather than bound as a parameter.
            strFilter = "DateiNr = '" & SqlWert(DateiNr) & "'"
            ' Set only around this call; ReadByFilter catches its own exceptions, so the flag is
            ' normally reset on the next line.
            bExactKey = True
            ReadByFilter(strFilter)
            bExactKey = False

        Catch ex As Exception
            ' Errors are reported through msgError; the instance still exists, with NoMatch as the
            ' read left it.
            msgError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal by doubling each single quote; for MySQL it
    ''' also doubles each backslash, because MySQL reads a backslash in a literal as an escape. For
    ''' example, it's a\b becomes it''s a\\b on MySQL and it''s a\b otherwise.
    ''' </summary>
    Private Function SqlWert(ByVal sWert As String) As String

        If (dbBriefe.IsMySQL) Then
            sWert = Replace(sWert, "\", "\\")
        End If
        Return Replace(sWert, "'", "''")

    End Function

    ' ********************************** READ * READ * READ * READ * READ ******************************************** READ *

    Function Read(ByVal _DateiNr As String) As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.Read "       'Function-Name für Fehlermeldung
        Dim strFilter As String


        Try

            ' DateiNr is set before the read, so on no match it holds the requested key while the
            ' other properties keep whatever the previous read or assignment left there.
            DateiNr = _DateiNr

            strFilter = "DateiNr = '" & SqlWert(DateiNr) & "'"
            bExactKey = True
            ReadByFilter(strFilter)
            bExactKey = False
            
        Catch ex As Exception
            msgError(ex)
        End Try


        ' True only when a row with exactly this DateiNr was loaded, since the * in the key was
        ' kept literal.
        Return Not NoMatch


    End Function

    ''' <summary>
    ''' sFilter becomes a raw WHERE condition and sOrderBy a raw ORDER BY list, and only the first
    ''' row in that order is loaded. For example, a filter on Grp ordered by DatumZeit DESC loads
    ''' the row of that group with the largest DatumZeit.
    ''' </summary>
    Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.ReadByFilter " & sFilter       'Function-Name für Fehlermeldung

        Try

            If (dbBriefe.IsMySQL) Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
            
        Catch ex As Exception
            msgError(ex)
        End Try

        ' The branch functions' results are not used here; NoMatch carries the same answer.
        Return Not NoMatch

    End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.ReadByFilterAccess " & sFilter
        Dim SQL As String

        Try

            ' Set first, so any early exit, including a missing connection, reports no match.
            NoMatch = True
            Dim conn As OleDbConnection = dbBriefe.getConnOleDB
            ' Without a connection the method returns False without running a query and without
            ' calling msgError.
            If IsNothing(conn) Then
                Exit Try
            End If
            
            ' The connection returned by getConnOleDB is disposed when this block ends, so this
            ' method takes ownership of it.
            Using conn

                ' With an empty filter and an empty order this stays a plain SELECT over the whole
                ' table, and the first row the database returns is loaded.
                SQL = "SELECT * FROM " & TableName

                If (Len(sFilter) <> 0) Then
                    ' Except during Read and New, every * in the filter becomes %, including any
                    ' inside quoted values, so callers can write * as the LIKE wildcard for either
                    ' database. For example, "DateiName LIKE 'Plan*'" becomes "DateiName LIKE 'Plan%'".
                    If (Not bExactKey) Then sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text)
                    SQL = SQL & " WHERE " & sFilter
                End If

                If (Len(sOrderBy) <> 0) Then
                    SQL = SQL & " ORDER BY " & sOrderBy
                End If

                Using cmd As New OleDbCommand(SQL, conn)

                    Try
                        conn.Open()
                        Dim reader As OleDbDataReader = cmd.ExecuteReader
                        ' Properties are filled from the first row only; Exit While stops before
                        ' any further rows, so a filter that matches several rows yields just one.
                        While reader.Read

                            ' col_Str, col_date, col_dbl, col_int and col_bool get the reader and
                            ' a column name for each property; these names must match the table
                            ' and the same list in the MySQL branch.
                            DateiNr = col_Str(reader, "DateiNr")
                            DateiBez = col_Str(reader, "DateiBez")
                            Grp = col_Str(reader, "Grp")
                            Suchwort1 = col_Str(reader, "Suchwort1")
                            Suchwort2 = col_Str(reader, "Suchwort2")
                            Suchwort3 = col_Str(reader, "Suchwort3")
                            Beschreibung = col_Str(reader, "Beschreibung")
                            DateiName = col_Str(reader, "DateiName")
                            DateiEndung = col_Str(reader, "DateiEndung")
                            DatumZeit = col_date(reader, "DatumZeit")
                            DateiKByte = col_dbl(reader, "DateiKByte")
                            ProjektID = col_int(reader, "ProjektID")
                            Belegart = col_Str(reader, "Belegart")
                            BelegNr = col_int(reader, "BelegNr")
                            Adressart = col_Str(reader, "Adressart")
                            AdressNr = col_int(reader, "AdressNr")
                            ObjID = col_int(reader, "ObjID")
                            Objekt = col_Str(reader, "Objekt")
                            MitarbNr = col_int(reader, "MitarbNr")
                            KzReadOnly = col_bool(reader, "KzReadOnly")

                            ' Set only after every column was read, so an exception partway
                            ' through leaves NoMatch True even though some properties were already
                            ' overwritten.
                            NoMatch = False
                            Exit While

                        End While

                        ' Skipped after an exception; the enclosing Using still disposes the
                        ' connection then.
                        conn.Close()

                    Catch ex As Exception
                        ' Errors from opening, executing or reading are reported here and not
                        ' rethrown, so the outer Catch sees only errors from building the command.
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' Follows the same steps as ReadByFilterAccess with MySqlConnection and MySqlCommand; keep the
    ''' column lists of both branches in step.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.Read "       'Function-Name für Fehlermeldung
        Dim SQL As String

        Try

            NoMatch = True
            Dim conn As MySqlConnection = dbBriefe.getConnMySQL
            If IsNothing(conn) Then
                Exit Try
            End If

            Using conn

                SQL = "SELECT * FROM " & TableName

                If (Len(sFilter) <> 0) Then
                    ' Same * to % rule as the OleDb branch, skipped while bExactKey is True.
                    If (Not bExactKey) Then sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text)
                    SQL = SQL & " WHERE " & sFilter
                End If

                If (Len(sOrderBy) <> 0) Then
                    SQL = SQL & " ORDER BY " & sOrderBy
                End If

                Using cmd As New MySqlCommand(SQL, conn)

                    Try
                        conn.Open()
                        Dim reader As MySqlDataReader = cmd.ExecuteReader
                        While reader.Read

                            DateiNr = col_Str(reader, "DateiNr")
                            DateiBez = col_Str(reader, "DateiBez")
                            Grp = col_Str(reader, "Grp")
                            Suchwort1 = col_Str(reader, "Suchwort1")
                            Suchwort2 = col_Str(reader, "Suchwort2")
                            Suchwort3 = col_Str(reader, "Suchwort3")
                            Beschreibung = col_Str(reader, "Beschreibung")
                            DateiName = col_Str(reader, "DateiName")
                            DateiEndung = col_Str(reader, "DateiEndung")
                            DatumZeit = col_date(reader, "DatumZeit")
                            DateiKByte = col_dbl(reader, "DateiKByte")
                            ProjektID = col_int(reader, "ProjektID")
                            Belegart = col_Str(reader, "Belegart")
                            BelegNr = col_int(reader, "BelegNr")
                            Adressart = col_Str(reader, "Adressart")
                            AdressNr = col_int(reader, "AdressNr")
                            ObjID = col_int(reader, "ObjID")
                            Objekt = col_Str(reader, "Objekt")
                            MitarbNr = col_int(reader, "MitarbNr")
                            KzReadOnly = col_bool(reader, "KzReadOnly")

                            ' As in the OleDb branch, this is the only place that marks a match.
                            NoMatch = False
                            Exit While

                        End While

                        conn.Close()

                    Catch ex As Exception
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try


        Return Not NoMatch


    End Function

    ' ********************************** INSERT * INSERT * INSERT * INSERT * INSERT * **************************** INSERT *

    Function Insert() As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.Insert "       'Function-Name für Fehlermeldung
        ' Stays False if choosing or running a branch throws.
        Insert = False


        Try

            If (dbBriefe.IsMySQL) Then
                Insert = InsertMySQL()
            Else
                Insert = InsertAccess()
            End If


        Catch ex As Exception
            msgError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Sends every property as one new row; this method does not check whether the DateiNr already
    ''' exists.
    ''' </summary>
    Private Function InsertAccess() As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.InsertAccess "       'Function-Name für Fehlermeldung
        Dim SQL As String

        InsertAccess = False

        Try

            Dim conn As OleDbConnection = dbBriefe.getConnOleDB
            If IsNothing(conn) Then
                Exit Try
            End If
            
            Using conn

                SQL = "INSERT INTO " & TableName
                
                ' OleDb ignores the parameter names and binds the ? markers by position, so the
                ' Parameters.Add calls below must stay in exactly this column order.
                SQL = SQL & " ([DateiNr], [DateiBez], [Grp], [Suchwort1], [Suchwort2], [Suchwort3], [Beschreibung], [DateiName], [DateiEndung], [DatumZeit], [DateiKByte], [ProjektID], [Belegart], [BelegNr], [Adressart], [AdressNr], [ObjID], [Objekt], [MitarbNr], [KzReadOnly]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                Using cmd As New OleDbCommand(SQL, conn)

                    ' Add the values to the command and set the parameter types

                    cmd.Parameters.Add("@DateiNr", OleDbType.VarChar).Value = AfMod.c_left(DateiNr, 50)
                    cmd.Parameters.Add("@DateiBez", OleDbType.VarChar).Value = AfMod.c_left(DateiBez, 50)
                    cmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = AfMod.c_left(Grp, 50)
                    cmd.Parameters.Add("@Suchwort1", OleDbType.VarChar).Value = AfMod.c_left(Suchwort1, 50)
                    cmd.Parameters.Add("@Suchwort2", OleDbType.VarChar).Value = AfMod.c_left(Suchwort2, 50)
                    cmd.Parameters.Add("@Suchwort3", OleDbType.VarChar).Value = AfMod.c_left(Suchwort3, 50)
                    ' Beschreibung is the only text value not passed through AfMod.c_left; the
                    ' others go through it with the limits 50, 255, 10 or 15 shown.
                    cmd.Parameters.Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
                    cmd.Parameters.Add("@DateiName", OleDbType.VarChar).Value = AfMod.c_left(DateiName, 255)
                    cmd.Parameters.Add("@DateiEndung", OleDbType.VarChar).Value = AfMod.c_left(DateiEndung, 10)
                    ' cmdPars_AddDate is called for the tenth marker; because binding is
                    ' positional, this call must stay between DateiEndung and DateiKByte.
                    cmdPars_AddDate(cmd, "DatumZeit", DatumZeit)
                    cmd.Parameters.Add("@DateiKByte", OleDbType.Double).Value = DateiKByte
                    cmd.Parameters.Add("@ProjektID", OleDbType.Integer).Value = ProjektID
                    cmd.Parameters.Add("@Belegart", OleDbType.VarChar).Value = AfMod.c_left(Belegart, 15)
                    cmd.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                    cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = AfMod.c_left(Adressart, 10)
                    cmd.Parameters.Add("@AdressNr", OleDbType.Integer).Value = AdressNr
                    cmd.Parameters.Add("@ObjID", OleDbType.Integer).Value = ObjID
                    cmd.Parameters.Add("@Objekt", OleDbType.VarChar).Value = AfMod.c_left(Objekt, 50)
                    cmd.Parameters.Add("@MitarbNr", OleDbType.Integer).Value = MitarbNr
                    cmd.Parameters.Add("@KzReadOnly", OleDbType.Boolean).Value = KzReadOnly

                    Try
                        conn.Open()
                        ' ExecuteScalar runs the INSERT and its result is ignored; the method
                        ' counts as successful only because no exception was raised.
                        cmd.ExecuteScalar()
                        conn.Close()
                        InsertAccess = True

                    Catch ex As Exception
                        ' Closes the connection if the failure came after Open, before the error
                        ' is reported.
                        If (conn.State <> ConnectionState.Closed) Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try


    End Function

    ''' <summary>
    ''' MySQL counterpart of InsertAccess; here parameters bind by the @ names in the SQL, so their
    ''' order does not matter but each name must match exactly.
    ''' </summary>
    Private Function InsertMySQL() As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.InsertMySQL "       'Function-Name für Fehlermeldung
        Dim SQL As String

        InsertMySQL = False

        Try

            Dim conn As MySqlConnection = dbBriefe.getConnMySQL
            If IsNothing(conn) Then
                Exit Try
            End If

            Using conn

                SQL = "INSERT INTO " & TableName
            
                ' Backticks quote the column names for MySQL as the square brackets do in the
                ' OleDb branch.
                SQL = SQL & " (`DateiNr`, `DateiBez`, `Grp`, `Suchwort1`, `Suchwort2`, `Suchwort3`, `Beschreibung`, `DateiName`, `DateiEndung`, `DatumZeit`, `DateiKByte`, `ProjektID`, `Belegart`, `BelegNr`, `Adressart`, `AdressNr`, `ObjID`, `Objekt`, `MitarbNr`, `KzReadOnly`) VALUES (@DateiNr, @DateiBez, @Grp, @Suchwort1, @Suchwort2, @Suchwort3, @Beschreibung, @DateiName, @DateiEndung, @DatumZeit, @DateiKByte, @ProjektID, @Belegart, @BelegNr, @Adressart, @AdressNr, @ObjID, @Objekt, @MitarbNr, @KzReadOnly)"

                Using cmd As New MySqlCommand(SQL, conn)

                    ' Add the values to the command and set the parameter types

                    cmd.Parameters.AddWithValue("@DateiNr", AfMod.c_left(DateiNr, 50))
                    cmd.Parameters.AddWithValue("@DateiBez", AfMod.c_left(DateiBez, 50))
                    cmd.Parameters.AddWithValue("@Grp", AfMod.c_left(Grp, 50))
                    cmd.Parameters.AddWithValue("@Suchwort1", AfMod.c_left(Suchwort1, 50))
                    cmd.Parameters.AddWithValue("@Suchwort2", AfMod.c_left(Suchwort2, 50))
                    cmd.Parameters.AddWithValue("@Suchwort3", AfMod.c_left(Suchwort3, 50))
                    cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                    cmd.Parameters.AddWithValue("@DateiName", AfMod.c_left(DateiName, 255))
                    cmd.Parameters.AddWithValue("@DateiEndung", AfMod.c_left(DateiEndung, 10))
                    ' cmdPars_AddDate is called to supply @DatumZeit, the only marker in the SQL
                    ' not added with AddWithValue here.
                    cmdPars_AddDate(cmd, "DatumZeit", DatumZeit)
                    cmd.Parameters.AddWithValue("@DateiKByte", DateiKByte)
                    cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                    cmd.Parameters.AddWithValue("@Belegart", AfMod.c_left(Belegart, 15))
                    cmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                    cmd.Parameters.AddWithValue("@Adressart", AfMod.c_left(Adressart, 10))
                    cmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                    cmd.Parameters.AddWithValue("@ObjID", ObjID)
                    cmd.Parameters.AddWithValue("@Objekt", AfMod.c_left(Objekt, 50))
                    cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                    ' AddWithValue takes each parameter's type from the .NET value, so Integer,
                    ' Double and Boolean properties are sent without an explicit type.
                    cmd.Parameters.AddWithValue("@KzReadOnly", KzReadOnly)

                    Try
                        conn.Open()
                        cmd.ExecuteScalar()
                        conn.Close()
                        InsertMySQL = True

                    Catch ex As Exception
                        If (conn.State <> ConnectionState.Closed) Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try


    End Function

    ' ********************************** UPDATE * UPDATE * UPDATE * UPDATE * UPDATE * **************************** UPDATE *

    Function Update() As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.Update "       'Function-Name für Fehlermeldung
        ' Stays False if choosing or running a branch throws.
        Update = False


        Try

            If (dbBriefe.IsMySQL) Then
                Update = UpdateMySQL()
            Else
                Update = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Writes every property except DateiNr to the row whose DateiNr equals the current property.
    ''' Returns True whenever the statement ran, even if no row has that key, because the affected
    ''' row count is not read.
    ''' </summary>
    Function UpdateAccess() As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.Update "       'Function-Name für Fehlermeldung
        Dim SQL As String

        UpdateAccess = False

        Try

            Dim conn As OleDbConnection = dbBriefe.getConnOleDB
            If IsNothing(conn) Then
                Exit Try
            End If

            Using conn

                ' DateiNr is the key, so it is left out of SET and bound last to the final ? in
                ' the WHERE clause.
                SQL = "UPDATE " & TableName & " SET " _
                        & " [DateiBez] = ?, [Grp] = ?, [Suchwort1] = ?, [Suchwort2] = ?, [Suchwort3] = ?, [Beschreibung] = ?, [DateiName] = ?, [DateiEndung] = ?, [DatumZeit] = ?, [DateiKByte] = ?, [ProjektID] = ?, [Belegart] = ?, [BelegNr] = ?, [Adressart] = ?, [AdressNr] = ?, [ObjID] = ?, [Objekt] = ?, [MitarbNr] = ?, [KzReadOnly] = ? " _
                        & " WHERE DateiNr = ?"

                Using cmd As New OleDbCommand(SQL, conn)

                    ' Add the values to the command and set the parameter types

                    cmd.Parameters.Add("@DateiBez", OleDbType.VarChar).Value = AfMod.c_left(DateiBez, 50)
                    cmd.Parameters.Add("@Grp", OleDbType.VarChar).Value = AfMod.c_left(Grp, 50)
                    cmd.Parameters.Add("@Suchwort1", OleDbType.VarChar).Value = AfMod.c_left(Suchwort1, 50)
                    cmd.Parameters.Add("@Suchwort2", OleDbType.VarChar).Value = AfMod.c_left(Suchwort2, 50)
                    cmd.Parameters.Add("@Suchwort3", OleDbType.VarChar).Value = AfMod.c_left(Suchwort3, 50)
                    cmd.Parameters.Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
                    cmd.Parameters.Add("@DateiName", OleDbType.VarChar).Value = AfMod.c_left(DateiName, 255)
                    cmd.Parameters.Add("@DateiEndung", OleDbType.VarChar).Value = AfMod.c_left(DateiEndung, 10)
                    cmdPars_AddDate(cmd, "DatumZeit", DatumZeit)
                    cmd.Parameters.Add("@DateiKByte", OleDbType.Double).Value = DateiKByte
                    cmd.Parameters.Add("@ProjektID", OleDbType.Integer).Value = ProjektID
                    cmd.Parameters.Add("@Belegart", OleDbType.VarChar).Value = AfMod.c_left(Belegart, 15)
                    cmd.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                    cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = AfMod.c_left(Adressart, 10)
                    cmd.Parameters.Add("@AdressNr", OleDbType.Integer).Value = AdressNr
                    cmd.Parameters.Add("@ObjID", OleDbType.Integer).Value = ObjID
                    cmd.Parameters.Add("@Objekt", OleDbType.VarChar).Value = AfMod.c_left(Objekt, 50)
                    cmd.Parameters.Add("@MitarbNr", OleDbType.Integer).Value = MitarbNr
                    cmd.Parameters.Add("@KzReadOnly", OleDbType.Boolean).Value = KzReadOnly
                    ' If(DateiNr, "") sends an empty string instead of Nothing, so an unset key
                    ' matches rows whose DateiNr is empty rather than being compared with NULL.
                    cmd.Parameters.Add("@DateiNr", OleDbType.VarChar).Value = If(DateiNr, "")

                    Try
                        conn.Open()
                        ' As in the insert, success means only that no exception was raised.
                        cmd.ExecuteScalar()
                        conn.Close()
                        UpdateAccess = True

                    Catch ex As Exception
                        If (conn.State <> ConnectionState.Closed) Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try


    End Function

    Private Function UpdateMySQL() As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.Update "       'Function-Name für Fehlermeldung
        Dim SQL As String

        UpdateMySQL = False

        Try

            Dim conn As MySqlConnection = dbBriefe.getConnMySQL
            If IsNothing(conn) Then
                Exit Try
            End If

            Using conn

                SQL = "UPDATE " & TableName & " SET " _
                        & " `DateiBez`=@DateiBez, `Grp`=@Grp, `Suchwort1`=@Suchwort1, `Suchwort2`=@Suchwort2, `Suchwort3`=@Suchwort3, `Beschreibung`=@Beschreibung, `DateiName`=@DateiName, `DateiEndung`=@DateiEndung, `DatumZeit`=@DatumZeit, `DateiKByte`=@DateiKByte, `ProjektID`=@ProjektID, `Belegart`=@Belegart, `BelegNr`=@BelegNr, `Adressart`=@Adressart, `AdressNr`=@AdressNr, `ObjID`=@ObjID, `Objekt`=@Objekt, `MitarbNr`=@MitarbNr, `KzReadOnly`=@KzReadOnly " _
                        & " WHERE DateiNr = @DateiNr"

                Using cmd As New MySqlCommand(SQL, conn)

                    ' Add the values to the command and set the parameter types

                    cmd.Parameters.AddWithValue("@DateiBez", AfMod.c_left(DateiBez, 50))
                    cmd.Parameters.AddWithValue("@Grp", AfMod.c_left(Grp, 50))
                    cmd.Parameters.AddWithValue("@Suchwort1", AfMod.c_left(Suchwort1, 50))
                    cmd.Parameters.AddWithValue("@Suchwort2", AfMod.c_left(Suchwort2, 50))
                    cmd.Parameters.AddWithValue("@Suchwort3", AfMod.c_left(Suchwort3, 50))
                    cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                    cmd.Parameters.AddWithValue("@DateiName", AfMod.c_left(DateiName, 255))
                    cmd.Parameters.AddWithValue("@DateiEndung", AfMod.c_left(DateiEndung, 10))
                    cmdPars_AddDate(cmd, "DatumZeit", DatumZeit)
                    cmd.Parameters.AddWithValue("@DateiKByte", DateiKByte)
                    cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                    cmd.Parameters.AddWithValue("@Belegart", AfMod.c_left(Belegart, 15))
                    cmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                    cmd.Parameters.AddWithValue("@Adressart", AfMod.c_left(Adressart, 10))
                    cmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                    cmd.Parameters.AddWithValue("@ObjID", ObjID)
                    cmd.Parameters.AddWithValue("@Objekt", AfMod.c_left(Objekt, 50))
                    cmd.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                    cmd.Parameters.AddWithValue("@KzReadOnly", KzReadOnly)
                    ' Nothing becomes an empty string, as in the OleDb branch.
                    cmd.Parameters.AddWithValue("@DateiNr", If(DateiNr, ""))

                    Try
                        conn.Open()
                        cmd.ExecuteScalar()
                        conn.Close()
                        UpdateMySQL = True

                    Catch ex As Exception
                        If (conn.State <> ConnectionState.Closed) Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try


    End Function


    ' ********************************** DELETE * DELETE * DELETE * DELETE * DELETE * **************************** DELETE *

    Function DeleteByFilter(ByVal sFilter As String) As Boolean

        ' Deletes every row matching sFilter, which goes into the WHERE clause unchanged, with no
        ' * to % replacement, so callers must use the database's own wildcard. An empty filter
        ' leaves a bare WHERE, which the database rejects; that error is reported and the result
        ' is False.
        Dim strFunc As String = "Function Tab_DokumentDateien_Base.DeleteByFilter "       'Function-Name für Fehlermeldung
        DeleteByFilter = False

        Try
            If (dbBriefe.IsMySQL) Then
                DeleteByFilter = DeleteByFilterMySQL(sFilter)
            Else
                DeleteByFilter = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try


    End Function

    ''' <summary>
    ''' OleDb branch of DeleteByFilter; it takes ownership of the connection as the read and write
    ''' branches do.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.DeleteByFilterMySQL "       'Function-Name für Fehlermeldung
        Dim SQL As String

        DeleteByFilterAccess = False

        Try

            Dim conn As OleDbConnection = dbBriefe.getConnOleDB
            If IsNothing(conn) Then
                Exit Try
            End If

            Using conn

                ' Unlike ReadByFilterAccess, there is no empty check here, so WHERE is always
                ' added.
                SQL = "Delete from " & TableName
                SQL = SQL & " where " & sFilter

                Using cmd As New OleDbCommand(SQL, conn)

                    Try
                        conn.Open()
                        ' True means the statement ran without an exception, also when it matched
                        ' no rows.
                        cmd.ExecuteScalar()
                        conn.Close()
                        DeleteByFilterAccess = True

                    Catch ex As Exception
                        If (conn.State <> ConnectionState.Closed) Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

    End Function

    ''' <summary>
    ''' MySQL branch of DeleteByFilter, with the same steps and results as DeleteByFilterAccess.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean

        Dim strFunc As String = "Function Tab_DokumentDateien_Base.DeleteByFilterAccess "       'Function-Name für Fehlermeldung
        Dim SQL As String

        DeleteByFilterMySQL = False

        Try

            Dim conn As MySqlConnection = dbBriefe.getConnMySQL
            If IsNothing(conn) Then
                Exit Try
            End If

            Using conn

                SQL = "Delete  from " & TableName
                SQL = SQL & " where " & sFilter

                Using cmd As New MySqlCommand(SQL, conn)

                    Try
                        conn.Open()
                        cmd.ExecuteScalar()
                        conn.Close()

                        ' Set only after ExecuteScalar and Close succeed; the number of deleted
                        ' rows is not read.
                        DeleteByFilterMySQL = True

                    Catch ex As Exception
                        If (conn.State <> ConnectionState.Closed) Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try

                End Using

            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

    End Function

End Class
