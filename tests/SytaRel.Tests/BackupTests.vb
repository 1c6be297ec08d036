''' <summary>
''' The MySQL backup as the loop runs it (Backup.Run_check) on the MySQLBackup_* rows of DienstPpt.
''' </summary>
Public Class BackupTests

    Private Shared ReadOnly Tage As String() = {"So", "Mo", "Di", "Mi", "Do", "Fr", "Sa"}
    Private ReadOnly Ppt As New Tab_DienstPpt

    Private Sub Setze(ParamArray feldWert() As String)
        For i = 0 To feldWert.Length - 1 Step 2
            Ppt.SetWert("MySQLBackup_" & feldWert(i), feldWert(i + 1), "MySQLBackup")
        Next
    End Sub

    ''' <summary>Only the given weekday is on; settings read with backup active.</summary>
    Private Function Plan(tag As Date, sZeit As String) As Backup
        Assert.True(TestErp.Einlesen())
        cEinst.IsActive_Backup = True
        For Each t In Tage
            Setze(t, If(t = Tage(tag.DayOfWeek), "-1", "0"))
        Next
        Setze("StartZeit", sZeit)
        Return New Backup
    End Function

    <Fact>
    Public Sub WriteStartNext_NextEnabledWeekdayAtStartTime()
        Plan(Date.Today.AddDays(1), "02:30").Write_StartNext()
        Assert.Equal(Format(Date.Today.AddDays(1), "yyyy-MM-dd") & " 02:30", Ppt.GetWert("MySQLBackup_StartNext"))
        ' today's start time has passed: today's weekday comes again in a week
        Plan(Date.Today, "00:00").Write_StartNext()
        Assert.Equal(Format(Date.Today.AddDays(7), "yyyy-MM-dd") & " 00:00", Ppt.GetWert("MySQLBackup_StartNext"))
    End Sub

    ''' <summary>A due backup of hw_daten into a new folder, the last of two instances used before.</summary>
    Private Function Sichern(sExePfad As String) As String
        Dim sZiel = Path.Combine(Path.GetTempPath(), "sytarel-backup-" & Guid.NewGuid.ToString("N")) & "/"
        Plan(Date.Today.AddDays(1), "02:00")
        Setze("Path", sZiel, "DumpExePath", sExePfad, "Instanzen", "2", "InstanzLast", "2", "StartNext", "", "DB1", "hw_daten")
        For i = 2 To 10
            Setze("DB" & i, "")
        Next
        Call New Backup().Run_check()
        Return sZiel
    End Function

    <Fact>
    Public Sub RunCheck_DumpsIntoNextInstanceFolder()
        Dim sVorher = Tab_Stdrdwerte.GetWert("LastMySQLBackup")
        Dim sZiel = Sichern("/usr/bin/")
        Dim sDump = Path.Combine(sZiel, "1", "mysqldump_127.0.0.1_3306_hw_daten.sql")
        Assert.Contains("create table `dienstppt`", File.ReadAllText(sDump).ToLower())
        Assert.Equal("OK", Ppt.GetWert("MySQLBackup_StartLastMsg"))
        Assert.Equal("1", Ppt.GetWert("MySQLBackup_InstanzLast"))
        Assert.Equal(Format(Date.Today.AddDays(1), "yyyy-MM-dd") & " 02:00", Ppt.GetWert("MySQLBackup_StartNext"))
        Assert.True(Date.Now.Subtract(CDate(Ppt.GetWert("MySQLBackup_StartLast"))).TotalMinutes < 2)
        Assert.NotEqual(sVorher, Tab_Stdrdwerte.GetWert("LastMySQLBackup"))
        Directory.Delete(sZiel, True)
    End Sub

End Class
