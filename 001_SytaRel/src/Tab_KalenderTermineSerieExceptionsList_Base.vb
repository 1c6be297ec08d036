''' <summary>
''' Holds the ADRESSEN KalenderTermineSerieExceptions rows matching sFilter, each loaded by integer
''' ExID; a query without rows leaves Items empty.
''' </summary>
Public MustInherit Class Tab_KalenderTermineSerieExceptionsList_Base
    Inherits Tab_KeyList(Of Tab_KalenderTermineSerieExceptions)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Fill(DB_Check_Init("ADRESSEN"), "KalenderTermineSerieExceptions", "ExID", sFilter, sOrderBy, Function(k) New Tab_KalenderTermineSerieExceptions(c_int(k)))
    End Sub

End Class
