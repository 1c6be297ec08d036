''' <summary>
''' Construction passes the document type, filter and sort order to the base, which loads the rows.
''' </summary>
Public Class Tab_AuftragPos_DeletedList

    Inherits Tab_AuftragPos_DeletedList_Base

    Sub New(ByVal sBelegart As String, ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sBelegart, sFilter, sOrderBy)
    End Sub

End Class
