Imports System.Drawing
Imports System.Reflection
Imports SolsaTia_Setup
Imports Setup = SolsaTia_Setup.modSetup
Imports Monitor = SytaRel_Monitor.SytaRel_Monitor

''' <summary>
''' The setup (002) installs the service and the monitor (003) shows and switches its state, both
''' through the service-manager stand-in (state folder SVC_STATE of each test). The monitor's private
''' handlers are called as its timers and its Load would call them, without showing the window.
''' </summary>
Public Class WindowsTests

    ' A new ERP folder; its hw2000.ini has MySQL off, so the installed service idles (its loop finds
    ' no settings) and leaves the ERP database alone.
    Private Function NeuesErp() As String
        ' A GUID-named folder per test keeps repeated runs apart, and because SVC_STATE lies
        ' inside it, deleting the folder also removes the recorded service state.
        Dim d = Path.Combine(Path.GetTempPath(), "win-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        ' Environment variables set this way apply to the whole process, so the most recently
        ' created ERP folder decides where SvcManager keeps its state.
        Environment.SetEnvironmentVariable("SVC_STATE", Path.Combine(d, "svc"))
        File.WriteAllText(Path.Combine(d, "hw2000.ini"), "[SQLServer]" & vbLf & "Aktiviert=0" & vbLf)
        Return d
    End Function

    ' As beside the setup's exe: SytaRel holds the service's build, SytaRelMonitor a stand-in file.
    Private Sub Installieren(erp As String)
        Dim q = Path.Combine(erp, "quelle")
        ' The relative path climbs four levels from the test output folder to the service's Debug
        ' build, so that build must exist before these tests run.
        FileIO.FileSystem.CopyDirectory(Path.Combine(modAf.ApplicationPath(), "../../../../001_SytaRel/src/bin/Debug"), Path.Combine(q, "SytaRel"))
        Directory.CreateDirectory(Path.Combine(q, "SytaRelMonitor"))
        ' An empty file is enough, because the tests only check that install copies it, never run
        ' it.
        File.WriteAllText(Path.Combine(q, "SytaRelMonitor", "SytaRel_Monitor.exe"), "")
        ' install takes its source and ERP folders from Setup.cEinst, so both must be set before
        ' the call.
        Setup.cEinst.QuellDir = q : Setup.cEinst.HandwerkDir = erp
        Setup.install()
        ' install reports failure through bSuccess and ErrorText rather than an exception;
        ' ErrorText becomes the assertion's message.
        Assert.True(Setup.cEinst.bSuccess, Setup.cEinst.ErrorText)
    End Sub

    Private Function Handler(f As Monitor, sName As String) As Object
        ' The private instance handler is found by name and called with the form as sender and
        ' empty EventArgs, as its timer or Load event would call it; after a rename, GetMethod
        ' returns Nothing and the Invoke call throws.
        Return GetType(Monitor).GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
    End Function

    <Fact>
    Public Sub Setup_InstallStartsService_UninstallRemovesIt()
        ' ziel is the SytaRel folder inside the ERP folder, where install puts the service build
        ' together with the monitor exe.
        Dim erp = NeuesErp(), ziel = Path.Combine(erp, "SytaRel")
        Try
            Installieren(erp)
            Assert.True(File.Exists(Path.Combine(ziel, "SytaRel_Monitor.exe")))
            Dim ds As New DataSet
            ds.ReadXml(Path.Combine(ziel, "Config.xml"))
            ' The installed Config.xml must name the ERP folder in the same
            ' NewDataSet/Config/Value layout that WriteConfig writes.
            Assert.Equal(erp, ds.Tables("Config").Rows(0)("Value"))
            Assert.Equal("Running", SvcManager.Status("SytaRel"))
            ' OnStart of the service writes its history beside its exe.
            WaitFor(Function() File.Exists(Path.Combine(ziel, "history.db")) AndAlso System.Text.Encoding.UTF8.GetString(File.ReadAllBytes(Path.Combine(ziel, "history.db"))).Contains("SytaRel wird gestartet"))

            ' unInstall must remove both the target folder and the service registration.
            Setup.unInstall()
            Assert.True(Setup.cEinst.bSuccess, Setup.cEinst.ErrorText)
            Assert.False(Directory.Exists(ziel))
            Assert.Equal("NotInstalled", SvcManager.Status("SytaRel"))
        Finally
            ' The registration is removed even after a failed assertion, before the folder that
            ' holds its state is deleted.
            SvcManager.RemoveService("SytaRel")
            Directory.Delete(erp, True)
        End Try
    End Sub

    <Fact>
    Public Sub Setup_RefusesFolderWithoutIni_OldBackupNotInstalled()
        Dim erp = NeuesErp()
        ' Without hw2000.ini, install must refuse the folder before it copies anything or
        ' registers the service.
        File.Delete(Path.Combine(erp, "hw2000.ini"))
        Setup.cEinst.HandwerkDir = erp
        Setup.install()
        Assert.False(Setup.cEinst.bSuccess)
        Assert.Equal("Das Handwerk-Verzeichnis ist nicht korrekt", Setup.cEinst.ErrorText)
        Assert.False(Directory.Exists(Path.Combine(erp, "SytaRel")))
        Assert.Equal("NotInstalled", SvcManager.Status("SytaRel"))

        ' With no SytaRelBackup service present, unInstallOldBackup reports failure with this text
        ' rather than succeeding.
        Setup.unInstallOldBackup()
        Assert.False(Setup.cEinst.bSuccess)
        Assert.Equal("Der Dienst SytaRelBackup ist nicht installiert", Setup.cEinst.ErrorText)
        Directory.Delete(erp, True)
    End Sub

    <Fact>
    Public Sub Monitor_StatusRunningAndStopped_StopAndStartFromMenu()
        Dim erp = NeuesErp()
        Try
            Installieren(erp)
            Using f As New Monitor
                ' led reads the pixel at 8,8 of the status item's image; running means green above
                ' red, and stopped means red above green.
                Dim led = Function() CType(f.StatusToolStripMenuItem.Image, Bitmap).GetPixel(8, 8)
                Handler(f, "Timer1_Tick")
                Assert.Equal("Dienst läuft", f.StatusToolStripMenuItem.Text)
                Assert.True(led().G > led().R)

                ' PerformClick raises Click as a user's click would; stopping happens in the
                ' background, so WaitFor polls for Stopped before the next tick reads the state.
                f.SytaRelBeendenToolStripMenuItem.PerformClick()
                WaitFor(Function() SvcManager.Status("SytaRel") = "Stopped")
                Handler(f, "Timer1_Tick")
                Assert.Equal("Dienst beendet", f.StatusToolStripMenuItem.Text)
                Assert.True(led().R > led().G)

                f.SytaRelStartenToolStripMenuItem.PerformClick()
                WaitFor(Function() SvcManager.Status("SytaRel") = "Running")
                Handler(f, "Timer1_Tick")
                Assert.Equal("Dienst läuft", f.StatusToolStripMenuItem.Text)
                ' The helper polls every 100 ms: let it see the service run before it is removed.
                Threading.Thread.Sleep(500)
            End Using
        Finally
            ' unInstall and RemoveService both run, so the registration is gone even when install
            ' or an assertion failed partway through.
            Setup.unInstall()
            SvcManager.RemoveService("SytaRel")
            Directory.Delete(erp, True)
        End Try
    End Sub

    <Fact>
    Public Sub Monitor_ReadsErpFromConfig_VersionLineBlinksWhenUpdateDue()
        Assert.True(Einlesen())
        ' Both stored version values are kept so that the Finally can restore them for the other
        ' tests sharing the settings table.
        Dim alt = {Tab_Stdrdwerte.GetWert("Android_Vers_WinDienst"), Tab_Stdrdwerte.GetWert("Android_VersMin_WinDienst")}
        Try
            Tab_Stdrdwerte.SetWert("Android_Vers_WinDienst", "1.9.0.0")
            Tab_Stdrdwerte.SetWert("Android_VersMin_WinDienst", "1.10.0.0")
            Using f As New Monitor
                ' Load must run first, as it does in the form; it sets the private HandwerkPfad
                ' field to the folder that Einlesen wrote into Config.xml.
                Handler(f, "SytaRel_Monitor_Load")
                Assert.Equal(ErpPfad, GetType(Monitor).GetField("HandwerkPfad", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                ' Timer2_Tick builds the version line from the two stored values and colours it
                ' red because the installed version is below the minimum.
                Handler(f, "Timer2_Tick")
                Assert.Equal("Version: 1.9.0.0 - Version 1.10.0.0 muss installiert werden", f.VersionToolStripMenuItem.Text)
                Assert.Equal(Color.Red, f.VersionToolStripMenuItem.ForeColor)
            End Using
        Finally
            Tab_Stdrdwerte.SetWert("Android_Vers_WinDienst", alt(0))
            Tab_Stdrdwerte.SetWert("Android_VersMin_WinDienst", alt(1))
        End Try
    End Sub

End Class
