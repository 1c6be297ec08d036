''' <summary>
''' Concrete class over the _Base; the constructors only forward their arguments.
''' </summary>
Public Class Tab_KalenderTermineSerieExceptions
	Inherits Tab_KalenderTermineSerieExceptions_Base

	Sub New()
		MyBase.New()
	End Sub
	Sub New(_ExID As Integer)
		MyBase.New(_ExID)
	End Sub

End Class
