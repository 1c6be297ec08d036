''' <summary>
''' Passes the document type, filter and optional sort order unchanged to the base list constructor.
''' </summary>
Public Class Tab_AuftragStatusAbarbeitungHisList
    Inherits Tab_AuftragStatusAbarbeitungHisList_Base

    Public Sub New(ByVal sBelegart As String, ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sBelegart, sFilter, sOrderBy)
    End Sub

End Class
