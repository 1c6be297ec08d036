''' <summary>
''' Holds one named field and its value for an order number, plus an ID. The parameterless
''' constructor leaves all four properties at their defaults.
''' </summary>
Public Class AuftragAddData
    Public Sub New()

    End Sub
    Public Sub New(iId As Integer, sAuftragNr As String, sFeldName As String, sFeldWert As String)
        ID = iId
        AuftragNr = sAuftragNr
        FeldName = sFeldName
        FeldWert = sFeldWert
    End Sub

    Public Property ID As Integer
    Public Property AuftragNr As String
    Public Property FeldName As String
    Public Property FeldWert As String
End Class
