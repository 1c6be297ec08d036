' Concrete history list that simply hands the filter and sort order to its base.
Imports MySql.Data.MySqlClient

Public Class Tab_BuO_AuftragStatusHistorieList
    Inherits Tab_BuO_AuftragStatusHistorieList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
