Option Strict Off
Option Explicit On
Imports MySql.Data.MySqlClient
Public Class Tab_AuftragLagerBuchung
	Inherits Tab_AuftragLagerBuchung_Base
	
	Public Sub New()
		MyBase.New()
	End Sub
	
    ''' <summary>
    ''' Returns the ID of the row whose BelegNr and GUID both match. It returns 0 when no row
    ''' matches, when the lookup throws, or when GUID contains an apostrophe or backslash, because
    ''' GUID is spliced between single quotes in the filter text.
    ''' </summary>
    Public Shared Function GetIDByGUID(BelegNr As Long, GUID As String) As Integer
        Dim Result As Integer = 0
        Try
            If InStr(GUID, "'") > 0 OrElse InStr(GUID, "\") > 0 Then Return Result

            Dim oPos As New Tab_AuftragLagerBuchung()

            oPos.ReadByFilter("BelegNr = " & BelegNr & " and GUID = '" & GUID & "'", "")

            If Not oPos.NoMatch Then Result = oPos.ID

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Result
    End Function

End Class
