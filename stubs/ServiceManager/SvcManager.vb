' Stand-in for the Windows service manager (service registration, start/stop, ServiceController status):
' a service runs under mono-service; <name>.svc in the state folder holds its exe path, <name>.lock the pid
' that mono-service writes. Linked into SytaRel_StartStop, the setup (002) and the monitor (003).
Imports System.IO
Imports System.ServiceProcess

Friend Class SvcEntry
    Public ServiceName As String
    Public Status As ServiceControllerStatus
End Class

Friend Module SvcManager
    ' The state folder: $SVC_STATE, else <temp>/sytarel-services.
    Function StateFile(name As String, ext As String) As String
        Dim d = Environment.GetEnvironmentVariable("SVC_STATE")
        If String.IsNullOrEmpty(d) Then d = Path.Combine(Path.GetTempPath(), "sytarel-services")
        Directory.CreateDirectory(d)
        Return Path.Combine(d, name & ext)
    End Function

    Sub Register(name As String, exe As String)
        File.WriteAllText(StateFile(name, ".svc"), Path.GetFullPath(exe))
    End Sub

    ' The registered exe, "" when the service is not installed.
    Function ExePath(name As String) As String
        Dim f = StateFile(name, ".svc")
        Return If(File.Exists(f), File.ReadAllText(f).Trim(), "")
    End Function

    ' The pid of the live mono-service process of this service, 0 when none runs.
    Function Pid(name As String) As Integer
        Try
            Dim p = CInt(File.ReadAllText(StateFile(name, ".lock")).Trim())
            If File.ReadAllText("/proc/" & p & "/cmdline").Contains("mono-service") Then Return p
        Catch
        End Try
        Return 0
    End Function

    Function Status(name As String) As String
        If ExePath(name) = "" Then Return "NotInstalled"
        Return If(Pid(name) > 0, "Running", "Stopped")
    End Function

    ' What ServiceController.GetServices() answers on Windows, for the registered services.
    Function GetServices() As SvcEntry()
        Dim l As New List(Of SvcEntry)
        For Each f In Directory.GetFiles(Path.GetDirectoryName(StateFile("x", "")), "*.svc")
            Dim n = Path.GetFileNameWithoutExtension(f)
            l.Add(New SvcEntry With {.ServiceName = n, .Status = If(Pid(n) > 0, ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)})
        Next
        Return l.ToArray()
    End Function

    Private Function Q(s As String) As String
        Return "'" & s.Replace("'", "'\''") & "'"
    End Function

    ' Starts mono-service detached (stdio to /dev/null) and waits up to 15 s for its pid.
    Function StartService(name As String) As Boolean
        Dim exe = ExePath(name)
        If exe = "" Then Return False
        If Pid(name) > 0 Then Return True
        Dim svc = Path.Combine(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "mono-service.exe")
        Process.Start("sh", "-c 'mono ""$0"" ""$@"" </dev/null >/dev/null 2>&1 &' " & Q(svc) & " " & Q("-l:" & StateFile(name, ".lock")) & " " & Q("-d:" & Path.GetDirectoryName(exe)) & " " & Q(exe)).WaitForExit()
        For i = 1 To 150
            If Pid(name) > 0 Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    ' SIGTERM makes mono-service call OnStop and end; waits up to 60 s for it.
    Function StopService(name As String) As Boolean
        Dim p = Pid(name)
        If p > 0 Then Process.Start("kill", p.ToString()).WaitForExit()
        For i = 1 To 600
            If Pid(name) = 0 Then File.Delete(StateFile(name, ".lock")) : Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    Sub RemoveService(name As String)
        StopService(name)
        File.Delete(StateFile(name, ".svc"))
    End Sub
End Module
