''' <summary>
''' Extends Tab_Projekt_Base with lookups by Bez, using the base class's ReadByFilter, NoMatch, Bez
''' and ProjektID. The shared helpers build a short-lived record and return one of its fields.
''' </summary>
Public Class Tab_Projekt
    Inherits Tab_Projekt_Base

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(_ProjektID As Integer)
        MyBase.New(_ProjektID)
    End Sub
    ''' <summary>
    ''' Sets Bez before the read, so after a miss the property still holds the requested text.
    ''' Returns True only when NoMatch is False afterwards.
    ''' </summary>
    Public Function Read_ByBez(sBez As String) As Boolean
        Dim bRet As Boolean = False
        Try
            Bez = sBez
            ' Doubles single quotes so the value stays inside the SQL literal; for example, Hall
            ' 'A' becomes "Bez = 'Hall ''A'''".
            Dim sFilter As String = "Bez = '" & Replace(sBez, "'", "''") & "'"
            ReadByFilter(sFilter, "")
            If NoMatch = False Then bRet = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Returns an empty string when an exception occurs, otherwise whatever Bez holds after the
    ''' base constructor's read.
    ''' </summary>
    Public Shared Function GetBez(iProjektID As Integer) As String
        Dim sFuncName As String = "Function Tab_Projekt.GetBez " & iProjektID
        Dim sRet As String = ""
        Try
            Dim zRec As New Tab_Projekt(iProjektID)
            sRet = zRec.Bez
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Returns 0 when no row matches or when an error occurs.
    ''' </summary>
    Public Shared Function GetProjektIDByBez(sBez As String) As Integer
        Dim sFuncName As String = "Function Tab_Projekt.GetProjektIDByBez " & sBez
        Dim iRet As Integer = 0
        Try
            Dim zRec As New Tab_Projekt
            Dim sFilter As String = "Bez = '" & Replace(sBez, "'", "''") & "'"
            zRec.ReadByFilter(sFilter, "")
            If zRec.NoMatch = False Then iRet = zRec.ProjektID
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return iRet
    End Function
End Class
