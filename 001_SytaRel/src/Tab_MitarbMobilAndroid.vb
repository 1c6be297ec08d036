''' <summary>
''' Forwards both constructors unchanged to Tab_MitarbMobilAndroid_Base and adds no members of its
''' own.
''' </summary>
Public Class Tab_MitarbMobilAndroid
    Inherits Tab_MitarbMobilAndroid_Base
    '*** Eigene Funktionen: ***

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(_MitArbNr As Integer)
        MyBase.New(_MitArbNr)
    End Sub

End Class
