Imports Google.Apis.Calendar.v3.Data
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public Class Tab_MobilStatusBelegeList
    Inherits Tab_MobilStatusBelegeList_Base

    ''' <summary>
    ''' Passes both strings on as raw SQL fragments, and the base constructor runs the query
    ''' immediately.
    ''' </summary>
    Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
