''' <summary>
''' Holds the ADRESSEN AnlagenTypen rows matching sFilter, each loaded as a Tab_AnlagenTypen by
''' integer AnlTypeID.
''' </summary>
Public MustInherit Class Tab_AnlagenTypenList_Base
    Inherits Tab_KeyList(Of Tab_AnlagenTypen)

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Fill(DB_Check_Init("ADRESSEN"), "AnlagenTypen", "AnlTypeID", sFilter, sOrderBy, Function(k) New Tab_AnlagenTypen(c_int(k)))
    End Sub

End Class
