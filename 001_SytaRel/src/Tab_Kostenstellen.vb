''' <summary>
''' Tab_Kostenstellen adds a shared lookup to its base class. GetKzProduktiv builds a record through
''' the string constructor for the given Kostenstelle and returns its KzProduktiv flag. If that
''' throws, the exception goes to msgError and the result stays False.
''' </summary>
Public Class Tab_Kostenstellen
    Inherits Tab_Kostenstellen_Base
    Public Sub New()
        MyBase.New
    End Sub


    Public Sub New(ByVal _Kostenstelle As String)
        MyBase.New(_Kostenstelle)
    End Sub

    Public Shared Function GetKzProduktiv(ByVal Kostenstelle As String) As Boolean
        Dim sFunc As String = "Function Tab_Kostenstellen.GetKzProduktiv " & Kostenstelle
        GetKzProduktiv = False
        Try
            Dim ks As New Tab_Kostenstellen(Kostenstelle)
            GetKzProduktiv = ks.KzProduktiv
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Function

End Class
