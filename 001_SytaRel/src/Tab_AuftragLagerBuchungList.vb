Option Strict Off
Option Explicit On
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public Class Tab_AuftragLagerBuchungList
    Inherits Tab_AuftragLagerBuchungList_Base

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The implicit base New() runs DB_Check_Init first, then Items is filled with the rows
    ''' matching sFilter, sorted by ID.
    ''' </summary>
    Sub New(ByVal sFilter As String)

        Fill(sFilter, "ID")

    End Sub
End Class
