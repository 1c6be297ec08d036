Option Compare Text

''' <summary>
''' Session header. The shared members keep one active session, identified by TabLog_GUID, to which
''' add writes entries and which Ende closes. Option Compare Text makes string comparisons in this
''' file case-insensitive.
''' </summary>
Public Class Tab_Log
    Inherits Tab_Log_Base

    Public Sub New()
    End Sub
    Public Sub New(_PNGUID As String)
        MyBase.New(_PNGUID)
    End Sub


    ' ===============================================================================================
    ' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Vorgang als Public setzen
    ''' 050123 ist TabLog_Vorgang leer, werden weiterhin alle Fehler in TabLog geschrieben
    ''' abfuehren welcher Vorgang mit logadd bearbeitet wird
    ''' </summary>
    ''' <param name="sVorgang">Funtion, welche die Logging-Funktionen aufruft, z.B. T1000_Beispiel</param>
    Public Shared Sub start(ByVal sVorgang As String, Optional bMitMsgBox As Boolean = False)
        Try
            TabLog_Vorgang = sVorgang
            TabLog_LogMsgError = True ' 071222 Default vorerst auf True lassen, sonst werden fehler nicht geloggt !!!
            Tablog_MitMsgBox = bMitMsgBox ' 130123 für dBugMode True wird hiermit zugeschalten
            Debug_InfoText = "" ' 130123
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Inside this body, Ende() resolves to the parameterless overload and closes the session. The
    ''' return value stays "", and the GUID is delivered only by overwriting res.ErrorMsg.
    ''' </summary>
    Public Shared Function Ende(ByRef res As pnToolsResult) As String

        Ende = ""
        Try
            Dim sLogGUIDErg As String = Ende()
            ' A nonzero length converts to True, so the message is set only when a session was
            ' actually closed.
            If Len(sLogGUIDErg) Then
                res.ErrorMsg = "LogGUID:" & sLogGUIDErg
            End If

        Catch ex As Exception
        End Try
    End Function

    ' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' beenden ohne Rueckmeldung einer LogGUID
    ''' </summary>
    Public Shared Function Ende() As String

        ' Returns the header's GUID, or "" when no session is open or its header is not found. If
        ' an exception occurs before the reset, TabLog_GUID stays set and later add calls reuse
        ' it.
        Ende = ""
        Try
            If Len(TabLog_GUID) Then
                Dim nLog As New Tab_Log(TabLog_GUID)
                If Not nLog.NoMatch Then
                    Ende = nLog.PNGUID ' Rueckmeldung auf LogGUID
                    nLog.EndeDateTime = Now
                    nLog.Update()
                End If
            End If
            TabLog_GUID = ""
        Catch ex As Exception
        End Try
    End Function
    ' -----------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Einen Log_Rec zu Vorgang hinzufügen (nur PNGUID, Vorgang, Zeitstempel wird ausgewertet)
    ''' </summary>
    Public Shared Sub add(ByVal sLogText As String,
                     Optional ByVal sFunktion As String = "",
                     Optional ByVal lFehlerNr As Long = 0,
                     Optional ByVal bErr As Boolean = False)
        Try
            Dim nLog As Tab_LogU
            ' The first add after Ende creates the header lazily. The header Insert result is not
            ' checked, so entries are written under the GUID even if the header insert fails.
            If TabLog_GUID = "" Then
                ' Keine Guid aktiv ==> neuer Vorgang starten
                TabLog_GUID = GUID_Create()
                Dim asmb = System.Reflection.Assembly.GetExecutingAssembly
                Dim AssemblyName = asmb.GetName()
                Dim AssemblyVersion = AssemblyName.Version.ToString
                Dim nLogKopf As Tab_Log = New Tab_Log()
                nLogKopf.PNGUID = TabLog_GUID
                nLogKopf.Version = AssemblyVersion
                nLogKopf.Vorgang = TabLog_Vorgang
                nLogKopf.StartDateTime = Now()
                nLogKopf.PNBenutzer = "PNTools"
                nLogKopf.WinBenutzer = Environment.UserName
                nLogKopf.PC = Environment.MachineName
                nLogKopf.Programmpfad = AppContext.BaseDirectory ' 14.01.2023
                nLogKopf.Insert()
            End If

            ' Speichern LogU
            nLog = New Tab_LogU()
            ' DatumZeit is not assigned here, so the entry carries the property's current default.
            nLog.PNGUID = TabLog_GUID
            nLog.LogText = sLogText
            nLog.Funktion = sFunktion
            ' CInt throws for values outside the Integer range, for example 3000000000. The outer
            ' Catch then drops the entry silently.
            nLog.Nr = CInt(lFehlerNr)
            nLog.kzError = bErr
            nLog.Insert()
            ' start resets Debug_InfoText. Here it is rebuilt from its previous value plus this
            ' entry's text.
            Debug_InfoText = str_sNLNLs(Debug_InfoText, "--- LogAdd ---" & vbNewLine & sLogText, 0)
        Catch ex As Exception
        End Try
    End Sub
End Class
