''' <summary>
''' Concrete list type that fills itself through the base constructor.
''' </summary>
Public Class Tab_MobilSpoolList
	Inherits Tab_MobilSpoolList_Base

	Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
		MyBase.New(sFilter, sOrderBy)
	End Sub

End Class
