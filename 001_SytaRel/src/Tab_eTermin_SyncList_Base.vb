' Loads rows of the eTermin_Sync table into Items, one Tab_eTermin_Sync per row. Fill picks the
' MySQL or Access path by dbAdressen.IsMySQL. Each path clears Items, builds a SELECT with an
' optional WHERE and ORDER BY, and hands it to a _U method, which runs the query and maps each
' row. Errors go to msgError, and the method returns False.
#Region "Imports"
Imports Google.Apis.Calendar.v3.Data
Imports MySql.Data.MySqlClient
Imports SytaRel.modAf
Imports SytaRel.modDB
Imports SytaRel.modGlobals
Imports SytaRel.modSonst
#End Region

Public MustInherit Class Tab_eTermin_SyncList_Base

#Region "Props"
  'DB group
  Public Property DBGrp As String = "ADRESSEN"
  ''' <summary>
  ''' True only after the latest Fill_MySQL or Fill_Access succeeded. It is reset to False at the
  ''' start of each, so a thrown exception leaves it False.
  ''' </summary>
  Public Property OK As Boolean = False
  'Objects
  Public Property Items As New List(Of Tab_eTermin_Sync)
#End Region

#Region "New"
  Public Sub New()
    Dim sSub As String = "Sub Tab_eTermin_SyncList.new "
    Try
      ' Property initializers run before the constructor body, so DBGrp already holds "ADRESSEN"
      ' here.
      Call DB_Check_Init(DBGrp)
    Catch ex As Exception
      Call msgError(ex, "")
    End Try
  End Sub
  Public Sub New(sFilter As String, Optional sOrderBy As String = "")
    Dim sSub As String = "Sub Tab_eTermin_SyncList.new " & sFilter
    Try
      Call DB_Check_Init(DBGrp)
      'From DB
      Call Fill(sFilter, sOrderBy)
    Catch ex As Exception
      Call msgError(ex, "")
    End Try
  End Sub
#End Region

#Region "Fill"
  Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim sFunc As String = "Function Tab_eTermin_SyncList.Fill "
    Fill = False
    Try
      ' Only the two SQL dialects differ, in identifier quoting: backticks for MySQL, brackets for
      ' Access.
      If dbAdressen.IsMySQL Then
        Fill = Fill_MySQL(sFilter, sOrderBy)

      Else
        Fill = Fill_Access(sFilter, sOrderBy)

      End If
    Catch ex As Exception
      Call msgError(ex, "")
    End Try
  End Function
  Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim sFunc As String = "Function Tab_eTermin_SyncList.Fill " & sFilter
    Fill_MySQL = False
    Try
      OK = False
      Items.Clear()
      'SQL
      Dim SQL As String = "SELECT " _
      & "`KalID`, " _
      & "`eTerminID`, " _
      & "`eTerminCalID`, " _
      & "`eTerminSyncTime`, " _
      & "`eTerminSyncMaster`, " _
      & "`eTerminExternalID` " _
      & " FROM eTermin_Sync "
      ' The filter is appended verbatim, without the WHERE keyword. For example, sFilter "KalID =
      ' 5" gives "... FROM eTermin_Sync  WHERE KalID = 5". An empty filter returns the whole
      ' table.
      If c_len(sFilter) Then SQL &= " WHERE " & sFilter
      ' Len of an empty or Nothing string is 0, so no ORDER BY is added and the row order is
      ' whatever the database returns.
      If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy

      Fill_MySQL = Fill_MySQL_U(SQL)
      OK = Fill_MySQL

    Catch ex As Exception
      Call msgError(ex, "")
    End Try
  End Function
  ''' <summary>
  ''' Public and does not clear Items, so calling it directly with custom SQL appends to the current
  ''' list and leaves OK unchanged. The SQL must return all six named columns, or the row mapping
  ''' throws.
  ''' </summary>
  Public Function Fill_MySQL_U(SQL As String) As Boolean
    Dim sFunc As String = "Function Tab_eTermin_SyncList.Fill_U "
    Fill_MySQL_U = False
    Try
      Dim dt As New DataTable
      Dim connMySQL As MySqlConnection = dbAdressen.getConnMySQL
      ' With no connection the method returns False and Items stays empty after Fill_MySQL.
      If IsNothing(connMySQL) = False Then
        If DT_FromSQL_MySQL(connMySQL, dt, SQL, "eTermin_Sync") Then
          ' A failure on any row ends the loop, keeps the items already added and returns False.
          For Each row In dt.Rows
            Dim tItem As New Tab_eTermin_Sync
            tItem.KalID = c_int(row("KalID"))
            tItem.eTerminID = c_str(row("eTerminID"))
            tItem.eTerminCalID = c_int(row("eTerminCalID"))
            tItem.eTerminSyncTime = c_Date(row("eTerminSyncTime"))
            tItem.eTerminSyncMaster = c_str(row("eTerminSyncMaster"))
            tItem.eTerminExternalID = c_str(row("eTerminExternalID"))
            Items.Add(tItem)
          Next
          Fill_MySQL_U = True
        End If
      End If
    Catch ex As Exception
      Call msgError(ex, "")
    End Try
  End Function
  Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim sFunc As String = "Function Tab_eTermin_SyncList.Fill_Access " & sFilter
    Fill_Access = False
    Try
      OK = False
      Items.Clear()
      'SQL
      Dim SQL As String = "SELECT " _
      & "[KalID], " _
      & "[eTerminID], " _
      & "[eTerminCalID], " _
      & "[eTerminSyncTime], " _
      & "[eTerminSyncMaster], " _
      & "[eTerminExternalID] " _
      & " FROM eTermin_Sync "
      If c_len(sFilter) Then SQL &= " WHERE " & sFilter
      If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy

      Fill_Access = Fill_Access_U(SQL)
      OK = Fill_Access

    Catch ex As Exception
      Call msgError(ex, "")
    End Try
  End Function
  ''' <summary>
  ''' Access counterpart of Fill_MySQL_U, with the same append behaviour and column requirements.
  ''' </summary>
  Public Function Fill_Access_U(SQL As String) As Boolean
    Dim sFunc As String = "Function Tab_eTermin_SyncList.Fill_Access_U "
    Fill_Access_U = False
    Try
      Dim dt As New DataTable
      Dim connMSAccess As OleDb.OleDbConnection = dbAdressen.getConnOleDB
      ' With no OleDb connection the method returns False without touching Items.
      If IsNothing(connMSAccess) = False Then
        If DT_FromSQL_Access(connMSAccess, dt, SQL, "eTermin_Sync") Then
          For Each row In dt.Rows
            Dim tItem As New Tab_eTermin_Sync
            tItem.KalID = c_int(row("KalID"))
            tItem.eTerminID = c_str(row("eTerminID"))
            tItem.eTerminCalID = c_int(row("eTerminCalID"))
            tItem.eTerminSyncTime = c_Date(row("eTerminSyncTime"))
            tItem.eTerminSyncMaster = c_str(row("eTerminSyncMaster"))
            tItem.eTerminExternalID = c_str(row("eTerminExternalID"))
            Items.Add(tItem)
          Next
          Fill_Access_U = True
        End If
      End If
    Catch ex As Exception
      Call msgError(ex, "")
    End Try
  End Function
#End Region

End Class
