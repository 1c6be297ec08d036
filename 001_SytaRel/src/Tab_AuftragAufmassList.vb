''' <summary>
''' List of Aufmass records for one Belegart, handing filter and optional sort order straight to the
''' base class.
''' </summary>
Public Class Tab_AuftragAufmassList
	Inherits Tab_AuftragAufmassList_Base
	Public Sub New(ByVal sBelegart As String, ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
		MyBase.New(sBelegart, sFilter, sOrderBy)
	End Sub
End Class
