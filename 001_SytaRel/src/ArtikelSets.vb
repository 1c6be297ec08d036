' Thin subclasses that pass a position id, or a filter and sort order, straight on to their base
' classes and add nothing of their own.
Imports MySql.Data.MySqlClient

Public Class Tab_ArtSetPos

    Inherits Tab_ArtSetPos_Base

    Public Sub New()
    End Sub

    Public Sub New(_PosiD As Integer)
        MyBase.New(_PosiD)
    End Sub

End Class

Public Class Tab_ArtSetPosList
    Inherits Tab_ArtSetPosList_Base
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
