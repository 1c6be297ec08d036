''' <summary>
''' Concrete list class; the filter and order are passed unchanged to the base.
''' </summary>
Public Class Tab_KalenderTermineSerieExceptionsList
	Inherits Tab_KalenderTermineSerieExceptionsList_Base

	Sub New(sFilter As String, Optional sOrderBy As String = "")
		MyBase.New(sFilter, sOrderBy)
	End Sub

End Class
