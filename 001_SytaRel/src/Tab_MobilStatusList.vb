' Loads MobilStatus records by passing a WHERE filter and optional ORDER BY text to the base
' constructor.
Imports SytaRel.modAf
Imports SytaRel.modDB
Imports SytaRel.modGlobals
Imports SytaRel.modSonst
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports SytaRel.modWebUtis

Public Class Tab_MobilStatusList
    Inherits Tab_MobilStatusList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
