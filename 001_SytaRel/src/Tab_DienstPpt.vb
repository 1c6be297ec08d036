' Reads and writes single DienstPpt values by Feld key: each method builds a fresh Tab_DienstPpt,
' whose constructor loads the row and sets NoMatch, then returns Wert or inserts or updates.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Public Class Tab_DienstPpt

    Inherits Tab_DienstPpt_Base

    Public Sub New()
        MyBase.New()


    End Sub

    Public Sub New(_Feld As String)
        MyBase.New(_Feld)
    End Sub


    ''' <summary>
    ''' Ignores this instance's own fields: it reads through a new Tab_DienstPpt keyed by sFeld and
    ''' returns its Wert, or the empty string when the row is missing or the read fails.
    ''' </summary>
    Public Function GetWert(sFeld As String) As String

        'zu finden unter sFiedl einen Wert aufheben
        GetWert = ""
        Try
            Dim DP As New Tab_DienstPpt(sFeld)
            If DP.NoMatch = False Then
                GetWert = DP.Wert
            End If
        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Inserts the row when it is missing, otherwise changes only Wert. sGrp is used only for a new
    ''' row, and Update writes back the Grp just read. The result is always the empty string, and
    ''' errors go to msgError.
    ''' </summary>
    Public Function SetWert(sFeld As String, sWert As String, sGrp As String) As String

        'zu finden unter sFiedl einen Wert aufheben
        SetWert = ""
        Try
            Dim DP As New Tab_DienstPpt(sFeld)
            If DP.NoMatch = True Then
                DP.Feld = sFeld
                DP.Wert = sWert
                DP.Grp = sGrp
                DP.Insert()
            Else
                DP.Wert = sWert
                DP.Update()
            End If

        Catch ex As Exception
            msgError(ex)
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Shared form of GetWert that can be called without an instance. An exception here returns the
    ''' empty string without calling msgError.
    ''' </summary>
    Public Shared Function Get_DienstPpt(sFeld As String) As String
        Dim DP As Tab_DienstPpt

        'zu finden unter sFiedl einen Wert aufheben
        Get_DienstPpt = ""
        Try
            DP = New Tab_DienstPpt(sFeld)
            If DP.NoMatch = False Then
                Get_DienstPpt = DP.Wert
            End If
        Catch ex As Exception
            Exit Function
        End Try

    End Function

End Class
