''' <summary>
''' Thin subclass of Tab_RabattKdnList_Base that hands its filter and optional sort order unchanged
''' to the base constructor.
''' </summary>
Public Class Tab_RabattKdnList
	Inherits Tab_RabattKdnList_Base
	' --------------------------------------------------
	Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
		MyBase.New(sFilter, sOrderBy)
	End Sub
End Class
