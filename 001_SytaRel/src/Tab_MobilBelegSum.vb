''' <summary>
''' Tab_MobilBelegSum's add looks up a record by document type and number through the two-argument
''' base constructor, and inserts it with those values only when NoMatch is set afterwards. The
''' result of Insert is not checked. add therefore returns True whenever no exception occurs,
''' whether or not a row was written, and any exception goes to msgError.
''' </summary>
Public Class Tab_MobilBelegSum
    Inherits Tab_MobilBelegSum_Base

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal _Belegart As String, ByVal _Nr As Integer)
        MyBase.New(_Belegart, _Nr)
    End Sub

    Public Shared Function add(ByVal auftragNr As Long, ByVal sBelegart As String) As Boolean
        Dim functionReturnValue As Boolean = False

        Try

            Dim tab As New Tab_MobilBelegSum(sBelegart, auftragNr)

            If tab.NoMatch Then
                tab.Belegart = sBelegart
                tab.Nr = auftragNr
                tab.Insert()
            End If

            functionReturnValue = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return functionReturnValue
    End Function

End Class
