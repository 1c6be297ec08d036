''' <summary>
''' Thin concrete classes over Tab_Preisliste_Base and Tab_PreislisteList_Base that only pass their
''' constructor arguments on to the base constructors.
''' </summary>
Public Class Tab_Preisliste
    Inherits Tab_Preisliste_Base
    Sub New()
        MyBase.New
    End Sub
    Sub New(_Nr As Integer)
        MyBase.New(_Nr)
    End Sub
End Class
Public Class Tab_PreislisteList
    Inherits Tab_PreislisteList_Base
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
