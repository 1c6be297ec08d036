''' <summary>
''' Extends Tab_eTermin_Mitarb_Base with pass-through constructors and a shared lookup, getMitarbNr.
''' The lookup reads by CalendarID and returns MitarbNr when ReadByFilter reports True, and 0
''' otherwise or on error.
''' </summary>
Public Class Tab_eTermin_Mitarb
    Inherits Global.SytaRel.Tab_eTermin_Mitarb_Base

    Public Sub New()
        MyBase.new()
    End Sub

    Public Sub New(_MitarbNr As Integer)
        MyBase.new(_MitarbNr)
    End Sub

    Public Shared Function getMitarbNr(iCalendarID As Integer) As Integer
        getMitarbNr = 0

        Try
            Dim oMitarb As New Tab_eTermin_Mitarb
            If oMitarb.ReadByFilter("CalendarID = " & iCalendarID, "") = True Then
                getMitarbNr = oMitarb.MitarbNr
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

End Class
