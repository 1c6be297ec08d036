' The monitor reads hw2000.ini with 001's IniFile (compiled in from 001_SytaRel/src/IniFile.vb).
Public Class ConfigFile
    Inherits IniFile
    Public Sub New(FilePath As String)
        MyBase.New(FilePath)
    End Sub
End Class
