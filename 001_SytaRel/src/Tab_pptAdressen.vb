Partial Public Class Tab_pptAdressen
    Inherits Tab_pptAdressen_Base

    ''' <summary>
    ''' Delegates to the base constructor without loading anything.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the key to the base constructor, which does the loading.
    ''' </summary>
    Public Sub New(_Ppt As String)
        MyBase.New(_Ppt)
    End Sub
    ''' <summary>
    ''' Loads the entry keyed "DBVersion" and returns its Value, or "" if an exception occurs.
    ''' </summary>
    Public Shared Function GetDBVersion() As String
        Dim sReturn As String = ""
        Try
            Dim Tab_pptAdressen_DBVersion As New Global.SytaRel.Tab_pptAdressen("DBVersion")
            sReturn = Tab_pptAdressen_DBVersion.Value
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return sReturn
    End Function
End Class
