' Runs the work of a Windows service on one thread-pool worker: OnStart queues ServiceWorkerThread
' and returns, the worker loops until OnStop sets stopping, then sets stoppedEvent, which OnStop
' waits on. Each pass calls cEinst.Read_All, then runs hourly housekeeping, the Android export, a
' 30-second block with version check, import and backup, and the eTermin and Google calendar syncs
' once their next start time has passed. The module-level dNextIntevall and dNextLongIntevall and
' the NaechsterStart times in cEinst schedule these blocks, and the started flags in cEinst hold
' back a new pass. An exception ends only the current pass, after which the worker queues a fresh
' copy of itself.
Imports System.Timers
Imports System.Threading
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class SytaRel
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Pause in milliseconds after each pass and after an error; with 1000 the loop runs about once
    ''' a second.
    ''' </summary>
    Public mInterval As Integer = 1000
    Public mImport As Boolean = True
    Public mExport As Boolean = True
    ''' <summary>
    ''' Start time of the last pass; a pass held back by a started flag runs anyway once more than
    ''' 30 minutes have gone by since this time.
    ''' </summary>
    Public mLastStart As DateTime
    Private stopping As Boolean
    ''' <summary>
    ''' The worker sets this when it leaves, and OnStop waits on it, so every way out of the worker
    ''' must set it or stopping the service hangs.
    ''' </summary>
    Private stoppedEvent As ManualResetEvent
    Public thisTimer As Timers.Timer
    Public IsRunning As Boolean
    Public EventLog1 As New System.Diagnostics.EventLog()

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' QUELLENNAME festlegen.

        If Not System.Diagnostics.EventLog.SourceExists("SytaRel") Then
            ' The source is registered once, tied to the log SytaRel_NewLog; later starts find it
            ' and skip this step.
            System.Diagnostics.EventLog.CreateEventSource(
                        "SytaRel", "SytaRel_NewLog")
        End If
        EventLog1.Source = "SytaRel"
        EventLog1.Log = ""

        stopping = False
        stoppedEvent = New ManualResetEvent(False)
        ' Set one minute in the past so the hourly block in ServiceWorkerThread runs on the very
        ' first pass.
        dNextLongIntevall = Now.AddMinutes(-1)
    End Sub

    ''' <summary>
    ''' Returns at once; all work runs on the queued worker.
    ''' </summary>
    Protected Overloads Overrides Sub OnStart(ByVal args() As String)
        Try

            EventLog1.WriteEntry("SytaRel wird gestartet")
            IsRunning = False
            SQLite_WriteHis("SytaRel wird gestartet")
            ThreadPool.QueueUserWorkItem(AddressOf Me.ServiceWorkerThread)

        Catch ex As Exception
            cWSLog.WriteLog("Service Start", "", "", 0, "Function OnStart", "", 1, ex.Message, ex.StackTrace)
            WriteErrorLog(ex)
            ' The event is set before Me.Stop because Stop leads to OnStop, which would otherwise
            ' wait forever for a worker that was never queued.
            stoppedEvent.Set()
            Me.Stop()
        End Try

    End Sub

    Protected Overrides Sub OnStop()
        EventLog1.WriteEntry("SytaRel wird beendet")
        SQLite_WriteHis("SytaRel wird beendet")
        stopping = True
        ' The worker checks stopping only at the top of its loop, so this waits until the current
        ' pass and its pause have finished.
        stoppedEvent.WaitOne()
    End Sub

    Private Sub ServiceWorkerThread(ByVal state As Object)
        Try
            While (Not stopping)
                ' True only when none of the five job flags in cEinst is set.
                Dim b As Boolean = Not cEinst.StatusExportGestartet And Not cEinst.StatusImpAufGestartet And Not cEinst.StatusImpDokGestartet And Not cEinst.GoogleCal_SyncGestartet And Not cEinst.eTermin_SyncGestartet
                If Not b Then
                    Thread.Sleep(1000)
                    ' While a flag is set the loop polls once a second; after 30 minutes past
                    ' mLastStart the pass runs although the flag itself stays set. Example: last
                    ' start 10:00 with a flag still set, so passes resume at the first poll after
                    ' 10:30.
                    If Now > mLastStart.AddMinutes(30) Then
                        'Wenn Status länger als 30 Minuten aktiv, Status zurücksetzen
                        b = True
                    End If
                End If

                If b Then
                    mLastStart = Now

                    ' Read_All is called on every pass, and only when it returns True does any job
                    ' run.
                    If cEinst.Read_All Then

                        'Stündlich durchführen
                        If Now > dNextLongIntevall Then
                            'Speicherplatz von Systemplatten pürüfen
                            SpeicherCheck(512)
                            'Nächste Prüfung in 60 Minuten
                            dNextLongIntevall = Now.AddHours(1)

                            ' The history database and its tables are created here when the file
                            ' next to the program is missing.
                            If Not File.Exists(Path.Combine(ApplicationPath(), "history.db")) Then
                                SQLite_CreateHistoryDatabase()
                                SQLite_CreateHistoryTable()

                            End If

                            'Löschen alter Dateien in Temp
                            If c_Date(Tab_Stdrdwerte.GetWert("Android_Service_NextDelDay")) <= Date.Today Then
                                Files_Delete("*.*", cEinst.PathTemp, 7)
                                ' Storing tomorrow as the next delete day limits the temp cleanup
                                ' to the first hourly run of each day.
                                Tab_Stdrdwerte.SetWert("Android_Service_NextDelDay", Format(Date.Today.AddDays(1), "yyyy-MM-dd"))
                            End If
                            Tab_Stdrdwerte.SetWert("Android_Service_IPAddress", getIPAddress())
                            Tab_Stdrdwerte.SetWert("Android_Service_Hostname", getHostname)

                            Dim cWsAndroid As New WsAndroid
                            cWsAndroid.WriteMinMsgVersion()
                            ' These cleanups run hourly; the two SQLite ones drop rows older than
                            ' KeepDays in modSQLite_History.
                            DeleteOldErrorFiles()
                            SQLite_DeleteError()
                            SQLite_DeleteHis()
                        End If

                        If cEinst.IsActive_Android Then
                            ' The export runs on every pass, while the import is limited to the
                            ' 30-second block below.
                            ExportDo(cEinst.dsEinfVar)
                        End If

                        'Alle 30Sekunden
                        If Now > dNextIntevall Then
                            ' dNextIntevall starts at the DateTime default, so this block also
                            ' runs on the first pass; the next run counts 30 seconds from after
                            ' CheckWriteVersion.
                            CheckWriteVersion()

                            dNextIntevall = Now.AddSeconds(30)

                            If cEinst.IsActive_Android Then
                                'Zeitstempel updaten
                                Tab_Stdrdwerte.SetWert("Android_Service_LastSync", Format(Now, "yyyy-MM-dd HH:mm:ss"))
                                ImportDo()
                            End If

                            If cEinst.IsActive_Backup Then
                                Dim cBackup As New Backup
                                cBackup.Run_check()
                            End If

                        End If

                        If cEinst.eTermin_AutoSync Then
                            If Now > cEinst.eTermin_NaechsterStart Then
                                ' The flag is cleared only when the sync returns; if it throws,
                                ' the flag stays set and the restarted worker waits for the
                                ' 30-minute timeout.
                                cEinst.eTermin_SyncGestartet = True
                                Cmd19_eTermin.eTermin_SyncByToken("last", False)
                                ' eTermin_SyncIntervall is in seconds, since Read_eTermin
                                ' multiplies hours by 3600, and it counts from the end of the
                                ' sync; with 0 the sync runs on every pass.
                                cEinst.eTermin_NaechsterStart = Now.AddSeconds(cEinst.eTermin_SyncIntervall)
                                cEinst.eTermin_SyncGestartet = False
                            End If
                        End If

                        If cEinst.GoogleCal_AutoSync Then
                            If Now > cEinst.GoogleCal_NaechsterStart Then
                                cEinst.GoogleCal_SyncGestartet = True
                                Dim iSyncTage As Integer
                                ' CInt throws on an empty or non-numeric value. The flag then
                                ' stays set, so the worker that the Catch starts again waits the
                                ' 30 minutes before the next pass.
                                iSyncTage = CInt(Tab_Stdrdwerte.GetWert("Google_KalenderSyncTage"))
                                Cmd14_GoogleCal.GoogleCal_Sync(iSyncTage, False)
                                ' Same scheme as eTermin: a setting of 2 hours gives 7200 seconds,
                                ' counted from the end of the sync.
                                cEinst.GoogleCal_NaechsterStart = Now.AddSeconds(cEinst.GoogleCal_syncIntervall)
                                cEinst.GoogleCal_SyncGestartet = False
                            End If
                        End If

                    Else
                        ' With settings missing, this message is written on every pass, about once
                        ' per mInterval.
                        WriteErrorLog(Nothing, "Beim Auslesen der INI-Datei fehlen wichtige Einträge. Der Windows-Dienst kann keine Aktionen durchführen.")
                        SQLite_WriteHis("Beim Auslesen der INI-Datei fehlen wichtige Einträge. Der Windows-Dienst kann keine Aktionen durchführen.")
                    End If

                    ' The pause follows every pass, whether the settings could be read or not.
                    Thread.Sleep(mInterval)
                End If
            End While
            ' Reached only after OnStop set stopping; this releases OnStop.
            stoppedEvent.Set()
        Catch ex As Exception
            WriteErrorLog(ex)
            ' An error ends only this pass: after the pause the worker starts again, unless the
            ' service is stopping.
            Thread.Sleep(mInterval)
            ' When stopping, no new worker is queued and the event is set so OnStop can return.
            If stopping Then stoppedEvent.Set() Else ThreadPool.QueueUserWorkItem(AddressOf Me.ServiceWorkerThread)
        End Try

    End Sub

    Private Sub SytaRel_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If (Not components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            ' The base class is disposed in Finally, so this runs even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' Ein einzelner Prozess kann mehrere Windows-Dienste gleichzeitig ausführen.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SytaRel}

        ' Run blocks while the service runs; the constructor, with its event source registration,
        ' has already run by then.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Wird vom Komponenten-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ' Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    ' Das Bearbeiten ist mit dem Komponenten-Designer möglich.
    ' Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        '
        'SytaRel
        '
        Me.ServiceName = "SytaRel"

    End Sub

End Class
