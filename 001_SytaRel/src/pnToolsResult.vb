''' <summary>
''' Outcome of a tool function: isOK, the error text, and a second result value.
''' </summary>
Public Class pnToolsResult
    Public Property isOK As Boolean = False
    Public Property ErrorMsg As String = ""
    Public Property par2 As String = ""
End Class
