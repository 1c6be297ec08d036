''' <summary>
''' Thin subclasses that only forward their constructors to Tab_PreislistePos_Base and
''' Tab_PreislistePosList_Base, adding no members of their own.
''' </summary>
Public Class Tab_PreislistePos
    Inherits Tab_PreislistePos_Base

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(_Nr As Integer, _IdentNr As String)
        MyBase.New(_Nr, _IdentNr)

    End Sub
End Class

Public Class Tab_PreislistePosList
    Inherits Tab_PreislistePosList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
