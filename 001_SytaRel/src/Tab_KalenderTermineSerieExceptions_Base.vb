''' <summary>
''' One exception of a recurring calendar entry (ADRESSEN), keyed by ExID.
''' </summary>
Public MustInherit Class Tab_KalenderTermineSerieExceptions_Base
    Inherits Tab_KalenderTermineSerie

    Public Property ExID As Integer = 0
    Public Property NoMatch As Boolean = True

    Public Sub New()
        TableName = "KalenderTermineSerieExceptions"
    End Sub

    Public Sub New(_ExID As Integer)
        Me.New()
        ExID = _ExID
        Dim dt As DataTable = DB_Check_Init(DBGrp).FillDataTable(TableName, "SELECT ExID FROM " & TableName, "ExID = " & ExID)
        NoMatch = Not DT_HasRows(dt)
    End Sub

End Class
