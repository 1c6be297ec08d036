''' <summary>
''' Concrete class whose two constructors only forward, with or without _GUID, to its base class.
''' </summary>
Public Class Tab_ws_Log
    Inherits Tab_ws_Log_Base

    Sub New()
        MyBase.New()
    End Sub
    Sub New(_GUID As String)
        MyBase.New(_GUID)
    End Sub

End Class
