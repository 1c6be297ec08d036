Option Compare Text
Option Explicit On

Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Maps one row of the KalenderTermine table onto a set of public properties. It moves that row
''' between the properties and either an Access database through OleDb or a MySQL database, picking
''' the backend from dbAdressen.IsMySQL on every call. Each public operation (ReadByFilter, Insert,
''' Update, DeleteByFilter) hands off to an Access or MySQL variant, which builds the SQL, opens a
''' connection, runs the statement and closes the connection again. Reads copy the first matching
''' row into the properties and record the outcome in NoMatch; Insert writes the properties as a new
''' row and stores the new key in ID, which Update then uses as its WHERE condition. Errors go to
''' msgError and become a False result instead of being thrown, and since the class is MustInherit
''' it is used through a derived type.
''' </summary>
Public MustInherit Class Tab_KalenderTermine_Base
    'Declarations for Object KalenderTermine

    Public Property DBGrp As String = "ADRESSEN" 'Determine witch DB to open PN2 or PN2 Adressen Data Objects (Tab_Adressen, Tab_Kontakte, Tab_Liefertermine, Tab_KalenderTermine)
    ''' <summary>
    ''' TableName is concatenated unquoted into every SELECT, INSERT, UPDATE and DELETE built below,
    ''' so changing it on an instance sends all of those statements to that other table.
    ''' </summary>
    Public Property TableName As String = "KalenderTermine" 'Tablename for this Object
    ''' <summary>
    ''' Each backend read sets this to True first and back to False only once a row has been copied
    ''' in; Read and ReadByFilter return its negation, so after the ID constructor a caller tests
    ''' this flag to know whether the row was found.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    'Key is defined as ID
    Public Property ID As Integer = 0
    Public Property ParentID As Integer = 0
    ''' <summary>
    ''' GUID is filled by both read variants but appears in neither the INSERT nor the UPDATE column
    ''' list, so a value assigned here is not written by this class.
    ''' </summary>
    Public Property GUID As String = ""
    Public Property MitarbeiterNr As Integer = 0
    Public Property KzMitarbeiterFix As Boolean = False
    ''' <summary>
    ''' Start and end are kept as separate date and time values: VonZeit and BisZeit are read
    ''' through col_Time and written through CmdPars_AddTime, while the date parts go through
    ''' col_date and cmdPars_AddDate.
    ''' </summary>
    Public Property VonDatum As Date
    Public Property VonZeit As Date
    Public Property BisDatum As Date
    Public Property BisZeit As Date
    ''' <summary>
    ''' On every write this value goes through c_left with 50, just as the other text fields use the
    ''' lengths noted beside them (Belegart 15, Adressart 10, OLEntryID 250); Beschreibung and
    ''' GoogleEditUrl are passed without a length limit.
    ''' </summary>
    Public Property Suchbegriff As String = ""
    Public Property Beschreibung As String = ""
    Public Property MeldeDatumZeit As Date
    Public Property ProjektID As Integer = 0
    Public Property Belegart As String = "" '(15)
    Public Property BelegNr As Integer = 0
    Public Property KzErledigt As Boolean = False
    Public Property KzAufgabe As Boolean = False
    Public Property MeldeDatum As Date
    ''' <summary>
    ''' Unlike VonZeit and BisZeit, MeldeZeit is read with col_date and written with cmdPars_AddDate
    ''' on both backends.
    ''' </summary>
    Public Property MeldeZeit As Date
    Public Property AdressNr As Integer = 0
    Public Property Adressart As String = "" '(10)
    Public Property AdressMatchcode As String = "" '(30)
    Public Property MitarbeiterNrErsteller As Integer = 0
    Public Property Balkenfarbe As Integer = 0
    Public Property OLEntryID As String = "" '(250)
    Public Property LastUpdated As Date
    Public Property GoogleUID As String = "" '(250)
    Public Property GoogleSyncTime As Date
    Public Property GoogleSyncMaster As String = "" '(6)
    Public Property GoogleEditUrl As String = ""
    Public Property IsRecurring As Boolean = False
    Public Property TransferStatus As Integer = 0
    Public Property KzOutlookNotSync As Boolean = False
    Public Property ParentRecurringGUID As String = "" '(36)
    Public Property LastUpdatedUser As String = "" '(50)

    ''' <summary>
    ''' Property initializers run right after MyBase.New, so DBGrp already holds "ADRESSEN" when it
    ''' is passed to DB_Check_Init; no row is read and every property keeps its default.
    ''' </summary>
    Sub New()
        MyBase.New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Creates the object and loads the row whose ID equals _ID in one step; failures are reported
    ''' through msgError rather than thrown, so the caller gets an object even when the read fails
    ''' and must check NoMatch.
    ''' </summary>
    Sub New(ByVal _ID As Integer)
        MyBase.New()

        Const sSUB As String = "Sub Tab_KalenderTermine_Base.new "
        Try
            DB_Check_Init(DBGrp)

            ' ID is assigned before the read, so it keeps the requested value even when no row
            ' matches; on a match the row's own ID overwrites it with the same number.
            ID = _ID

            ' The integer is concatenated into the filter text, e.g. _ID 42 gives "ID = 42", which
            ' ReadByFilter then appends after WHERE.
            Dim sFilter As String = "ID = " & ID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' read object with ID 
    ''' </summary>
    ''' <param name="_ID">record ID of key field</param>
    ''' <returns>true = success </returns>
    Public Function Read(ByVal _ID As Integer) As Boolean
        ' Read(42) sets ID to 42, reads with the filter "ID = 42" and returns True only if a row
        ' was copied in; on no match every other property keeps the value it held before the call.
        Const sSUB As String = "Function Tab_KalenderTermine_Base.Read "
        Try
            ID = _ID

            Dim sFilter As String = "ID = " & ID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function

    ''' <summary>
    ''' read object by a given SqlFilter and put values in object
    ''' </summary>
    ''' <param name="sFilter">the SqlFilter as String</param>
    ''' <param name="sOrderBy">the OrderBy clause as String</param>
    ''' <returns>true =success</returns>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        ' Hands off to the Access or MySQL reader, both of which load only the first row returned,
        ' so sOrderBy decides which of several matches is used, e.g. filter "AdressNr = 5" with
        ' order "VonDatum DESC" loads the latest appointment for that address.
        Dim sSUB As String = "Function Tab_KalenderTermine_Base.ReadByFilter " & sFilter

        Try
            ' The backend is checked on every call instead of being stored, so the same object
            ' follows whichever database dbAdressen reports at that moment.
            If dbAdressen.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Builds SELECT * with the optional filter and order, runs it through OleDb and copies the
    ''' first row into the properties; returns True when a row was loaded and False when none
    ''' matched, the connection was Nothing or an error was reported.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSUB As String = "Function Tab_KalenderTermine_Base.ReadByFilterAccess " & sFilter

        Try
            ' Because the flag starts as True, every path that never reaches the row copy,
            ' including a Nothing connection or an exception, ends as not found.
            NoMatch = True

            ' When getConnOleDB returns Nothing, no query is run and the method returns False with
            ' all properties unchanged.
            Dim conn As OleDbConnection = dbAdressen.getConnOleDB
            If IsNothing(conn) = False Then
                ' The Using block disposes the connection obtained from getConnOleDB when it ends,
                ' whether the read succeeded or not.
                Using conn
                    Dim sSql As String = "SELECT * FROM " & TableName
                    ' Len returns the character count, which VB converts to Boolean here, so any
                    ' non-empty filter adds a WHERE clause and an empty one selects from the whole
                    ' table; ReadByFilter("") loads whichever row the database returns first.
                    If Len(sFilter) Then
                        ' Every asterisk becomes a percent sign, so an Access-style pattern such
                        ' as "Suchbegriff LIKE 'Mei*'" is sent as "Suchbegriff LIKE 'Mei%'";
                        ' asterisks inside literal values are converted as well.
                        sFilter = Replace(sFilter, "*", "%")
                        sSql &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sSql &= " ORDER BY " & sOrderBy


                    Using cmd As New OleDbCommand(sSql, conn)
                        Try
                            conn.Open()

                            Dim myReader As OleDbDataReader
                            myReader = cmd.ExecuteReader

                            ' Because of the Exit Do below, the body runs at most once, so this
                            ' loop only means "if there is a row, copy it".
                            Do While myReader.Read
                                ' Each column is fetched by name through the col_ helpers, so the
                                ' column order of SELECT * does not matter here, but every name
                                ' used must exist in the table.
                                ID = col_int(myReader, "ID")
                                ParentID = col_int(myReader, "ParentID")
                                GUID = col_Str(myReader, "GUID", 0)
                                MitarbeiterNr = col_int(myReader, "MitarbeiterNr")
                                KzMitarbeiterFix = col_bool(myReader, "KzMitarbeiterFix")
                                VonDatum = col_date(myReader, "VonDatum")
                                VonZeit = col_Time(myReader, "VonZeit")
                                BisDatum = col_date(myReader, "BisDatum")
                                BisZeit = col_Time(myReader, "BisZeit")
                                Suchbegriff = col_Str(myReader, "Suchbegriff", 0)
                                Beschreibung = col_Str(myReader, "Beschreibung", 0)
                                MeldeDatumZeit = col_date(myReader, "MeldeDatumZeit")
                                ProjektID = col_int(myReader, "ProjektID")
                                Belegart = col_Str(myReader, "Belegart", 0)
                                BelegNr = col_int(myReader, "BelegNr")
                                KzErledigt = col_bool(myReader, "KzErledigt")
                                KzAufgabe = col_bool(myReader, "KzAufgabe")
                                MeldeDatum = col_date(myReader, "MeldeDatum")
                                MeldeZeit = col_date(myReader, "MeldeZeit")
                                AdressNr = col_int(myReader, "AdressNr")
                                Adressart = col_Str(myReader, "Adressart", 0)
                                AdressMatchcode = col_Str(myReader, "AdressMatchcode", 0)
                                MitarbeiterNrErsteller = col_int(myReader, "MitarbeiterNrErsteller")
                                Balkenfarbe = col_int(myReader, "Balkenfarbe")
                                OLEntryID = col_Str(myReader, "OLEntryID", 0)
                                LastUpdated = col_date(myReader, "LastUpdated")
                                GoogleUID = col_Str(myReader, "GoogleUID", 0)
                                GoogleSyncTime = col_date(myReader, "GoogleSyncTime")
                                GoogleSyncMaster = col_Str(myReader, "GoogleSyncMaster", 0)
                                GoogleEditUrl = col_Str(myReader, "GoogleEditUrl", 0)
                                IsRecurring = col_bool(myReader, "IsRecurring")
                                TransferStatus = col_int(myReader, "TransferStatus")
                                KzOutlookNotSync = col_bool(myReader, "KzOutlookNotSync")
                                ParentRecurringGUID = col_Str(myReader, "ParentRecurringGUID", 0)
                                LastUpdatedUser = col_Str(myReader, "LastUpdatedUser", 0)

                                ' The flag is cleared only after all properties have been
                                ' assigned; if a helper fails partway, the Catch reports it with
                                ' NoMatch still True, while the properties already assigned keep
                                ' their new values.
                                NoMatch = False
                                Exit Do
                            Loop


                            ' Close is reached only on success; after an exception the inner Catch
                            ' reports it and the enclosing Using disposes the connection.
                            conn.Close()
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
    ''' Follows the same flow as ReadByFilterAccess over MySqlConnection and MySqlCommand, with the
    ''' same asterisk conversion and the same col_ helpers, so both backends fill the properties the
    ''' same way.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.Read "

        Try
            NoMatch = True

            ' A Nothing connection skips the query and leaves the result as not found, exactly as
            ' on the Access side.
            Dim conn As MySqlConnection = dbAdressen.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    Dim sSql As String = "SELECT * FROM " & TableName

                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        sSql &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sSql &= " ORDER BY " & sOrderBy

                    Using cmd As New MySqlCommand(sSql, conn)
                        Try
                            conn.Open()

                            Dim myReader As MySql.Data.MySqlClient.MySqlDataReader
                            myReader = cmd.ExecuteReader

                            ' This column-to-property mapping repeats the Access reader's; a new
                            ' column has to be added in both readers to load from either backend.
                            Do While myReader.Read
                                ID = col_int(myReader, "ID")
                                ParentID = col_int(myReader, "ParentID")
                                GUID = col_Str(myReader, "GUID", 0)
                                MitarbeiterNr = col_int(myReader, "MitarbeiterNr")
                                KzMitarbeiterFix = col_bool(myReader, "KzMitarbeiterFix")
                                VonDatum = col_date(myReader, "VonDatum")
                                VonZeit = col_Time(myReader, "VonZeit")
                                BisDatum = col_date(myReader, "BisDatum")
                                BisZeit = col_Time(myReader, "BisZeit")
                                Suchbegriff = col_Str(myReader, "Suchbegriff", 0)
                                Beschreibung = col_Str(myReader, "Beschreibung", 0)
                                MeldeDatumZeit = col_date(myReader, "MeldeDatumZeit")
                                ProjektID = col_int(myReader, "ProjektID")
                                Belegart = col_Str(myReader, "Belegart", 0)
                                BelegNr = col_int(myReader, "BelegNr")
                                KzErledigt = col_bool(myReader, "KzErledigt")
                                KzAufgabe = col_bool(myReader, "KzAufgabe")
                                MeldeDatum = col_date(myReader, "MeldeDatum")
                                MeldeZeit = col_date(myReader, "MeldeZeit")
                                AdressNr = col_int(myReader, "AdressNr")
                                Adressart = col_Str(myReader, "Adressart", 0)
                                AdressMatchcode = col_Str(myReader, "AdressMatchcode", 0)
                                MitarbeiterNrErsteller = col_int(myReader, "MitarbeiterNrErsteller")
                                Balkenfarbe = col_int(myReader, "Balkenfarbe")
                                OLEntryID = col_Str(myReader, "OLEntryID", 0)
                                LastUpdated = col_date(myReader, "LastUpdated")
                                GoogleUID = col_Str(myReader, "GoogleUID", 0)
                                GoogleSyncTime = col_date(myReader, "GoogleSyncTime")
                                GoogleSyncMaster = col_Str(myReader, "GoogleSyncMaster", 0)
                                GoogleEditUrl = col_Str(myReader, "GoogleEditUrl", 0)
                                IsRecurring = col_bool(myReader, "IsRecurring")
                                TransferStatus = col_int(myReader, "TransferStatus")
                                KzOutlookNotSync = col_bool(myReader, "KzOutlookNotSync")
                                ParentRecurringGUID = col_Str(myReader, "ParentRecurringGUID", 0)
                                LastUpdatedUser = col_Str(myReader, "LastUpdatedUser", 0)

                                NoMatch = False
                                Exit Do
                            Loop


                            conn.Close()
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
    ''' Writes the current properties as a new row in the active backend and returns True when the
    ''' statement ran; on success ID holds the key the database assigned.
    ''' </summary>
    Public Function Insert() As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.Insert "
        Dim bReturn As Boolean = False

        Try
            If dbAdressen.IsMySQL Then
                bReturn = InsertMySQL()
            Else
                bReturn = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Inserts 33 columns through OleDb, leaving out ID and GUID, and then fetches the new key on
    ''' the same connection.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.InsertAccess "

        Dim bReturn As Boolean = False

        Try
            ' If no connection is returned, nothing is written and False is returned.
            Dim conn As OleDbConnection = dbAdressen.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn


                    Dim sSql As String = "INSERT INTO " & TableName
                    sSql &= " ([ParentID], [MitarbeiterNr], [KzMitarbeiterFix], [VonDatum], [VonZeit], [BisDatum], [BisZeit], [Suchbegriff], [Beschreibung], [MeldeDatumZeit], [ProjektID], [Belegart], [BelegNr], [KzErledigt], [KzAufgabe], [MeldeDatum], [MeldeZeit], [AdressNr], [Adressart], [AdressMatchcode], [MitarbeiterNrErsteller], [Balkenfarbe], [OLEntryID], [LastUpdated], [GoogleUID], [GoogleSyncTime], [GoogleSyncMaster], [GoogleEditUrl], [IsRecurring], [TransferStatus], [KzOutlookNotSync], [ParentRecurringGUID], [LastUpdatedUser])"
                    ' OleDb binds ? placeholders by position, not by the @ names, so the 33
                    ' bracketed columns, the 33 placeholders and the 33 parameter calls below must
                    ' stay in exactly the same order; adding a field to only one list shifts every
                    ' later value into the wrong column.
                    sSql &= " VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                    Using cmd As New OleDbCommand(sSql, conn)

                        cmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = ParentID
                        cmd.Parameters.Add("@MitarbeiterNr", OleDbType.Integer).Value = MitarbeiterNr
                        cmd.Parameters.Add("@KzMitarbeiterFix", OleDbType.Boolean).Value = KzMitarbeiterFix
                        ' The date and time helpers add their own parameter, and since OleDb
                        ' matches by position, each helper call must stay in its column's slot,
                        ' e.g. VonDatum is the fourth value and VonZeit the fifth.
                        cmdPars_AddDate(cmd, "VonDatum", VonDatum)
                        CmdPars_AddTime(cmd, "VonZeit", VonZeit)
                        cmdPars_AddDate(cmd, "BisDatum", BisDatum)
                        CmdPars_AddTime(cmd, "BisZeit", BisZeit)
                        cmd.Parameters.Add("@Suchbegriff", OleDbType.VarChar).Value = c_left(Suchbegriff, 50)
                        ' LongVarChar is used for the two long text fields, Beschreibung and
                        ' GoogleEditUrl, which are the only text values not passed through c_left.
                        cmd.Parameters.Add("@Beschreibung", OleDbType.LongVarChar).Value = Beschreibung
                        cmdPars_AddDate(cmd, "MeldeDatumZeit", MeldeDatumZeit)
                        cmd.Parameters.Add("@ProjektID", OleDbType.Integer).Value = ProjektID
                        cmd.Parameters.Add("@Belegart", OleDbType.VarChar).Value = c_left(Belegart, 15)
                        cmd.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                        cmd.Parameters.Add("@KzErledigt", OleDbType.Boolean).Value = KzErledigt
                        cmd.Parameters.Add("@KzAufgabe", OleDbType.Boolean).Value = KzAufgabe
                        cmdPars_AddDate(cmd, "MeldeDatum", MeldeDatum)
                        cmdPars_AddDate(cmd, "MeldeZeit", MeldeZeit)
                        cmd.Parameters.Add("@AdressNr", OleDbType.Integer).Value = AdressNr
                        cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = c_left(Adressart, 10)
                        cmd.Parameters.Add("@AdressMatchcode", OleDbType.VarChar).Value = c_left(AdressMatchcode, 30)
                        cmd.Parameters.Add("@MitarbeiterNrErsteller", OleDbType.Integer).Value = MitarbeiterNrErsteller
                        cmd.Parameters.Add("@Balkenfarbe", OleDbType.Integer).Value = Balkenfarbe
                        cmd.Parameters.Add("@OLEntryID", OleDbType.VarChar).Value = c_left(OLEntryID, 250)
                        cmdPars_AddDate(cmd, "LastUpdated", LastUpdated)
                        cmd.Parameters.Add("@GoogleUID", OleDbType.VarChar).Value = c_left(GoogleUID, 250)
                        cmdPars_AddDate(cmd, "GoogleSyncTime", GoogleSyncTime)
                        cmd.Parameters.Add("@GoogleSyncMaster", OleDbType.VarChar).Value = c_left(GoogleSyncMaster, 6)
                        cmd.Parameters.Add("@GoogleEditUrl", OleDbType.LongVarChar).Value = GoogleEditUrl
                        cmd.Parameters.Add("@IsRecurring", OleDbType.Boolean).Value = IsRecurring
                        cmd.Parameters.Add("@TransferStatus", OleDbType.Integer).Value = TransferStatus
                        cmd.Parameters.Add("@KzOutlookNotSync", OleDbType.Boolean).Value = KzOutlookNotSync
                        cmd.Parameters.Add("@ParentRecurringGUID", OleDbType.VarChar).Value = c_left(ParentRecurringGUID, 36)
                        cmd.Parameters.Add("@LastUpdatedUser", OleDbType.VarChar).Value = c_left(LastUpdatedUser, 50)

                        Try
                            conn.Open()
                            ' The result of ExecuteScalar is not used here; the new key is fetched
                            ' separately on the next line.
                            cmd.ExecuteScalar()
                            ' OleDb_GetAutoID receives the still-open connection that ran the
                            ' INSERT, which is why this call comes before Close.
                            ID = OleDb_GetAutoID(conn)
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so VB treats any other state as True,
                            ' and the connection is closed before the error is reported.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Inserts the same 33 columns through MySQL and reads the new key back from the same command.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.InsertMySQL "

        Dim bReturn As Boolean = False

        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn


                    Dim sSql As String = "INSERT INTO " & TableName
                    ' MySqlCommand binds parameters by name, so each @ name in the VALUES list
                    ' must match a name passed to AddWithValue or the date helpers; here the order
                    ' of the parameter calls does not matter.
                    sSql &= " (`ParentID`, `MitarbeiterNr`, `KzMitarbeiterFix`, `VonDatum`, `VonZeit`, `BisDatum`, `BisZeit`, `Suchbegriff`, `Beschreibung`, `MeldeDatumZeit`, `ProjektID`, `Belegart`, `BelegNr`, `KzErledigt`, `KzAufgabe`, `MeldeDatum`, `MeldeZeit`, `AdressNr`, `Adressart`, `AdressMatchcode`, `MitarbeiterNrErsteller`, `Balkenfarbe`, `OLEntryID`, `LastUpdated`, `GoogleUID`, `GoogleSyncTime`, `GoogleSyncMaster`, `GoogleEditUrl`, `IsRecurring`, `TransferStatus`, `KzOutlookNotSync`, `ParentRecurringGUID`, `LastUpdatedUser`) VALUES (@ParentID, @MitarbeiterNr, @KzMitarbeiterFix, @VonDatum, @VonZeit, @BisDatum, @BisZeit, @Suchbegriff, @Beschreibung, @MeldeDatumZeit, @ProjektID, @Belegart, @BelegNr, @KzErledigt, @KzAufgabe, @MeldeDatum, @MeldeZeit, @AdressNr, @Adressart, @AdressMatchcode, @MitarbeiterNrErsteller, @Balkenfarbe, @OLEntryID, @LastUpdated, @GoogleUID, @GoogleSyncTime, @GoogleSyncMaster, @GoogleEditUrl, @IsRecurring, @TransferStatus, @KzOutlookNotSync, @ParentRecurringGUID, @LastUpdatedUser)"
                    ' Appending SELECT LAST_INSERT_ID() makes the command a two-statement batch,
                    ' so ExecuteScalar returns the auto-increment key that the INSERT generated on
                    ' this connection.
                    sSql &= ";SELECT LAST_INSERT_ID();"

                    Using cmd As New MySqlCommand(sSql, conn)

                        ' AddWithValue infers the parameter type from the .NET value, so the
                        ' Integer and Boolean properties go out as integer and boolean values
                        ' without an explicit type.
                        cmd.Parameters.AddWithValue("@ParentID", ParentID)
                        cmd.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                        cmd.Parameters.AddWithValue("@KzMitarbeiterFix", KzMitarbeiterFix)
                        cmdPars_AddDate(cmd, "VonDatum", VonDatum)
                        CmdPars_AddTime(cmd, "VonZeit", VonZeit)
                        cmdPars_AddDate(cmd, "BisDatum", BisDatum)
                        CmdPars_AddTime(cmd, "BisZeit", BisZeit)
                        cmd.Parameters.AddWithValue("@Suchbegriff", c_left(Suchbegriff, 50))
                        cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmdPars_AddDate(cmd, "MeldeDatumZeit", MeldeDatumZeit)
                        cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                        cmd.Parameters.AddWithValue("@Belegart", c_left(Belegart, 15))
                        cmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                        cmd.Parameters.AddWithValue("@KzErledigt", KzErledigt)
                        cmd.Parameters.AddWithValue("@KzAufgabe", KzAufgabe)
                        cmdPars_AddDate(cmd, "MeldeDatum", MeldeDatum)
                        cmdPars_AddDate(cmd, "MeldeZeit", MeldeZeit)
                        cmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                        cmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 10))
                        cmd.Parameters.AddWithValue("@AdressMatchcode", c_left(AdressMatchcode, 30))
                        cmd.Parameters.AddWithValue("@MitarbeiterNrErsteller", MitarbeiterNrErsteller)
                        cmd.Parameters.AddWithValue("@Balkenfarbe", Balkenfarbe)
                        cmd.Parameters.AddWithValue("@OLEntryID", c_left(OLEntryID, 250))
                        cmdPars_AddDate(cmd, "LastUpdated", LastUpdated)
                        cmd.Parameters.AddWithValue("@GoogleUID", c_left(GoogleUID, 250))
                        cmdPars_AddDate(cmd, "GoogleSyncTime", GoogleSyncTime)
                        cmd.Parameters.AddWithValue("@GoogleSyncMaster", c_left(GoogleSyncMaster, 6))
                        cmd.Parameters.AddWithValue("@GoogleEditUrl", GoogleEditUrl)
                        cmd.Parameters.AddWithValue("@IsRecurring", IsRecurring)
                        cmd.Parameters.AddWithValue("@TransferStatus", TransferStatus)
                        cmd.Parameters.AddWithValue("@KzOutlookNotSync", KzOutlookNotSync)
                        cmd.Parameters.AddWithValue("@ParentRecurringGUID", c_left(ParentRecurringGUID, 36))
                        cmd.Parameters.AddWithValue("@LastUpdatedUser", c_left(LastUpdatedUser, 50))

                        Try
                            conn.Open()
                            ' c_int turns the scalar result into an Integer stored in ID; if the
                            ' database assigns key 1234, ID becomes 1234 and a following Update
                            ' targets that row.
                            ID = c_int(cmd.ExecuteScalar)
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Writes every property except ID and GUID back to the row whose key is ID and returns True
    ''' when the statement ran without an error.
    ''' </summary>
    Public Function Update() As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.Update "
        Dim bReturn As Boolean = False

        Try
            If dbAdressen.IsMySQL Then
                bReturn = UpdateMySQL()
            Else
                bReturn = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Public, so callers can reach the OleDb update directly and skip the backend check in Update.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.Update "
        Dim bReturn As Boolean = False

        Try
            Dim conn As OleDbConnection = dbAdressen.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn


                    ' The SET list follows the same column order as the INSERT, and the parameters
                    ' below follow it too, because OleDb fills the ? placeholders by position.
                    Dim sSql As String = "UPDATE " & TableName
                    sSql &= " SET "
                    sSql &= " [ParentID] = ?, "
                    sSql &= "[MitarbeiterNr] = ?, "
                    sSql &= "[KzMitarbeiterFix] = ?, "
                    sSql &= "[VonDatum] = ?, "
                    sSql &= "[VonZeit] = ?, "
                    sSql &= "[BisDatum] = ?, "
                    sSql &= "[BisZeit] = ?, "
                    sSql &= "[Suchbegriff] = ?, "
                    sSql &= "[Beschreibung] = ?, "
                    sSql &= "[MeldeDatumZeit] = ?, "
                    sSql &= "[ProjektID] = ?, "
                    sSql &= "[Belegart] = ?, "
                    sSql &= "[BelegNr] = ?, "
                    sSql &= "[KzErledigt] = ?, "
                    sSql &= "[KzAufgabe] = ?, "
                    sSql &= "[MeldeDatum] = ?, "
                    sSql &= "[MeldeZeit] = ?, "
                    sSql &= "[AdressNr] = ?, "
                    sSql &= "[Adressart] = ?, "
                    sSql &= "[AdressMatchcode] = ?, "
                    sSql &= "[MitarbeiterNrErsteller] = ?, "
                    sSql &= "[Balkenfarbe] = ?, "
                    sSql &= "[OLEntryID] = ?, "
                    sSql &= "[LastUpdated] = ?, "
                    sSql &= "[GoogleUID] = ?, "
                    sSql &= "[GoogleSyncTime] = ?, "
                    sSql &= "[GoogleSyncMaster] = ?, "
                    sSql &= "[GoogleEditUrl] = ?, "
                    sSql &= "[IsRecurring] = ?, "
                    sSql &= "[TransferStatus] = ?, "
                    sSql &= "[KzOutlookNotSync] = ?, "
                    sSql &= "[ParentRecurringGUID] = ?, "
                    sSql &= "[LastUpdatedUser] = ? "
                    ' The key is concatenated into the SQL rather than passed as a parameter, so
                    ' it adds no placeholder; while ID is still 0, the statement targets rows with
                    ' ID 0.
                    sSql &= " WHERE ID = " & ID

                    Using cmd As New OleDbCommand(sSql, conn)

                        cmd.Parameters.Add("@ParentID", OleDbType.Integer).Value = ParentID
                        cmd.Parameters.Add("@MitarbeiterNr", OleDbType.Integer).Value = MitarbeiterNr
                        cmd.Parameters.Add("@KzMitarbeiterFix", OleDbType.Boolean).Value = KzMitarbeiterFix
                        cmdPars_AddDate(cmd, "VonDatum", VonDatum)
                        CmdPars_AddTime(cmd, "VonZeit", VonZeit)
                        cmdPars_AddDate(cmd, "BisDatum", BisDatum)
                        CmdPars_AddTime(cmd, "BisZeit", BisZeit)
                        cmd.Parameters.Add("@Suchbegriff", OleDbType.VarChar).Value = c_left(Suchbegriff, 50)
                        cmd.Parameters.Add("@Beschreibung", OleDbType.LongVarChar).Value = Beschreibung
                        cmdPars_AddDate(cmd, "MeldeDatumZeit", MeldeDatumZeit)
                        cmd.Parameters.Add("@ProjektID", OleDbType.Integer).Value = ProjektID
                        cmd.Parameters.Add("@Belegart", OleDbType.VarChar).Value = c_left(Belegart, 15)
                        cmd.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                        cmd.Parameters.Add("@KzErledigt", OleDbType.Boolean).Value = KzErledigt
                        cmd.Parameters.Add("@KzAufgabe", OleDbType.Boolean).Value = KzAufgabe
                        cmdPars_AddDate(cmd, "MeldeDatum", MeldeDatum)
                        cmdPars_AddDate(cmd, "MeldeZeit", MeldeZeit)
                        cmd.Parameters.Add("@AdressNr", OleDbType.Integer).Value = AdressNr
                        cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = c_left(Adressart, 10)
                        cmd.Parameters.Add("@AdressMatchcode", OleDbType.VarChar).Value = c_left(AdressMatchcode, 30)
                        cmd.Parameters.Add("@MitarbeiterNrErsteller", OleDbType.Integer).Value = MitarbeiterNrErsteller
                        cmd.Parameters.Add("@Balkenfarbe", OleDbType.Integer).Value = Balkenfarbe
                        cmd.Parameters.Add("@OLEntryID", OleDbType.VarChar).Value = c_left(OLEntryID, 250)
                        cmdPars_AddDate(cmd, "LastUpdated", LastUpdated)
                        cmd.Parameters.Add("@GoogleUID", OleDbType.VarChar).Value = c_left(GoogleUID, 250)
                        cmdPars_AddDate(cmd, "GoogleSyncTime", GoogleSyncTime)
                        cmd.Parameters.Add("@GoogleSyncMaster", OleDbType.VarChar).Value = c_left(GoogleSyncMaster, 6)
                        cmd.Parameters.Add("@GoogleEditUrl", OleDbType.LongVarChar).Value = GoogleEditUrl
                        cmd.Parameters.Add("@IsRecurring", OleDbType.Boolean).Value = IsRecurring
                        cmd.Parameters.Add("@TransferStatus", OleDbType.Integer).Value = TransferStatus
                        cmd.Parameters.Add("@KzOutlookNotSync", OleDbType.Boolean).Value = KzOutlookNotSync
                        cmd.Parameters.Add("@ParentRecurringGUID", OleDbType.VarChar).Value = c_left(ParentRecurringGUID, 36)
                        cmd.Parameters.Add("@LastUpdatedUser", OleDbType.VarChar).Value = c_left(LastUpdatedUser, 50)

                        Try
                            conn.Open()
                            ' The affected row count is not checked, so True is returned even when
                            ' no row has this ID.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' MySQL counterpart of UpdateAccess with named parameters; its SET list covers the same 33
    ''' columns, so both backends write the same fields.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.Update "

        Dim bReturn As Boolean = False

        Try
            Dim conn As MySqlConnection = dbAdressen.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn

                    Dim sSql As String = "UPDATE " & TableName
                    sSql &= " SET "
                    sSql &= " `ParentID`=@ParentID, "
                    sSql &= "`MitarbeiterNr`=@MitarbeiterNr, "
                    sSql &= "`KzMitarbeiterFix`=@KzMitarbeiterFix, "
                    sSql &= "`VonDatum`=@VonDatum, "
                    sSql &= "`VonZeit`=@VonZeit, "
                    sSql &= "`BisDatum`=@BisDatum, "
                    sSql &= "`BisZeit`=@BisZeit, "
                    sSql &= "`Suchbegriff`=@Suchbegriff, "
                    sSql &= "`Beschreibung`=@Beschreibung, "
                    sSql &= "`MeldeDatumZeit`=@MeldeDatumZeit, "
                    sSql &= "`ProjektID`=@ProjektID, "
                    sSql &= "`Belegart`=@Belegart, "
                    sSql &= "`BelegNr`=@BelegNr, "
                    sSql &= "`KzErledigt`=@KzErledigt, "
                    sSql &= "`KzAufgabe`=@KzAufgabe, "
                    sSql &= "`MeldeDatum`=@MeldeDatum, "
                    sSql &= "`MeldeZeit`=@MeldeZeit, "
                    sSql &= "`AdressNr`=@AdressNr, "
                    sSql &= "`Adressart`=@Adressart, "
                    sSql &= "`AdressMatchcode`=@AdressMatchcode, "
                    sSql &= "`MitarbeiterNrErsteller`=@MitarbeiterNrErsteller, "
                    sSql &= "`Balkenfarbe`=@Balkenfarbe, "
                    sSql &= "`OLEntryID`=@OLEntryID, "
                    sSql &= "`LastUpdated`=@LastUpdated, "
                    sSql &= "`GoogleUID`=@GoogleUID, "
                    sSql &= "`GoogleSyncTime`=@GoogleSyncTime, "
                    sSql &= "`GoogleSyncMaster`=@GoogleSyncMaster, "
                    sSql &= "`GoogleEditUrl`=@GoogleEditUrl, "
                    sSql &= "`IsRecurring`=@IsRecurring, "
                    sSql &= "`TransferStatus`=@TransferStatus, "
                    sSql &= "`KzOutlookNotSync`=@KzOutlookNotSync, "
                    sSql &= "`ParentRecurringGUID`=@ParentRecurringGUID, "
                    sSql &= "`LastUpdatedUser`=@LastUpdatedUser "
                    ' As in the Access update, the key is concatenated, so ID must already hold
                    ' the target row's key.
                    sSql &= " WHERE ID = " & ID

                    Using cmd As New MySqlCommand(sSql, conn)

                        cmd.Parameters.AddWithValue("@ParentID", ParentID)
                        cmd.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                        cmd.Parameters.AddWithValue("@KzMitarbeiterFix", KzMitarbeiterFix)
                        cmdPars_AddDate(cmd, "VonDatum", VonDatum)
                        CmdPars_AddTime(cmd, "VonZeit", VonZeit)
                        cmdPars_AddDate(cmd, "BisDatum", BisDatum)
                        CmdPars_AddTime(cmd, "BisZeit", BisZeit)
                        cmd.Parameters.AddWithValue("@Suchbegriff", c_left(Suchbegriff, 50))
                        cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmdPars_AddDate(cmd, "MeldeDatumZeit", MeldeDatumZeit)
                        cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                        cmd.Parameters.AddWithValue("@Belegart", c_left(Belegart, 15))
                        cmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                        cmd.Parameters.AddWithValue("@KzErledigt", KzErledigt)
                        cmd.Parameters.AddWithValue("@KzAufgabe", KzAufgabe)
                        cmdPars_AddDate(cmd, "MeldeDatum", MeldeDatum)
                        cmdPars_AddDate(cmd, "MeldeZeit", MeldeZeit)
                        cmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                        cmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 10))
                        cmd.Parameters.AddWithValue("@AdressMatchcode", c_left(AdressMatchcode, 30))
                        cmd.Parameters.AddWithValue("@MitarbeiterNrErsteller", MitarbeiterNrErsteller)
                        cmd.Parameters.AddWithValue("@Balkenfarbe", Balkenfarbe)
                        cmd.Parameters.AddWithValue("@OLEntryID", c_left(OLEntryID, 250))
                        cmdPars_AddDate(cmd, "LastUpdated", LastUpdated)
                        cmd.Parameters.AddWithValue("@GoogleUID", c_left(GoogleUID, 250))
                        cmdPars_AddDate(cmd, "GoogleSyncTime", GoogleSyncTime)
                        cmd.Parameters.AddWithValue("@GoogleSyncMaster", c_left(GoogleSyncMaster, 6))
                        cmd.Parameters.AddWithValue("@GoogleEditUrl", GoogleEditUrl)
                        cmd.Parameters.AddWithValue("@IsRecurring", IsRecurring)
                        cmd.Parameters.AddWithValue("@TransferStatus", TransferStatus)
                        cmd.Parameters.AddWithValue("@KzOutlookNotSync", KzOutlookNotSync)
                        cmd.Parameters.AddWithValue("@ParentRecurringGUID", c_left(ParentRecurringGUID, 36))
                        cmd.Parameters.AddWithValue("@LastUpdatedUser", c_left(LastUpdatedUser, 50))

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    ''' <summary>
    ''' Deletes every row that matches sFilter in the active backend and returns True when the
    ''' statement ran, no matter how many rows were removed.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.DeleteByFilter "
        Dim bReturn As Boolean = False

        Try
            If dbAdressen.IsMySQL Then
                bReturn = DeleteByFilterMySQL(sFilter)
            Else
                bReturn = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.DeleteByFilterMySQL "
        Dim bReturn As Boolean = False

        Try
            Dim conn As OleDbConnection = dbAdressen.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn

                    ' The filter goes after WHERE exactly as written, so asterisks are not turned
                    ' into percent signs as in the readers; an empty filter leaves the statement
                    ' ending in "where", which the database rejects, so the error is reported and
                    ' False is returned.
                    Dim sSql As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As New OleDbCommand(sSql, conn)
                        Try
                            conn.Open()
                            ' The count of deleted rows is not checked, so removing zero rows
                            ' still returns True.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Const sSUB As String = "Function Tab_KalenderTermine_Base.DeleteByFilterAccess "
        Dim bReturn As Boolean = False

        Try
            Dim conn As MySqlConnection = dbAdressen.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn

                    ' Builds the same statement as the Access variant, with the filter copied
                    ' verbatim after WHERE, so the same empty-filter and wildcard rules apply on
                    ' MySQL.
                    Dim sSql As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As New MySqlCommand(sSql, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function
End Class
