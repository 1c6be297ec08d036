' Writes log records either to an error table or to a regular log table, filling missing fields
' from the shared cEinst settings. A caller constructs Ws_Log with a local data folder and then
' calls WriteLog; the short overload pulls table, key and MitarbNr from cEinst, and the long one
' routes on isErr. For non-error entries an attached file is copied under a GUID name into a dated
' Impex\WS_Log folder on the UNC share or the local folder, small files are also stored inline as
' text, and the source file is deleted.
Option Compare Text

Imports System.IO

Public Class Ws_Log
    ''' <summary>
    ''' Gates all writing in the long WriteLog; it starts True and nothing in this class changes it.
    ''' </summary>
    Dim bGo As Boolean = True
    ''' <summary>
    ''' Root for the file archive, used only when cEinst.UNC_PathDaten is empty.
    ''' </summary>
    Private Datenpfad As String = String.Empty

    Public Sub New(_Datenpfad As String)
        Datenpfad = _Datenpfad
    End Sub


    ''' <summary>
    ''' Because the long overload catches everything and returns True, this returns False only if
    ''' reading cEinst or making the call itself throws.
    ''' </summary>
    Public Function WriteLog(Aktion As String, Zusatzinfo As String, Dateiname As String, isErr As Integer, MeldungKurz As String, MeldungLang As String) As Boolean
        Dim res As Boolean = False
        Try
            res = WriteLog(Aktion, cEinst.logTabelle, cEinst.logKey, cEinst.logMitarbNr, Zusatzinfo, Dateiname, isErr, MeldungKurz, MeldungLang)
        Catch ex As Exception
        End Try
        Return res
    End Function

    Public Function WriteLog(Aktion As String, Tabelle As String, Key As String, MitarbNr As Integer, Zusatzinfo As String, Dateiname As String, isErr As Integer, MeldungKurz As String, MeldungLang As String) As Boolean

        Try
            ' Empty strings and a MitarbNr of 0 mean "use the cEinst default", so 0 can never be
            ' logged as a real MitarbNr.
            If Aktion = "" Then Aktion = cEinst.logAktion
            If Tabelle = "" Then Tabelle = cEinst.logTabelle
            If Key = "" Then Key = cEinst.logKey
            If MitarbNr = 0 Then MitarbNr = cEinst.logMitarbNr

            ' Appends the assembly version to both table kinds, e.g. "sync" becomes "sync V"
            ' followed by the version string.
            Zusatzinfo = Zusatzinfo & " V" & AssemblyVersion()

            If bGo Then

                ' Any positive isErr goes to the error table only; the file is neither archived
                ' nor deleted and an empty GUIDLog is passed. Zero or negative isErr takes the
                ' normal path.
                If isErr > 0 Then
                    WriteLogErr(Aktion, Tabelle, Key, MeldungKurz, MeldungLang, Zusatzinfo, "")
                Else
                    ' One GUID names both the archived copy and the log row, linking them.
                    Dim _GUID As String = Guid.NewGuid().ToString()
                    Dim Filetype As String = ""
                    Dim Inhalt As String = ""
                    Dim Dateiname_Neu As String = ""
                    Dim Dateiname_Log As String = ""
                    If Dateiname <> "" Then
                        Dim _FI As New FileInfo(Dateiname)
                        If _FI.Exists Then
                            Filetype = _FI.Extension
                            Try
                                If cEinst.UNC_PathDaten <> "" Then
                                    ' The object returned by NetworkShareAccesser.Access is
                                    ' disposed at End Using, so every file operation on the share
                                    ' stays inside this block.
                                    Using NetworkShareAccesser.Access(cEinst)
                                        ' Folder layout is root\Impex\WS_Log plus four-digit year,
                                        ' then month-day with two digits each, e.g. month 3 and
                                        ' day 5 give "03-05".
                                        Dim _Path As String = Path.Combine(cEinst.UNC_PathDaten, "Impex", "WS_Log" & Now.Year, Format(Now.Month, "00") & "-" & Format(Now.Day, "00"))
                                        If Not Directory.Exists(_Path) Then
                                            Directory.CreateDirectory(_Path)
                                        End If
                                        File.Copy(Dateiname, Path.Combine(_Path, _GUID & Filetype), True)
                                        Dateiname_Neu = Path.Combine(_Path, _GUID & Filetype)
                                        ' Only files of at most 100000 bytes are read back into
                                        ' Daten; larger ones are logged by archived path only.
                                        If _FI.Length <= 100000 Then
                                            Inhalt = File.ReadAllText(Dateiname)
                                        End If
                                        ' Deleting after the copy and read keeps the source if
                                        ' either fails; the catch then reports the error and the
                                        ' row is still inserted with empty file fields.
                                        File.Delete(Dateiname)
                                        ' Stored path is relative to the Impex folder, so the row
                                        ' reads the same whichever root was used.
                                        Dateiname_Log = "WS_Log" & Now.Year & "\" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00") & "\" & _GUID & Filetype
                                    End Using
                                Else
                                    ' Same steps as the UNC branch, rooted at Datenpfad; changes
                                    ' to one branch must be mirrored in the other.
                                    Dim _Path As String = Path.Combine(Datenpfad, "Impex", "WS_Log" & Now.Year, Format(Now.Month, "00") & "-" & Format(Now.Day, "00"))
                                    If Not Directory.Exists(_Path) Then
                                        Directory.CreateDirectory(_Path)
                                    End If
                                    File.Copy(Dateiname, Path.Combine(_Path, _GUID & Filetype), True)
                                    Dateiname_Neu = Path.Combine(_Path, _GUID & Filetype)
                                    If _FI.Length <= 100000 Then
                                        Inhalt = File.ReadAllText(Dateiname)
                                    End If
                                    File.Delete(Dateiname)
                                    Dateiname_Log = "WS_Log" & Now.Year & "\" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00") & "\" & _GUID & Filetype
                                End If
                            Catch ex As Exception
                                msgError(ex, "")
                            End Try
                        Else
                            ' A missing file still yields a row, just with empty file name and
                            ' content.
                            Dateiname = ""

                        End If

                    End If


                    Dim PC_IP As String = GetIP()
                    Dim dr As New Tab_ws_Log
                    dr.GUID = _GUID
                    dr.DatumZeit = Now
                    dr.isErr = isErr
                    dr.DateiTyp = Filetype
                    dr.PC_IP = PC_IP
                    dr.AktionGrp = "Android"
                    dr.Aktion = Aktion
                    dr.Tabelle = Tabelle
                    dr.KeyNr = Key
                    dr.MitarbNr = MitarbNr
                    dr.ZusatzInfo = Zusatzinfo
                    dr.Dateiname = Dateiname_Log
                    dr.Daten = Inhalt
                    dr.Insert()
                End If

            End If
        Catch ex As Exception
            ' Every failure, including the Insert, is swallowed here and True is still returned.
            Dim e As Integer = 1
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Reports failures through msgError and returns True regardless, so callers cannot detect a
    ''' failed insert.
    ''' </summary>
    Private Function WriteLogErr(Aktion As String, Tabelle As String, Key As String, MeldungKurz As String, MeldungLang As String, ZusatzInfo As String, GUIDLog As String) As Boolean
        Try
            Dim dr As New Tab_ws_LogErr
            dr.DatumZeit = Now
            dr.MeldungKurz = MeldungKurz
            dr.MeldungLang = MeldungLang
            dr.ZusatzInfo = ZusatzInfo
            dr.AktionGrp = "Android"
            dr.Aktion = Aktion
            dr.Tabelle = Tabelle
            dr.KeyNr = Key
            dr.GUIDLog = GUIDLog
            dr.Insert()
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the first IPv4 address in the DNS entry of the local host name, or an empty string
    ''' if none exists or resolution throws.
    ''' </summary>
    Private Function GetIP() As String
        Dim IP As String = ""

        Try
            Dim host As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName())

            Dim IPs = host.AddressList

            For Each IPAdress In IPs
                If IPAdress.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    IP = IPAdress.ToString
                    Exit For
                End If
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return IP
    End Function

End Class
