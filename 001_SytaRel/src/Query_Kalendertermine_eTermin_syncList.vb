''' <summary>
''' Loads calendar appointments, each joined with its eTermin sync record, into a list of
''' Query_Kalendertermine_eTermin_sync objects. The constructor fixes the database group,
''' initialises it and calls Fill. Fill picks the MySQL or Access path from dbAdressen. Each private
''' path clears Items, builds the SELECT with SQL_getSelectStr and hands it to the matching public
''' *_U method, which reads a DataTable and maps every row onto a new item. OK holds the result of
''' the last private fill, and exceptions are passed to msgError instead of being rethrown.
''' </summary>
Public Class Query_Kalendertermine_eTermin_syncList

    Public Property DBGrp As String ' Datenbank-Gruppe
    ''' <summary>
    ''' True only after Fill_MySQL or Fill_Access succeeded. It is reset to False at the start of
    ''' each of those calls, so a failed refill never leaves a stale True.
    ''' </summary>
    Public Property OK As Boolean
    ''' <summary>
    ''' Created empty in the constructor, so it is never Nothing even when initialisation or loading
    ''' fails.
    ''' </summary>
    Public Property Items As List(Of Query_Kalendertermine_eTermin_sync)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")

        ' The group must be set before DB_Check_Init, which receives it as its argument.
        _DBGrp = "ADRESSEN"
        _OK = False
        _Items = New List(Of Query_Kalendertermine_eTermin_sync)

        Try

            ' Initialisation has to run before Fill, because Fill relies on dbAdressen for both
            ' the backend check and the connection.
            Call DB_Check_Init(_DBGrp)

            ' The return value of Fill is ignored here, so callers must check OK to see whether
            ' loading worked.
            Call Fill(sFilter, sOrderBy)

        Catch ex As Exception
            ' An exception in the constructor still yields an object, with an empty Items list and
            ' OK = False.
            msgError(ex, "")
        End Try

    End Sub

    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Fill = False
        Try

            ' Only the backend decides which path runs. Both paths build the same SELECT text and
            ' differ only in the connection type and the row-reading helper.
            If dbAdressen.IsMySQL() Then
                Fill = Me.Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Me.Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Fill_MySQL = False

        Try

            ' Resetting OK and clearing Items first makes each Fill a full replacement rather than
            ' an append.
            OK = False

            Me.Items.Clear()

            Dim SQL = SQL_getSelectStr(sFilter:=sFilter, sOrderBy:=sOrderBy)

            ' The result of the row mapping becomes both the return value and OK.
            Fill_MySQL = fill_mysql_u(SQL)
            OK = Fill_MySQL

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' Can also be called directly with custom SQL. It then neither clears Items nor touches OK, so
    ''' rows are appended to whatever is already loaded.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean

        Fill_MySQL_U = False

        Try

            Dim tb As New DataTable
            Dim conn = dbAdressen.getConnMySQL()
            ' If no connection is available the method returns False and Items stays unchanged.
            If Not IsNothing(conn) Then

                If DT_FromSQL_MySQL(conn, tb, SQL, "KalenderTermine") Then
                    ' A query that returns zero rows still reaches the True below, so success
                    ' means the query ran, not that rows were found.
                    For Each row In tb.Rows
                        Dim it1 As New Query_Kalendertermine_eTermin_sync
                        it1.ID = c_int(row.Item("ID"))
                        it1.ParentID = c_int(row.Item("ParentID"))
                        it1.GUID = c_str(row.Item("GUID"))
                        it1.MitarbeiterNr = c_int(row.Item("MitarbeiterNr"))
                        it1.VonDatum = c_Date(row.Item("VonDatum"))
                        ' Time columns are read through col_Time with the row and column name,
                        ' while the Access path passes the raw value to c_Time.
                        it1.VonZeit = col_Time(row, "VonZeit")
                        it1.BisDatum = c_Date(row.Item("BisDatum"))
                        it1.BisZeit = col_Time(row, "BisZeit")
                        it1.Suchbegriff = c_str(row.Item("Suchbegriff"))
                        it1.Beschreibung = c_str(row.Item("Beschreibung"))
                        it1.MeldeDatumZeit = c_Date(row.Item("MeldeDatumZeit"))
                        it1.ProjektID = c_int(row.Item("ProjektID"))
                        it1.Belegart = c_str(row.Item("Belegart"))
                        it1.BelegNr = c_int(row.Item("BelegNr"))
                        it1.KzErledigt = c_bool(row.Item("KzErledigt"))
                        it1.KzAufgabe = c_bool(row.Item("KzAufgabe"))
                        it1.MeldeDatum = c_Date(row.Item("MeldeDatum"))
                        it1.MeldeZeit = c_Date(row.Item("MeldeZeit"))
                        it1.AdressNr = c_int(row.Item("AdressNr"))
                        it1.Adressart = c_str(row.Item("Adressart"))
                        it1.MitarbeiterNrErsteller = c_int(row.Item("MitarbeiterNrErsteller"))
                        it1.Balkenfarbe = c_int(row.Item("Balkenfarbe"))
                        it1.OLEntryID = c_str(row.Item("OLEntryID"))
                        it1.LastUpdated = c_Date(row.Item("LastUpdated"))
                        it1.GoogleUID = c_str(row.Item("GoogleUID"))
                        it1.GoogleSyncTime = c_Date(row.Item("GoogleSyncTime"))
                        it1.GoogleSyncMaster = c_str(row.Item("GoogleSyncMaster"))
                        it1.GoogleEditUrl = c_str(row.Item("GoogleEditUrl"))
                        it1.IsRecurring = c_bool(row.Item("IsRecurring"))
                        it1.TransferStatus = c_int(row.Item("TransferStatus"))
                        it1.KzOutlookNotSync = c_bool(row.Item("KzOutlookNotSync"))
                        it1.ParentRecurringGUID = c_str(row.Item("ParentRecurringGUID"))
                        it1.LastUpdatedUser = c_str(row.Item("LastUpdatedUser"))
                        it1.KalID = c_int(row.Item("KalID"))
                        it1.eTerminID = c_str(row.Item("eTerminID"))
                        it1.eTerminCalID = c_int(row.Item("eTerminCalID"))
                        it1.eTerminSyncTime = c_Date(row.Item("eTerminSyncTime"))
                        it1.eTerminSyncMaster = c_str(row.Item("eTerminSyncMaster"))
                        it1.eTerminExternalID = c_str(row.Item("eTerminExternalID"))

                        Me.Items.Add(it1)
                    Next
                    ' Set only after every row has been mapped. An exception during mapping leaves
                    ' False, but any items added before the failure remain in Items.
                    Fill_MySQL_U = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Fill_Access = False

        Try

            OK = False

            Me.Items.Clear()

            Dim SQL = SQL_getSelectStr(sFilter:=sFilter, sOrderBy:=sOrderBy)

            ' Same flow as the MySQL path: the mapping result sets both the return value and OK.
            Fill_Access = fill_access_u(SQL)
            OK = Fill_Access

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    Public Function Fill_Access_U(SQL As String) As Boolean

        Fill_Access_U = False

        Try

            Dim tb As New DataTable
            ' Uses the OleDb connection from dbAdressen. A missing connection returns False
            ' without reporting an error.
            Dim conn = dbAdressen.getConnOleDB()
            If Not IsNothing(conn) Then

                If DT_FromSQL_Access(conn, tb, SQL, "KalenderTermine") Then
                    For Each row In tb.Rows
                        Dim it1 As New Query_Kalendertermine_eTermin_sync
                        it1.ID = c_int(row.Item("ID"))
                        it1.ParentID = c_int(row.Item("ParentID"))
                        it1.GUID = c_str(row.Item("GUID"))
                        it1.MitarbeiterNr = c_int(row.Item("MitarbeiterNr"))
                        it1.VonDatum = c_Date(row.Item("VonDatum"))
                        it1.VonZeit = c_Time(row.Item("VonZeit"))
                        it1.BisDatum = c_Date(row.Item("BisDatum"))
                        it1.BisZeit = c_Time(row.Item("BisZeit"))
                        it1.Suchbegriff = c_str(row.Item("Suchbegriff"))
                        it1.Beschreibung = c_str(row.Item("Beschreibung"))
                        it1.MeldeDatumZeit = c_Date(row.Item("MeldeDatumZeit"))
                        it1.ProjektID = c_int(row.Item("ProjektID"))
                        it1.Belegart = c_str(row.Item("Belegart"))
                        it1.BelegNr = c_int(row.Item("BelegNr"))
                        it1.KzErledigt = c_bool(row.Item("KzErledigt"))
                        it1.KzAufgabe = c_bool(row.Item("KzAufgabe"))
                        it1.MeldeDatum = c_Date(row.Item("MeldeDatum"))
                        it1.MeldeZeit = c_Date(row.Item("MeldeZeit"))
                        it1.AdressNr = c_int(row.Item("AdressNr"))
                        it1.Adressart = c_str(row.Item("Adressart"))
                        it1.MitarbeiterNrErsteller = c_int(row.Item("MitarbeiterNrErsteller"))
                        it1.Balkenfarbe = c_int(row.Item("Balkenfarbe"))
                        it1.OLEntryID = c_str(row.Item("OLEntryID"))
                        it1.LastUpdated = c_Date(row.Item("LastUpdated"))
                        it1.GoogleUID = c_str(row.Item("GoogleUID"))
                        it1.GoogleSyncTime = c_Date(row.Item("GoogleSyncTime"))
                        it1.GoogleSyncMaster = c_str(row.Item("GoogleSyncMaster"))
                        it1.GoogleEditUrl = c_str(row.Item("GoogleEditUrl"))
                        it1.IsRecurring = c_bool(row.Item("IsRecurring"))
                        it1.TransferStatus = c_int(row.Item("TransferStatus"))
                        it1.KzOutlookNotSync = c_bool(row.Item("KzOutlookNotSync"))
                        it1.ParentRecurringGUID = c_str(row.Item("ParentRecurringGUID"))
                        it1.LastUpdatedUser = c_str(row.Item("LastUpdatedUser"))
                        it1.KalID = c_int(row.Item("KalID"))
                        it1.eTerminID = c_str(row.Item("eTerminID"))
                        it1.eTerminCalID = c_int(row.Item("eTerminCalID"))
                        it1.eTerminSyncTime = c_Date(row.Item("eTerminSyncTime"))
                        it1.eTerminSyncMaster = c_str(row.Item("eTerminSyncMaster"))
                        ' This column is read through col_Str with the row and column name, unlike
                        ' the c_str calls used for the other text columns in this path.
                        it1.eTerminExternalID = col_Str(row, "eTerminExternalID")

                        Me.Items.Add(it1)
                    Next
                    Fill_Access_U = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' erzeugt sql-select für tabelle XYZ (access, mysql sind kompatibel)
    ''' </summary>
    Private Function SQL_getSelectStr(sFilter As String, sOrderBy As String, Optional sFelder As String = "", Optional iLimit As Integer = 0, Optional iOffset As Integer = 0) As String

        SQL_getSelectStr = ""

        Try

            If Len(sFelder) = 0 Then

                SQL_getSelectStr = "SELECT kalendertermine.*, etermin_sync.* FROM kalendertermine  Left Join etermin_sync ON kalendertermine.ID = etermin_sync.KalID"
            Else
                SQL_getSelectStr = "SELECT " & sFelder & " FROM kalendertermine  Left Join etermin_sync ON kalendertermine.ID = etermin_sync.KalID"
            End If
            If Len(sFilter) > 0 Then
                ' Every "*" in the filter becomes "%", so a filter such as Suchbegriff LIKE 'Mei*'
                ' is sent as Suchbegriff LIKE 'Mei%'. An asterisk meant literally is converted
                ' too.
                sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                ' The filter and order texts are inserted as given, so they must already be valid
                ' SQL for the active backend.
                SQL_getSelectStr = SQL_getSelectStr & " WHERE " & sFilter
            End If
            If Len(sOrderBy) > 0 Then
                SQL_getSelectStr = SQL_getSelectStr & " ORDER BY " & sOrderBy
            End If
            ' Limit and offset are added only when iLimit > 0. For example, iLimit 10 with iOffset
            ' 20 appends " Limit 10 Offset 20", but iOffset alone is dropped.
            If iLimit > 0 Then
                SQL_getSelectStr = SQL_getSelectStr & " Limit " & iLimit
                If iOffset > 0 Then
                    SQL_getSelectStr = SQL_getSelectStr & " Offset " & iOffset
                End If
            End If

        Catch ex As Exception
        End Try

    End Function

End Class
