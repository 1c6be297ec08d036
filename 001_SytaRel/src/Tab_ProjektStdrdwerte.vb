' Adds shared helpers that read and write one stored text value by its key name. GetWert loads the
' record through the keyed base constructor and returns its wert. SetWert inserts the record when
' that load finds nothing and updates it otherwise, and GetWert_int converts GetWert's text with
' c_int.
Imports System.Data.OleDb


Public Class Tab_ProjektStdrdwerte
    Inherits Tab_ProjektStdrdwerte_Base

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(_feld As String)
        MyBase.New(_feld)
    End Sub

    Public Shared Function GetWert(sFeld As String) As String
        Dim sWert As String = ""
        Try
            Dim rec As New Tab_ProjektStdrdwerte(sFeld)
            sWert = rec.wert
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return sWert
    End Function

    Public Shared Function SetWert(sFeld As String, sWert As String) As Boolean
        SetWert = False
        Try
            Dim rec As New Tab_ProjektStdrdwerte(sFeld)
            ' NoMatch from the keyed load chooses between Insert and Update. Their results are not
            ' checked, so True only means no exception occurred.
            If rec.NoMatch Then
                rec.feld = sFeld
                rec.wert = sWert
                rec.Insert()
            Else
                rec.wert = sWert
                rec.Update()
            End If
            SetWert = True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return SetWert
    End Function

    Public Shared Function GetWert_int(sFeld As String) As Integer
        Dim iWert As Integer = 0
        Try
            Dim sWert As String = GetWert(sFeld)
            iWert = c_int(sWert)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return iWert
    End Function

End Class
