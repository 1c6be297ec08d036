' Stand-in for SytaRel_StartStop.exe, the Windows helper that starts or stops the SytaRel service
' ("Start" / "Stop", quotes allowed): here through the service-manager stand-in (SvcManager.vb).
Module StartStop
    Function Main(args() As String) As Integer
        Dim a = If(args.Length > 0, args(0).Trim(""""c).ToLower(), "")
        If a = "start" AndAlso SvcManager.StartService("SytaRel") Then Return 0
        If a = "stop" AndAlso SvcManager.StopService("SytaRel") Then Return 0
        Console.Error.WriteLine("SytaRel_StartStop Start|Stop: " & a & " fehlgeschlagen (Dienst " & SvcManager.Status("SytaRel") & ")")
        Return 1
    End Function
End Module
