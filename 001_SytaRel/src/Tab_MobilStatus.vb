' Adds one MobilStatus row through the shared Add method, which fills a new instance with the
' given values and the current time, then inserts it.
Imports SytaRel.modAf
Imports SytaRel.modDB
Imports SytaRel.modSonst
Imports SytaRel.modWebUtis

Public Class Tab_MobilStatus
    Inherits Tab_MobilStatus_Base

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(_ID As Integer)
        MyBase.New(_ID)
    End Sub


    ''' <summary>
    ''' Belegart is stored as Tabelle; errors go to msgError and are not rethrown, so callers get no
    ''' sign that the insert failed.
    ''' </summary>
    Public Shared Sub Add(Belegart As String, KeyID As Long, KeyStr As String, MitarbNr As Long, Optional kzGesendet As Boolean = False, Optional KzFehler As Boolean = False, Optional Fehler As String = "")
        Try
            Dim Obj As New Tab_MobilStatus

            Obj.Tabelle = Belegart
            Obj.KeyID = KeyID
            Obj.KeyStr = KeyStr
            Obj.Datum = Now
            Obj.MitarbNr = MitarbNr
            ' Status is only "Gesendet" or "Eingelesen"; KzFehler and Fehler are stored
            ' independently of it.
            If kzGesendet Then
                Obj.Status = "Gesendet"
            Else
                Obj.Status = "Eingelesen"
            End If
            Obj.KzFehler = KzFehler
            Obj.Fehler = Fehler

            Obj.Insert()
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


End Class
