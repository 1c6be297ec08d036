' Reads, writes and removes keys and sections of the INI file at Path. It calls the kernel32
' profile functions when OnWindows is true and ProfileRead/ProfileWrite otherwise. The constructor
' ensures the file exists, and every key or section call first checks that Path is set and the
' file is present. Save copies the file and can move Path to the copy, and Delete removes it.
Option Compare Text
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ServiceProcess

Partial Public Class IniFile

    Protected Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpSchlüsselName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Protected Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' This reuses WritePrivateProfileStringA and passes zeros in the key and value slots, which
    ''' the API reads as null, so the whole section is deleted.
    ''' </summary>
    Protected Declare Ansi Function DeletePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal Section As String, ByVal NoKey As Integer, ByVal NoSetting As Integer, ByVal FileName As String) As Integer

    Public Property Path As String

    Public Sub New(FilePath As String)
        ' In VB, Nothing compares equal to "", so a null path also throws here.
        If FilePath = "" Then Throw New Exception("Dateipfad ist leer")
        ' A missing file is created empty, and Close releases the handle so the profile API can
        ' open it.
        If Not File.Exists(FilePath) Then File.CreateText(FilePath).Close()
        Path = FilePath
    End Sub

    Public Function ReadValue(Section As String, Key As String, Optional DefaultValue As String = "", Optional BufferSize As Integer = 1024) As String
        If Path = "" Or Not File.Exists(Path) Then
            ' A missing file yields Nothing, not DefaultValue.
            Return Nothing
        Else
            If Not OnWindows Then Return ProfileRead(Section, Key, DefaultValue, BufferSize)
            ' The API fills this space-padded buffer and returns the number of characters copied.
            ' With BufferSize 1024 and a stored value "abc", it returns 3 and Left returns "abc".
            ' Longer values are cut to fit the buffer.
            Dim buffer As String = Space(BufferSize)
            Dim length As Integer
            length = GetPrivateProfileString(Section, Key, DefaultValue, buffer, BufferSize, Path)
            Return Left(buffer, length)
        End If
    End Function

    Public Function WriteValue(Section As String, Key As String, Value As String) As Boolean
        If Path = "" Or Not File.Exists(Path) Then
            Return False
        Else
            If Not OnWindows Then Return ProfileWrite(Section, Key, Value)
            Dim result As Integer = WritePrivateProfileString(Section, Key, Value, Path)
            Return result <> 0
        End If
    End Function

    Public Function RemoveKey(Section As String, Key As String) As Boolean
        If Path = "" Or Not File.Exists(Path) Then
            Return False
        Else
            If Not OnWindows Then Return ProfileWrite(Section, Key, Nothing)
            ' A null value makes the API delete just this key.
            Dim result As Integer = WritePrivateProfileString(Section, Key, Nothing, Path)
            Return result <> 0
        End If
    End Function

    Public Function RemoveSection(Section As String) As Boolean
        If Path = "" Or Not File.Exists(Path) Then
            Return False
        Else
            If Not OnWindows Then Return ProfileWrite(Section, Nothing, Nothing)
            Dim result As Integer = DeletePrivateProfileSection(Section, 0, 0, Path)
            Return result <> 0
        End If
    End Function

    Public Function Save(TargetPath As String, Optional JustCopy As Boolean = False) As Boolean
        ' This checks only the folder, not the file. File.Copy throws if the source is missing or
        ' TargetPath already exists.
        If Path = "" Or Not Directory.Exists(IO.Path.GetDirectoryName(Path)) Then
            Return False
        Else
            File.Copy(Path, TargetPath)
            If File.Exists(TargetPath) Then
                ' Unless JustCopy is set, later calls act on the copy.
                If Not JustCopy Then Path = TargetPath
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Public Function Delete() As Boolean
        If Path = "" Then
            Return False
        Else
            If File.Exists(Path) Then File.Delete(Path)
            ' This is also true when the file was already absent.
            Return Not File.Exists(Path)
        End If
    End Function

End Class
