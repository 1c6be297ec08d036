''' <summary>
''' Loads one deleted-position record by position GUID and document number. Read stores both keys,
''' doubles any single quote in the GUID so it stays inside the quoted filter literal, calls
''' ReadByFilter and returns Not NoMatch. Any exception goes to msgError and returns False.
''' </summary>
Public Class Tab_AuftragPos_Deleted

    Inherits Tab_AuftragPos_Deleted_Base
    Sub New(ByVal sBelegart As String)
        MyBase.New(sBelegart)
    End Sub
    Sub New(ByVal sBelegart As String, ByVal _ID As Integer)
        MyBase.New(sBelegart, _ID)
    End Sub

    Public Function Read(ByVal sPosGUID As String, ByVal iBelegNr As Integer) As Boolean
        Dim bRead As Boolean = False
        Dim msg As String = "Function Tab_AuftragPos_Deleted.Read " & sPosGUID & ", " & iBelegNr
        Try
            posGUID = sPosGUID
            BelegNr = iBelegNr
            ReadByFilter("posGUID = '" & Replace(sPosGUID, "'", "''") & "' and BelegNr = " & iBelegNr, "")
            bRead = Not NoMatch
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRead
    End Function

End Class
