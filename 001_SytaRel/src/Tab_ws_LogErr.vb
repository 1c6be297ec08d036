''' <summary>
''' Concrete log-error record built on Tab_ws_LogErr_Base, with constructors that pass an ID on and
''' three shared test routines. test_Insert writes a record with Aktion "Test" and the current time.
''' test_Update and test_Read load the record matching the filter ID = 144: the first changes it
''' only when NoMatch is False, and the second returns its ZusatzInfo. Each routine swallows any
''' exception.
''' </summary>
Public Class Tab_ws_LogErr
    Inherits Tab_ws_LogErr_Base

    Public Sub New()

    End Sub
    Public Sub New(_ID As Integer)
        MyBase.New(_ID)
    End Sub

    Public Shared Sub test_Insert()
        Try
            Dim tab As New Tab_ws_LogErr()
            tab.Aktion = "Test"
            tab.DatumZeit = Now
            tab.Insert()
        Catch ex As Exception
            'DDD: nix
        End Try
    End Sub
    Public Shared Sub test_Update()
        Try
            Dim tab As New Tab_ws_LogErr()
            tab.ReadByFilter("ID = 144", "")
            If tab.NoMatch = False Then
                tab.Aktion = "Test"
                tab.DatumZeit = Now
                tab.Update()
            End If
        Catch ex As Exception
            'DDD: nix
        End Try
    End Sub
    Public Shared Function test_Read() As String
        Dim Antw As String = ""
        Try
            Dim tab As New Tab_ws_LogErr()
            tab.ReadByFilter("ID = 144", "")
            Antw = tab.ZusatzInfo
        Catch ex As Exception
            'DDD: nix
        End Try
        Return Antw
    End Function

End Class
