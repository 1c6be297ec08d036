' List of mobAndroidEinst rows that is filled through the base constructor from a filter and an
' optional sort order.
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public Class Tab_mobAndroidEinstList
    Inherits Tab_mobAndroidEinstList_Base

    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
