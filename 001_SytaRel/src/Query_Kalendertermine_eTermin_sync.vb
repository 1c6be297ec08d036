' Loads one calendar appointment together with its eTermin sync row through a LEFT JOIN of
' kalendertermine and etermin_sync on ID = KalID, and writes the two tables back separately. Each
' read, insert, update and delete picks the MySQL path or the OleDb path per call from the IsMySQL
' flag of its connection object. The public properties are the shared state between the steps:
' ReadData fills them from one row, the insert and update methods send them as parameters,
' InsertKal puts the new key into ID, and SaveSync uses ID and KalID to choose between inserting
' and updating the sync row. A new sync row is linked to its appointment only when ID already
' holds a stored key, so InsertKal has to run before SaveSync for a new appointment. The public
' methods catch their exceptions, pass them to msgError and report failure through their Boolean
' result or through NoMatch. Option Compare Text makes the string comparisons in this file
' case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient 'for MySQL



Public Class Query_Kalendertermine_eTermin_sync
    ''' <summary>
    ''' Group name handed to DB_Check_Init by every constructor before the first query runs.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Target table of InsertKal, UpdateKal and DeleteByFilterKal. The SELECT in SQL_getSelectStr
    ''' names its tables literally and does not read this property.
    ''' </summary>
    Public Property TableNameKal As String = "KalenderTermine"
    ''' <summary>
    ''' Target table of InsertSync and UpdateSync. Like TableNameKal, it has no effect on what
    ''' SQL_getSelectStr reads.
    ''' </summary>
    Public Property TableNameSync As String = "eTermin_Sync"

    ''' <summary>
    ''' Result flag of the last read. ReadByFilterAccess and ReadByFilterMySQL set it to True before
    ''' they query, so a missing connection or a failed query also counts as no match. ReadData sets
    ''' it to False only when it actually read a row.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    ''' <summary>
    ''' Key of the calendar row that this sync row belongs to. UpdateSync selects its row by this
    ''' value, and SaveSync copies ID into it before it inserts a sync row for a stored appointment.
    ''' </summary>
    Public Property KalID As Integer = 0
    ''' <summary>
    ''' The string constructor looks a record up by this value. Both sync writes pass at most 50
    ''' characters of it through c_left.
    ''' </summary>
    Public Property eTerminID As String = ""
    Public Property eTerminCalID As Integer = 0
    ''' <summary>
    ''' Written through cmdPars_AddDate and read through col_date. The caller sets it, because no
    ''' write in this class stamps the current time.
    ''' </summary>
    Public Property eTerminSyncTime As Date
    ''' <summary>
    ''' Passed through c_left with length 10 on every sync write.
    ''' </summary>
    Public Property eTerminSyncMaster As String = ""
    ''' <summary>
    ''' Passed through c_left with length 50 on every sync write, the same length as eTerminID.
    ''' </summary>
    Public Property eTerminExternalID As String = ""


    ''' <summary>
    ''' Primary key of the calendar row. Reads fill it, and the insert leaves it out of its column
    ''' list and sets it afterwards from the database. UpdateKal uses it literally in its WHERE
    ''' clause, so 0 marks an appointment that has not been stored yet.
    ''' </summary>
    Public Property ID As Integer = 0
    Public Property ParentID As Integer = 0
    Public Property GUID As String = ""
    Public Property MitarbeiterNr As Integer = 0
    Public Property VonDatum As Date
    ''' <summary>
    ''' VonZeit and BisZeit are written with CmdPars_AddTime and read with col_Time, while the date
    ''' fields use cmdPars_AddDate and col_date.
    ''' </summary>
    Public Property VonZeit As Date
    Public Property BisDatum As Date
    Public Property BisZeit As Date
    ''' <summary>
    ''' Cut to 50 characters by c_left on insert and update.
    ''' </summary>
    Public Property Suchbegriff As String = ""
    ''' <summary>
    ''' Sent whole as LongVarChar on the OleDb path, with no length applied by c_left.
    ''' </summary>
    Public Property Beschreibung As String = ""
    Public Property MeldeDatumZeit As Date
    Public Property ProjektID As Integer = 0
    ''' <summary>
    ''' Cut to 15 characters by c_left on every write.
    ''' </summary>
    Public Property Belegart As String = ""
    Public Property BelegNr As Integer = 0
    Public Property KzErledigt As Boolean = False
    Public Property KzAufgabe As Boolean = False
    Public Property MeldeDatum As Date
    ''' <summary>
    ''' Unlike VonZeit and BisZeit, MeldeZeit goes through cmdPars_AddDate and col_date on every
    ''' path.
    ''' </summary>
    Public Property MeldeZeit As Date
    Public Property AdressNr As Integer = 0
    ''' <summary>
    ''' Cut to 10 characters by c_left on every write.
    ''' </summary>
    Public Property Adressart As String = ""
    Public Property MitarbeiterNrErsteller As Integer = 0
    Public Property Balkenfarbe As Integer = 0
    Public Property OLEntryID As String = ""
    ''' <summary>
    ''' Written as a plain property value, since nothing in this class sets it to the current time
    ''' before an insert or update.
    ''' </summary>
    Public Property LastUpdated As Date
    Public Property GoogleUID As String = ""
    Public Property GoogleSyncTime As Date
    ''' <summary>
    ''' On every write c_left cuts GoogleSyncMaster to 6 characters and GoogleUID to 250, while
    ''' GoogleEditUrl is sent whole.
    ''' </summary>
    Public Property GoogleSyncMaster As String = ""
    Public Property GoogleEditUrl As String = ""
    Public Property IsRecurring As Boolean = False
    Public Property TransferStatus As Integer = 0
    Public Property KzOutlookNotSync As Boolean = False
    ''' <summary>
    ''' Cut to 36 characters by c_left on every write.
    ''' </summary>
    Public Property ParentRecurringGUID As String = ""
    ''' <summary>
    ''' Cut to 50 characters by c_left on every write.
    ''' </summary>
    Public Property LastUpdatedUser As String = ""

    ''' <summary>
    ''' Leaves every property at its default so a new record can be filled in. ID stays 0, which
    ''' makes InsertKal the matching write.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the record whose sync row carries the given eTerminID, and NoMatch tells the caller
    ''' whether one was found. When nothing matches, eTerminID is the only property that differs
    ''' from its default.
    ''' </summary>
    Public Sub New(ByVal _eTerminID As String)
        Dim sSource As String = "Sub Tab_KalenderTermine.new "
        Try
            DB_Check_Init(DBGrp)

            eTerminID = _eTerminID
            ' The key is placed inside a quoted SQL literal, so each single quote is doubled. For
            ' O'Brien the filter becomes eTerminID = 'O''Brien'.
            Dim sValue As String = Replace(eTerminID, "'", "''")
            ' In its default mode MySQL also treats a backslash as an escape inside string
            ' literals, so a\b is sent as a\\b. The OleDb path leaves backslashes as they are.
            If dbAdressen.IsMySQL = True Then
                sValue = Replace(sValue, "\", "\\")
            End If
            Dim sFilter As String = "eTerminID = '" & sValue & "'"
            ' The flag stops SQL_getSelectStr from turning a * in the key into the % wildcard, so
            ' the key 12*4 is compared literally. ReadByFilter catches its own exceptions, so the
            ' reset on the next line is reached after a failed read as well.
            bExactKey = True
            ReadByFilter(sFilter, "")
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record with the given calendar ID. The integer is concatenated into the filter, so
    ''' it needs no quoting or escaping.
    ''' </summary>
    Public Sub New(ByVal _ID As Integer)
        Dim sSource As String = "Sub Tab_KalenderTermine.new "
        Try
            DB_Check_Init(DBGrp)

            ' ID is set before the read, so it holds the requested key even when no row is found.
            ID = _ID
            Dim sFilter As String = "ID = " & ID
            ReadByFilter(sFilter, "")

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs a raw SQL condition against the joined tables and loads the first matching row into the
    ''' properties. sFilter is placed after WHERE unchanged except that * becomes %, so a caller
    ''' passing Suchbegriff LIKE 'Mei*' gets Suchbegriff LIKE 'Mei%'. When several rows match,
    ''' sOrderBy decides which one is loaded. The method returns True only when a row was loaded.
    ''' </summary>
    Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.ReadByFilter " & sFilter
        Try
            ' The backend is chosen on every call from dbAdressen.IsMySQL. Both private readers
            ' must therefore build the same statement and fill the same properties.
            If dbAdressen.IsMySQL = True Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' Reloads an existing instance by ID without resetting anything first. ID takes the new value
    ''' at once, and when no row matches, every other property keeps the value from the previous
    ''' read.
    ''' </summary>
    Public Function Read(ByVal _ID As Integer) As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.Read "
        Try
            ID = _ID
            Dim sFilter As String = "ID = " & ID
            ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.ReadByFilterAccess " & sFilter
        Try
            ' Set to no match before anything else, so a null connection or an exception in the
            ' query leaves the result False.
            NoMatch = True
            ' When getConnOleDB returns Nothing, the body is skipped and the read ends with
            ' NoMatch True and no message.
            Using dbConn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    Dim sSQL As String
                    ' No field list and no limit are passed, so the statement selects all columns
                    ' of both tables. ReadData then consumes only the first row.
                    sSQL = SQL_getSelectStr(sFilter, sOrderBy, "", 0, 0)
                    Using dbCmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        Try
                            ' The connection is opened only after the command is built. The
                            ' surrounding Using statements dispose of both even when the query
                            ' throws.
                            dbConn.Open()
                            Dim dbReader As OleDb.OleDbDataReader = dbCmd.ExecuteReader()
                            ReadData(dbReader)
                            dbConn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.Read "
        Try
            ' Follows the same sequence as ReadByFilterAccess with MySQL types, and NoMatch starts
            ' as True for the same reason.
            NoMatch = True
            ' A Nothing connection skips the query silently and leaves NoMatch True, just as on
            ' the OleDb path.
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    Dim sSQL As String
                    sSQL = SQL_getSelectStr(sFilter, sOrderBy, "", 0, 0)
                    Using dbCmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()
                            Dim dbReader As MySql.Data.MySqlClient.MySqlDataReader = dbCmd.ExecuteReader()
                            ReadData(dbReader)
                            dbConn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' Copies the current row of an OleDb reader into the properties, first the calendar columns
    ''' and then the sync columns of the join. Each call advances the reader by one row. A caller
    ''' holding a reader with several rows can call it repeatedly until it returns False, while the
    ''' readers in this class call it once.
    ''' </summary>
    Public Function ReadData(ByVal dr As OleDb.OleDbDataReader) As Boolean
        Dim sSource As String = "Function Tab_ArtikelTree.ReadData "
        Try
            ' When there is no further row, only NoMatch changes and the properties keep their
            ' earlier values.
            If dr.Read() Then
                ID = col_int(dr, "ID")
                ParentID = col_int(dr, "ParentID")
                GUID = col_Str(dr, "GUID", 0)
                MitarbeiterNr = col_int(dr, "MitarbeiterNr")
                VonDatum = col_date(dr, "VonDatum")
                ' Time-of-day columns use col_Time, which matches CmdPars_AddTime on the write
                ' side.
                VonZeit = col_Time(dr, "VonZeit")
                BisDatum = col_date(dr, "BisDatum")
                BisZeit = col_Time(dr, "BisZeit")
                Suchbegriff = col_Str(dr, "Suchbegriff", 0)
                Beschreibung = col_Str(dr, "Beschreibung", 0)
                MeldeDatumZeit = col_date(dr, "MeldeDatumZeit")
                ProjektID = col_int(dr, "ProjektID")
                Belegart = col_Str(dr, "Belegart", 0)
                BelegNr = col_int(dr, "BelegNr")
                KzErledigt = col_bool(dr, "KzErledigt")
                KzAufgabe = col_bool(dr, "KzAufgabe")
                MeldeDatum = col_date(dr, "MeldeDatum")
                ' MeldeZeit is read with col_date, which matches the cmdPars_AddDate used for it
                ' on insert and update.
                MeldeZeit = col_date(dr, "MeldeZeit")
                AdressNr = col_int(dr, "AdressNr")
                Adressart = col_Str(dr, "Adressart", 0)
                MitarbeiterNrErsteller = col_int(dr, "MitarbeiterNrErsteller")
                Balkenfarbe = col_int(dr, "Balkenfarbe")
                OLEntryID = col_Str(dr, "OLEntryID", 0)
                LastUpdated = col_date(dr, "LastUpdated")
                GoogleUID = col_Str(dr, "GoogleUID", 0)
                GoogleSyncTime = col_date(dr, "GoogleSyncTime")
                GoogleSyncMaster = col_Str(dr, "GoogleSyncMaster", 0)
                GoogleEditUrl = col_Str(dr, "GoogleEditUrl", 0)
                IsRecurring = col_bool(dr, "IsRecurring")
                TransferStatus = col_int(dr, "TransferStatus")
                KzOutlookNotSync = col_bool(dr, "KzOutlookNotSync")
                ParentRecurringGUID = col_Str(dr, "ParentRecurringGUID", 0)
                LastUpdatedUser = col_Str(dr, "LastUpdatedUser", 0)

                ' The sync columns follow. When the appointment has no sync row, the LEFT JOIN
                ' returns NULL for them, and they pass through the same col_ helpers as the
                ' calendar columns.
                KalID = col_int(dr, "KalID")
                eTerminID = col_Str(dr, "eTerminID", 0)
                eTerminCalID = col_int(dr, "eTerminCalID")
                eTerminSyncTime = col_date(dr, "eTerminSyncTime")
                eTerminSyncMaster = col_Str(dr, "eTerminSyncMaster", 0)
                eTerminExternalID = col_Str(dr, "eTerminExternalID", 0)

                NoMatch = False
            Else
                NoMatch = True
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function
    ''' <summary>
    ''' MySQL counterpart of the OleDb overload. A column added to one overload has to be added to
    ''' the other too, or the two backends will load different data.
    ''' </summary>
    Public Function ReadData(ByVal dr As MySqlDataReader) As Boolean
        Dim sSource As String = "Function Tab_ArtikelTree.ReadData "
        Try
            If dr.Read() Then
                ID = col_int(dr, "ID")
                ParentID = col_int(dr, "ParentID")
                GUID = col_Str(dr, "GUID", 0)
                MitarbeiterNr = col_int(dr, "MitarbeiterNr")
                VonDatum = col_date(dr, "VonDatum")
                VonZeit = col_Time(dr, "VonZeit")
                BisDatum = col_date(dr, "BisDatum")
                BisZeit = col_Time(dr, "BisZeit")
                Suchbegriff = col_Str(dr, "Suchbegriff", 0)
                Beschreibung = col_Str(dr, "Beschreibung", 0)
                MeldeDatumZeit = col_date(dr, "MeldeDatumZeit")
                ProjektID = col_int(dr, "ProjektID")
                Belegart = col_Str(dr, "Belegart", 0)
                BelegNr = col_int(dr, "BelegNr")
                KzErledigt = col_bool(dr, "KzErledigt")
                KzAufgabe = col_bool(dr, "KzAufgabe")
                MeldeDatum = col_date(dr, "MeldeDatum")
                MeldeZeit = col_date(dr, "MeldeZeit")
                AdressNr = col_int(dr, "AdressNr")
                Adressart = col_Str(dr, "Adressart", 0)
                MitarbeiterNrErsteller = col_int(dr, "MitarbeiterNrErsteller")
                Balkenfarbe = col_int(dr, "Balkenfarbe")
                OLEntryID = col_Str(dr, "OLEntryID", 0)
                LastUpdated = col_date(dr, "LastUpdated")
                GoogleUID = col_Str(dr, "GoogleUID", 0)
                GoogleSyncTime = col_date(dr, "GoogleSyncTime")
                GoogleSyncMaster = col_Str(dr, "GoogleSyncMaster", 0)
                GoogleEditUrl = col_Str(dr, "GoogleEditUrl", 0)
                IsRecurring = col_bool(dr, "IsRecurring")
                TransferStatus = col_int(dr, "TransferStatus")
                KzOutlookNotSync = col_bool(dr, "KzOutlookNotSync")
                ParentRecurringGUID = col_Str(dr, "ParentRecurringGUID", 0)
                LastUpdatedUser = col_Str(dr, "LastUpdatedUser", 0)

                KalID = col_int(dr, "KalID")
                eTerminID = col_Str(dr, "eTerminID", 0)
                eTerminCalID = col_int(dr, "eTerminCalID")
                eTerminSyncTime = col_date(dr, "eTerminSyncTime")
                eTerminSyncMaster = col_Str(dr, "eTerminSyncMaster", 0)
                eTerminExternalID = col_Str(dr, "eTerminExternalID", 0)

                NoMatch = False
            Else
                NoMatch = True
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function
    ''' <summary>
    ''' Writes the calendar properties as a new row of TableNameKal and, on success, leaves the new
    ''' key in ID. The sync row is not written here, so SaveSync has to follow.
    ''' </summary>
    Public Function InsertKal() As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.Insert "
        Dim bReturn As Boolean = False
        Try
            ' The result of the chosen path is passed through, and an exception raised while
            ' choosing the path also ends in False.
            If dbAdressen.IsMySQL = True Then
                bReturn = InsertMySQLKal()
            Else
                bReturn = InsertAccessKal()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function InsertAccessKal() As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.InsertAccess "
        Dim bReturn As Boolean = False
        Try
            ' When no connection is available, the body is skipped and False is returned without a
            ' message.
            Using dbConn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    ' OleDb binds ? placeholders by position, not by the names given to
                    ' Parameters.Add, so the 31 parameters below must be added in exactly the
                    ' order of this column list. ID is left out of the list and read back after
                    ' the insert.
                    Dim sSQL As String = "INSERT INTO " & TableNameKal & " ([ParentID], [MitarbeiterNr], [VonDatum], [VonZeit], [BisDatum], [BisZeit], [Suchbegriff], [Beschreibung], [MeldeDatumZeit], [ProjektID], [Belegart], [BelegNr], [KzErledigt], [KzAufgabe], [MeldeDatum], [MeldeZeit], [AdressNr], [Adressart], [MitarbeiterNrErsteller], [Balkenfarbe], [OLEntryID], [LastUpdated], [GoogleUID], [GoogleSyncTime], [GoogleSyncMaster], [GoogleEditUrl], [IsRecurring], [TransferStatus], [KzOutlookNotSync], [ParentRecurringGUID], [LastUpdatedUser]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using dbCmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        dbCmd.Parameters.Add("@ParentID", OleDb.OleDbType.Integer).Value = ParentID
                        dbCmd.Parameters.Add("@MitarbeiterNr", OleDb.OleDbType.Integer).Value = MitarbeiterNr
                        ' The date and time helpers receive the command and add their parameter at
                        ' this point in the sequence. They must stay in the slot of their column
                        ' for the positional binding to hold.
                        cmdPars_AddDate(dbCmd, "VonDatum", VonDatum)
                        CmdPars_AddTime(dbCmd, "VonZeit", VonZeit)
                        cmdPars_AddDate(dbCmd, "BisDatum", BisDatum)
                        CmdPars_AddTime(dbCmd, "BisZeit", BisZeit)
                        ' Text columns go through c_left with a fixed length per field (50, 15,
                        ' 10, 250, 250, 6, 36 and 50). The LongVarChar fields Beschreibung and
                        ' GoogleEditUrl are sent whole.
                        dbCmd.Parameters.Add("@Suchbegriff", OleDb.OleDbType.VarChar).Value = c_left(Suchbegriff, 50)
                        dbCmd.Parameters.Add("@Beschreibung", OleDb.OleDbType.LongVarChar).Value = Beschreibung
                        cmdPars_AddDate(dbCmd, "MeldeDatumZeit", MeldeDatumZeit)
                        dbCmd.Parameters.Add("@ProjektID", OleDb.OleDbType.Integer).Value = ProjektID
                        dbCmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Belegart, 15)
                        dbCmd.Parameters.Add("@BelegNr", OleDb.OleDbType.Integer).Value = BelegNr
                        dbCmd.Parameters.Add("@KzErledigt", OleDb.OleDbType.Boolean).Value = KzErledigt
                        dbCmd.Parameters.Add("@KzAufgabe", OleDb.OleDbType.Boolean).Value = KzAufgabe
                        cmdPars_AddDate(dbCmd, "MeldeDatum", MeldeDatum)
                        cmdPars_AddDate(dbCmd, "MeldeZeit", MeldeZeit)
                        dbCmd.Parameters.Add("@AdressNr", OleDb.OleDbType.Integer).Value = AdressNr
                        dbCmd.Parameters.Add("@Adressart", OleDb.OleDbType.VarChar).Value = c_left(Adressart, 10)
                        dbCmd.Parameters.Add("@MitarbeiterNrErsteller", OleDb.OleDbType.Integer).Value = MitarbeiterNrErsteller
                        dbCmd.Parameters.Add("@Balkenfarbe", OleDb.OleDbType.Integer).Value = Balkenfarbe
                        dbCmd.Parameters.Add("@OLEntryID", OleDb.OleDbType.VarChar).Value = c_left(OLEntryID, 250)
                        cmdPars_AddDate(dbCmd, "LastUpdated", LastUpdated)
                        dbCmd.Parameters.Add("@GoogleUID", OleDb.OleDbType.VarChar).Value = c_left(GoogleUID, 250)
                        cmdPars_AddDate(dbCmd, "GoogleSyncTime", GoogleSyncTime)
                        dbCmd.Parameters.Add("@GoogleSyncMaster", OleDb.OleDbType.VarChar).Value = c_left(GoogleSyncMaster, 6)
                        dbCmd.Parameters.Add("@GoogleEditUrl", OleDb.OleDbType.LongVarChar).Value = GoogleEditUrl
                        dbCmd.Parameters.Add("@IsRecurring", OleDb.OleDbType.Boolean).Value = IsRecurring
                        dbCmd.Parameters.Add("@TransferStatus", OleDb.OleDbType.Integer).Value = TransferStatus
                        dbCmd.Parameters.Add("@KzOutlookNotSync", OleDb.OleDbType.Boolean).Value = KzOutlookNotSync
                        dbCmd.Parameters.Add("@ParentRecurringGUID", OleDb.OleDbType.VarChar).Value = c_left(ParentRecurringGUID, 36)
                        dbCmd.Parameters.Add("@LastUpdatedUser", OleDb.OleDbType.VarChar).Value = c_left(LastUpdatedUser, 50)
                        Try
                            dbConn.Open()
                            dbCmd.ExecuteScalar()
                            ' OleDb_GetAutoID receives the still-open connection, so it has to run
                            ' after the insert and before Close.
                            ID = OleDb_GetAutoID(dbConn)
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            ' State 0 is ConnectionState.Closed. The connection is closed only if
                            ' Open had succeeded, then the error is reported and False is
                            ' returned.
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function InsertMySQLKal() As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.InsertMySQL "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    ' Parameters are bound by their @ names here, so their order does not matter
                    ' to MySQL, unlike on the OleDb insert.
                    Dim sSQL As String = "INSERT INTO " & TableNameKal & " (`ParentID`, `MitarbeiterNr`, `VonDatum`, `VonZeit`, `BisDatum`, `BisZeit`, `Suchbegriff`, `Beschreibung`, `MeldeDatumZeit`, `ProjektID`, `Belegart`, `BelegNr`, `KzErledigt`, `KzAufgabe`, `MeldeDatum`, `MeldeZeit`, `AdressNr`, `Adressart`, `MitarbeiterNrErsteller`, `Balkenfarbe`, `OLEntryID`, `LastUpdated`, `GoogleUID`, `GoogleSyncTime`, `GoogleSyncMaster`, `GoogleEditUrl`, `IsRecurring`, `TransferStatus`, `KzOutlookNotSync`, `ParentRecurringGUID`, `LastUpdatedUser`) VALUES (@ParentID, @MitarbeiterNr, @VonDatum, @VonZeit, @BisDatum, @BisZeit, @Suchbegriff, @Beschreibung, @MeldeDatumZeit, @ProjektID, @Belegart, @BelegNr, @KzErledigt, @KzAufgabe, @MeldeDatum, @MeldeZeit, @AdressNr, @Adressart, @MitarbeiterNrErsteller, @Balkenfarbe, @OLEntryID, @LastUpdated, @GoogleUID, @GoogleSyncTime, @GoogleSyncMaster, @GoogleEditUrl, @IsRecurring, @TransferStatus, @KzOutlookNotSync, @ParentRecurringGUID, @LastUpdatedUser)"
                    ' The appended SELECT runs in the same batch on the same connection, so
                    ' LAST_INSERT_ID returns the key generated by this INSERT. ExecuteScalar
                    ' returns that value, and c_int turns, for example, 1234 into the new ID.
                    sSQL &= ";SELECT LAST_INSERT_ID();"
                    Using dbCmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        dbCmd.Parameters.AddWithValue("@ParentID", ParentID)
                        dbCmd.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                        cmdPars_AddDate(dbCmd, "VonDatum", VonDatum)
                        CmdPars_AddTime(dbCmd, "VonZeit", VonZeit)
                        cmdPars_AddDate(dbCmd, "BisDatum", BisDatum)
                        CmdPars_AddTime(dbCmd, "BisZeit", BisZeit)
                        dbCmd.Parameters.AddWithValue("@Suchbegriff", c_left(Suchbegriff, 50))
                        dbCmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmdPars_AddDate(dbCmd, "MeldeDatumZeit", MeldeDatumZeit)
                        dbCmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                        dbCmd.Parameters.AddWithValue("@Belegart", c_left(Belegart, 15))
                        dbCmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                        dbCmd.Parameters.AddWithValue("@KzErledigt", KzErledigt)
                        dbCmd.Parameters.AddWithValue("@KzAufgabe", KzAufgabe)
                        cmdPars_AddDate(dbCmd, "MeldeDatum", MeldeDatum)
                        cmdPars_AddDate(dbCmd, "MeldeZeit", MeldeZeit)
                        dbCmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                        dbCmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 10))
                        dbCmd.Parameters.AddWithValue("@MitarbeiterNrErsteller", MitarbeiterNrErsteller)
                        dbCmd.Parameters.AddWithValue("@Balkenfarbe", Balkenfarbe)
                        dbCmd.Parameters.AddWithValue("@OLEntryID", c_left(OLEntryID, 250))
                        cmdPars_AddDate(dbCmd, "LastUpdated", LastUpdated)
                        dbCmd.Parameters.AddWithValue("@GoogleUID", c_left(GoogleUID, 250))
                        cmdPars_AddDate(dbCmd, "GoogleSyncTime", GoogleSyncTime)
                        dbCmd.Parameters.AddWithValue("@GoogleSyncMaster", c_left(GoogleSyncMaster, 6))
                        dbCmd.Parameters.AddWithValue("@GoogleEditUrl", GoogleEditUrl)
                        dbCmd.Parameters.AddWithValue("@IsRecurring", IsRecurring)
                        dbCmd.Parameters.AddWithValue("@TransferStatus", TransferStatus)
                        dbCmd.Parameters.AddWithValue("@KzOutlookNotSync", KzOutlookNotSync)
                        dbCmd.Parameters.AddWithValue("@ParentRecurringGUID", c_left(ParentRecurringGUID, 36))
                        dbCmd.Parameters.AddWithValue("@LastUpdatedUser", c_left(LastUpdatedUser, 50))
                        Try
                            dbConn.Open()
                            ID = c_int(dbCmd.ExecuteScalar())
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Writes the sync properties to TableNameSync, choosing between insert and update. With ID 0
    ''' it inserts at once with whatever KalID holds. Otherwise it inserts a row linked with KalID =
    ''' ID when the Tab_eTermin_Sync built from ID reports NoMatch, and it updates in all other
    ''' cases.
    ''' </summary>
    Public Function SaveSync() As Boolean
        Dim sSource As String = "Function Tab_eTermin_Sync.SaveSync "
        Dim bReturn As Boolean = False
        Try
            If ID = 0 Then
                bReturn = InsertSync()
            Else
                ' Constructing this object runs its own lookup immediately. Only its NoMatch
                ' result is used here.
                Dim oSync As New Tab_eTermin_Sync(ID)
                If oSync.NoMatch Then
                    ' The new sync row has to point at this appointment, so ID is copied into
                    ' KalID before InsertSync sends it.
                    KalID = ID
                    bReturn = InsertSync()
                Else
                    ' UpdateSync selects its row by KalID, not by ID. This branch therefore
                    ' depends on KalID already holding the link, for example from a ReadData on
                    ' the joined row.
                    bReturn = UpdateSync()
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Inserts the six sync fields without reading a key back, because KalID is the only link to
    ''' the calendar row.
    ''' </summary>
    Public Function InsertSync() As Boolean
        Dim sSource As String = "Function Tab_eTermin_Sync.Insert "
        Dim bReturn As Boolean = False
        Try
            If dbAdressen.IsMySQL = True Then
                bReturn = InsertMySQLSync()
            Else
                bReturn = InsertAccessSync()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function InsertAccessSync() As Boolean
        Dim sSource As String = "Function Tab_eTermin_Sync.InsertAccess "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    ' Six ? placeholders are bound by position, so the parameters below follow
                    ' this column order.
                    Dim sSQL As String = "INSERT INTO " & TableNameSync & " ([KalID], [eTerminID], [eTerminCalID], [eTerminSyncTime], [eTerminSyncMaster], [eTerminExternalID]) VALUES (?, ?, ?, ?, ?, ?)"
                    Using dbCmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        dbCmd.Parameters.Add("@KalID", OleDb.OleDbType.Integer).Value = KalID
                        ' c_left cuts eTerminID and eTerminExternalID to 50 characters and
                        ' eTerminSyncMaster to 10, the same lengths the sync update uses.
                        dbCmd.Parameters.Add("@eTerminID", OleDb.OleDbType.VarChar).Value = c_left(eTerminID, 50)
                        dbCmd.Parameters.Add("@eTerminCalID", OleDb.OleDbType.Integer).Value = eTerminCalID
                        cmdPars_AddDate(dbCmd, "eTerminSyncTime", eTerminSyncTime)
                        dbCmd.Parameters.Add("@eTerminSyncMaster", OleDb.OleDbType.VarChar).Value = c_left(eTerminSyncMaster, 10)
                        dbCmd.Parameters.Add("@eTerminExternalID", OleDb.OleDbType.VarChar).Value = c_left(eTerminExternalID, 50)
                        Try
                            dbConn.Open()
                            ' ExecuteScalar only runs the statement here and its result is
                            ' ignored. Success means just that no exception occurred.
                            dbCmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function InsertMySQLSync() As Boolean
        Dim sSource As String = "Function Tab_eTermin_Sync.InsertMySQL "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    ' Named parameters are used, and no LAST_INSERT_ID is read because the sync
                    ' row is found through KalID.
                    Dim sSQL As String = "INSERT INTO " & TableNameSync & " (`KalID`, `eTerminID`, `eTerminCalID`, `eTerminSyncTime`, `eTerminSyncMaster`, `eTerminExternalID`) VALUES (@KalID, @eTerminID, @eTerminCalID, @eTerminSyncTime, @eTerminSyncMaster, @eTerminExternalID)"
                    Using dbCmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        dbCmd.Parameters.AddWithValue("@KalID", KalID)
                        dbCmd.Parameters.AddWithValue("@eTerminID", c_left(eTerminID, 50))
                        dbCmd.Parameters.AddWithValue("@eTerminCalID", eTerminCalID)
                        cmdPars_AddDate(dbCmd, "eTerminSyncTime", eTerminSyncTime)
                        dbCmd.Parameters.AddWithValue("@eTerminSyncMaster", c_left(eTerminSyncMaster, 10))
                        dbCmd.Parameters.AddWithValue("@eTerminExternalID", c_left(eTerminExternalID, 50))
                        Try
                            dbConn.Open()
                            dbCmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Overwrites all 31 calendar columns of the row whose key equals ID with the current
    ''' properties. The sync table is not touched, because UpdateSync handles it.
    ''' </summary>
    Public Function UpdateKal() As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.Update "
        Dim bReturn As Boolean = False
        Try
            If dbAdressen.IsMySQL = True Then
                bReturn = UpdateMySQLKal()
            Else
                bReturn = UpdateAccessKal()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function UpdateAccessKal() As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.Update "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    ' Only the property values are parameters, and ID is concatenated into the
                    ' WHERE clause as an integer. This keeps the parameter count at 31, matching
                    ' the placeholders.
                    Dim sSQL As String = "UPDATE " & TableNameKal & " SET " &
                        " [ParentID] = ?" &
                        ", [MitarbeiterNr] = ?" &
                        ", [VonDatum] = ?" &
                        ", [VonZeit] = ?" &
                        ", [BisDatum] = ?" &
                        ", [BisZeit] = ?" &
                        ", [Suchbegriff] = ?" &
                        ", [Beschreibung] = ?" &
                        ", [MeldeDatumZeit] = ?" &
                        ", [ProjektID] = ?" &
                        ", [Belegart] = ?" &
                        ", [BelegNr] = ?" &
                        ", [KzErledigt] = ?" &
                        ", [KzAufgabe] = ?" &
                        ", [MeldeDatum] = ?" &
                        ", [MeldeZeit] = ?" &
                        ", [AdressNr] = ?" &
                        ", [Adressart] = ?" &
                        ", [MitarbeiterNrErsteller] = ?" &
                        ", [Balkenfarbe] = ?" &
                        ", [OLEntryID] = ?" &
                        ", [LastUpdated] = ?" &
                        ", [GoogleUID] = ?" &
                        ", [GoogleSyncTime] = ?" &
                        ", [GoogleSyncMaster] = ?" &
                        ", [GoogleEditUrl] = ?" &
                        ", [IsRecurring] = ?" &
                        ", [TransferStatus] = ?" &
                        ", [KzOutlookNotSync] = ?" &
                        ", [ParentRecurringGUID] = ?" &
                        ", [LastUpdatedUser] = ? " &
                        " WHERE ID = " & ID
                    ' As in InsertAccessKal, the order of Parameters.Add must follow the SET list
                    ' because OleDb binds positionally.
                    Using dbCmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        dbCmd.Parameters.Add("@ParentID", OleDb.OleDbType.Integer).Value = ParentID
                        dbCmd.Parameters.Add("@MitarbeiterNr", OleDb.OleDbType.Integer).Value = MitarbeiterNr
                        cmdPars_AddDate(dbCmd, "VonDatum", VonDatum)
                        CmdPars_AddTime(dbCmd, "VonZeit", VonZeit)
                        cmdPars_AddDate(dbCmd, "BisDatum", BisDatum)
                        CmdPars_AddTime(dbCmd, "BisZeit", BisZeit)
                        dbCmd.Parameters.Add("@Suchbegriff", OleDb.OleDbType.VarChar).Value = c_left(Suchbegriff, 50)
                        dbCmd.Parameters.Add("@Beschreibung", OleDb.OleDbType.LongVarChar).Value = Beschreibung
                        cmdPars_AddDate(dbCmd, "MeldeDatumZeit", MeldeDatumZeit)
                        dbCmd.Parameters.Add("@ProjektID", OleDb.OleDbType.Integer).Value = ProjektID
                        dbCmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Belegart, 15)
                        dbCmd.Parameters.Add("@BelegNr", OleDb.OleDbType.Integer).Value = BelegNr
                        dbCmd.Parameters.Add("@KzErledigt", OleDb.OleDbType.Boolean).Value = KzErledigt
                        dbCmd.Parameters.Add("@KzAufgabe", OleDb.OleDbType.Boolean).Value = KzAufgabe
                        cmdPars_AddDate(dbCmd, "MeldeDatum", MeldeDatum)
                        cmdPars_AddDate(dbCmd, "MeldeZeit", MeldeZeit)
                        dbCmd.Parameters.Add("@AdressNr", OleDb.OleDbType.Integer).Value = AdressNr
                        dbCmd.Parameters.Add("@Adressart", OleDb.OleDbType.VarChar).Value = c_left(Adressart, 10)
                        dbCmd.Parameters.Add("@MitarbeiterNrErsteller", OleDb.OleDbType.Integer).Value = MitarbeiterNrErsteller
                        dbCmd.Parameters.Add("@Balkenfarbe", OleDb.OleDbType.Integer).Value = Balkenfarbe
                        dbCmd.Parameters.Add("@OLEntryID", OleDb.OleDbType.VarChar).Value = c_left(OLEntryID, 250)
                        cmdPars_AddDate(dbCmd, "LastUpdated", LastUpdated)
                        dbCmd.Parameters.Add("@GoogleUID", OleDb.OleDbType.VarChar).Value = c_left(GoogleUID, 250)
                        cmdPars_AddDate(dbCmd, "GoogleSyncTime", GoogleSyncTime)
                        dbCmd.Parameters.Add("@GoogleSyncMaster", OleDb.OleDbType.VarChar).Value = c_left(GoogleSyncMaster, 6)
                        dbCmd.Parameters.Add("@GoogleEditUrl", OleDb.OleDbType.LongVarChar).Value = GoogleEditUrl
                        dbCmd.Parameters.Add("@IsRecurring", OleDb.OleDbType.Boolean).Value = IsRecurring
                        dbCmd.Parameters.Add("@TransferStatus", OleDb.OleDbType.Integer).Value = TransferStatus
                        dbCmd.Parameters.Add("@KzOutlookNotSync", OleDb.OleDbType.Boolean).Value = KzOutlookNotSync
                        dbCmd.Parameters.Add("@ParentRecurringGUID", OleDb.OleDbType.VarChar).Value = c_left(ParentRecurringGUID, 36)
                        dbCmd.Parameters.Add("@LastUpdatedUser", OleDb.OleDbType.VarChar).Value = c_left(LastUpdatedUser, 50)
                        Try
                            dbConn.Open()
                            ' True is returned whenever the statement runs without an error, even
                            ' if no row had this ID, for example while ID is still 0.
                            dbCmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function UpdateMySQLKal() As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.Update "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    ' Uses the same SET list as the OleDb update but with named @ parameters, and
                    ' the WHERE clause takes the integer ID directly.
                    Dim sSQL As String = "UPDATE " & TableNameKal & " SET " &
                        " `ParentID`=@ParentID" &
                        ", `MitarbeiterNr`=@MitarbeiterNr" &
                        ", `VonDatum`=@VonDatum" &
                        ", `VonZeit`=@VonZeit" &
                        ", `BisDatum`=@BisDatum" &
                        ", `BisZeit`=@BisZeit" &
                        ", `Suchbegriff`=@Suchbegriff" &
                        ", `Beschreibung`=@Beschreibung" &
                        ", `MeldeDatumZeit`=@MeldeDatumZeit" &
                        ", `ProjektID`=@ProjektID" &
                        ", `Belegart`=@Belegart" &
                        ", `BelegNr`=@BelegNr" &
                        ", `KzErledigt`=@KzErledigt" &
                        ", `KzAufgabe`=@KzAufgabe" &
                        ", `MeldeDatum`=@MeldeDatum" &
                        ", `MeldeZeit`=@MeldeZeit" &
                        ", `AdressNr`=@AdressNr" &
                        ", `Adressart`=@Adressart" &
                        ", `MitarbeiterNrErsteller`=@MitarbeiterNrErsteller" &
                        ", `Balkenfarbe`=@Balkenfarbe" &
                        ", `OLEntryID`=@OLEntryID" &
                        ", `LastUpdated`=@LastUpdated" &
                        ", `GoogleUID`=@GoogleUID" &
                        ", `GoogleSyncTime`=@GoogleSyncTime" &
                        ", `GoogleSyncMaster`=@GoogleSyncMaster" &
                        ", `GoogleEditUrl`=@GoogleEditUrl" &
                        ", `IsRecurring`=@IsRecurring" &
                        ", `TransferStatus`=@TransferStatus" &
                        ", `KzOutlookNotSync`=@KzOutlookNotSync" &
                        ", `ParentRecurringGUID`=@ParentRecurringGUID" &
                        ", `LastUpdatedUser`=@LastUpdatedUser " &
                        " WHERE ID = " & ID
                    Using dbCmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        dbCmd.Parameters.AddWithValue("@ParentID", ParentID)
                        dbCmd.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                        cmdPars_AddDate(dbCmd, "VonDatum", VonDatum)
                        CmdPars_AddTime(dbCmd, "VonZeit", VonZeit)
                        cmdPars_AddDate(dbCmd, "BisDatum", BisDatum)
                        CmdPars_AddTime(dbCmd, "BisZeit", BisZeit)
                        dbCmd.Parameters.AddWithValue("@Suchbegriff", c_left(Suchbegriff, 50))
                        dbCmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmdPars_AddDate(dbCmd, "MeldeDatumZeit", MeldeDatumZeit)
                        dbCmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                        dbCmd.Parameters.AddWithValue("@Belegart", c_left(Belegart, 15))
                        dbCmd.Parameters.AddWithValue("@BelegNr", BelegNr)
                        dbCmd.Parameters.AddWithValue("@KzErledigt", KzErledigt)
                        dbCmd.Parameters.AddWithValue("@KzAufgabe", KzAufgabe)
                        cmdPars_AddDate(dbCmd, "MeldeDatum", MeldeDatum)
                        cmdPars_AddDate(dbCmd, "MeldeZeit", MeldeZeit)
                        dbCmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                        dbCmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 10))
                        dbCmd.Parameters.AddWithValue("@MitarbeiterNrErsteller", MitarbeiterNrErsteller)
                        dbCmd.Parameters.AddWithValue("@Balkenfarbe", Balkenfarbe)
                        dbCmd.Parameters.AddWithValue("@OLEntryID", c_left(OLEntryID, 250))
                        cmdPars_AddDate(dbCmd, "LastUpdated", LastUpdated)
                        dbCmd.Parameters.AddWithValue("@GoogleUID", c_left(GoogleUID, 250))
                        cmdPars_AddDate(dbCmd, "GoogleSyncTime", GoogleSyncTime)
                        dbCmd.Parameters.AddWithValue("@GoogleSyncMaster", c_left(GoogleSyncMaster, 6))
                        dbCmd.Parameters.AddWithValue("@GoogleEditUrl", GoogleEditUrl)
                        dbCmd.Parameters.AddWithValue("@IsRecurring", IsRecurring)
                        dbCmd.Parameters.AddWithValue("@TransferStatus", TransferStatus)
                        dbCmd.Parameters.AddWithValue("@KzOutlookNotSync", KzOutlookNotSync)
                        dbCmd.Parameters.AddWithValue("@ParentRecurringGUID", c_left(ParentRecurringGUID, 36))
                        dbCmd.Parameters.AddWithValue("@LastUpdatedUser", c_left(LastUpdatedUser, 50))
                        Try
                            dbConn.Open()
                            dbCmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    ''' <summary>
    ''' Updates the sync row selected by KalID with the five other sync fields. KalID itself is
    ''' never changed by an update.
    ''' </summary>
    Public Function UpdateSync() As Boolean
        Dim sSource As String = "Function Tab_eTermin_Sync.Update "
        Dim bReturn As Boolean = False
        Try
            If dbAdressen.IsMySQL = True Then
                bReturn = UpdateMySQLSync()
            Else
                bReturn = UpdateAccessSync()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function UpdateAccessSync() As Boolean
        Dim sSource As String = "Function Tab_eTermin_Sync.Update "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As OleDb.OleDbConnection = dbAdressen.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    ' Five positional placeholders are followed by a literal KalID in the WHERE
                    ' clause, so the parameter count stays at five.
                    Dim sSQL As String = "UPDATE " & TableNameSync & " SET " &
                        " [eTerminID] = ?" &
                        ", [eTerminCalID] = ?" &
                        ", [eTerminSyncTime] = ?" &
                        ", [eTerminSyncMaster] = ?" &
                        ", [eTerminExternalID] = ? " &
                        " WHERE KalID = " & KalID
                    Using dbCmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        dbCmd.Parameters.Add("@eTerminID", OleDb.OleDbType.VarChar).Value = c_left(eTerminID, 50)
                        dbCmd.Parameters.Add("@eTerminCalID", OleDb.OleDbType.Integer).Value = eTerminCalID
                        cmdPars_AddDate(dbCmd, "eTerminSyncTime", eTerminSyncTime)
                        dbCmd.Parameters.Add("@eTerminSyncMaster", OleDb.OleDbType.VarChar).Value = c_left(eTerminSyncMaster, 10)
                        dbCmd.Parameters.Add("@eTerminExternalID", OleDb.OleDbType.VarChar).Value = c_left(eTerminExternalID, 50)
                        Try
                            dbConn.Open()
                            dbCmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function UpdateMySQLSync() As Boolean
        Dim sSource As String = "Function Tab_eTermin_Sync.Update "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    ' Named-parameter form of the same update. With KalID 0 it targets rows whose
                    ' KalID is 0, and it still returns True when nothing matches.
                    Dim sSQL As String = "UPDATE " & TableNameSync & " SET " &
                        " `eTerminID`=@eTerminID" &
                        ", `eTerminCalID`=@eTerminCalID" &
                        ", `eTerminSyncTime`=@eTerminSyncTime" &
                        ", `eTerminSyncMaster`=@eTerminSyncMaster" &
                        ", `eTerminExternalID`=@eTerminExternalID" &
                        " WHERE KalID = " & KalID
                    Using dbCmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        dbCmd.Parameters.AddWithValue("@eTerminID", c_left(eTerminID, 50))
                        dbCmd.Parameters.AddWithValue("@eTerminCalID", eTerminCalID)
                        cmdPars_AddDate(dbCmd, "eTerminSyncTime", eTerminSyncTime)
                        dbCmd.Parameters.AddWithValue("@eTerminSyncMaster", c_left(eTerminSyncMaster, 10))
                        dbCmd.Parameters.AddWithValue("@eTerminExternalID", c_left(eTerminExternalID, 50))
                        Try
                            dbConn.Open()
                            dbCmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Deletes calendar rows matching a raw SQL condition, which SQL_GetDelStr combines with
    ''' TableNameKal. The backend choice and the connections come from dbSet here, not from
    ''' dbAdressen. Only TableNameKal is handed over, so this call does not delete rows from
    ''' TableNameSync.
    ''' </summary>
    Function DeleteByFilterKal(ByVal sFilter As String) As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.DeleteByFilter "
        Dim bReturn As Boolean = False
        Try

            If dbSet.IsMySQL = True Then
                bReturn = DeleteByFilterMySQLKal(sFilter)
            Else
                bReturn = DeleteByFilterAccessKal(sFilter)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function

    Private Function DeleteByFilterAccessKal(ByVal sFilter As String) As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.DeleteByFilterMySQL "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As OleDb.OleDbConnection = dbSet.getConnOleDB()
                If Not (IsNothing(dbConn)) Then
                    Dim sSQL As String
                    ' The statement carries no parameters, so every value must already be inside
                    ' sFilter as SQL text, quoted as the string constructor does it.
                    sSQL = SQL_GetDelStr(TableNameKal, sFilter)
                    Using dbCmd As New OleDb.OleDbCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()
                            ' Success is reported whenever no exception occurs, however many rows
                            ' were deleted, including none.
                            dbCmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function
    Private Function DeleteByFilterMySQLKal(ByVal sFilter As String) As Boolean
        Dim sSource As String = "Function Tab_KalenderTermine.DeleteByFilterAccess "
        Dim bReturn As Boolean = False
        Try
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL()
                If Not (IsNothing(dbConn)) Then
                    Dim sSQL As String
                    sSQL = SQL_GetDelStr(TableNameKal, sFilter)

                    Using dbCmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, dbConn)
                        Try
                            dbConn.Open()
                            dbCmd.ExecuteScalar()
                            dbConn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then
                                dbConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Builds the SELECT text for the readers from the joined tables, an optional WHERE, an
    ''' optional ORDER BY and an optional Limit and Offset. The readers in this class pass an empty
    ''' field list and 0 for both limit values.
    ''' </summary>
    Private Function SQL_getSelectStr(ByVal sFilter As String, ByVal sOrderBy As String,
                                      Optional ByVal sFelder As String = "",
                                      Optional iLimit As Integer = 0, Optional iOffset As Integer = 0) As String

        Dim sSQL As String = ""
        Try
            'Assemble SQL Command
            If Len(sFelder) <> 0 Then
                ' The tables are named literally here, so changing TableNameKal or TableNameSync
                ' has no effect on reads.
                sSQL = "SELECT " & sFelder & " FROM kalendertermine  Left Join etermin_sync ON kalendertermine.ID = etermin_sync.KalID"
            Else
                ' Both tables are selected with *, so each row carries the calendar columns
                ' followed by the sync columns. A calendar row without a sync row still appears,
                ' with NULL sync columns.
                sSQL = "SELECT kalendertermine.*, etermin_sync.* FROM kalendertermine  Left Join etermin_sync ON kalendertermine.ID = etermin_sync.KalID"
            End If

            If Len(sFilter) <> 0 Then
                'Replace * with Wildcard %
                If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                sSQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                ' The ORDER BY text is appended unchanged and without checks, just like the
                ' filter.
                sSQL &= " ORDER BY " & sOrderBy
            End If

            ' Limit is added only for a positive iLimit, and Offset only together with it. iLimit
            ' 20 with iOffset 40 yields Limit 20 Offset 40, while iOffset 40 on its own is
            ' ignored.
            If iLimit > 0 Then
                sSQL &= " Limit " & iLimit
                If iOffset > 0 Then
                    sSQL &= " Offset " & iOffset
                End If
            End If

        Catch ex As Exception
        End Try
        Return sSQL
    End Function


End Class
