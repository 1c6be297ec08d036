''' <summary>
''' Both classes add nothing to their base classes and pass constructor arguments straight through:
''' one builds a single entry, empty or by ident number, the other a filtered list.
''' </summary>
Public Class Tab_Artikel
    Inherits Tab_Artikel_Base

    Sub New()
        MyBase.New()
    End Sub

    Sub New(_IdentNr As String)
        MyBase.New(_IdentNr)
    End Sub
End Class

Public Class Tab_ArtikelList
    Inherits Tab_ArtikelList_Base
    ''' <summary>
    ''' sFilter and sOrderBy go to the base unchanged, and leaving out sOrderBy passes an empty
    ''' string.
    ''' </summary>
    Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
