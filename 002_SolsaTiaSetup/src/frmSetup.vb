' Drives a setup dialog that installs, uninstalls or removes an old backup for a chosen Handwerk
' directory. Each button copies the directory from the label into cEinst, sets cEinst.Aktion and
' starts BackgroundWorker1. DoWork then picks install, unInstall or unInstallOldBackup by that
' string. RunWorkerCompleted reports cEinst.bSuccess or cEinst.ErrorText and ends the application.
' Meanwhile Timer1 polls cEinst.Status onto the status label.
Imports Ionic.Zip
Imports System.IO
Imports System.IO.Path
Imports System.Windows.Forms
Imports Microsoft.Win32

Public Class frmSetup
    ''' <summary>
    ''' Closing the form in any way ends the whole application, not just this window.
    ''' </summary>
    Private Sub frmSetup_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Application.Exit()
    End Sub
    Private Sub frmSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Dim CurrentAssembly As Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim CurrentName As Reflection.AssemblyName = CurrentAssembly.GetName()
            Dim oVersion As String = CurrentName.Version.ToString()
            ' GetCommandLines must run before HandwerkDir is read on the next lines, so the label
            ' starts with whatever value that call leaves in cEinst.
            cEinst.GetCommandLines()
            lblVersion.Text = "Version " & oVersion
            lblHandwerkDir.Text = cEinst.HandwerkDir
            lblStatus.Text = ""
            ' Starts the 10 ms poll in Timer1_Tick, which keeps lblStatus in step with
            ' cEinst.Status for as long as the form is open.
            Timer1.Interval = 10
            Timer1.Enabled = True
            Timer1.Start()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click
        Try
            If CheckForNet48OrHigher() Then
                ' The worker reads cEinst rather than the form's controls, so the chosen directory
                ' must be copied before the worker starts.
                cEinst.HandwerkDir = lblHandwerkDir.Text
                ProgressBar1.Visible = True
                ' Disabling every action button keeps RunWorkerAsync from being called again while
                ' the worker is busy; BackgroundWorker throws in that case.
                btnInstall.Enabled = False
                btnUnInstall.Enabled = False
                btnUnInstallOldBackup.Enabled = False
                btnAbbrechen.Enabled = False
                btnOfdHandwerk.Enabled = False
                btnCheckUNC.Enabled = False
                ' This string must match the comparisons in DoWork and RunWorkerCompleted exactly,
                ' or no routine runs and the message has no action name.
                cEinst.Aktion = "Install"
                BackgroundWorker1.RunWorkerAsync()
            Else
                MessageBox.Show("Die Installation erfordert .NET Framework 4.8 oder höher. Bitte installieren Sie die erforderliche Version und starten Sie das Setup erneut.", "Setup", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Function CheckForNet48OrHigher() As Boolean
        Dim minVersion As Boolean = False
        Try
            ' Returns False, and so blocks installing, when the key or its Release value is
            ' missing, when the value is below the threshold, or when reading it throws.
            Dim registryKeyPath = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full"
            Using ndpKey = Registry.LocalMachine.OpenSubKey(registryKeyPath)
                If ndpKey IsNot Nothing Then
                    Dim version = ndpKey.GetValue("Release")
                    If version IsNot Nothing Then
                        Dim releaseValue = CInt(version)
                        If releaseValue >= 528040 Then
                            '' Version drauf
                            minVersion = True
                        End If
                    End If
                End If
            End Using
        Catch ex As Exception
        End Try
        Return minVersion
    End Function
    Private Sub btnUnInstall_Click(sender As Object, e As EventArgs) Handles btnUnInstall.Click
        Try
            cEinst.HandwerkDir = lblHandwerkDir.Text
            ProgressBar1.Visible = True
            btnInstall.Enabled = False
            btnUnInstall.Enabled = False
            btnUnInstallOldBackup.Enabled = False
            btnAbbrechen.Enabled = False
            btnOfdHandwerk.Enabled = False
            btnCheckUNC.Enabled = False
            cEinst.Aktion = "UnInstall"
            BackgroundWorker1.RunWorkerAsync()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub btnUnInstallOldBackup_Click(sender As Object, e As EventArgs) Handles btnUnInstallOldBackup.Click
        cEinst.HandwerkDir = lblHandwerkDir.Text
        ProgressBar1.Visible = True
        btnInstall.Enabled = False
        btnUnInstall.Enabled = False
        btnUnInstallOldBackup.Enabled = False
        btnAbbrechen.Enabled = False
        btnOfdHandwerk.Enabled = False
        btnCheckUNC.Enabled = False
        cEinst.Aktion = "UnInstallOldBackup"
        BackgroundWorker1.RunWorkerAsync()
    End Sub
    Private Sub btnAbbrechen_Click(sender As Object, e As EventArgs) Handles btnAbbrechen.Click
        Try
            Application.Exit()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Accepts the selected folder only if it is non-empty, exists and contains hw2000.ini;
    ''' otherwise the label is cleared, so a later button click would pass an empty directory to
    ''' cEinst. If the dialog is cancelled, the label keeps its previous value.
    ''' </summary>
    Private Sub btnOfdHandwerk_Click(sender As Object, e As EventArgs) Handles btnOfdHandwerk.Click
        If fbdHandwerk.ShowDialog() = DialogResult.OK Then
            lblHandwerkDir.Text = fbdHandwerk.SelectedPath
            If lblHandwerkDir.Text = "" Then
                MessageBox.Show("Das Handwerk-Verzeichnis ist nicht korrekt", "Setup", MessageBoxButtons.OK)
                lblHandwerkDir.Text = ""
                Exit Sub
            End If
            Dim sPath As New DirectoryInfo(lblHandwerkDir.Text)
            If Not sPath.Exists Then
                MessageBox.Show("Das Handwerk-Verzeichnis ist nicht korrekt", "Setup", MessageBoxButtons.OK)
                lblHandwerkDir.Text = ""
                Exit Sub
            End If
            Dim IniPath As New FileInfo(System.IO.Path.Combine(lblHandwerkDir.Text, "hw2000.ini"))
            If Not IniPath.Exists Then
                MessageBox.Show("Das Handwerk-Verzeichnis ist nicht korrekt", "Setup", MessageBoxButtons.OK)
                lblHandwerkDir.Text = ""
                Exit Sub
            End If
        Else

        End If
    End Sub
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            ' Exceptions are swallowed here, so RunWorkerCompleted still runs and reports whatever
            ' cEinst.bSuccess and ErrorText hold at that point.
            If cEinst.Aktion = "UnInstall" Then
                unInstall()
            ElseIf cEinst.Aktion = "Install" Then
                install()
            ElseIf cEinst.Aktion = "UnInstallOldBackup" Then
                unInstallOldBackup()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the UI thread after DoWork finishes. For example, with Aktion "Install" and bSuccess
    ''' False, the user sees "Bei der Installation sind folgende Fehler aufgetreten: " followed by
    ''' ErrorText. Both outcomes then exit the application.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            ProgressBar1.Visible = False
            Dim oText As String = ""
            If cEinst.Aktion = "UnInstall" Then
                oText = "Deinstallation"
            ElseIf cEinst.Aktion = "Install" Then
                oText = "Installation"
            ElseIf cEinst.Aktion = "UnInstallOldBackup" Then
                oText = "Alte Backup deinstallieren"
            End If
            If cEinst.bSuccess Then
                MessageBox.Show("Die " & oText & " ist erfolgreich abgeschlossen!", "Setup", MessageBoxButtons.OK)
                Application.Exit()
            Else
                MessageBox.Show("Bei der " & oText & " sind folgende Fehler aufgetreten: " & cEinst.ErrorText, "Setup", MessageBoxButtons.OK)
                Application.Exit()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            ' Errors while updating the label are logged instead of swallowed, unlike the other
            ' handlers in this form.
            lblStatus.Text = cEinst.Status
        Catch ex As Exception
            WriteErrorLog(ex.Message & "_" & ex.StackTrace)
        End Try
    End Sub
End Class
