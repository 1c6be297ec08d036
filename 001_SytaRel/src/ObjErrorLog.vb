''' <summary>
''' Holds one error record; its nine fields follow the order of the nine arguments that OnStart
''' passes to cWSLog.WriteLog.
''' </summary>
Class ObjErrorLog
    Public Source As String = ""
    Public Customer As String = ""
    Public DatabaseName As String = ""
    Public Records As Integer = 0
    Public dFunc As String = ""
    Public sCommand As String = ""
    Public ErrorNr As Integer = 0
    Public Message As String = ""
    Public StackTrace As String = ""
End Class
