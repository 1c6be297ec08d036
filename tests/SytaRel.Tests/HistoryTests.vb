Imports MySql.Data.MySqlClient

''' <summary>
''' The hourly housekeeping: history database beside the runner (as beside the service's exe),
''' old error logs, minimum versions from the transfer stand-in and the service's own version.
''' </summary>
Public Class HistoryTests

    ''' <summary>Rows with this text; an UPDATE that changes nothing counts them.</summary>
    Private Shared Function Anzahl(sTabelle As String, sFeld As String, sText As String) As Integer
        ' Table and column are placed into the text directly; only the value is bound as @p0, and
        ' the result is the row count from Execute.
        Return cSQLite.Execute("UPDATE " & sTabelle & " SET " & sFeld & " = " & sFeld & " WHERE " & sFeld & " = @p0", sText)
    End Function

    <Fact>
    Public Sub History_WriteAndDeleteKeepsThirtyDays()
        ' A unique text for each run keeps rows from earlier runs out of the counts.
        Dim sNeu = "HistoryTests " & Guid.NewGuid.ToString
        SQLite_WriteHis(sNeu)
        ' After the first write, history.db must exist beside the runner.
        Assert.True(File.Exists(Path.Combine(modAf.ApplicationPath(), "history.db")))
        For Each iTage In {31, 29}
            ' Rows 31 and 29 days old sit on either side of the 30-day limit, with the date
            ' written in sortable text form.
            cSQLite.Execute("INSERT INTO History (DatumZeit, Aktion) VALUES (@p0, @p1)", Format(Date.Today.AddDays(-iTage), "yyyy-MM-dd HH:mm:ss"), sNeu & iTage)
        Next
        SQLite_DeleteHis()
        ' Today's row and the 29-day row remain; the 31-day row is gone.
        Assert.Equal(1, Anzahl("History", "Aktion", sNeu))
        Assert.Equal(1, Anzahl("History", "Aktion", sNeu & 29))
        Assert.Equal(0, Anzahl("History", "Aktion", sNeu & 31))
    End Sub

    <Fact>
    Public Sub DeleteOldErrorFiles_RemovesOnlyOldRolledLogs()
        Dim sAlt = Path.Combine(modAf.ApplicationPath(), "2001-01-01_Error.txt")
        Dim sNeu = Path.Combine(modAf.ApplicationPath(), Format(Date.Today, "yyyy-MM-dd") & "_Error.txt")
        ' The old log has both an old name and a write time 40 days back, while today's log is
        ' written now.
        File.WriteAllText(sAlt, "alt")
        File.SetLastWriteTime(sAlt, Date.Today.AddDays(-40))
        File.WriteAllText(sNeu, "neu")
        DeleteOldErrorFiles()
        Assert.False(File.Exists(sAlt))
        Assert.True(File.Exists(sNeu))
        ' Today's log is removed by hand to leave the folder as it was.
        File.Delete(sNeu)
    End Sub

    <Fact>
    Public Sub WriteMinMsgVersion_StoresMinimaFromTransferService()
        Assert.True(TestErp.Einlesen())
        Using conn As New MySqlConnection(cEinst.GetConnStr("hw_adressen"))
            conn.Open()
            ' The app row for employee 9101 exists before the import, so the Mitarb line of
            ' ver.txt has a row to update.
            Call New MySqlCommand("INSERT INTO MitarbMobilAndroid (MitArbNr) VALUES (9101)", conn).ExecuteNonQuery()
        End Using
        Dim sDaten = Directory.CreateDirectory(Environment.GetEnvironmentVariable("SYTAREL_TRANSFER_DATA")).FullName
        ' Each line reads kind;minimum version;message, except the Mitarb line, which gives an
        ' employee number and the app version installed for that employee.
        File.WriteAllText(Path.Combine(sDaten, "ver.txt"),
            "Handwerk;9.1;Handwerk neu" & vbLf & "AndroidApp;9.2;App neu" & vbLf & "WinDienst;9.3;Dienst neu" & vbLf & "Mitarb;9101;9.2.7" & vbLf)
        Dim ws As New WsAndroid
        ws.WriteMinMsgVersion()
        ' CheckWriteVersion stores this service's own assembly version under
        ' Android_Vers_WinDienst.
        CheckWriteVersion()
        Assert.Equal("9.1", Tab_Stdrdwerte.GetWert("Android_VersMin_Handwerk"))
        Assert.Equal("Handwerk neu", Tab_Stdrdwerte.GetWert("Android_VersMsg_Handwerk"))
        Assert.Equal("9.2", Tab_Stdrdwerte.GetWert("Android_VersMin_AndroidApp"))
        Assert.Equal("App neu", Tab_Stdrdwerte.GetWert("Android_VersMsg_AndroidApp"))
        Assert.Equal("9.3", Tab_Stdrdwerte.GetWert("Android_VersMin_WinDienst"))
        Assert.Equal("9.2.7", New Tab_MitarbMobilAndroid(9101).VersIst_AndroidApp)
        Assert.Equal(GetType(WsAndroid).Assembly.GetName().Version.ToString(), Tab_Stdrdwerte.GetWert("Android_Vers_WinDienst"))
    End Sub

End Class
