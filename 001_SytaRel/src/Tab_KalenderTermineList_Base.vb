''' <summary>
''' Loads rows of the KalenderTermine table into a list of Tab_KalenderTermine objects. The
''' filtering constructor initializes the ADRESSEN database group and calls Fill, which picks the
''' MySQL or Access path from dbAdressen. Each path builds a SELECT from the given WHERE and ORDER
''' BY text. Its _U method then runs the query over the group's connection and copies each row field
''' by field into a new item. Errors go to msgError instead of being thrown, and they show as a
''' false result.
''' </summary>
Public MustInherit Class Tab_KalenderTermineList_Base
    ''' <summary>
    ''' Database group handed to DB_Check_Init; property initializers run before the constructor
    ''' bodies, so both constructors see this value.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' True only after the last Fill ran its query successfully; each Fill sets it false first, so
    ''' a failed load reads false.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Receives one item per result row; Fill clears it first, while calling Fill_MySQL_U or
    ''' Fill_Access_U directly appends to what is already there.
    ''' </summary>
    Public Property Items As New List(Of Tab_KalenderTermine)

    ''' <summary>
    ''' Only prepares the database group; Items stays empty until Fill is called.
    ''' </summary>
    Public Sub New()
        Dim FuncName As String = "Sub Tab_KalenderTermineList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub
    ''' <summary>
    ''' Loads immediately; a failure reaches the caller only as OK being false, since msgError
    ''' handles the exception here.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim FuncName As String = "Sub Tab_KalenderTermineList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the SQL dialect by the backend of dbAdressen: MySQL quotes column names with
    ''' backticks, Access with brackets.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim FuncName As String = "Function Tab_KalenderTermineList.Fill "
        Dim bRet As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim FuncName As String = "Function Tab_KalenderTermineList.Fill " & sFilter
        Dim bRet As Boolean = False
        Try
            ' Reset before querying, so after a failure OK is false and Items holds no rows from
            ' an earlier load.
            OK = False
            Items.Clear()
            Dim SQL = "SELECT `ID`, `ParentID`, `GUID`, `MitarbeiterNr`, `KzMitarbeiterFix`, `VonDatum`, `VonZeit`, `BisDatum`, `BisZeit`, `Suchbegriff`, `Beschreibung`, `MeldeDatumZeit`, `Belegart`, `BelegNr`, `KzErledigt`, `KzAufgabe`, `MeldeDatum`, `MeldeZeit`, `AdressNr`, `Adressart`, `AdressMatchcode`, `Balkenfarbe`, `LastUpdated`, `GoogleUID`, `GoogleSyncTime`, `GoogleSyncMaster`, `GoogleEditUrl`, `KzOutlookNotSync`, `ProjektID`, `MitarbeiterNrErsteller`, `OLEntryID`, `IsRecurring`, `TransferStatus`, `ParentRecurringGUID`, `LastUpdatedUser` " &
                      " FROM KalenderTermine "
            ' sFilter is appended as raw SQL after WHERE, so callers must pass valid, already
            ' escaped conditions; an empty filter loads the whole table, and "MitarbeiterNr = 5"
            ' gives "... FROM KalenderTermine WHERE MitarbeiterNr = 5".
            If c_len(sFilter) Then SQL &= " WHERE " & sFilter
            ' Len gives a number used as a condition: any non-zero length counts as True, and an
            ' empty order string adds no ORDER BY.
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy
            bRet = Fill_MySQL_U(SQL)
            OK = bRet

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Runs a complete SELECT on the MySQL connection and appends one item per row to Items. It
    ''' returns false when there is no connection or DT_FromSQL_MySQL reports failure, and it leaves
    ''' OK unchanged.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim FuncName As String = "Function Tab_KalenderTermineList.Fill_U "
        Dim bRet As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            ' Without a connection the query is skipped and false is returned with no error
            ' message.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "KalenderTermine") Then
                    ' Every column read below must be in the result; a missing column throws
                    ' inside the loop, which stops it, keeps the items added so far and returns
                    ' false.
                    For Each row As Object In dt.Rows
                        Dim curTab As New Tab_KalenderTermine
                        curTab.ID = c_int(row("ID"))
                        curTab.ParentID = c_int(row("ParentID"))
                        curTab.GUID = c_str(row("GUID"))
                        curTab.MitarbeiterNr = c_int(row("MitarbeiterNr"))
                        curTab.KzMitarbeiterFix = c_bool(row("KzMitarbeiterFix"))
                        curTab.VonDatum = c_Date(row("VonDatum"))
                        ' Times go through col_Time with the row and the column name, while the
                        ' Access path applies c_Time to the raw value.
                        curTab.VonZeit = col_Time(row, "VonZeit")
                        curTab.BisDatum = c_Date(row("BisDatum"))
                        curTab.BisZeit = col_Time(row, "BisZeit")
                        curTab.Suchbegriff = c_str(row("Suchbegriff"))
                        curTab.Beschreibung = c_str(row("Beschreibung"))
                        curTab.MeldeDatumZeit = c_Date(row("MeldeDatumZeit"))
                        curTab.Belegart = c_str(row("Belegart"))
                        curTab.BelegNr = c_int(row("BelegNr"))
                        curTab.KzErledigt = c_bool(row("KzErledigt"))
                        curTab.KzAufgabe = c_bool(row("KzAufgabe"))
                        curTab.MeldeDatum = c_Date(row("MeldeDatum"))
                        curTab.MeldeZeit = c_Date(row("MeldeZeit"))
                        curTab.AdressNr = c_int(row("AdressNr"))
                        curTab.Adressart = c_str(row("Adressart"))
                        curTab.AdressMatchcode = c_str(row("AdressMatchcode"))
                        curTab.Balkenfarbe = c_int(row("Balkenfarbe"))
                        curTab.LastUpdated = c_Date(row("LastUpdated"))
                        curTab.GoogleUID = c_str(row("GoogleUID"))
                        curTab.GoogleSyncTime = c_Date(row("GoogleSyncTime"))
                        curTab.GoogleSyncMaster = c_str(row("GoogleSyncMaster"))
                        curTab.GoogleEditUrl = c_str(row("GoogleEditUrl"))
                        curTab.KzOutlookNotSync = c_bool(row("KzOutlookNotSync"))
                        ' Read too, so that Update on an item keeps them (the Google sync updates items).
                        curTab.ProjektID = c_int(row("ProjektID")) : curTab.MitarbeiterNrErsteller = c_int(row("MitarbeiterNrErsteller"))
                        curTab.OLEntryID = c_str(row("OLEntryID")) : curTab.IsRecurring = c_bool(row("IsRecurring"))
                        curTab.TransferStatus = c_int(row("TransferStatus")) : curTab.ParentRecurringGUID = c_str(row("ParentRecurringGUID"))
                        curTab.LastUpdatedUser = c_str(row("LastUpdatedUser"))
                        Items.Add(curTab)
                    Next
                    ' Set only after all rows are copied, so an empty result still returns true
                    ' with no items.
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim FuncName As String = "Function Tab_KalenderTermineList.Fill_Access " & sFilter
        Dim bRet As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' The Access query lists columns only up to KzOutlookNotSync, so ProjektID,
            ' MitarbeiterNrErsteller, OLEntryID, IsRecurring, TransferStatus, ParentRecurringGUID
            ' and LastUpdatedUser keep the values the item's constructor gives them.
            Dim SQL = "SELECT [ID], [ParentID], [GUID], [MitarbeiterNr], [KzMitarbeiterFix], [VonDatum], [VonZeit], [BisDatum], [BisZeit], [Suchbegriff], [Beschreibung], [MeldeDatumZeit], [Belegart], [BelegNr], [KzErledigt], [KzAufgabe], [MeldeDatum], [MeldeZeit], [AdressNr], [Adressart], [AdressMatchcode], [Balkenfarbe], [LastUpdated], [GoogleUID], [GoogleSyncTime], [GoogleSyncMaster], [GoogleEditUrl], [KzOutlookNotSync] " &
                      " FROM KalenderTermine "
            If c_len(sFilter) Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy
            bRet = Fill_Access_U(SQL)
            OK = bRet

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Access counterpart of Fill_MySQL_U over the OleDb connection, with the same return rules and
    ''' the same appending to Items.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim FuncName As String = "Function Tab_KalenderTermineList.Fill_Access_U "
        Dim bRet As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As OleDb.OleDbConnection = dbAdressen.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "KalenderTermine") Then
                    For Each row As Object In dt.Rows
                        Dim curTab As New Tab_KalenderTermine
                        curTab.ID = c_int(row("ID"))
                        curTab.ParentID = c_int(row("ParentID"))
                        curTab.GUID = c_str(row("GUID"))
                        curTab.MitarbeiterNr = c_int(row("MitarbeiterNr"))
                        curTab.KzMitarbeiterFix = c_bool(row("KzMitarbeiterFix"))
                        curTab.VonDatum = c_Date(row("VonDatum"))
                        curTab.VonZeit = c_Time(row("VonZeit")).Value
                        curTab.BisDatum = c_Date(row("BisDatum"))
                        curTab.BisZeit = c_Time(row("BisZeit")).Value
                        curTab.Suchbegriff = c_str(row("Suchbegriff"))
                        curTab.Beschreibung = c_str(row("Beschreibung"))
                        curTab.MeldeDatumZeit = c_Date(row("MeldeDatumZeit"))
                        curTab.Belegart = c_str(row("Belegart"))
                        curTab.BelegNr = c_int(row("BelegNr"))
                        curTab.KzErledigt = c_bool(row("KzErledigt"))
                        curTab.KzAufgabe = c_bool(row("KzAufgabe"))
                        curTab.MeldeDatum = c_Date(row("MeldeDatum"))
                        curTab.MeldeZeit = c_Date(row("MeldeZeit"))
                        curTab.AdressNr = c_int(row("AdressNr"))
                        curTab.Adressart = c_str(row("Adressart"))
                        curTab.AdressMatchcode = c_str(row("AdressMatchcode"))
                        curTab.Balkenfarbe = c_int(row("Balkenfarbe"))
                        curTab.LastUpdated = c_Date(row("LastUpdated"))
                        curTab.GoogleUID = c_str(row("GoogleUID"))
                        curTab.GoogleSyncTime = c_Date(row("GoogleSyncTime"))
                        curTab.GoogleSyncMaster = c_str(row("GoogleSyncMaster"))
                        curTab.GoogleEditUrl = c_str(row("GoogleEditUrl"))
                        curTab.KzOutlookNotSync = c_bool(row("KzOutlookNotSync"))
                        Items.Add(curTab)
                    Next
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
End Class
