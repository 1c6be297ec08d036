Option Strict Off

Module modImportMtk

    ''' <summary>
    ''' The value of setting sName from a settings table with the columns Name and Wert, converted
    ''' to the type of vDefault; vDefault when the table, the row or its value is missing.
    ''' </summary>
    Public Function getWertFromDS(sName As String, vDefault As Object, tb As DataTable) As Object
        Try
            If tb Is Nothing Then Return vDefault
            For Each row As DataRow In tb.Select("Name = '" & Replace(sName, "'", "''") & "'")
                Dim v As Object = row("Wert")
                If IsDBNull(v) OrElse c_str(v) = "" Then Return vDefault
                If TypeOf vDefault Is Boolean Then Return c_bool(v)
                If TypeOf vDefault Is Integer Then Return c_int(v)
                Return c_str(v)
            Next
        Catch ex As Exception
            msgError(ex, sName)
        End Try
        Return vDefault
    End Function

End Module
