Option Strict Off
Imports System.IO

''' <summary>
''' Error and debug output of the service: a text file Error.txt beside the exe, rolled over at
''' 2 MB as the monitor does it, and the history database.
''' </summary>
Module modSonst

    Public Debug_InfoText As String = ""
    Public TabLog_GUID As String = ""
    Public TabLog_Vorgang As String = ""
    Public TabLog_LogMsgError As Boolean = True
    Public Tablog_MitMsgBox As Boolean = False

    Public Sub msgError(ex As Exception, Optional sInfo As String = "")
        If ex Is Nothing Then Return
        WriteErrorLog(ex, ex.Message & If(sInfo = "", "", " (" & sInfo & ")") & " " & ex.StackTrace)
    End Sub

    Public Sub msgError(sText As String, Optional sInfo As String = "", Optional sTitel As String = "")
        WriteErrorLog(Nothing, str_sLeers(sTitel, str_sLeers(sText, sInfo)))
    End Sub

    Public Sub WriteErrorLog(ex As Exception, Optional sText As String = "")
        Try
            If sText = "" AndAlso ex IsNot Nothing Then sText = ex.Message & " " & ex.StackTrace
            Dim fiError As New FileInfo(Path.Combine(ApplicationPath(), "Error.txt"))
            ' Over 2 MB the log gets today's date in front of its name and a new one starts.
            If fiError.Exists AndAlso fiError.Length > 2097152 Then
                Dim sNeu As String = Path.Combine(fiError.DirectoryName, Format(Now, "yyyy-MM-dd") & "_" & fiError.Name)
                If File.Exists(sNeu) Then sNeu = Path.Combine(fiError.DirectoryName, Format(Now, "yyyy-MM-dd_HHmmss") & "_" & fiError.Name)
                fiError.MoveTo(sNeu)
            End If
            File.AppendAllText(fiError.FullName, vbCrLf & Now & " " & sText & vbCrLf & New String("-"c, 129))
            SQLite_WriteError(sText)
        Catch
            ' No error handling here: a failing log must not loop.
        End Try
    End Sub

    Public Sub write_debugInfo(sArt As String, sFunktion As String, sText As String)
        Debug_InfoText = str_sNLs(Debug_InfoText, sArt & " " & sFunktion & ": " & sText, 10000)
    End Sub

    ''' <summary>
    ''' Removes rolled-over error logs (yyyy-MM-dd_Error.txt) older than 30 days.
    ''' </summary>
    Public Sub DeleteOldErrorFiles()
        Try
            Files_Delete("*_Error.txt", ApplicationPath(), 30)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A service has no progress bar: the steps go to the debug text.
    ''' </summary>
    Public Sub ProBar1_set(sText As String, iWert As Integer, iMax As Integer)
        write_debugInfo("ProBar1", CStr(iWert) & "/" & CStr(iMax), sText)
    End Sub

    Public Sub ProBar2_set(sText As String, iWert As Integer, iMax As Integer, Optional bVisible As Boolean = True)
        write_debugInfo("ProBar2", CStr(iWert) & "/" & CStr(iMax), sText)
    End Sub

    ''' <summary>
    ''' Writes the version of this service for the ERP to see (setting Android_Vers_WinDienst),
    ''' only when it changed.
    ''' </summary>
    Public Sub CheckWriteVersion()
        Try
            Dim sVersion As String = AssemblyVersion()
            If Tab_Stdrdwerte.GetWert("Android_Vers_WinDienst") <> sVersion Then Tab_Stdrdwerte.SetWert("Android_Vers_WinDienst", sVersion)
        Catch ex As Exception
            msgError(ex, "CheckWriteVersion")
        End Try
    End Sub

End Module
