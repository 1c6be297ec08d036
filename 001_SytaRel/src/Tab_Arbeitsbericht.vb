''' <summary>
''' One working-time row; the app keys its rows by GUID.
''' </summary>
Public Class Tab_Arbeitsbericht
    Inherits Tab_Arbeitsbericht_Base

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Loads the row with this GUID; check NoMatch before using it.
    ''' </summary>
    Public Sub New(_GUID As String)
        MyBase.New()
        GUID = _GUID
        ReadByFilter("GUID = '" & Replace(_GUID, "'", "''") & "'")
    End Sub

End Class
