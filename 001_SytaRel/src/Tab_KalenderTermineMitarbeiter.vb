''' <summary>
''' Concrete row class whose two constructors only forward to Tab_KalenderTermineMitarbeiter_Base.
''' </summary>
Public Class Tab_KalenderTermineMitarbeiter
    Inherits Tab_KalenderTermineMitarbeiter_Base
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(_KalID As Integer, _MitarbeiterNr As Integer)
        MyBase.New(_KalID, _MitarbeiterNr)
    End Sub
End Class
