' Thin subclass that forwards both constructors, including the one taking _DateiNr, to
' Tab_DokumentDateien_Base.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Public Class Tab_DokumentDateien

    Inherits Tab_DokumentDateien_Base

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(_DateiNr As String)
        MyBase.New(_DateiNr)
    End Sub

End Class
