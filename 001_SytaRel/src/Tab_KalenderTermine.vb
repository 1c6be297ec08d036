''' <summary>
''' Wraps one KalenderTermine row and adds a soft delete for the Google sync. DeleteU marks the
''' entry only in memory: it prepends a timestamped note to Beschreibung, clears Belegart and the
''' three Melde dates, and resets TransferStatus. For recurring entries it also deletes the linked
''' series and exception rows at once. Delete runs DeleteU and then Update, and isDelete recognizes
''' a marked entry by a VonDatum more than 90 years back.
''' </summary>
Public Class Tab_KalenderTermine
    Inherits Tab_KalenderTermine_Base

    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(_GUID As String)
        MyBase.new(_GUID)
    End Sub
    Public Sub New(sGoogleUID As String, iMitarbNr As Integer)
        GoogleUID = sGoogleUID
        MitarbeiterNr = iMitarbNr
        KzAufgabe = False
        ' Apostrophes in the UID are doubled so it stays one SQL string literal; entries with
        ' KzAufgabe set are not matched.
        ReadByFilter("GoogleUID = '" & Replace(sGoogleUID, "'", "''") & "' and mitarbeiterNr = " & iMitarbNr & " and Not KzAufgabe", "")
    End Sub


    Public Function Delete() As Boolean
        Dim bRet As Boolean = False
        Try
            If DeleteU() Then
                Update()
                bRet = True
            End If
        Catch ex As Exception

        End Try
        Return bRet
    End Function

    Public Function DeleteU() As Boolean
        Dim bRet As Boolean = False
        Try
            Dim Msg As String = "Gelöscht " & Format(Date.Now, "dd.MM.yyyy HH:mm:ss") & " von Google Sync"
            Beschreibung = Msg & vbCrLf & vbCrLf & Beschreibung
            Belegart = ""
            MeldeDatumZeit = getDBNullDate()
            MeldeDatum = getDBNullDate()
            MeldeZeit = getDBNullDate()

            ' Dates not yet older than 90 years move back 100 years, so repeated calls shift them
            ' only once; an entry from this year lands 100 years back, which isDelete reports as
            ' deleted.
            If VonDatum > DateTime.Now.AddYears((-90)) Then VonDatum = VonDatum.AddYears((-100))
            If BisDatum > DateTime.Now.AddYears((-90)) Then BisDatum = BisDatum.AddYears((-100))

            TransferStatus = 0
            LastUpdated = Date.Now

            If IsRecurring Then
                IsRecurring = False
                Dim KTSTab As New Tab_KalenderTermineSerie
                KTSTab.DeleteByFilter("KalID = " & ID)
                Dim KTSATab As New Tab_KalenderTermineSerieExceptions
                KTSATab.DeleteByFilter("KalGUID = '" & c_GUID2Str(GUID) & "'")
            End If

            bRet = True
        Catch ex As Exception

        End Try
        Return bRet
    End Function
    Public Function isDelete() As Boolean
        Dim bRet As Boolean = False
        Try
            If VonDatum < DateTime.Now.AddYears((-90)) Then bRet = True
        Catch ex As Exception

        End Try
        Return bRet
    End Function
End Class
