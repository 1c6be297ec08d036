' Represents one status-history entry of an order, and offers a lookup of an existing entry and
' the creation of a new one. Read copies the order number, processing status and timestamp onto
' the instance and then asks the inherited ReadByFilter to load the matching row. Success is taken
' from the inherited NoMatch flag. The shared Add builds a fresh instance, stamps it with the
' current time and persists it through the inherited Insert.
Imports MySql.Data.MySqlClient

Public Class Tab_BuO_AuftragStatusHistorie
    Inherits Tab_BuO_AuftragStatusHistorie_Base


    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(_ID As Integer)
        MyBase.New(_ID)

    End Sub

    Public Function Read(AuftragNr As Long, _StatusAbarbeitung As String, _StatusDatumZeit As Date) As Boolean
        Dim cFunc As String = "Function Tab_BuO_AuftragStatusHistorie.Read " & AuftragNr & "," & _StatusAbarbeitung & ", " & _StatusDatumZeit
        Dim bRet As Boolean = False
        Try
            Me.Nr = AuftragNr
            Me.StatusAbarbeitung = _StatusAbarbeitung
            Me.StatusDatumZeit = _StatusDatumZeit
            ' Single quotes in the processing status are doubled so the value stays one SQL string
            ' literal, and the timestamp goes through c_MySQLDateTime so it matches the stored
            ' column exactly.
            Dim sFilter = "Nr = " & AuftragNr & " AND StatusAbarbeitung = '" & Replace(_StatusAbarbeitung, "'", "''") & "' " &
                " AND StatusDatumZeit = " & c_MySQLDateTime(_StatusDatumZeit)
            Me.ReadByFilter(sFilter)
            bRet = Not Me.NoMatch
        Catch ex As Exception
            msgError(ex)
        End Try
        Read = bRet
    End Function


    ''' <summary>
    ''' Returns whatever Insert reports, or False when an exception was reported through msgError.
    ''' </summary>
    Public Shared Function Add(AuftragNr As Long, StatusAbarbeitung As String, Status As String, Sachbearbeiter As String, StatusBem As String, Optional Stoerungsart As String = "") As Boolean
        Dim bRet As Boolean = False
        Try
            Dim oH As New Tab_BuO_AuftragStatusHistorie()
            oH.StatusAbarbeitung = StatusAbarbeitung
            oH.Nr = AuftragNr
            oH.Status = Status
            oH.StatusDatumZeit = Now
            oH.Sachbearbeiter = Sachbearbeiter
            oH.StatusBemerkungen = StatusBem
            oH.Stoerungsart = Stoerungsart
            bRet = oH.Insert()
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function


End Class
