''' <summary>
''' Passes its Belegart, filter text and optional sort order (empty by default) unchanged to the
''' base list constructor.
''' </summary>
Public Class Tab_AuftragPosAufschlagList
    Inherits Tab_AuftragPosAufschlagList_Base

    Sub New(ByVal sBelegart As String,
            ByVal sFilter As String,
            Optional ByVal sOrderBy As String = "")
        MyBase.New(sBelegart, sFilter, sOrderBy)
    End Sub

End Class
