''' <summary>
''' Adds to the inherited table class two constructors that pass their arguments straight to the
''' base, and a delete that hands the inherited DeleteByFilter a PosID filter and returns its
''' result.
''' </summary>
Public Class Tab_AuftragPosAufschlag
    Inherits Tab_AuftragPosAufschlag_Base

    Sub New(ByVal sBelegart As String)
        MyBase.New(sBelegart)
    End Sub

    Sub New(ByVal sBelegart As String, ByVal _PosAufschlagID As Integer)
        MyBase.New(sBelegart, _PosAufschlagID)
    End Sub

    Public Function Delete_ByPosID(ByVal iPosID As Integer) As Boolean
        Dim sMethode As String
        Dim sFilter As String
        ' Stays False if DeleteByFilter throws, since msgError then handles the exception and
        ' nothing reassigns the result.
        Delete_ByPosID = False

        sMethode = "Function Tab_AuftragPosAufschlag.Delete_ByPosID " & iPosID

        Try

            ' For iPosID 42 this builds the filter PosID = 42.
            sFilter = "PosID = " & iPosID
            Delete_ByPosID = DeleteByFilter(sFilter)

        Catch myEx As Exception
            Call msgError(myEx, "")
        End Try

    End Function
End Class
