' Backs up configured MySQL databases on a weekly schedule by generating a mysqldump batch or
' shell script, running it and checking the resulting files. Init loads the settings once;
' Run_check optionally opens the UNC share and calls Run_checkU. Run_checkU acts only when the
' stored next start has passed: it reschedules through Write_StartNext, then Run builds and runs
' the script, with Get_NextInstanzPath choosing the target folder and Run_addDBZeile adding each
' database. The dump paths that Run_addDBZeile stores in mDumpFiles are what Run_checkU then
' checks and records in Info.ini.
Option Compare Text
Option Strict Off
Option Explicit On

Imports SytaRel.modAf

Public Class Backup

  Private mPpt As Tab_DienstPpt


  Public Property mAktiviert As Boolean = False
  Public Property mMon As Boolean = False
  Public Property mDie As Boolean = False
  Public Property mMit As Boolean = False
  Public Property mDon As Boolean = False
  Public Property mFre As Boolean = False
  Public Property mSam As Boolean = False
  Public Property mSon As Boolean = False

  Public Property mStartZeit As Date
  Public Property mPath As String = ""
  Public Property mStartNext As Date
  Public Property mStartLast As Date
  Public Property mStartLastMsg As String = ""
  Public Property mInstanzen As Integer = 0
  Public Property mDumpExePath As String
  Public Property mInstanz As Integer = 1
  Public Property mInstanzLast As Integer = 1

  Public Property mUNC As Boolean = False
  Public Property mUNCDomain As String = ""
  Public Property mUNCPath As String = ""
  Public Property mUNCPWD As String = ""
  Public Property mUNCUser As String = ""
  Public Property mUNCComputer As String = ""

  Private iMaxFiles As Integer = 10
  ''' <summary>
  ''' Slots 1 to iMaxFiles hold dump paths by database setting number, and slot 0 is unused. Entries
  ''' are never cleared, so a slot filled in an earlier run on the same object stays in later
  ''' checks.
  ''' </summary>
  Private mDumpFiles(iMaxFiles) As String
  ''' <summary>
  ''' Key used to decrypt the stored UNC password.
  ''' </summary>
  Private mKey = "lalilu"


  ''' <summary>
  ''' Exceptions from Init are swallowed, so any setting not yet read keeps its default.
  ''' </summary>
  Public Sub New()
    Try
      Init()
    Catch ex As Exception
    End Try
  End Sub

  Public Sub Init()
    Try
      mPpt = New Tab_DienstPpt
      mAktiviert = cEinst.IsActive_Backup
      ' When backups are inactive, every property keeps its default and Run_checkU does nothing.
      If mAktiviert Then

        mMon = c_bool(mPpt.GetWert("MySQLBackup_Mo"))
        mDie = c_bool(mPpt.GetWert("MySQLBackup_Di"))
        mMit = c_bool(mPpt.GetWert("MySQLBackup_Mi"))
        mDon = c_bool(mPpt.GetWert("MySQLBackup_Do"))
        mFre = c_bool(mPpt.GetWert("MySQLBackup_Fr"))
        mSam = c_bool(mPpt.GetWert("MySQLBackup_Sa"))
        mSon = c_bool(mPpt.GetWert("MySQLBackup_So"))

        mStartZeit = c_timeFromStr(mPpt.GetWert("MySQLBackup_StartZeit"))
        mPath = c_str(mPpt.GetWert("MySQLBackup_Path"))
        mStartNext = c_Date(mPpt.GetWert("MySQLBackup_StartNext"))
        mStartLast = c_Date(mPpt.GetWert("MySQLBackup_StartLast"))
        mStartLastMsg = c_str(mPpt.GetWert("MySQLBackup_StartLastMsg"))

        mInstanzen = c_int(mPpt.GetWert("MySQLBackup_Instanzen"))
        mInstanzLast = c_int(mPpt.GetWert("MySQLBackup_InstanzLast"))

        mDumpExePath = c_str(mPpt.GetWert("MySQLBackup_DumpExePath"))

        mUNC = c_bool(mPpt.GetWert("MySQLBackup_UNC"))
        mUNCDomain = c_str(mPpt.GetWert("MySQLBackup_UNCDomain"))
        mUNCPath = c_str(mPpt.GetWert("MySQLBackup_UNCPath"))
        mUNCPWD = str_Entschluesseln(mPpt.GetWert("MySQLBackup_UNCPWD"), mKey)
        mUNCUser = c_str(mPpt.GetWert("MySQLBackup_UNCUser"))
        ' Replace removes every double backslash, so \\host\share\dir becomes host\share\dir
        ' before af_txtTrennen splits it at the backslash. The result is the computer name given
        ' to NetworkShareAccesser.Access.
        mUNCComputer = Replace(mUNCPath, "\\", "")
        mUNCComputer = af_txtTrennen(mUNCComputer, "\")

      End If
    Catch ex As Exception
    End Try
  End Sub

  Public Function Run_check() As Boolean
    Dim b = False
    Try
      If mUNC Then
        ' The Using block keeps the share access only for the check and the run. mPath is switched
        ' to the UNC path so the dumps and Info.ini go to the share.
        Using NetworkShareAccesser.Access(mUNCComputer, mUNCUser, mUNCPWD)
          mPath = mUNCPath
          Run_checkU()
        End Using
      Else
        Run_checkU()
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try
    Return b
  End Function

  Public Function Run_checkU() As Boolean
    Dim b = False
    Dim sMsg = ""
    Try
      If mAktiviert Then

        ' The value is read again from the store rather than taken from Init, so a date written by
        ' an earlier Write_StartNext is seen.
        mStartNext = c_Date(mPpt.GetWert("MySQLBackup_StartNext"))
        If mStartNext < Date.Now Then

          ' Rescheduling before the run means the next check already sees a future date, even if
          ' the run fails.
          Write_StartNext()

          Run()

          Dim bBack = True
          Dim ifi As IniFile
          Dim iLast = 0
          ifi = New IniFile(c_path(mPath, "") & "Info.ini")
          For i = 1 To iMaxFiles
            ' Only slots that hold a path are checked. Creation time and size are written before
            ' the file's existence is tested.
            If c_len(mDumpFiles(i)) Then
              iLast = i
              ifi.WriteValue("Mysqldump_" & mInstanz, "DateiDatum" & i, File_CreationTime(mDumpFiles(i)))
              ifi.WriteValue("Mysqldump_" & mInstanz, "DateiKB" & i, File_GetSizeKB(mDumpFiles(i)))

              If File_isExist(mDumpFiles(i)) = False Then
                bBack = False
                sMsg = " Datei existiert bereits und kann nicht gelöscht werden!"
              Else
                Dim dt = File_LastWriteTime(mDumpFiles(i))
                ' A dump last written over three hours ago was not produced by this run. For
                ' example, a file from 06:30 checked at 10:00 fails, because Run_addDBZeile should
                ' have deleted the old one.
                If dt < Date.Now.AddHours(-3) Then
                  bBack = False
                  sMsg = " Datei Änderungsdatum: " & dt
                End If
              End If

            End If
          Next
          ' This stores the highest filled slot, not a count: with DB1 and DB3 set, it writes 3.
          ifi.WriteValue("Mysqldump_" & mInstanz, "DateiAnzahl", iLast)

          ' sMsg keeps only the message of the last failing file.
          If bBack Then
            mPpt.SetWert("MySQLBackup_StartLastMsg", "OK" & sMsg, "MySQLBackup")
            Tab_Stdrdwerte.SetWert("LastMySQLBackup", Date.Now)
          Else
            mPpt.SetWert("MySQLBackup_StartLastMsg", "Fehler" & sMsg, "MySQLBackup")
          End If

        End If
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try
    Return b
  End Function

  Public Function Run() As Boolean
    Dim b = False
    Try
      Dim sCMDPath As String = c_path(cEinst.PathTemp, "") & "MySQL_Backup.cmd"

      Dim bWin As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT
      ' mDumpExePath is prefixed as is, so it must end in a separator or be empty.
      Dim sFileDumpExe As String = mDumpExePath & "mysqldump" & If(bWin, ".exe", "")
      Dim sPath As String = Get_NextInstanzPath()
      Dim sTmpCnf As String = c_path(cEinst.PathTemp, "") & "MySQL_tmp.cnf"
      ' The password goes into an option file, so it stays out of the script's command lines.
      Dim sTmpCnfText = "[client]" & vbNewLine & "password=" & cEinst.MySQL_PW
      File_Write(sTmpCnf, sTmpCnfText, System.Text.Encoding.ASCII)
      ' --defaults-file comes first, as mysqldump requires.
      Dim sOptionen As String =
        "--defaults-file=""" & sTmpCnf & """ " &
        "--host=" & cEinst.MySQL_Server &
        " --port=" & cEinst.MySQL_Port &
        " --user=" & cEinst.MySQL_User

      Dim sCmdText As String = "@echo off" & vbNewLine & "echo Datensicherung laeuft, bitte dieses Fenster nicht schliessen!" & vbNewLine

      Dim iDBs = 0
      ' The database settings are MySQLBackup_DB1 to DB10, and the setting number becomes the
      ' mDumpFiles slot.
      For i = 1 To iMaxFiles
        Dim sDB As String = c_str(mPpt.GetWert("MySQLBackup_DB" & i))
        If Len(sDB) Then
          iDBs += 1
          Run_addDBZeile(sCmdText, sPath, sFileDumpExe, sOptionen, sDB, i)
        End If
      Next

      sCmdText = sCmdText & vbNewLine & "echo." & vbNewLine & "echo Datensicherung abgeschlossen, das Fenster kann jetzt geschlossen werden!" & vbNewLine & "echo." & vbNewLine
      sCMDPath = c_path(cEinst.PathTemp, "") & "MySQLBackup.cmd"
      ' Off Windows sh runs the script, with "/" for "\" as MONO_IOMAP reads the paths and plain
      ' line ends; the cmd-only lines (@echo, del, echo.) fail there without harm.
      If Not bWin Then sCmdText = sCmdText.Replace("\", "/").Replace(vbCr, "")
      File_Write(sCMDPath, sCmdText, System.Text.Encoding.ASCII)

      ' StartLast records when the script was started, not when it finished.
      mPpt.SetWert("MySQLBackup_StartLast", Date.Now.ToString("yyyy-MM-dd HH:mm"), "MySQLBackup")
      If bWin Then ShellAndWait(sCMDPath, "") Else ShellAndWait("sh", """" & sCMDPath.Replace("\", "/") & """")
      System.Threading.Thread.Sleep(3000)
      ' The option file holding the password is deleted after the script returns.
      b = File_Delete(sTmpCnf)

      ' Info.ini sits at the root of mPath, with one section per instance plus LetzteInstanz.
      Dim ifi = New IniFile(c_path(mPath, "") & "Info.ini")
      ifi.WriteValue("Mysqldump_" & mInstanz, "Pfad", sPath)
      ifi.WriteValue("Mysqldump_" & mInstanz, "Zeitpunkt", Date.Now.ToString)
      ifi.WriteValue("LetzteInstanz", "Nummer", mInstanz)
      ifi.WriteValue("LetzteInstanz", "Zeitpunkt", Date.Now.ToString)

      b = True
    Catch ex As Exception
      msgError(ex, "")
    End Try
    Return b
  End Function

  Public Function Run_addDBZeile(ByRef sCmdText As String, sPath As String, sFileDumpExe As String, sOptionen As String, sDB As String, iDB As Integer) As Boolean
    Dim b = False
    Try
      ' A name with a quote or a shell metacharacter is skipped with False. It gets no script line
      ' and no mDumpFiles slot.
      If sDB.IndexOfAny("""&|<>^%".ToCharArray()) >= 0 Then Return b
      sCmdText = sCmdText & vbNewLine & "ECHO Datenbank " & sDB
      ' For example, sPath D:\B\2\, server db1, port 3306 and DB shop give
      ' D:\B\2\mysqldump_db1_3306_shop.sql.
      Dim sFileDumpName As String = sPath & "mysqldump_" & cEinst.MySQL_Server & "_" & cEinst.MySQL_Port & "_" & sDB & ".sql"
      sCmdText = sCmdText & vbNewLine & "del """ & sFileDumpName & """"
      Dim sLine As String = """" & sFileDumpExe & """ " & sOptionen & " " & sDB & " > """ & sFileDumpName & """"
      sCmdText = sCmdText & vbNewLine & sLine

      mDumpFiles(iDB) = sFileDumpName

      ' Deleting now means a later existence check finds only a file the script wrote, unless this
      ' deletion failed.
      File_Delete(sFileDumpName)

      b = True
    Catch
    End Try
    Return b
  End Function

  Public Function Write_StartNext() As Boolean
    Dim b = False
    Try

      Dim sTag As String = ""
      Dim iCount = 0
      Dim bCheck As Boolean
      Dim dBase As Date = Date.Today
      ' Day keys are the German short day names of the Mo…So settings, whatever the culture.
      Dim de As New Globalization.CultureInfo("de-DE")
      ' The de-DE culture yields Mo, Di and so on, matching the day settings.
      sTag = dBase.ToString("ddd", de)
      Dim dTemp As Date
      Dim sNext = ""

      ' iCount runs from 0 to 7, so eight days are tried, today and the same weekday a week later
      ' included. If no day is enabled, an empty string is stored.
      While Not bCheck And iCount <= 7

        If c_bool(mPpt.GetWert("MySQLBackup_" & sTag)) Then
          dTemp = dBase
          ' Only the hour and minute of mStartZeit count. Example: on Monday at 14:00, with start
          ' 02:00 and Mo and Mi enabled, today's 02:00 has passed, Tuesday is skipped, and
          ' Wednesday 02:00 is chosen.
          dTemp = dTemp.AddHours(mStartZeit.Hour)
          dTemp = dTemp.AddMinutes(mStartZeit.Minute)
          If dTemp > Date.Now Then
            sNext = dTemp.ToString("yyyy-MM-dd HH:mm")
            bCheck = True
          End If
        End If

        iCount += 1
        dBase = dBase.AddDays(1)
        sTag = dBase.ToString("ddd", de)
      End While

      mPpt.SetWert("MySQLBackup_StartNext", sNext, "MySQLBackup")
      b = True
    Catch ex As Exception
    End Try
    Return b
  End Function

  Public Function Get_NextInstanzPath() As String
    Dim s = ""
    Try
      ' The instances rotate: with mInstanzLast 3 and mInstanzen 3, the 4 wraps to 1. With
      ' mInstanzen 0, the result is always 1.
      mInstanz = mInstanzLast + 1
      If mInstanz > mInstanzen Then mInstanz = 1
      ' The new number is stored before the folder is created, so a failed run still advances the
      ' rotation.
      mPpt.SetWert("MySQLBackup_InstanzLast", mInstanz, "MySQLBackup")
      mInstanzLast = mInstanz
      s = c_path(mPath, "") & mInstanz & "\"
      Path_Create(s)
    Catch ex As Exception
    End Try
    Return s
  End Function
End Class
