''' <summary>
''' Aufmass record for one Belegart, built entirely by the base class, plus a delete of every row
''' whose PosID matches; the delete returns DeleteByFilter's result, or False once msgError has
''' reported an exception.
''' </summary>
Public Class Tab_AuftragAufmass
	Inherits Tab_AuftragAufmass_Base
	Public Sub New(ByVal sBelegart As String)
		MyBase.New(sBelegart)
	End Sub
	Public Sub New(ByVal sBelegart As String, ByVal _AufmassID As Integer)
		MyBase.New(sBelegart, _AufmassID)
	End Sub
	Public Function Delete_ByPosID(ByVal iPosID As Integer) As Boolean
		Dim msg = "Function Tab_AuftragAufmass.Delete_ByPosID " & iPosID
		Delete_ByPosID = False
		Try
			Dim sFilter = "PosID = " & iPosID
			Delete_ByPosID = DeleteByFilter(sFilter)
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
End Class
