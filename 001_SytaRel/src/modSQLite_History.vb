' Keeps a local SQLite log in two tables, History and Error, each row stamped with the local time
' as yyyy-MM-dd HH:mm:ss. Every write first makes sure the file and both tables exist, so it works
' before the service's hourly setup has run. Failures are swallowed, so logging never throws into
' its callers.
Imports System.IO

Module modSQLite_History

    ''' <summary>
    ''' Entries older than this many days are deleted by the hourly housekeeping.
    ''' </summary>
    Private Const KeepDays As Integer = 30

    Public Sub SQLite_CreateHistoryDatabase()
        Try
            ' CreateFile is called only when the file is missing, so an existing log keeps its
            ' rows.
            If Not File.Exists(cSQLite.DBFile) Then Mono.Data.Sqlite.SqliteConnection.CreateFile(cSQLite.DBFile)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub SQLite_CreateHistoryTable()
        Try
            ' IF NOT EXISTS makes the repeat before every write harmless.
            cSQLite.Execute("CREATE TABLE IF NOT EXISTS History (ID INTEGER PRIMARY KEY AUTOINCREMENT, DatumZeit TEXT NOT NULL, Aktion TEXT)")
            cSQLite.Execute("CREATE TABLE IF NOT EXISTS Error (ID INTEGER PRIMARY KEY AUTOINCREMENT, DatumZeit TEXT NOT NULL, Fehler TEXT)")
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Errors are not passed on: the error log itself writes here.
    ''' </summary>
    Public Sub SQLite_WriteError(sError As String)
        SQLite_Write("Error", "Fehler", sError)
    End Sub
    Public Sub SQLite_DeleteError()
        SQLite_DeleteOld("Error")
    End Sub
    Public Sub SQLite_WriteHis(sAction As String)
        SQLite_Write("History", "Aktion", sAction)
    End Sub
    Public Sub SQLite_DeleteHis()
        SQLite_DeleteOld("History")
    End Sub

    Private Sub SQLite_Write(sTable As String, sField As String, sText As String)
        Try
            SQLite_CreateHistoryDatabase()
            SQLite_CreateHistoryTable()
            ' Only the values are bound as parameters; the table and field names are joined into
            ' the text and come from the fixed wrappers above.
            cSQLite.Execute("INSERT INTO " & sTable & " (DatumZeit, " & sField & ") VALUES (@p0, @p1)", Format(Now, "yyyy-MM-dd HH:mm:ss"), sText)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SQLite_DeleteOld(sTable As String)
        Try
            ' Text comparison works because the stamps sort like dates; the cutoff holds only the
            ' date, and a stamp from that day shares its prefix but is longer, so it sorts above
            ' it and that day's rows stay.
            cSQLite.Execute("DELETE FROM " & sTable & " WHERE DatumZeit < @p0", Format(Date.Today.AddDays(-KeepDays), "yyyy-MM-dd"))
        Catch ex As Exception
        End Try
    End Sub

#Region "Properties"

    Private Function ApplicationPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
    End Function

#End Region

End Module
