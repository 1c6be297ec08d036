''' <summary>
''' Loads one customer object row by customer number and object name through the inherited
''' ReadByFilter. The name is escaped to suit the database that dbAdressen reports. GetObjID wraps
''' this lookup and returns only the ObjID.
''' </summary>
Public Class Tab_KdnObj
    Inherits Tab_KdnObj_Base

    Sub New()

    End Sub
    Sub New(_ObjID As Integer)
        MyBase.New(_ObjID)

    End Sub
    Sub New(_KundenNr As Integer, _Objekt As String)

        Dim sSub As String = "Sub Tab_KdnObj.new " & _KundenNr & ", " & _Objekt
        Try
            KundenNr = _KundenNr
            If (modGlobals.dbAdressen.IsMySQL) Then
                ' Backslashes are doubled before quotes get their backslash, so O'Hara becomes
                ' O\'Hara; the reverse order would give O\\'Hara.
                Objekt = _Objekt.Replace("\", "\\").Replace("'", "\'")
            Else
                Objekt = _Objekt.Replace("'", "''")
            End If
            Dim sFilter As String = "KundenNr = " & KundenNr & " and Objekt = '" & Objekt & "'"

            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Public Shared Function GetObjID(_KundenNr As String, _Objekt As String) As Integer
        Dim sFunc As String = "Function Tab_Mitarb.GetObjID " & _KundenNr & ", " & _Objekt
        Dim pId As Integer = 0
        Try
            ' CInt throws on a non-numeric customer number; msgError reports it and 0 is returned.
            Dim pObj As New Tab_KdnObj(CInt(_KundenNr), _Objekt)
            pId = pObj.ObjID
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pId
    End Function

End Class
