Imports System.IO

''' <summary>
''' What the setup window and its worker share. Status is written by the worker and shown by the
''' window's timer; bSuccess and ErrorText tell the outcome.
''' </summary>
Public Class clsSetupEinstellungen
    Public HandwerkDir As String = ""
    Public Status As String = ""
    Public Aktion As String = ""
    Public bSuccess As Boolean
    Public ErrorText As String = ""
    ''' <summary>Holds the folders SytaRel (the service's files) and SytaRelMonitor (the monitor's).</summary>
    Public QuellDir As String = AppDir()

    ''' <summary>SolsaTiaSetup.exe [ERP folder]</summary>
    Public Sub GetCommandLines()
        Dim a = Environment.GetCommandLineArgs()
        If a.Length > 1 Then HandwerkDir = a(1)
    End Sub

    ''' <summary>Service and monitor live together, so the monitor finds the service's Config.xml and Error.txt.</summary>
    Public ReadOnly Property ZielDir As String
        Get
            Return Path.Combine(HandwerkDir, "SytaRel")
        End Get
    End Property
End Class

Public Module modSetup
    Public cEinst As New clsSetupEinstellungen
    Public Const Dienst As String = "SytaRel"
    ''' <summary>The former stand-alone backup service, replaced by the backup inside SytaRel.</summary>
    Public Const AlterBackupDienst As String = "SytaRelBackup"

    Function AppDir() As String
        Return Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    Sub install()
        Try
            cEinst.bSuccess = False : cEinst.ErrorText = ""
            If Not File.Exists(Path.Combine(cEinst.HandwerkDir, "hw2000.ini")) Then Throw New Exception("Das Handwerk-Verzeichnis ist nicht korrekt")
            Dim ziel = cEinst.ZielDir
            If SvcManager.Pid(Dienst) > 0 Then cEinst.Status = "Dienst wird beendet" : SvcManager.StopService(Dienst)
            For Each q In {"SytaRel", "SytaRelMonitor"}
                cEinst.Status = "Dateien werden kopiert: " & q
                Dim src = Path.Combine(cEinst.QuellDir, q)
                If Not Directory.Exists(src) Then Throw New Exception("Verzeichnis fehlt: " & src)
                For Each f In Directory.GetFiles(src, "*", SearchOption.AllDirectories)
                    Dim z = Path.Combine(ziel, f.Substring(src.Length + 1))
                    Directory.CreateDirectory(Path.GetDirectoryName(z))
                    File.Copy(f, z, True)
                Next
            Next
            cEinst.Status = "Config.xml wird geschrieben"
            Dim ds As New DataSet("Settings")
            Dim t = ds.Tables.Add("Config")
            t.Columns.Add("Name") : t.Columns.Add("Value")
            t.Rows.Add("Handwerk-Directory", Path.GetFullPath(cEinst.HandwerkDir))
            ds.WriteXml(Path.Combine(ziel, "Config.xml"))
            cEinst.Status = "Dienst wird registriert"
            SvcManager.Register(Dienst, Path.Combine(ziel, "SytaRel.exe"))
            cEinst.Status = "Dienst wird gestartet"
            If Not SvcManager.StartService(Dienst) Then Throw New Exception("Der Dienst " & Dienst & " konnte nicht gestartet werden")
            cEinst.Status = "Installation abgeschlossen"
            cEinst.bSuccess = True
        Catch ex As Exception
            Fehler(ex)
        End Try
    End Sub

    Sub unInstall()
        Entfernen(Dienst, If(cEinst.HandwerkDir = "", "", cEinst.ZielDir))
    End Sub

    Sub unInstallOldBackup()
        Entfernen(AlterBackupDienst, "")
    End Sub

    ''' <summary>Stops and unregisters the service and deletes its folder (the registered exe's, else dir).</summary>
    Private Sub Entfernen(name As String, dir As String)
        Try
            cEinst.bSuccess = False : cEinst.ErrorText = ""
            Dim exe = SvcManager.ExePath(name)
            If exe <> "" Then dir = Path.GetDirectoryName(exe)
            If exe = "" AndAlso Not Directory.Exists(dir) Then Throw New Exception("Der Dienst " & name & " ist nicht installiert")
            cEinst.Status = "Dienst " & name & " wird beendet"
            If Not SvcManager.StopService(name) Then Throw New Exception("Der Dienst " & name & " konnte nicht beendet werden")
            SvcManager.RemoveService(name)
            cEinst.Status = "Dateien werden gelöscht"
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
            cEinst.Status = "Fertig"
            cEinst.bSuccess = True
        Catch ex As Exception
            Fehler(ex)
        End Try
    End Sub

    Private Sub Fehler(ex As Exception)
        cEinst.ErrorText = ex.Message : cEinst.Status = ex.Message
        WriteErrorLog(ex.Message & "_" & ex.StackTrace)
    End Sub

    ''' <summary>Appends to Error_Setup.txt beside the setup's exe; never throws.</summary>
    Sub WriteErrorLog(ErrorMessage As String)
        Try
            File.AppendAllText(Path.Combine(AppDir(), "Error_Setup.txt"), Now & " " & ErrorMessage & vbCrLf)
        Catch
        End Try
    End Sub
End Module
