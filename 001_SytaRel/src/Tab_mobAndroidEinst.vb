''' <summary>
''' Row class whose key constructor hands the name to the base lookup.
''' </summary>
Public Class Tab_mobAndroidEinst
    Inherits Tab_mobAndroidEinst_Base

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal _Name As String)
        MyBase.New(_Name)
    End Sub

End Class
