Imports System.IO
Imports Mono.Data.Sqlite

''' <summary>
''' The service's own history database history.db beside the exe (Mono's SQLite provider).
''' </summary>
Public Class clsSQLite

    Public ReadOnly Property DBFile As String
        Get
            Return Path.Combine(ApplicationPath(), "history.db")
        End Get
    End Property

    ''' <summary>
    ''' Runs one statement with @p0, @p1 ... as parameters; a missing file is created.
    ''' </summary>
    Public Function Execute(sql As String, ParamArray pars() As Object) As Integer
        Using conn As New SqliteConnection("Data Source=" & DBFile)
            conn.Open()
            Using cmd As New SqliteCommand(sql, conn)
                For i As Integer = 0 To pars.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, pars(i))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

End Class
