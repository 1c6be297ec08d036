Imports System.Runtime.InteropServices

''' <summary>
''' Logs on to a UNC share for the life of a Using block (WNetAddConnection2 / WNetCancelConnection2
''' of mpr.dll, Windows only). The runs here use no UNC path.
''' </summary>
Friend Class NetworkShareAccesser
    Implements IDisposable

    <StructLayout(LayoutKind.Sequential)>
    Private Class NETRESOURCE
        Public dwScope As Integer = 0
        Public dwType As Integer = 1 ' RESOURCETYPE_DISK
        Public dwDisplayType As Integer = 0
        Public dwUsage As Integer = 0
        Public lpLocalName As String = Nothing
        Public lpRemoteName As String = Nothing
        Public lpComment As String = Nothing
        Public lpProvider As String = Nothing
    End Class

    Private Declare Unicode Function WNetAddConnection2 Lib "mpr.dll" Alias "WNetAddConnection2W" (netResource As NETRESOURCE, password As String, username As String, flags As Integer) As Integer
    Private Declare Unicode Function WNetCancelConnection2 Lib "mpr.dll" Alias "WNetCancelConnection2W" (name As String, flags As Integer, force As Boolean) As Integer

    Private mRemoteUnc As String

    ''' <summary>
    ''' The share of the data folder (UNC_PathDaten) with the service account's own login.
    ''' </summary>
    Public Shared Function Access(einst As clsEinstellungen) As NetworkShareAccesser
        Dim sComputer As String = af_txtTrennen(Replace(einst.UNC_PathDaten, "\\", ""), "\")
        Return Access(sComputer, Nothing, Nothing)
    End Function

    Public Shared Function Access(sComputer As String, sUser As String, sPassword As String) As NetworkShareAccesser
        Dim acc As New NetworkShareAccesser With {.mRemoteUnc = "\\" & sComputer}
        Dim nr As New NETRESOURCE With {.lpRemoteName = acc.mRemoteUnc}
        Dim iErr As Integer = WNetAddConnection2(nr, sPassword, sUser, 0)
        If iErr <> 0 Then Throw New System.ComponentModel.Win32Exception(iErr)
        Return acc
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        WNetCancelConnection2(mRemoteUnc, 0, True)
    End Sub

End Class
