''' <summary>
''' Writes one status-history row for an order number through the base class's Insert. Add creates a
''' new GUID, converts AuftragNr with CInt, stamps the current time, stores the remarks and leaves
''' Status, StatusU, Sachbearbeiter and Kategorie empty. A non-numeric AuftragNr makes CInt throw;
''' the error is reported and False is returned.
''' </summary>
Public Class Tab_AuftragStatusAbarbeitungHis
    Inherits Tab_AuftragStatusAbarbeitungHis_Base

    Public Sub New(ByVal sBelegart As String)
        MyBase.New(sBelegart)
    End Sub

    Public Sub New(ByVal sBelegart As String, ByVal _GUID As String)
        MyBase.New(sBelegart, _GUID)
    End Sub

    Public Shared Function Add(ByVal sBelegart As String _
                                  , ByVal AuftragNr As String _
                                  , ByVal StatusBemerkungen As String) As Boolean
        Dim result As Boolean = False
        Try
            Dim oItem As New Tab_AuftragStatusAbarbeitungHis(sBelegart)
            oItem.GUID = GUID_Create()
            oItem.Nr = CInt(AuftragNr)
            oItem.Status = ""
            oItem.StatusU = ""
            oItem.StatusDatumZeit = Now()
            oItem.Sachbearbeiter = ""
            oItem.StatusBemerkungen = StatusBemerkungen
            oItem.Kategorie = ""
            result = oItem.Insert()

        Catch ex As Exception
            msgError(ex)
        End Try
        Return result
    End Function

End Class
