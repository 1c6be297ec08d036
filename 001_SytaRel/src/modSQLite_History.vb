Imports System.IO

Module modSQLite_History

    Public Sub SQLite_CreateHistoryDatabase()
    End Sub
    Public Sub SQLite_CreateHistoryTable()
    End Sub
    Public Sub SQLite_WriteError(sError As String)
    End Sub
    Public Sub SQLite_DeleteError()
    End Sub
    Public Sub SQLite_WriteHis(sAction As String)
    End Sub
    Public Sub SQLite_DeleteHis()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' The entry assembly's folder, so history.db lives beside the executable whatever the working
    ''' directory is.
    ''' </summary>
    Private Function ApplicationPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
    End Function

#End Region

End Module
