Imports MySql.Data.MySqlClient
Public Class Tab_RabattKdnLFList
    Inherits Tab_RabattKdnLFList_Base

    ''' <summary>
    ''' Forwards the filter and optional sort clause to the base constructor, which loads the rows
    ''' immediately.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
