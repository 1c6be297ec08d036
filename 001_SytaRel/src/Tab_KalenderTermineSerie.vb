''' <summary>
''' The series rules of recurring calendar entries (ADRESSEN).
''' </summary>
Public Class Tab_KalenderTermineSerie

    Public Property DBGrp As String = "ADRESSEN"
    Public Property TableName As String = "KalenderTermineSerie"

    Public Function DeleteByFilter(sFilter As String) As Boolean
        Try
            DB_Execute(DB_Check_Init(DBGrp), SQL_GetDelStr(TableName, sFilter))
            Return True
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return False
    End Function

End Class
