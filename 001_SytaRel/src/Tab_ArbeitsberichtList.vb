''' <summary>
''' The working-time rows that match a filter.
''' </summary>
Public Class Tab_ArbeitsberichtList
    Inherits Tab_KeyList(Of Tab_Arbeitsbericht)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Fill(DB_Check_Init("ARBEIT"), "Arbeitsbericht", "GUID", sFilter, sOrderBy, Function(k) New Tab_Arbeitsbericht(c_str(k)))
    End Sub

End Class
