''' <summary>
''' Thin subclass passing its row and dataset constructors straight to Mob_ArtsetTree_Base.
''' </summary>
Public Class Mob_ArtsetTree
    Inherits Global.SytaRel.Mob_ArtsetTree_Base


    Public Sub New()
    End Sub

    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub

    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
    End Sub

End Class
