''' <summary>
''' Represents one order position row. Read_ByPosGUID looks it up by order number plus position
''' GUID: it doubles any single quotes in the GUID, stores both keys on the object, calls
''' ReadByFilter and returns Not NoMatch, also after an error was reported.
''' </summary>
Public Class Tab_BuO_AuftragPos
    Inherits Tab_BuO_AuftragPos_Base


    Public Sub New()
        MyBase.New()
        'nix
    End Sub

    Public Sub New(ByVal _PosiD As Integer)
        MyBase.New(_PosiD)
    End Sub


    Public Function Read_ByPosGUID(ByVal auftragNr As Long, ByVal _posGUID As String) As Boolean
        Dim sActProcName As String = "Function Tab_BuO_AuftragPos.Read " & _posGUID

        Try
            Dim sFilter As String = "Nr = " & auftragNr & " and PosGUID = '" & Replace(_posGUID, "'", "''") & "'"
            Nr = CInt(auftragNr)
            posGUID = _posGUID

            ReadByFilter(sFilter, "")
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function

End Class
