Option Compare Text

Imports System.Data.OleDb
Imports MySql.Data.MySqlClient


''' <summary>
''' Abstract base that holds one row of the AuftragLagerBuchung table in its public properties. The
''' read methods fill these properties from the database, and Insert and Update write them back.
''' Each public operation checks dbAuftrag.IsMySQL and calls either an OleDb variant or a MySQL
''' variant; both variants use the same column set and the same order. Errors are passed to msgError
''' and end up as a False return or a NoMatch flag, not as exceptions to the caller.
''' </summary>
Public MustInherit Class Tab_AuftragLagerBuchung_Base
    ''' <summary>
    ''' Property initializers run before the constructor bodies, so both constructors pass this
    ''' value to DB_Check_Init.
    ''' </summary>
    Public Property DBGrp As String = "AUFTRAG"
    Public Property TableName As String = "AuftragLagerBuchung"
    ''' <summary>
    ''' Each read sets this to True at its start and back to False only after a row has been copied,
    ''' and Read and ReadByFilter return its negation. A new object that has not been read reports
    ''' False here.
    ''' </summary>
    Public Property NoMatch() As Boolean = False

    ' Nachfolgend die Spalten der Tabelle + Spaltentyp + Sinnvoller Initialisierungswert
    Public Property ID() As Integer = 0
    ''' <summary>
    ''' GUID and the other short text properties are written through c_left with a fixed limit per
    ''' column, while the read side copies them unchanged.
    ''' </summary>
    Public Property GUID As String = ""
    Public Property BelegNr() As Integer = 0
    Public Property IdentNr As String = ""
    Public Property Menge() As Double = 0.00
    ''' <summary>
    ''' Has no initializer, so it keeps the Date type's default until a read or an assignment sets
    ''' it.
    ''' </summary>
    Public Property Buchdatum() As Date
    Public Property BuchID() As Integer = 0
    Public Property KzGebucht() As Boolean = False
    Public Property LagerBez As String = ""
    Public Property EK() As Double = 0.00
    Public Property LieferantenNr() As Integer = 0.00
    Public Property ExtBelegNr As String = ""
    Public Property KzPosKopiert() As Boolean = False
    Public Property Text As String = ""
    Public Property TextSpeicher As String = ""
    Public Property KzText() As Boolean = False
    Public Property pME As String = ""
    Public Property PE() As Integer = 0
    Public Property VPE() As Double = 0.00

    ''' <summary>
    ''' Runs no query, so every property keeps its initial value and ID stays 0; this is the form
    ''' used to build a new row for Insert.
    ''' </summary>
    Public Sub New()
        Call DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row with the given ID during construction. A missing row or a failure does not
    ''' throw, so callers must check NoMatch afterwards.
    ''' </summary>
    Public Sub New(_ID As Integer)
        Dim sSub As String = "Sub Tab_AuftragLagerBuchung_Base.new "

        Try

            Call DB_Check_Init(DBGrp)

            ' ID is set before the filter is built from it. If no row matches, ID keeps _ID while
            ' the other properties keep their initial values.
            ID = _ID

            ' Example: _ID = 42 gives the filter "ID = 42" and the query SELECT * FROM
            ' AuftragLagerBuchung WHERE ID = 42.
            Dim sFilter As String = "ID = " & ID

            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Reloads an existing instance. Properties are not reset first, so on a miss every property
    ''' except ID keeps the values from the previous read.
    ''' </summary>
    Public Function Read(_ID As Integer) As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.Read "

        Try

            ID = _ID

            Dim sFilter As String = "ID = " & ID

            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex)
        End Try

        ' True means a row was found and copied into the properties.
        Return (Not (NoMatch))
    End Function


    ''' <summary>
    ''' sFilter is raw SQL text placed after WHERE, and sOrderBy is raw text placed after ORDER BY.
    ''' The private variant's return value is ignored, and the result is taken from NoMatch, which
    ''' that variant maintains.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.ReadByFilter " & sFilter

        Try

            If dbAuftrag.IsMySQL Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return (Not (NoMatch))
    End Function
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.ReadByFilterAccess " & sFilter

        Try
            ' NoMatch is set before connecting, so a missing connection, a failed query or an
            ' empty result all leave it True and make the callers return False.
            NoMatch = True

            Using myConn As OleDbConnection = dbAuftrag.getConnOleDB

                ' When no connection is returned, nothing runs and no error is reported; the
                ' caller sees only NoMatch = True.
                If Not (IsNothing(myConn)) Then
                    Dim sCom As String
                    sCom = "SELECT * FROM " & TableName
                    Dim dr As OleDbDataReader

                    ' An empty filter omits WHERE, so the first row of the whole table in the
                    ' provider's order is loaded.
                    If Len(sFilter) <> 0 Then
                        ' Every asterisk in the filter becomes a percent sign, so callers can
                        ' write patterns such as "IdentNr LIKE 'AB*'", which is sent as "IdentNr
                        ' LIKE 'AB%'". An asterisk anywhere else in the text is replaced as well.
                        sFilter = Replace(sFilter, "*", "%")
                        sCom = sCom & " WHERE " & sFilter
                    End If

                    ' Only the first row returned is used, so the sort order decides which row
                    ' wins when the filter matches several rows.
                    If Len(sOrderBy) <> 0 Then
                        sCom = sCom & " ORDER BY " & sOrderBy
                    End If

                    Using myCmd As New OleDbCommand(sCom, myConn)

                        Try
                            myConn.Open()
                            dr = myCmd.ExecuteReader()

                            ' Because of the Exit Do below, the body runs at most once, so this
                            ' loop acts as a single "if a row exists" check.
                            Do While dr.Read()
                                ID = col_int(dr, "ID")
                                GUID = col_Str(dr, "GUID")
                                BelegNr = col_int(dr, "BelegNr")
                                IdentNr = col_Str(dr, "IdentNr")
                                Menge = col_dbl(dr, "Menge")
                                Buchdatum = col_date(dr, "Buchdatum")
                                BuchID = col_int(dr, "BuchID")
                                KzGebucht = col_bool(dr, "KzGebucht")
                                LagerBez = col_Str(dr, "LagerBez")
                                EK = col_dbl(dr, "EK")
                                LieferantenNr = col_int(dr, "LieferantenNr")
                                ExtBelegNr = col_Str(dr, "ExtBelegNr")
                                KzPosKopiert = col_bool(dr, "KzPosKopiert")
                                Text = col_Str(dr, "Text")
                                TextSpeicher = col_Str(dr, "TextSpeicher")
                                KzText = col_bool(dr, "KzText")
                                ' Reads column ME into pME, matching the column name used by
                                ' Insert and Update.
                                pME = col_Str(dr, "ME")
                                PE = col_int(dr, "PE")
                                VPE = col_dbl(dr, "VPE")

                                ' NoMatch is cleared only after all columns are copied. If a col_
                                ' helper throws partway through, NoMatch stays True while some
                                ' properties already hold new values.
                                NoMatch = False
                                Exit Do
                            Loop

                            ' On an exception this line is skipped, and the enclosing Using
                            ' disposes the connection instead.
                            myConn.Close()
                        Catch exSQL As Exception
                            ' The inner handler reports errors from opening and querying; the
                            ' outer one covers connection retrieval and statement building.
                            msgError(exSQL)
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try

        Return (Not (NoMatch))
    End Function
    ''' <summary>
    ''' Same steps as ReadByFilterAccess, using the MySQL connection, command and reader types; the
    ''' asterisk-to-percent rewrite and the first-row rule apply here too.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.Read "

        Try
            NoMatch = True

            Using myConn As MySqlConnection = dbAuftrag.getConnMySQL

                If Not (IsNothing(myConn)) Then
                    Dim sCom As String
                    sCom = "SELECT * FROM " & TableName
                    Dim dr As MySqlDataReader

                    If Len(sFilter) <> 0 Then
                        ' Same rewrite as the Access path, so one filter string written with
                        ' asterisks works on both backends.
                        sFilter = Replace(sFilter, "*", "%")
                        sCom = sCom & " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) <> 0 Then
                        sCom = sCom & " ORDER BY " & sOrderBy
                    End If

                    Using myCmd As New MySqlCommand(sCom, myConn)

                        Try
                            myConn.Open()
                            dr = myCmd.ExecuteReader()

                            ' Exit Do stops after the first row, as in the Access variant.
                            Do While dr.Read()
                                ID = col_int(dr, "ID")
                                GUID = col_Str(dr, "GUID")
                                BelegNr = col_int(dr, "BelegNr")
                                IdentNr = col_Str(dr, "IdentNr")
                                Menge = col_dbl(dr, "Menge")
                                Buchdatum = col_date(dr, "Buchdatum")
                                BuchID = col_int(dr, "BuchID")
                                KzGebucht = col_bool(dr, "KzGebucht")
                                LagerBez = col_Str(dr, "LagerBez")
                                EK = col_dbl(dr, "EK")
                                LieferantenNr = col_int(dr, "LieferantenNr")
                                ExtBelegNr = col_Str(dr, "ExtBelegNr")
                                KzPosKopiert = col_bool(dr, "KzPosKopiert")
                                Text = col_Str(dr, "Text")
                                TextSpeicher = col_Str(dr, "TextSpeicher")
                                KzText = col_bool(dr, "KzText")
                                pME = col_Str(dr, "ME")
                                PE = col_int(dr, "PE")
                                VPE = col_dbl(dr, "VPE")

                                NoMatch = False
                                Exit Do
                            Loop

                            myConn.Close()
                        Catch exSQL As Exception
                            msgError(exSQL)
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try

        Return (Not (NoMatch))
    End Function


    ''' <summary>
    ''' Writes all properties except ID as a new row. ID is neither sent nor read back, so the
    ''' object's ID is unchanged afterwards, and a following Update targets whatever ID the object
    ''' already held.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.Insert "
        Dim bRet As Boolean = False

        Try

            If dbAuftrag.IsMySQL Then
                bRet = InsertMySQL()
            Else
                bRet = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Builds a parameterized INSERT with 18 columns and runs it over the OleDb connection.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.InsertAccess "
        Dim bRet As Boolean = False

        Try

            Using myConn As OleDbConnection = dbAuftrag.getConnOleDB

                If Not (IsNothing(myConn)) Then

                    Dim sCom As String
                    ' The 18 bracketed column names must line up one-to-one with the 18 ?
                    ' placeholders and with the 18 parameters added below. Brackets quote each
                    ' name for Access SQL.
                    sCom = "INSERT INTO " & TableName & " (" &
                                "[GUID], " &
                                "[BelegNr], " &
                                "[IdentNr], " &
                                "[Menge], " &
                                "[Buchdatum], " &
                                "[BuchID], " &
                                "[KzGebucht], " &
                                "[LagerBez], " &
                                "[EK], " &
                                "[LieferantenNr], " &
                                "[ExtBelegNr], " &
                                "[KzPosKopiert], " &
                                "[Text], " &
                                "[TextSpeicher], " &
                                "[KzText], " &
                                "[ME], " &
                                "[PE], " &
                                "[VPE]" &
                                ") VALUES (" &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?, " &
                                "?" &
                                            ")"

                    ' OleDb binds ? placeholders by position and ignores the @ names, so the order
                    ' of the Add calls must match the column list exactly. A new column must be
                    ' added at the same position in both.
                    Using myCmd As New OleDbCommand(sCom, myConn)
                        myCmd.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)
                        myCmd.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                        myCmd.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = c_left(IdentNr, 20)
                        myCmd.Parameters.Add("@Menge", OleDbType.Double).Value = Menge
                        ' Called between Menge and BuchID because Buchdatum is the fifth column;
                        ' moving this call would shift every later value into the wrong column.
                        cmdPars_AddDate(myCmd, "Buchdatum", Buchdatum)
                        myCmd.Parameters.Add("@BuchID", OleDbType.Integer).Value = BuchID
                        myCmd.Parameters.Add("@KzGebucht", OleDbType.Boolean).Value = KzGebucht
                        myCmd.Parameters.Add("@LagerBez", OleDbType.VarChar).Value = c_left(LagerBez, 40)
                        myCmd.Parameters.Add("@EK", OleDbType.Double).Value = EK
                        myCmd.Parameters.Add("@LieferantenNr", OleDbType.Integer).Value = LieferantenNr
                        myCmd.Parameters.Add("@ExtBelegNr", OleDbType.VarChar).Value = c_left(ExtBelegNr, 50)
                        myCmd.Parameters.Add("@KzPosKopiert", OleDbType.Boolean).Value = KzPosKopiert
                        ' Text and TextSpeicher are passed as LongVarChar without c_left, unlike
                        ' the VarChar fields around them.
                        myCmd.Parameters.Add("@Text", OleDbType.LongVarChar).Value = Text
                        myCmd.Parameters.Add("@TextSpeicher", OleDbType.LongVarChar).Value = TextSpeicher
                        myCmd.Parameters.Add("@KzText", OleDbType.Boolean).Value = KzText
                        ' The value of pME goes into the ME column, which is the 16th position in
                        ' the list.
                        myCmd.Parameters.Add("@pME", OleDbType.VarChar).Value = c_left(pME, 4)
                        myCmd.Parameters.Add("@PE", OleDbType.Integer).Value = PE
                        myCmd.Parameters.Add("@VPE", OleDbType.Double).Value = VPE

                        Try
                            myConn.Open()
                            ' ExecuteScalar runs the INSERT and its result is discarded. bRet
                            ' becomes True whenever no exception occurs, whatever the number of
                            ' rows affected.
                            myCmd.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch exInsert As Exception
                            ' Closes the connection only if it got as far as opening, then reports
                            ' the error; bRet stays False.
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(exInsert)
                        End Try
                    End Using
                End If
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' MySQL counterpart of InsertAccess. Parameters here are bound by name, so each @ name added
    ''' must match a placeholder in the statement text.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.InsertMySQL "
        Dim bRet As Boolean = False

        Try

            Using myConn As MySqlConnection = dbAuftrag.getConnMySQL

                If Not (IsNothing(myConn)) Then

                    Dim sCom As String
                    ' Backticks quote the column names for MySQL; the ME column takes the
                    ' placeholder @pME.
                    sCom = "INSERT INTO " & TableName & " (" &
                                "`GUID`, " &
                                "`BelegNr`, " &
                                "`IdentNr`, " &
                                "`Menge`, " &
                                "`Buchdatum`, " &
                                "`BuchID`, " &
                                "`KzGebucht`, " &
                                "`LagerBez`, " &
                                "`EK`, " &
                                "`LieferantenNr`, " &
                                "`ExtBelegNr`, " &
                                "`KzPosKopiert`, " &
                                "`Text`, " &
                                "`TextSpeicher`, " &
                                "`KzText`, " &
                                "`ME`, " &
                                "`PE`, " &
                                "`VPE`" &
                                ") VALUES (" &
                                "@GUID, " &
                                "@BelegNr, " &
                                "@IdentNr, " &
                                "@Menge, " &
                                "@Buchdatum, " &
                                "@BuchID, " &
                                "@KzGebucht, " &
                                "@LagerBez, " &
                                "@EK, " &
                                "@LieferantenNr, " &
                                "@ExtBelegNr, " &
                                "@KzPosKopiert, " &
                                "@Text, " &
                                "@TextSpeicher, " &
                                "@KzText, " &
                                "@pME, " &
                                "@PE, " &
                                "@VPE" &
                                            ")"

                    Using myCmd As New MySqlCommand(sCom, myConn)
                        ' AddWithValue takes the parameter type from the .NET value, unlike the
                        ' explicit OleDbType in the Access path.
                        myCmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                        myCmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                        myCmd.Parameters.AddWithValue("@IdentNr", c_left(IdentNr, 20))
                        myCmd.Parameters.AddWithValue("@Menge", Menge)
                        ' Uses the same date helper as the Access path, with the name "Buchdatum"
                        ' matching the @Buchdatum placeholder.
                        cmdPars_AddDate(myCmd, "Buchdatum", Buchdatum)
                        myCmd.Parameters.AddWithValue("@BuchID", BuchID)
                        myCmd.Parameters.AddWithValue("@KzGebucht", KzGebucht)
                        myCmd.Parameters.AddWithValue("@LagerBez", c_left(LagerBez, 40))
                        myCmd.Parameters.AddWithValue("@EK", EK)
                        myCmd.Parameters.AddWithValue("@LieferantenNr", LieferantenNr)
                        myCmd.Parameters.AddWithValue("@ExtBelegNr", c_left(ExtBelegNr, 50))
                        myCmd.Parameters.AddWithValue("@KzPosKopiert", KzPosKopiert)
                        myCmd.Parameters.AddWithValue("@Text", Text)
                        myCmd.Parameters.AddWithValue("@TextSpeicher", TextSpeicher)
                        myCmd.Parameters.AddWithValue("@KzText", KzText)
                        myCmd.Parameters.AddWithValue("@pME", c_left(pME, 4))
                        myCmd.Parameters.AddWithValue("@PE", PE)
                        myCmd.Parameters.AddWithValue("@VPE", VPE)

                        Try
                            myConn.Open()
                            myCmd.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch exInsert As Exception
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(exInsert)
                        End Try
                    End Using
                End If
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function


    ''' <summary>
    ''' Overwrites every column except ID in the row whose ID equals the ID property. That ID must
    ''' be set beforehand by a read, the ID constructor or a direct assignment.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.Update "
        Dim bRet As Boolean = False

        Try

            If dbAuftrag.IsMySQL Then
                bRet = UpdateMySQL()
            Else
                bRet = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Declared Public, unlike the other backend variants, so a direct call runs against OleDb
    ''' without checking dbAuftrag.IsMySQL.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.Update "
        Dim bRet As Boolean = False

        Try

            Using myConn As OleDbConnection = dbAuftrag.getConnOleDB

                If Not (IsNothing(myConn)) Then
                    Dim sCom As String
                    ' ID is appended as literal text and not as a parameter. Example: ID = 42 ends
                    ' the statement with " WHERE ID = 42". If no row has that ID, nothing changes,
                    ' yet the method still returns True.
                    sCom = "UPDATE " & TableName & " SET " & " " &
                           "[GUID] = ?, " &
                           "[BelegNr] = ?, " &
                           "[IdentNr] = ?, " &
                           "[Menge] = ?, " &
                           "[Buchdatum] = ?, " &
                           "[BuchID] = ?, " &
                           "[KzGebucht] = ?, " &
                           "[LagerBez] = ?, " &
                           "[EK] = ?, " &
                           "[LieferantenNr] = ?, " &
                           "[ExtBelegNr] = ?, " &
                           "[KzPosKopiert] = ?, " &
                           "[Text] = ?, " &
                           "[TextSpeicher] = ?, " &
                           "[KzText] = ?, " &
                           "[ME] = ?, " &
                           "[PE] = ?, " &
                           "[VPE] = ? " &
                           " WHERE ID = " & ID

                    ' The positional rule from the insert applies: the Add order must follow the
                    ' SET list order, with the date in fifth place.
                    Using myCmd As New OleDbCommand(sCom, myConn)
                        myCmd.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)
                        myCmd.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                        myCmd.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = c_left(IdentNr, 20)
                        myCmd.Parameters.Add("@Menge", OleDbType.Double).Value = Menge
                        cmdPars_AddDate(myCmd, "Buchdatum", Buchdatum)
                        myCmd.Parameters.Add("@BuchID", OleDbType.Integer).Value = BuchID
                        myCmd.Parameters.Add("@KzGebucht", OleDbType.Boolean).Value = KzGebucht
                        myCmd.Parameters.Add("@LagerBez", OleDbType.VarChar).Value = c_left(LagerBez, 40)
                        myCmd.Parameters.Add("@EK", OleDbType.Double).Value = EK
                        myCmd.Parameters.Add("@LieferantenNr", OleDbType.Integer).Value = LieferantenNr
                        myCmd.Parameters.Add("@ExtBelegNr", OleDbType.VarChar).Value = c_left(ExtBelegNr, 50)
                        myCmd.Parameters.Add("@KzPosKopiert", OleDbType.Boolean).Value = KzPosKopiert
                        myCmd.Parameters.Add("@Text", OleDbType.LongVarChar).Value = Text
                        myCmd.Parameters.Add("@TextSpeicher", OleDbType.LongVarChar).Value = TextSpeicher
                        myCmd.Parameters.Add("@KzText", OleDbType.Boolean).Value = KzText
                        myCmd.Parameters.Add("@pME", OleDbType.VarChar).Value = c_left(pME, 4)
                        myCmd.Parameters.Add("@PE", OleDbType.Integer).Value = PE
                        myCmd.Parameters.Add("@VPE", OleDbType.Double).Value = VPE

                        Try
                            myConn.Open()
                            ' The statement's result is discarded; success means only that no
                            ' exception was raised.
                            myCmd.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch exUpdate As Exception
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(exUpdate)
                        End Try
                    End Using
                End If
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.Update "
        Dim bRet As Boolean = False

        Try

            Using myConn As MySqlConnection = dbAuftrag.getConnMySQL

                If Not (IsNothing(myConn)) Then
                    Dim sCom As String
                    ' Same 18 assignments as the Access statement, using named placeholders; ME
                    ' again takes @pME.
                    sCom = "UPDATE " & TableName & " SET " & " " &
                           "`GUID`=@GUID, " &
                           "`BelegNr`=@BelegNr, " &
                           "`IdentNr`=@IdentNr, " &
                           "`Menge`=@Menge, " &
                           "`Buchdatum`=@Buchdatum, " &
                           "`BuchID`=@BuchID, " &
                           "`KzGebucht`=@KzGebucht, " &
                           "`LagerBez`=@LagerBez, " &
                           "`EK`=@EK, " &
                           "`LieferantenNr`=@LieferantenNr, " &
                           "`ExtBelegNr`=@ExtBelegNr, " &
                           "`KzPosKopiert`=@KzPosKopiert, " &
                           "`Text`=@Text, " &
                           "`TextSpeicher`=@TextSpeicher, " &
                           "`KzText`=@KzText, " &
                           "`ME`=@pME, " &
                           "`PE`=@PE, " &
                           "`VPE`=@VPE " &
                           " WHERE ID = " & ID

                    ' Binding is by name, so the Add order here does not affect which column gets
                    ' which value.
                    Using myCmd As New MySqlCommand(sCom, myConn)
                        myCmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                        myCmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                        myCmd.Parameters.AddWithValue("@IdentNr", c_left(IdentNr, 20))
                        myCmd.Parameters.AddWithValue("@Menge", Menge)
                        cmdPars_AddDate(myCmd, "Buchdatum", Buchdatum)
                        myCmd.Parameters.AddWithValue("@BuchID", BuchID)
                        myCmd.Parameters.AddWithValue("@KzGebucht", KzGebucht)
                        myCmd.Parameters.AddWithValue("@LagerBez", c_left(LagerBez, 40))
                        myCmd.Parameters.AddWithValue("@EK", EK)
                        myCmd.Parameters.AddWithValue("@LieferantenNr", LieferantenNr)
                        myCmd.Parameters.AddWithValue("@ExtBelegNr", c_left(ExtBelegNr, 50))
                        myCmd.Parameters.AddWithValue("@KzPosKopiert", KzPosKopiert)
                        myCmd.Parameters.AddWithValue("@Text", Text)
                        myCmd.Parameters.AddWithValue("@TextSpeicher", TextSpeicher)
                        myCmd.Parameters.AddWithValue("@KzText", KzText)
                        myCmd.Parameters.AddWithValue("@pME", c_left(pME, 4))
                        myCmd.Parameters.AddWithValue("@PE", PE)
                        myCmd.Parameters.AddWithValue("@VPE", VPE)

                        Try
                            myConn.Open()
                            myCmd.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch exUpdate As Exception
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(exUpdate)
                        End Try
                    End Using
                End If
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function


    ''' <summary>
    ''' Deletes every row that sFilter matches. Unlike the read methods, the filter is not
    ''' rewritten, so asterisks are sent unchanged.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.DeleteByFilter "
        Dim bRet As Boolean = False

        Try

            If dbAuftrag.IsMySQL Then
                bRet = DeleteByFilterMySQL(sFilter)
            Else
                bRet = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.DeleteByFilterMySQL "
        Dim bRet As Boolean = False

        Try

            Using myConn As OleDbConnection = dbAuftrag.getConnOleDB

                If Not (IsNothing(myConn)) Then
                    ' Example: sFilter "ID = 42" gives "Delete from AuftragLagerBuchung where ID =
                    ' 42". An empty filter leaves a bare "where", which the database rejects, so
                    ' the error is reported and False is returned.
                    Dim sCom As String =
                       "Delete from " & TableName & " where " & sFilter

                    Using myCmd As New OleDbCommand(sCom, myConn)

                        Try
                            myConn.Open()
                            ' The result is discarded. True is returned even when the filter
                            ' matched no rows.
                            myCmd.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch exDelete As Exception
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(exDelete)
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' MySQL counterpart of DeleteByFilterAccess, with the same raw filter handling and the same
    ''' rule for the return value.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_AuftragLagerBuchung_Base.DeleteByFilterAccess "
        Dim bRet As Boolean = False

        Try

            Using myConn As MySqlConnection = dbAuftrag.getConnMySQL

                If Not (IsNothing(myConn)) Then
                    ' The filter is appended as given, so it must use MySQL syntax when this
                    ' backend is active.
                    Dim sCom As String =
                       "Delete  from " & TableName & " where " & sFilter

                    Using myCmd As New MySqlCommand(sCom, myConn)

                        Try
                            myConn.Open()
                            myCmd.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch exDelete As Exception
                            ' Closes the connection if it was opened, then reports the error; bRet
                            ' stays False.
                            If myConn.State <> ConnectionState.Closed Then myConn.Close()
                            msgError(exDelete)
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try

        Return bRet
    End Function

End Class
