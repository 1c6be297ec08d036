''' <summary>
''' Reads and writes single named default values: each instance is looked up by a field name through
''' the base class and exposes the stored value as Wert. The shared helpers return it as a string,
''' an integer or a Boolean. SetWert inserts a new row when the lookup reports NoMatch and otherwise
''' updates the found row.
''' </summary>
Public Class Tab_Stdrdwerte
    Inherits Tab_Stdrdwerte_Base

    Sub New()
        MyBase.New()
    End Sub

    Sub New(_feld As String)
        MyBase.new(_feld)
    End Sub

#Region "Shared"

    Public Shared Function GetWert(sFeld As String) As String

        GetWert = ""

        Try

            Dim obj As New Tab_Stdrdwerte(sFeld)
            GetWert = obj.Wert

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

    End Function

    Public Shared Function GetWert_int(sFeld As String) As Integer

        GetWert_int = 0

        Try

            GetWert_int = c_int(GetWert(sFeld))

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

    End Function

    Public Shared Function getBool(sFld As String) As Boolean

        getBool = False

        Try

            Dim oTab As New Tab_Stdrdwerte(sFld)
            ' If no row is found, or any error occurs, the result is False and nothing is
            ' reported.
            If Not oTab.NoMatch Then getBool = c_bool(oTab.Wert)

        Catch ex As Exception
        End Try

    End Function

    Public Shared Function SetWert(sFeld As String, sWert As String) As Boolean

        SetWert = False

        Try

            Dim obj As New Tab_Stdrdwerte(sFeld)
            If obj.NoMatch Then
                obj.feld = sFeld
                obj.Wert = sWert
                obj.Insert()
            Else
                obj.Wert = sWert
                obj.Update()
            End If
            ' Set once Insert or Update has been called, regardless of the Boolean those calls
            ' return.
            SetWert = True

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

    End Function

#End Region

End Class
