Option Compare Text

''' <summary>
''' Base class that loads status-processing history records for one document type into Items,
''' reading from MySQL or, via OleDb, from Access depending on the database chosen in Init.
''' </summary>
Public MustInherit Class Tab_AuftragStatusAbarbeitungHisList_Base
    Public Property Belegart As String = ""
    Public Property dbBeleg As DB

    ''' <summary>
    ''' Suffix appended to Belegart to form TableName, so "Auftrag" gives the table
    ''' AuftragStatusAbarbeitungHis.
    ''' </summary>
    Public Property Zus As String = "StatusAbarbeitungHis"
    Public Property DBGrp As String = ""
    Public Property TableName As String = ""
    ''' <summary>
    ''' Set to False at the start of each Fill_MySQL or Fill_Access call, and set to True only when
    ''' the load succeeded.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_AuftragStatusAbarbeitungHis)

    ''' <summary>
    ''' Init must run before Fill because Fill needs dbBeleg and TableName. Exceptions are reported
    ''' through msgError rather than rethrown, so the object can still be constructed with an empty
    ''' Items list.
    ''' </summary>
    Public Sub New(sBelegart As String, sFilter As String, Optional sOrderBy As String = "")
        Dim PROC As String = "Sub Tab_AuftragStatusAbarbeitungHisList_Base.new " & sFilter
        Try

            Me.Init(sBelegart)
            Me.Fill(sFilter, sOrderBy)

        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
    End Sub

    Public Sub Init(sBelegart As String)
        Dim PROC As String = "Sub Tab_AuftragList_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            ' TableName is built before the Select Case, so even an unrecognised Belegart gets a
            ' table name.
            Me.TableName = Me.Belegart & Me.Zus
            ' "Auftrag" uses group "Auftrag" with dbAuftrag, and "WaBericht" uses group "Wartung"
            ' with dbWartung. Any other value leaves DBGrp and dbBeleg as they were; if dbBeleg is
            ' still Nothing, Fill reports the resulting exception and returns False.
            Select Case sBelegart
                Case "Auftrag"
                    Me.DBGrp = "Auftrag"
                    DB_Check_Init(Me.DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    Me.DBGrp = "Wartung"
                    DB_Check_Init(Me.DBGrp)
                    dbBeleg = dbWartung
                Case Else
            End Select


        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
    End Sub

    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim PROC As String = "Function Tab_AuftragStatusAbarbeitungHisList_Base.Fill "
        Dim bOK As Boolean = False
        Try
            ' Both branches select the same nine columns and differ only in identifier quoting and
            ' the driver used.
            If dbBeleg.IsMySQL Then
                bOK = Fill_MySQL(sFilter, sOrderBy)
            Else
                bOK = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return bOK
    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim PROC As String = "Function Tab_AuftragStatusAbarbeitungHisList.Fill " & sFilter
        Dim bOK As Boolean = False
        Try
            ' Resetting OK and clearing Items first means a failed refill leaves an empty list
            ' with OK False, not stale rows.
            Me.OK = False
            Me.Items.Clear()
            ' Backticks quote identifiers for MySQL.
            Dim SQL = "SELECT `GUID`, `Nr`, `Status`, `StatusU`, `StatusDatumZeit`, `Sachbearbeiter`, `StatusBemerkungen`, `Wiedervorlage`, `Kategorie` " &
                        " FROM " & Me.TableName
            ' sFilter is inserted verbatim after WHERE and must already be a valid SQL condition.
            ' For example, "Nr = 5" with Belegart "Auftrag" gives "... FROM
            ' AuftragStatusAbarbeitungHis WHERE Nr = 5". An empty filter selects every row.
            If c_len(sFilter) <> 0 Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            bOK = Me.Fill_MySQL_U(SQL)
            Me.OK = bOK


        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return bOK
    End Function

    ''' <summary>
    ''' Runs any given SQL and appends the results to Items without clearing the list or touching
    ''' OK. The result set must contain all nine column names, or the row lookup throws; the method
    ''' then returns False after adding only the rows read so far.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim PROC As String = "Function Tab_AuftragStatusAbarbeitungHisList.Fill_U "
        Dim bOK As Boolean = False
        Try
            Dim oTable As New DataTable
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = Me.dbBeleg.getConnMySQL()
            ' Without a connection the method returns False and adds nothing.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, oTable, SQL, Me.TableName) Then
                    For Each row In oTable.Rows
                        ' Each record is given the list's Belegart, so it refers to the same
                        ' document type.
                        Dim oTab As New Tab_AuftragStatusAbarbeitungHis(Me.Belegart)
                        oTab.GUID = c_str(row("GUID"))
                        oTab.Nr = c_int(row("Nr"))
                        oTab.Status = c_str(row("Status"))
                        oTab.StatusU = c_str(row("StatusU"))
                        oTab.StatusDatumZeit = c_Date(row("StatusDatumZeit"))
                        oTab.Sachbearbeiter = c_str(row("Sachbearbeiter"))
                        oTab.StatusBemerkungen = c_str(row("StatusBemerkungen"))
                        oTab.Wiedervorlage = c_Date(row("Wiedervorlage"))
                        oTab.Kategorie = c_str(row("Kategorie"))
                        Me.Items.Add(oTab)
                    Next row
                    ' True means the query ran, even if it returned zero rows.
                    bOK = True


                End If
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return bOK
    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim PROC As String = "Function Tab_AuftragStatusAbarbeitungHisList.Fill_Access " & sFilter
        Dim bOK As Boolean = False
        Try
            Me.OK = False
            Me.Items.Clear()
            ' Square brackets quote identifiers for Access over OleDb.
            Dim SQL = "SELECT [GUID], [Nr], [Status], [StatusU], [StatusDatumZeit], [Sachbearbeiter], [StatusBemerkungen], [Wiedervorlage], [Kategorie] " &
                        " FROM " & Me.TableName
            If c_len(sFilter) <> 0 Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            bOK = Me.Fill_Access_U(SQL)
            Me.OK = bOK

        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return bOK
    End Function

    ''' <summary>
    ''' Access counterpart of Fill_MySQL_U with the same column mapping. It also appends to Items
    ''' and leaves OK unchanged.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim PROC As String = "Function Tab_AuftragStatusAbarbeitungHisList.Fill_Access_U "
        Dim bOK As Boolean = False
        Try
            Dim oTable As New DataTable
            Dim conn As System.Data.OleDb.OleDbConnection = Me.dbBeleg.getConnOleDB()
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, oTable, SQL, Me.TableName) Then
                    For Each row In oTable.Rows
                        Dim oTab As New Tab_AuftragStatusAbarbeitungHis(Me.Belegart)
                        oTab.GUID = c_str(row("GUID"))
                        oTab.Nr = c_int(row("Nr"))
                        oTab.Status = c_str(row("Status"))
                        oTab.StatusU = c_str(row("StatusU"))
                        oTab.StatusDatumZeit = c_Date(row("StatusDatumZeit"))
                        oTab.Sachbearbeiter = c_str(row("Sachbearbeiter"))
                        oTab.StatusBemerkungen = c_str(row("StatusBemerkungen"))
                        oTab.Wiedervorlage = c_Date(row("Wiedervorlage"))
                        oTab.Kategorie = c_str(row("Kategorie"))
                        Me.Items.Add(oTab)
                    Next row
                    bOK = True


                End If
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return bOK
    End Function
End Class
