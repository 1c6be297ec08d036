Option Compare Text

Imports Google.Apis.Calendar.v3.Data
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public Class Tab_MobilStatusBelege
    Inherits Tab_MobilStatusBelege_Base
    Sub New()
        MyBase.New
    End Sub

    Sub New(_GUID As Integer)
        MyBase.New(_GUID)
    End Sub

    ''' <summary>
    ''' Returns True only when Insert succeeds; any exception is reported through msgError and
    ''' leaves the result False.
    ''' </summary>
    Shared Function Add(Belegart As String, BelegNr As Long, MitarbeiterNr As Long, Status As String, ProjektID As Long, Optional Bemerkungen As String = "") As Boolean
        Add = False
        Try
            ' Collapses CRLF to LF first and then widens every LF to CRLF, so mixed line endings
            ' all end as CRLF without doubled CR.
            Bemerkungen = Replace(Replace(Bemerkungen, Chr(13) + Chr(10), Chr(10)), Chr(10), Chr(13) + Chr(10))

            Dim TMP = New Tab_MobilStatusBelege()
            TMP.Belegart = Belegart
            ' CInt throws on Long values outside Integer range, and that exception lands in the
            ' Catch below.
            TMP.BelegNr = CInt(BelegNr)
            TMP.Status = Status
            TMP.ProjektID = CInt(ProjektID)
            TMP.DatumZeit = Now
            TMP.MitarbeiterNr = CInt(MitarbeiterNr)
            TMP.Bemerkungen = Bemerkungen
            Add = TMP.Insert
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
End Class
