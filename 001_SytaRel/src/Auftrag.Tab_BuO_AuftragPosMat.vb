' Adds to the base record class a lookup of one row by order number plus position GUID, handed to
' the base's ReadByFilter.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public Class Tab_BuO_AuftragPosMat
    Inherits Tab_BuO_AuftragPosMat_Base

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(_iD As Integer)
        MyBase.New(_iD)
    End Sub

    Public Function Read_ByPosGUID(auftragNr As Long, posGUID As String) As Boolean
        Dim strFktName As String = "Function Tab_BuO_AuftragPosMat.Read " & posGUID

        Try

            Nr = CInt(auftragNr)
            posGUID = posGUID
            ' Doubling quotes and backslashes keeps the GUID inside its literal, so a'b becomes
            ' 'a''b'.
            Dim sFilter As String = "Nr = " & auftragNr & " and PosGUID = '" & Replace(Replace(posGUID, "\", "\\"), "'", "''") & "'"
            ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return Not (NoMatch)
    End Function

End Class
