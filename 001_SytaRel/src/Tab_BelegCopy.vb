' Extends the base class with a shared check: it reports whether a source document, given by type
' and number, has a BelegCopy row whose target type is 'Rechnung'.
Partial Public Class Tab_BelegCopy
    Inherits Tab_BelegCopy_Base

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(_BelegCopyID As Integer)
        MyBase.New(_BelegCopyID)

    End Sub

    Shared Function BelegIsCopy2Rechnung(ByVal Belegart As String, ByVal BelegNr As Integer) As Boolean
        Dim rc As Boolean = False
        Try
            Dim BCL As New Tab_BelegCopy
            ' Single quotes in the type are doubled so that the value stays one SQL string
            ' literal.
            Dim sFilter1 As String = "QBelegart = '" & Replace(Belegart, "'", "''") & "' And QBelegNr = " & BelegNr & " And ZBelegart = 'Rechnung' "
            BCL.ReadByFilter(sFilter1, "")
            If Not BCL.NoMatch Then rc = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc

    End Function



End Class
