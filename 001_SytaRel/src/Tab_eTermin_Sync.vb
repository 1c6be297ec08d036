''' <summary>
''' Adds no members; the integer constructor passes _KalID to Tab_eTermin_Sync_Base.
''' </summary>
Public Class Tab_eTermin_Sync
    Inherits Tab_eTermin_Sync_Base

    Public Sub New()
    End Sub

    Public Sub New(ByVal _KalID As Integer)
        MyBase.New(_KalID)
    End Sub

#Region "Zusätzliche Methoden"


#End Region
End Class
