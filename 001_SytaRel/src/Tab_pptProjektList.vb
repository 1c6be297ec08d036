''' <summary>
''' List of project setting rows. It is filled at once in the constructor.
''' </summary>
Public Class Tab_pptProjektList

    Inherits Tab_pptProjektList_Base

    '----------------------------------
    ' constructor mit Liste direkt füllen => wir rufen Fill() auf !
    '-----------------------------------
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)

    End Sub

End Class
