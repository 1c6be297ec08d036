''' <summary>
''' A hidden form whose context menu reports the state of the Windows service named "SytaRel",
''' starts and stops it through SytaRel_StartStop.exe, and opens the log and config files next to
''' the executable. On load it reads a directory from Config.xml, opens hw2000.ini there and, if the
''' SQL server is enabled, queries MySQL for the installed and minimum versions. The result is
''' stored in Versionstext. Two 100 ms timers then run for the form's lifetime: Timer1 refreshes the
''' service status item, and Timer2 rewrites the version item and makes it blink while an update is
''' required. Any exception is written to Error_Monitor.txt by WriteErrorLog rather than shown to
''' the user.
''' </summary>
Public Class SytaRel_Monitor
    Private HandwerkPfad As String = ""
    Private HandwerkPfadOriginal As String = ""
    Private DatenPfad As String = String.Empty
    Private Ws_URL As String = ""
    Private Ws_Firma_User As String = ""
    Private Ws_Firma_PW As String = ""
    Private aktVersion As String = ""
    Private Versionstext As String = ""
    ''' <summary>
    ''' Left as Nothing unless getVersion finds a higher minimum version; VB string comparison
    ''' treats Nothing like "", so the check in Load sees it as empty.
    ''' </summary>
    Private DownloadVersion As String

    Private Sub SytaRel_Monitor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' Zero opacity and no taskbar entry keep the form itself out of sight, so only its
            ' context menu is used.
            Visible = False
            Opacity = 0.0
            ShowInTaskbar = False

            ' Must run before the INI lookup below, because it fills HandwerkPfad; if Config.xml
            ' lacks the entry, HandwerkPfad stays "" and the INI path becomes relative to the
            ' current directory.
            Call getHandwerkPfad()


            If System.IO.File.Exists(IO.Path.Combine(HandwerkPfad, "hw2000.ini")) Then
                Dim objCls_INI As New ConfigFile(IO.Path.Combine(HandwerkPfad, "hw2000.ini"))

                Dim Aktiviert As String = objCls_INI.ReadValue("SQLServer", "Aktiviert", "", 1024)
                ' The INI stores the flag as "-1", which is VB's True; any other value skips the
                ' version query, and Versionstext stays "".
                If Aktiviert = "-1" Then
                    HandwerkPfadOriginal = objCls_INI.ReadValue("System", "ProgrammPfad", "", 1024)
                    DatenPfad = objCls_INI.ReadValue("System", "DatenPfad", "", 1024)

                    Call getVersion(objCls_INI)
                    Versionstext = "Version: " & aktVersion
                    If DownloadVersion <> "" Then Versionstext &= " - Version " & DownloadVersion & " muss installiert werden"

                    ' Only the first item whose text starts with "Version" is updated here; Timer2
                    ' later finds the same item by its Name instead.
                    For Each Item As ToolStripItem In ContextMenuStrip1.Items
                        If Item.Text.StartsWith("Version") Then
                            Item.Text = Versionstext
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Both timers fire every 100 ms, so the status and blink update ten times per second.
            Me.Timer1.Interval = 100
            Me.Timer1.Enabled = True
            Me.Timer1.Start()

            Me.Timer2.Interval = 100
            Me.Timer2.Enabled = True
            Me.Timer2.Start()

        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Private Sub SytaRelStartenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SytaRelStartenToolStripMenuItem.Click
        Try
            ' The argument is passed with literal quotes; Process.Start can return Nothing, hence
            ' the null-conditional Dispose, which releases the handle without waiting for the
            ' helper.
            Call Process.Start(IO.Path.Combine(ApplicationPath, "SytaRel_StartStop.exe"), """Start""")?.Dispose()
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Private Sub SytaRelBeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SytaRelBeendenToolStripMenuItem.Click
        Try
            Call Process.Start(IO.Path.Combine(ApplicationPath, "SytaRel_StartStop.exe"), """Stop""")?.Dispose()
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Private Sub FehlerdateiPrüfenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FehlerdateiPrüfenToolStripMenuItem.Click
        Try
            ' Opens Error.txt, not Error_Monitor.txt, which is the file this form's own
            ' WriteErrorLog writes.
            If System.IO.File.Exists(IO.Path.Combine(ApplicationPath, "Error.txt")) = True Then
                Call Process.Start("notepad.exe", IO.Path.Combine(ApplicationPath, "Error.txt"))?.Dispose()
            Else
                MessageBox.Show("Die Datei " & IO.Path.Combine(ApplicationPath, "Error.txt") & " konnte leider nicht gefunden werden", "ZENDAVIO AndroidWS Service Monitor", MessageBoxButtons.OK)
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Private Function ApplicationPath() As String
        ' Resolves to the folder of the running executable, not the current working directory, so
        ' all files here sit beside the exe.
        Return IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
    End Function

    Private Sub ConfigXMLÖffnenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigXMLÖffnenToolStripMenuItem.Click
        Try
            If IO.File.Exists(IO.Path.Combine(ApplicationPath, "Config.xml")) = True Then
                Call Process.Start("notepad.exe", IO.Path.Combine(ApplicationPath, "Config.xml"))?.Dispose()
            Else
                MessageBox.Show("Die Datei " & IO.Path.Combine(ApplicationPath, "Config.xml") & " konnte leider nicht gefunden werden", "ZENDAVIO AndroidWS Service Monitor", MessageBoxButtons.OK)
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Private Sub BeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BeendenToolStripMenuItem.Click
        Application.Exit()
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try

            For Each controller In SvcManager.GetServices()

                ' Other services are skipped; if "SytaRel" is not installed, the status item keeps
                ' whatever text it last had.
                If controller.ServiceName = "SytaRel" Then

                    ' Running and StartPending show green, Stopped and StopPending red, Paused and
                    ' PausePending yellow, ContinuePending white; no other status changes the
                    ' item.
                    If controller.Status = System.ServiceProcess.ServiceControllerStatus.Running Then
                        Me.StatusToolStripMenuItem.Text = "Dienst läuft"
                        Me.StatusToolStripMenuItem.Image = My.Resources.led_green
                    End If
                    If controller.Status = System.ServiceProcess.ServiceControllerStatus.Stopped Then
                        Me.StatusToolStripMenuItem.Text = "Dienst beendet"
                        Me.StatusToolStripMenuItem.Image = My.Resources.led_red
                    End If
                    If controller.Status = System.ServiceProcess.ServiceControllerStatus.StopPending Then
                        Me.StatusToolStripMenuItem.Text = "Dienst wird beendet"
                        Me.StatusToolStripMenuItem.Image = My.Resources.led_red
                    End If
                    If controller.Status = System.ServiceProcess.ServiceControllerStatus.StartPending Then
                        Me.StatusToolStripMenuItem.Text = "Dienst wird gestartet"
                        Me.StatusToolStripMenuItem.Image = My.Resources.led_green
                    End If
                    If controller.Status = System.ServiceProcess.ServiceControllerStatus.Paused Then
                        Me.StatusToolStripMenuItem.Text = "Dienst ist pausiert"
                        Me.StatusToolStripMenuItem.Image = My.Resources.led_yellow
                    End If
                    If controller.Status = System.ServiceProcess.ServiceControllerStatus.PausePending Then
                        Me.StatusToolStripMenuItem.Text = "Dienst wird pausiert"
                        Me.StatusToolStripMenuItem.Image = My.Resources.led_yellow
                    End If
                    If controller.Status = System.ServiceProcess.ServiceControllerStatus.ContinuePending Then
                        Me.StatusToolStripMenuItem.Text = "Dienst wird fortgesetzt"
                        Me.StatusToolStripMenuItem.Image = My.Resources.led_white
                    End If
                End If
            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object: True when Config.xml exists, otherwise
    ''' Nothing; Load ignores the value and relies on the HandwerkPfad side effect.
    ''' </summary>
    Private Function getHandwerkPfad()
        Dim stringValue As String

        Try
            Dim ds As New DataSet
            If System.IO.File.Exists(ApplicationPath() & "\Config.xml") = True Then
                ds.ReadXml(ApplicationPath() & "\Config.xml")
                Dim row As Object
                ' Every row of the "Config" table is scanned; if several rows are named
                ' "Handwerk-Directory", the last one wins.
                For Each row In ds.Tables("Config").Rows
                    stringValue = row("Name").ToString
                    Select Case stringValue
                        Case "Handwerk-Directory"
                            HandwerkPfad = row("Value").ToString

                        Case Else
                    End Select

                Next
                getHandwerkPfad = True
            End If


        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' The service writes its version (Android_Vers_WinDienst) and the minimum one from the transfer
    ''' service (Android_VersMin_WinDienst) into the ERP's settings table (catalog of the DATEN group);
    ''' DownloadVersion is that minimum when it is higher.
    ''' </summary>
    Private Sub getVersion(ini As ConfigFile)
        ' Connection values come from the [SQLServer] section, with port defaulting to 3306; the
        ' database name comes from the DATEN key under [SQLServerKataloge].
        Try
            Using conn As New MySql.Data.MySqlClient.MySqlConnection("server=" & ini.ReadValue("SQLServer", "server", "", 1024) & ";user=" & ini.ReadValue("SQLServer", "user", "", 1024) & ";pwd=" & ini.ReadValue("SQLServer", "password", "", 1024) & ";port=" & ini.ReadValue("SQLServer", "port", "3306", 1024) & ";database=" & ini.ReadValue("SQLServerKataloge", "DATEN", "", 1024))
                conn.Open()
                Dim cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT Wert FROM Stdrdwerte WHERE feld = @feld", conn)
                cmd.Parameters.AddWithValue("@feld", "Android_Vers_WinDienst")
                ' One parameterised command is reused for both lookups; appending "" turns a
                ' missing row (Nothing) into an empty string.
                aktVersion = cmd.ExecuteScalar() & ""
                cmd.Parameters("@feld").Value = "Android_VersMin_WinDienst"
                Dim sMin As String = cmd.ExecuteScalar() & "", vMin, vIst As Version
                ' Version.TryParse needs at least two numeric parts, so a value like "5" or ""
                ' sets nothing; for example, current "1.2.3" and minimum "1.3.0" give 1.3.0 >
                ' 1.2.3, so DownloadVersion becomes "1.3.0".
                If Version.TryParse(sMin, vMin) AndAlso Version.TryParse(aktVersion, vIst) AndAlso vMin > vIst Then DownloadVersion = sMin
            End Using
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    Sub WriteErrorLog(ByVal ErrorMessage As String)
        Try
            Dim FilePath As String = ApplicationPath() & "\Error_Monitor.txt"

            If FilePath = "" Then
                'File path not defined, just disregard
            Else
                Dim fiError As New IO.FileInfo(FilePath)
                'Make sure the log doesn't get too big
                If fiError.Exists Then
                    ' Above 2097152 bytes (2 MiB), the log is renamed with a date prefix; if that
                    ' name is already taken the same day, the prefix includes the time down to
                    ' seconds, and the next write starts a fresh file.
                    If fiError.Length > 2097152 Then 'Over 2 megabyte make new error log
                        Dim newName As String = fiError.DirectoryName & "\" & Format(Now, "yyyy-MM-dd") & "_" & fiError.Name
                        If IO.File.Exists(newName) Then newName = fiError.DirectoryName & "\" & Format(Now, "yyyy-MM-dd_HHmmss") & "_" & fiError.Name
                        fiError.MoveTo(newName)
                    End If
                End If
                Dim fs As New System.IO.FileStream(FilePath, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write)
                Dim sw As New System.IO.StreamWriter(fs)
                ' OpenOrCreate positions at offset 0, so seeking to the end is what makes each
                ' entry an append instead of overwriting earlier text.
                sw.BaseStream.Seek(0, System.IO.SeekOrigin.End)
                ' Each entry is a blank line, the current timestamp, the message and a dashed
                ' separator line.
                sw.WriteLine() : sw.Write(Now) : sw.Write(" " & ErrorMessage & vbCrLf & "---------------------------------------------------------------------------------------------------------------------------------")
                sw.Close() : fs.Close()
            End If
        Catch ex As Exception
            'err handling disabled as we do not want it going into an infinite loop if there is a problem!
        End Try
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Try
            For Each Item As ToolStripItem In ContextMenuStrip1.Items
                If Item.Name = "VersionToolStripMenuItem" Then
                    ' The marker text is appended in Load only when DownloadVersion is set, so it
                    ' signals that an update is required.
                    If Versionstext.Contains("muss installiert werden") = True Then
                        Item.Text = Versionstext

                        ' Each tick flips between red underlined and black regular, giving a blink
                        ' with a 100 ms phase; the toggle happens only when the colour is exactly
                        ' Black or Red.
                        If Item.ForeColor = Color.Black Then
                            Item.ForeColor = Color.Red
                            Item.Font = New Font(Item.Font, FontStyle.Underline)
                        ElseIf Item.ForeColor = Color.Red Then
                            Item.ForeColor = Color.Black
                            Item.Font = New Font(Item.Font, FontStyle.Regular)
                        End If
                    Else
                        Item.ForeColor = Color.Black
                        ' Recreating the Font only when the style differs avoids allocating a new
                        ' Font on every tick.
                        If Item.Font.Style <> FontStyle.Regular Then Item.Font = New Font(Item.Font, FontStyle.Regular)

                        Item.Text = Versionstext
                    End If

                    Exit For
                End If
            Next
        Catch ex As Exception
            WriteErrorLog(ex.Message & " " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Base64-decodes the input, then XORs the result with the repeated key; any exception yields
    ''' "".
    ''' </summary>
    Public Function str_Entschluesseln(ByVal s As String, ByVal sKey As String) As String
        Dim sTemp As String = ""

        Try
            s = c_Base64ToStr(s)
            sTemp = CharXor(s, sKey)
        Catch ex As Exception
        End Try

        str_Entschluesseln = sTemp
    End Function

    Public Function c_Base64ToStr(ByVal sText As String) As String
        ' With Resume Next, invalid Base64 leaves buf as Nothing, GetString then fails silently
        ' too, and the original text is returned unchanged.
        On Error Resume Next
        Dim intAnzahl As Integer
        Dim lngReturn As String = sText
        Dim buf() As Byte

        Dim sTemp As String = sText
        buf = Convert.FromBase64String(sText)

        ' Bytes are mapped through Encoding.Default, so the characters produced depend on that
        ' encoding.
        lngReturn = System.Text.Encoding.Default.GetString(buf)


        c_Base64ToStr = lngReturn

    End Function

    Public Function CharXor(ByVal s As String, ByVal sKey As String) As String
        Dim sTemp As String = ""
        Dim i, ii, j, jj As Integer

        Try

            ' ii is the text length and j the key length; an empty key skips the loop and returns
            ' the text unchanged, and empty text returns "".
            i = 0 : ii = Len(s) : j = Len(sKey)

            If j <> 0 Then
                While i < ii
                    jj = 0
                    ' The key is cycled: for text "abc" and key "k1", positions 1, 2, 3 use key
                    ' characters 1, 2, 1; the inner loop stops at the last text character even
                    ' mid-key.
                    While jj < j
                        i = i + 1 : jj = jj + 1
                        ' Replaces the character in place with the XOR of the two character codes,
                        ' e.g. "a" (97) Xor "k" (107) = 10.
                        Mid$(s, i, 1) = Chr(Asc(Mid$(s, i, 1)) Xor Asc(Mid$(sKey, jj, 1)))
                        If i = ii Then Exit While
                    End While
                End While
            End If
            sTemp = s

        Catch ex As Exception
        End Try

        CharXor = sTemp
    End Function

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub
End Class
