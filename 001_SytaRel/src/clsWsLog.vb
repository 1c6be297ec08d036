''' <summary>
''' The service's action log (cWSLog): Ws_Log on the data folder of the settings, with every
''' argument optional in the order that ObjErrorLog names.
''' </summary>
Public Class clsWsLog
    Inherits Ws_Log

    Public Sub New()
        MyBase.New(If(cEinst Is Nothing, "", cEinst.PathDaten))
    End Sub

    Public Overloads Function WriteLog(Optional Aktion As String = "", Optional Tabelle As String = "", Optional Key As String = "", Optional MitarbNr As Integer = 0, Optional Zusatzinfo As String = "", Optional Dateiname As String = "", Optional isErr As Integer = 0, Optional MeldungKurz As String = "", Optional MeldungLang As String = "") As Boolean
        Return MyBase.WriteLog(Aktion, Tabelle, Key, MitarbNr, Zusatzinfo, Dateiname, isErr, MeldungKurz, MeldungLang)
    End Function

End Class
