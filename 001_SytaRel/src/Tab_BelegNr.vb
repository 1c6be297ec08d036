''' <summary>
''' NeueNr starts from the stored wert of the row named sBelegart &amp; "Nr" (or from 1 if that row
''' is missing) and returns the first number that Tab_Auftrag.GetCount does not find. The
''' constructors only forward to Tab_BelegNr_Base.
''' </summary>
Public Class Tab_BelegNr : Inherits Tab_BelegNr_Base

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal _feld As String)
        MyBase.New(_feld)
    End Sub


    Public Shared Function NeueNr(sBelegart As String) As Integer
        Dim rc As Integer = 0
        Dim sFeld As String
        Try
            Dim nNr As Integer = 0
            sFeld = sBelegart & "Nr"

            Dim BelegNr As New Tab_BelegNr(sFeld)
            If BelegNr.NoMatch Then
                nNr = 1
            Else
                nNr = c_int(BelegNr.wert)
            End If
            Dim bOK As Boolean = False
            ' Example: a stored value of 7 with 7 and 8 counted returns 9. The stored wert is not
            ' written back here.
            While Not bOK
                Dim nCount As Long = Tab_Auftrag.GetCount(sBelegart, CStr(nNr))
                If nCount Then
                    nNr = nNr + 1
                Else
                    bOK = True
                End If
            End While
            rc = nNr
        Catch ex As Exception
            Throw
        End Try
        Return rc
    End Function

End Class 'Tab_BelegNr
