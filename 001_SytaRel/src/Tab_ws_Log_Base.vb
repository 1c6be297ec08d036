' Maps one row of the ws_Log table onto the properties of an object, and reads, inserts, updates
' and deletes such rows over either a MySQL or an OleDb (MS Access) connection, chosen on each
' call by dbProjekt.IsMySQL. Each public database method hands off to an Access twin and a MySQL
' twin that build the same SQL in that engine's quoting and parameter style. Reads load the first
' matching row into the properties and report the outcome through NoMatch. Insert and Update write
' the current property values back, so callers fill or read the properties first and then save.
' Errors in the database methods are caught and passed to msgError instead of being thrown. Option
' Compare Text makes string comparison operators in this file case-insensitive.
Option Compare Text

Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' MustInherit, so objects exist only through a derived class, whose constructors run one of the
''' two below.
''' </summary>
Public MustInherit Class Tab_ws_Log_Base

    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors; property initializers run before a constructor
    ''' body, so the value is already set when that call happens.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Joined unquoted into every SQL statement below, so a derived class that changes it changes
    ''' the target of reads, writes and deletes alike.
    ''' </summary>
    Public Property TableName As String = "ws_Log"
    ''' <summary>
    ''' Each read sets this to True before querying and to False only once a row has been loaded, so
    ''' a missing connection, an exception or an empty result all leave it True.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False
    ''' <summary>
    ''' Key of the row: Update and the reads by key match on it, and Insert passes it through c_left
    ''' with 36.
    ''' </summary>
    Public Property GUID As String = ""
    ''' <summary>
    ''' Unlike the other fields, written through cmdPars_AddDate instead of a directly added
    ''' parameter.
    ''' </summary>
    Public Property DatumZeit As DateTime
    Public Property isErr As Boolean = False
    Public Property AktionGrp As String = ""
    Public Property Aktion As String = ""
    Public Property Tabelle As String = ""
    Public Property KeyNr As String = ""
    ''' <summary>
    ''' Read with col_int and bound as an integer parameter, unlike the text fields around it.
    ''' </summary>
    Public Property MitarbNr As Integer = 0
    ''' <summary>
    ''' ZusatzInfo and Daten are the only text fields written without going through c_left.
    ''' </summary>
    Public Property ZusatzInfo As String = ""
    Public Property Dateiname As String = ""
    Public Property Daten As String = ""
    Public Property DateiTyp As String = ""
    Public Property PC_IP As String = ""

    Public Sub New()
        ' Loads nothing: the properties keep their initial values until Read, ReadByFilter or a
        ' setter changes them.
        DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Does the same lookup as Read, but at construction time. After a miss NoMatch is True, GUID
    ''' holds the requested key and every other property keeps its initial value.
    ''' </summary>
    Public Sub New(ByVal _GUID As String)
        Dim sSub As String = "Sub Tab_ws_Log_Base.new "
        Try
            DB_Check_Init(DBGrp)

            GUID = _GUID
            Dim sFilter = "GUID = '" & SqlText(GUID) & "'"
            ' The flag is raised only for this one call and lowered right after it. Filters
            ' supplied by callers therefore still get the * replacement.
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ' maskiert einen Wert fuer die Verwendung in einem SQL-Textliteral
    Private Function SqlText(ByVal sValue As String) As String
        ' Doubling single quotes keeps the value inside the literal. Example: O'Brien becomes
        ' O''Brien, and GUID = 'O''Brien' is read back as O'Brien.
        Dim sResult As String = Replace(sValue, "'", "''")
        ' Only MySQL treats a backslash in a literal as an escape, so only there is it doubled.
        ' Example: C:\Temp becomes C:\\Temp on MySQL and stays C:\Temp on Access.
        If dbProjekt.IsMySQL Then sResult = Replace(sResult, "\", "\\")
        Return sResult
    End Function

    ' setzt das aktuelle Objekt auf den Datensatz mit dem Key GUID
    Public Function Read(ByVal _GUID As String) As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.Read "
        Try
            ' GUID is set before the lookup. After a miss the object carries the new key, but the
            ' other properties keep whatever an earlier read or setter left there.
            GUID = _GUID
            Dim sFilter = "GUID = '" & SqlText(GUID) & "'"
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' True only when a row with this key was loaded.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' sFilter is a raw SQL condition and sOrderBy a raw ORDER BY list, so the caller quotes and
    ''' escapes any values. Only the first row returned is kept, so sOrderBy decides which one.
    ''' Example: "DatumZeit DESC" loads the newest matching entry.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.ReadByFilter " & sFilter
        Try
            ' The engine is checked on every call, so one object can follow a change of dbProjekt
            ' between calls.
            If dbProjekt.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' NoMatch has been set by the twin method, so this is True only if a row was loaded.
        Return Not NoMatch
    End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.ReadByFilterAccess " & sFilter
        Try
            ' Reset first so that every early exit below reports no match.
            NoMatch = True

            ' A connection is fetched on each call and disposed by the Using block below, so it is
            ' never kept between calls.
            Dim myOleDbConnection As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(myOleDbConnection) Then
                Using myOleDbConnection

                    Dim sSQL As String = "SELECT * FROM " & TableName
                    ' Len returns 0 for an empty filter, which counts as False. The query then has
                    ' no WHERE, and the first row the engine returns for the whole table is
                    ' loaded.
                    If Len(sFilter) Then
                        ' MS-Access mag kein "*" als Wildcard, sondern das "%"
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        ' Every "*" in the filter becomes "%", including one inside a quoted
                        ' value but not in the key of Read and New. Example: Aktion LIKE 'Up*'
                        ' becomes Aktion LIKE 'Up%'.
                        sSQL += " WHERE " + sFilter
                    End If
                    ' The order list is appended only after the WHERE clause, as SQL requires.
                    If Len(sOrderBy) Then
                        sSQL += " ORDER BY " + sOrderBy
                    End If

                    Using myOleDbCommand As New OleDbCommand(sSQL, myOleDbConnection)
                        Try
                            myOleDbConnection.Open()
                            Dim reader As OleDbDataReader = myOleDbCommand.ExecuteReader()

                            ' Exit Do limits this loop to one pass, so only the first row is
                            ' copied. With no row the properties are not touched at all.
                            Do While reader.Read()
                                ' Same column-to-property mapping as the MySQL loop; a column
                                ' added to one loop must be added to the other.
                                GUID = col_Str(reader, "GUID", 0)
                                DatumZeit = col_date(reader, "DatumZeit")
                                isErr = col_bool(reader, "isErr")
                                AktionGrp = col_Str(reader, "AktionGrp", 0)
                                Aktion = col_Str(reader, "Aktion", 0)
                                Tabelle = col_Str(reader, "Tabelle", 0)
                                KeyNr = col_Str(reader, "KeyNr", 0)
                                MitarbNr = col_int(reader, "MitarbNr")
                                ZusatzInfo = col_Str(reader, "ZusatzInfo", 0)
                                Dateiname = col_Str(reader, "Dateiname", 0)
                                Daten = col_Str(reader, "Daten", 0)
                                DateiTyp = col_Str(reader, "DateiTyp", 0)
                                PC_IP = col_Str(reader, "PC_IP", 0)

                                NoMatch = False
                                Exit Do
                            Loop

                            ' Reached only without an exception; the Using blocks dispose the
                            ' command and the connection on either path.
                            myOleDbConnection.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            ' Catches failures outside the query itself, such as fetching the connection.
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' MySQL twin of ReadByFilterAccess with the same steps, the same wildcard handling and the
    ''' same single-row rule.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.Read "
        Try
            ' Reset first, as in the Access branch, so a missing connection or a failed query
            ' returns False.
            NoMatch = True

            Dim myMySqlConnection As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(myMySqlConnection) Then
                Using myMySqlConnection

                    Dim sSQL As String = "SELECT * FROM " & TableName
                    ' An empty filter reads the whole table and keeps its first row, as in the
                    ' Access branch.
                    If Len(sFilter) Then
                        ' MS-Access mag kein "*" als Wildcard, sondern das "%"
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        ' With bExactKey False the same * to % replacement runs here, so a filter
                        ' like Aktion LIKE 'Up*' matches the same rows on both engines.
                        sSQL += " WHERE " + sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL += " ORDER BY " + sOrderBy
                    End If

                    Using myMySqlCommand As New MySqlCommand(sSQL, myMySqlConnection)
                        Try
                            myMySqlConnection.Open()
                            Dim reader As MySqlDataReader = myMySqlCommand.ExecuteReader()

                            ' Exit Do keeps only the first row. The mapping must stay identical to
                            ' the Access loop so both engines fill the same properties.
                            Do While reader.Read()
                                GUID = col_Str(reader, "GUID", 0)
                                DatumZeit = col_date(reader, "DatumZeit")
                                isErr = col_bool(reader, "isErr")
                                AktionGrp = col_Str(reader, "AktionGrp", 0)
                                Aktion = col_Str(reader, "Aktion", 0)
                                Tabelle = col_Str(reader, "Tabelle", 0)
                                KeyNr = col_Str(reader, "KeyNr", 0)
                                MitarbNr = col_int(reader, "MitarbNr")
                                ZusatzInfo = col_Str(reader, "ZusatzInfo", 0)
                                Dateiname = col_Str(reader, "Dateiname", 0)
                                Daten = col_Str(reader, "Daten", 0)
                                DateiTyp = col_Str(reader, "DateiTyp", 0)
                                PC_IP = col_Str(reader, "PC_IP", 0)

                                NoMatch = False
                                Exit Do
                            Loop

                            ' Closing here and disposing through Using both leave the connection
                            ' closed.
                            myMySqlConnection.Close()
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

    ' Abspeichern des aktuellen Objektes in der Datenbank
    Public Function Insert() As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.Insert "
        ' Stays False unless the chosen twin reports that its statement ran without an exception.
        Dim bRC As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRC = InsertMySQL()
            Else
                bRC = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function

    ' Abspeichern des aktuellen Objektes in der Datenbank
    Private Function InsertAccess() As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.InsertAccess "
        ' Becomes True only after the INSERT has executed.
        Dim bRC As Boolean = False
        Try
            ' A connection that comes back as Nothing skips the insert and returns False without
            ' calling msgError.
            Dim myOleDbConnection As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(myOleDbConnection) Then
                Using myOleDbConnection
                    Dim sSQL As String
                    ' OleDb binds ? placeholders by position and ignores parameter names, so the
                    ' Add calls below must follow the column list exactly.
                    sSQL = "INSERT INTO " & TableName & " ([GUID], [DatumZeit], [isErr], [AktionGrp], [Aktion], [Tabelle], [KeyNr], [MitarbNr], [ZusatzInfo], [Dateiname], [Daten], [DateiTyp], [PC_IP]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using myOleDbCommand As New OleDbCommand(sSQL, myOleDbConnection)
                        ' Parameter für den Insert
                        myOleDbCommand.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)
                        ' Called second so that its parameter lands on the DatumZeit placeholder.
                        ' For the positional binding it must add exactly one parameter here.
                        cmdPars_AddDate(myOleDbCommand, "DatumZeit", DatumZeit)
                        myOleDbCommand.Parameters.Add("@isErr", OleDbType.Boolean).Value = isErr
                        myOleDbCommand.Parameters.Add("@AktionGrp", OleDbType.VarChar).Value = c_left(AktionGrp, 50)
                        myOleDbCommand.Parameters.Add("@Aktion", OleDbType.VarChar).Value = c_left(Aktion, 50)
                        myOleDbCommand.Parameters.Add("@Tabelle", OleDbType.VarChar).Value = c_left(Tabelle, 50)
                        myOleDbCommand.Parameters.Add("@KeyNr", OleDbType.VarChar).Value = c_left(KeyNr, 50)
                        myOleDbCommand.Parameters.Add("@MitarbNr", OleDbType.Integer).Value = MitarbNr
                        ' Passed in full, without a c_left limit.
                        myOleDbCommand.Parameters.Add("@ZusatzInfo", OleDbType.VarChar).Value = ZusatzInfo
                        myOleDbCommand.Parameters.Add("@Dateiname", OleDbType.VarChar).Value = c_left(Dateiname, 250)
                        myOleDbCommand.Parameters.Add("@Daten", OleDbType.VarChar).Value = Daten
                        myOleDbCommand.Parameters.Add("@DateiTyp", OleDbType.VarChar).Value = c_left(DateiTyp, 10)
                        myOleDbCommand.Parameters.Add("@PC_IP", OleDbType.VarChar).Value = c_left(PC_IP, 50)

                        Try
                            myOleDbConnection.Open()
                            ' ExecuteScalar runs the INSERT and its return value is ignored;
                            ' success means only that no exception was raised.
                            myOleDbCommand.ExecuteScalar()
                            myOleDbConnection.Close()
                            bRC = True
                        Catch ex As Exception
                            ' An error may leave the connection open after Open succeeded, so it
                            ' is closed before the error is reported. Using then disposes it.
                            If myOleDbConnection.State <> ConnectionState.Closed Then myOleDbConnection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function

    ' Abspeichern des aktuellen Objektes in der Datenbank
    Private Function InsertMySQL() As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.InsertMySQL "
        Dim bRC As Boolean = False
        Try
            Dim myMySqlConnection As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(myMySqlConnection) Then
                Using myMySqlConnection
                    Dim sSQL As String
                    ' MySQL binds @names by name, so the order of the AddWithValue calls does not
                    ' matter. Backticks quote the column names here, as square brackets do for
                    ' Access.
                    sSQL = "INSERT INTO " & TableName & " (`GUID`, `DatumZeit`, `isErr`, `AktionGrp`, `Aktion`, `Tabelle`, `KeyNr`, `MitarbNr`, `ZusatzInfo`, `Dateiname`, `Daten`, `DateiTyp`, `PC_IP`) VALUES (@GUID, @DatumZeit, @isErr, @AktionGrp, @Aktion, @Tabelle, @KeyNr, @MitarbNr, @ZusatzInfo, @Dateiname, @Daten, @DateiTyp, @PC_IP)"
                    Using myMySqlCommand As New MySqlCommand(sSQL, myMySqlConnection)
                        ' Parameter für den Insert
                        myMySqlCommand.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                        cmdPars_AddDate(myMySqlCommand, "DatumZeit", DatumZeit)
                        ' AddWithValue takes the parameter type from the .NET value, so isErr is
                        ' sent as a Boolean and MitarbNr as an Integer.
                        myMySqlCommand.Parameters.AddWithValue("@isErr", isErr)
                        myMySqlCommand.Parameters.AddWithValue("@AktionGrp", c_left(AktionGrp, 50))
                        myMySqlCommand.Parameters.AddWithValue("@Aktion", c_left(Aktion, 50))
                        myMySqlCommand.Parameters.AddWithValue("@Tabelle", c_left(Tabelle, 50))
                        myMySqlCommand.Parameters.AddWithValue("@KeyNr", c_left(KeyNr, 50))
                        myMySqlCommand.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        myMySqlCommand.Parameters.AddWithValue("@ZusatzInfo", ZusatzInfo)
                        myMySqlCommand.Parameters.AddWithValue("@Dateiname", c_left(Dateiname, 250))
                        myMySqlCommand.Parameters.AddWithValue("@Daten", Daten)
                        myMySqlCommand.Parameters.AddWithValue("@DateiTyp", c_left(DateiTyp, 10))
                        myMySqlCommand.Parameters.AddWithValue("@PC_IP", c_left(PC_IP, 50))

                        Try
                            myMySqlConnection.Open()
                            ' The INSERT result is discarded as in the Access twin; bRC below
                            ' records only that no exception occurred.
                            myMySqlCommand.ExecuteScalar()
                            myMySqlConnection.Close()
                            bRC = True
                        Catch ex As Exception
                            ' Same cleanup as in InsertAccess: close if still open, then report.
                            If myMySqlConnection.State <> ConnectionState.Closed Then myMySqlConnection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function

    ' speichert den aktuellen Datensatz 
    Public Function Update() As Boolean
        ' Writes every column except GUID, which is the key; changing a record's GUID is not
        ' possible through this method.
        Dim sFunc As String = "Function Tab_ws_Log_Base.Update "
        ' False unless the chosen twin ran its UPDATE without an exception.
        Dim bRC As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRC = UpdateMySQL()
            Else
                bRC = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function
    ' speichert den aktuellen Datensatz 
    Public Function UpdateAccess() As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.Update "
        Dim bRC As Boolean = False
        Try
            Dim myOleDbConnection As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(myOleDbConnection) Then
                Using myOleDbConnection

                    ' Positional placeholders again: the twelve SET values come first and the key
                    ' last, matching the order of the Add calls below.
                    Dim sSQL = "UPDATE " & TableName & " SET  [DatumZeit] = ?, [isErr] = ?, [AktionGrp] = ?, [Aktion] = ?, [Tabelle] = ?, [KeyNr] = ?, [MitarbNr] = ?, [ZusatzInfo] = ?, [Dateiname] = ?, [Daten] = ?, [DateiTyp] = ?, [PC_IP] = ? " &
                        " WHERE GUID = ?"
                    Using myOleDbCommand As New OleDbCommand(sSQL, myOleDbConnection)
                        ' Must stay first, because DatumZeit is the first SET placeholder.
                        cmdPars_AddDate(myOleDbCommand, "DatumZeit", DatumZeit)
                        myOleDbCommand.Parameters.Add("@isErr", OleDbType.Boolean).Value = isErr
                        myOleDbCommand.Parameters.Add("@AktionGrp", OleDbType.VarChar).Value = c_left(AktionGrp, 50)
                        myOleDbCommand.Parameters.Add("@Aktion", OleDbType.VarChar).Value = c_left(Aktion, 50)
                        myOleDbCommand.Parameters.Add("@Tabelle", OleDbType.VarChar).Value = c_left(Tabelle, 50)
                        myOleDbCommand.Parameters.Add("@KeyNr", OleDbType.VarChar).Value = c_left(KeyNr, 50)
                        myOleDbCommand.Parameters.Add("@MitarbNr", OleDbType.Integer).Value = MitarbNr
                        myOleDbCommand.Parameters.Add("@ZusatzInfo", OleDbType.VarChar).Value = ZusatzInfo
                        myOleDbCommand.Parameters.Add("@Dateiname", OleDbType.VarChar).Value = c_left(Dateiname, 250)
                        myOleDbCommand.Parameters.Add("@Daten", OleDbType.VarChar).Value = Daten
                        myOleDbCommand.Parameters.Add("@DateiTyp", OleDbType.VarChar).Value = c_left(DateiTyp, 10)
                        myOleDbCommand.Parameters.Add("@PC_IP", OleDbType.VarChar).Value = c_left(PC_IP, 50)
                        ' Added last to fill the WHERE placeholder. Unlike in Insert, GUID is
                        ' passed without c_left, so it must equal the stored key exactly.
                        myOleDbCommand.Parameters.Add("@GUID", OleDbType.VarChar).Value = GUID

                        Try
                            myOleDbConnection.Open()
                            myOleDbCommand.ExecuteScalar()
                            myOleDbConnection.Close()
                            ' True means the statement ran, not that a row changed. An unknown
                            ' GUID updates zero rows and still returns True.
                            bRC = True
                        Catch ex As Exception
                            If myOleDbConnection.State <> ConnectionState.Closed Then myOleDbConnection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function
    ' speichert den aktuellen Datensatz 
    Private Function UpdateMySQL() As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.Update "
        Dim bRC As Boolean = False
        Try
            Dim myMySqlConnection As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(myMySqlConnection) Then
                Using myMySqlConnection

                    ' Named placeholders, so the bind order below is free. The key comes from the
                    ' current GUID property, so a Read or a set GUID must happen before Update.
                    Dim sSQL = "UPDATE " & TableName & " SET " &
                        " `DatumZeit`=@DatumZeit, `isErr`=@isErr, `AktionGrp`=@AktionGrp, `Aktion`=@Aktion, `Tabelle`=@Tabelle, `KeyNr`=@KeyNr, `MitarbNr`=@MitarbNr, `ZusatzInfo`=@ZusatzInfo, `Dateiname`=@Dateiname, `Daten`=@Daten, `DateiTyp`=@DateiTyp, `PC_IP`=@PC_IP " &
                        " WHERE GUID = @GUID"
                    Using myMySqlCommand As New MySqlCommand(sSQL, myMySqlConnection)
                        cmdPars_AddDate(myMySqlCommand, "DatumZeit", DatumZeit)
                        myMySqlCommand.Parameters.AddWithValue("@isErr", isErr)
                        myMySqlCommand.Parameters.AddWithValue("@AktionGrp", c_left(AktionGrp, 50))
                        myMySqlCommand.Parameters.AddWithValue("@Aktion", c_left(Aktion, 50))
                        myMySqlCommand.Parameters.AddWithValue("@Tabelle", c_left(Tabelle, 50))
                        myMySqlCommand.Parameters.AddWithValue("@KeyNr", c_left(KeyNr, 50))
                        myMySqlCommand.Parameters.AddWithValue("@MitarbNr", MitarbNr)
                        myMySqlCommand.Parameters.AddWithValue("@ZusatzInfo", ZusatzInfo)
                        myMySqlCommand.Parameters.AddWithValue("@Dateiname", c_left(Dateiname, 250))
                        myMySqlCommand.Parameters.AddWithValue("@Daten", Daten)
                        myMySqlCommand.Parameters.AddWithValue("@DateiTyp", c_left(DateiTyp, 10))
                        myMySqlCommand.Parameters.AddWithValue("@PC_IP", c_left(PC_IP, 50))
                        ' The key value for the WHERE clause; as in the Access twin, it is not
                        ' passed through c_left.
                        myMySqlCommand.Parameters.AddWithValue("@GUID", GUID)

                        Try
                            myMySqlConnection.Open()
                            myMySqlCommand.ExecuteScalar()
                            myMySqlConnection.Close()
                            ' Set even when no row matched the GUID, just as in UpdateAccess.
                            bRC = True
                        Catch ex As Exception
                            If myMySqlConnection.State <> ConnectionState.Closed Then myMySqlConnection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function
    ''' <summary>
    ''' sFilter is placed verbatim after WHERE, without the * to % replacement the reads apply.
    ''' Aktion LIKE 'Up*' therefore reaches the engine unchanged. An empty filter leaves a bare
    ''' WHERE, the engine rejects it, and the caught error makes the result False.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.DeleteByFilter "
        Dim bRC As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRC = DeleteByFilterMySQL(sFilter)
            Else
                bRC = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function

    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.DeleteByFilterMySQL "
        Dim bRC As Boolean = False
        Try
            Dim myOleDbConnection As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(myOleDbConnection) Then
                Using myOleDbConnection

                    ' The filter alone decides how many rows go; nothing limits the count.
                    Dim sSQL = "Delete from " & TableName & " where " & sFilter

                    Using myOleDbCommand As New OleDbCommand(sSQL, myOleDbConnection)
                        Try
                            myOleDbConnection.Open()
                            myOleDbCommand.ExecuteScalar()
                            myOleDbConnection.Close()
                            ' True once the DELETE ran without an exception, including when no row
                            ' matched.
                            bRC = True
                        Catch ex As Exception
                            If myOleDbConnection.State <> ConnectionState.Closed Then myOleDbConnection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_ws_Log_Base.DeleteByFilterAccess "
        Dim bRC As Boolean = False
        Try
            Dim myMySqlConnection As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(myMySqlConnection) Then
                Using myMySqlConnection

                    ' Same statement shape as the Access twin; the filter is inserted as it
                    ' stands.
                    Dim sSQL = "Delete  from " & TableName & " where " & sFilter

                    Using myMySqlCommand As New MySqlCommand(sSQL, myMySqlConnection)
                        Try
                            myMySqlConnection.Open()
                            myMySqlCommand.ExecuteScalar()
                            myMySqlConnection.Close()
                            ' Reached only when ExecuteScalar returned normally, so True here
                            ' means the engine accepted the DELETE.
                            bRC = True
                        Catch ex As Exception
                            If myMySqlConnection.State <> ConnectionState.Closed Then myMySqlConnection.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRC
    End Function

End Class
