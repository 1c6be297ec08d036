''' <summary>
''' Holds one set of labour values as plain properties. The constructor sets every number to zero
''' and Text to an empty string, so no property starts as Nothing.
''' </summary>
Public Class tmpPosLohn

    Public Sub New()
        LohnGrp = 0
        LohnMin = 0.0
        EKLohn = 0.0
        AufschlagLohn = 0.0
        VKLohn = 0.0
        Text = ""
        Menge = 0.0
    End Sub

    Public Property LohnGrp As Integer
    Public Property LohnMin As Double
    Public Property EKLohn As Double
    Public Property AufschlagLohn As Double
    Public Property VKLohn As Double
    Public Property Text As String
    Public Property Menge As Double

End Class
