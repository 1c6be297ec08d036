Option Strict Off
Imports System.IO

''' <summary>
''' The service's settings. Config.xml beside the exe names the ERP folder (row
''' "Handwerk-Directory"); hw2000.ini there gives the MySQL server and one catalog per DB group;
''' the ERP's settings table Stdrdwerte (DATEN) gives the rest as the table "Variablen" of dsEinfVar.
''' </summary>
Partial Class clsEinstellungen

#Region "Pfade und Datenbank"
    ''' <summary>
    ''' Read_All joins this folder to "hw2000.ini" by plain concatenation, not Path.Combine, so the
    ''' ini is found only if the stored value ends with a separator. An empty value makes it look
    ''' for "hw2000.ini" in the current directory.
    ''' </summary>
    Public Property PathHandwerk As String = ""
    Public Property PathDaten As String = ""
    Public Property PathTemp As String = ""
    Public Property PathBriefe As String = ""
    Public Property UNC_PathDaten As String = ""
    Public Property MySQL_Aktiviert As Boolean = False
    Public Property MySQL_Server As String = ""
    Public Property MySQL_User As String = ""
    Public Property MySQL_PW As String = ""
    ''' <summary>
    ''' Kept as text and placed unchanged into the connection string. It is "3306" when the ini has
    ''' no port key.
    ''' </summary>
    Public Property MySQL_Port As String = ""
    Public Property MySQL_DB_Adressen As String = ""
    Public Property MySQL_DB_Auftrag As String = ""
    ''' <summary>
    ''' Holds one table, "Variablen", with the columns Name and Wert, one row per Stdrdwerte field.
    ''' The same instance is also assigned to gdsEinfVar and passed to Read_Google and Read_eTermin.
    ''' </summary>
    Public Property dsEinfVar As DataSet
#End Region

#Region "Transfer-Service und Dienst"
    Public Property Ws_URL As String = ""
    Public Property Ws_Firma_User As String = ""
    Public Property Ws_Firma_PW As String = ""
    Public Property IsActive_Android As Boolean = False
    Public Property IsActive_Backup As Boolean = False
    Public Property StatusExportGestartet As Boolean = False
    Public Property StatusImpAufGestartet As Boolean = False
    Public Property StatusImpDokGestartet As Boolean = False
    Public Property logAktion As String = ""
    Public Property logTabelle As String = ""
    Public Property logKey As String = ""
    Public Property logMitarbNr As Integer = 0
#End Region

#Region "Google und eTermin"
    Public Property GoogleCal_eMailDesBenutzers As String = ""
    Public Property Google_ServiceAccount_Mail As String = ""
    Public Property Google_ServiceAccount_P12PrivateKey As String = ""
    Public Property GoogleCal_ApplicationName As String = ""
    Public Property GoogleCal_KalenderLesenErlaubt As Boolean = False
    Public Property GoogleCal_KalenderErstellenErlaubt As Boolean = False
    Public Property GoogleCal_KalenderSchreibenErlaubt As Boolean = False
    Public Property GoogleCal_AutoSync As Boolean = False
    Public Property GoogleCal_syncIntervall As Integer = 0
    Public Property GoogleCal_AutoSync_LoadAllDaysOnStart As Boolean = False
    Public Property GoogleCal_AutoSync_LoadAllDays As Boolean = True
    Public Property GoogleCal_AutoSync_LimitStartDays As Integer = 2
    Public Property GoogleCal_AutoSync_LimitEndDays As Integer = 5
    Public Property GoogleCal_NaechsterStart As DateTime
    Public Property GoogleCal_SyncGestartet As Boolean = False
    Public Property eTermin_AutoSync As Boolean = False
    Public Property eTermin_SyncIntervall As Integer = 0
    Public Property eTermin_AutoSync_LoadAllDaysOnStart As Boolean = False
    Public Property eTermin_AutoSync_LoadAllDays As Boolean = True
    Public Property eTermin_AutoSync_LimitStartDays As Integer = 2
    Public Property eTermin_AutoSync_LimitEndDays As Integer = 5
    Public Property eTermin_NaechsterStart As DateTime
    Public Property eTermin_SyncGestartet As Boolean = False
#End Region

#Region "ERP-Werte"
    ''' <summary>
    ''' These properties have no initializers and are filled by reflection in Read_Werte. A property
    ''' here gets a value only if its name starts with a prefix listed in IsErpWert. When the table
    ''' has no row of that name, it gets the default given to getWertFromDS.
    ''' </summary>
    Public Property AndroidEinst_ArtikelMinKalk As Boolean
    Public Property AndroidEinst_BuOMaxHisCount As Integer
    Public Property AndroidEinst_MaterialEinsatz As Boolean
    Public Property AndroidEinst_Vortext2AlsAuftragsText As Boolean
    Public Property AndroidEinst_ZeitPlus As Boolean
    Public Property AndroidEinst_ZeitPlusMitKost As Boolean
    Public Property AndroidEinst_ZeitenCopy2Pos As Boolean
    Public Property AndroidEinst_ZeitenCopy2PosProjekt As Boolean
    Public Property AndroidEinst_ZeitenCopy2PosWartung As Boolean
    Public Property Arbeitsbericht_KzProduktivAusKoST As Boolean
    Public Property Arbeitsbericht_KzProduktivAusLohnarten As Boolean
    Public Property Arbeitstunden2BelegDatumUnten As Boolean
    Public Property Arbeitstunden2BelegOhneDatum As Boolean
    Public Property Arbeitstunden2BelegOhneMitarbname As Boolean
    Public Property Arbeitstunden2BelegOhneUhrzeit As Boolean
    Public Property ArbeitstundenMitLohnGrpText As Boolean
    Public Property ArbeitstundenMitLohnartText As Boolean
    Public Property ArbeitstundenMitUhrzeit As Boolean
    Public Property AufschlagFremd As Double
    Public Property AufschlagMasch As Double
    Public Property AufschlagMat As Double
    Public Property AutoNumStep As Integer
    Public Property BelegHis_Projekt As Boolean
    Public Property BelegHis_Tage As Integer
    Public Property BelegHis_Taglohn As Boolean
    Public Property BuO_WVNotAutoOverwrite As Boolean
    Public Property CuNotierung As Double
    Public Property EKLohnNurLohnkosten As Boolean
    Public Property ErloesGrp As Integer
    Public Property Flag As Integer
    Public Property HTMLRichtext As Boolean
    Public Property IsBuO_BA As Boolean
    Public Property KzAutoNum As Boolean
    Public Property KzCuAufschlag As Boolean
    Public Property KzListenpreis As Boolean
    Public Property LohnGrp As Integer
    Public Property LohnHptGrp As Integer
    Public Property LohnartNr As String
    Public Property MWSt As Double
    Public Property MobilZeitenRunden25 As Boolean
    Public Property Mobil_BelegstatusFix As Boolean
    Public Property Mobil_NotizMitarbeiterNr As Integer
    Public Property RegelLetzteWartung As Integer
    Public Property SkontoSatz As Double
    Public Property SkontoSatz2 As Double
    Public Property SkontoSatz3 As Double
    Public Property SkontoTage As Integer
    Public Property SkontoTage2 As Integer
    Public Property SkontoTage3 As Integer
    Public Property StdME As String
    Public Property ZahlZiel As Integer
#End Region

    ''' <summary>
    ''' The connection string of a MySQL catalog, in the form DB uses.
    ''' </summary>
    Public Function GetConnStr(sDatabase As String) As String
        ' Values are joined as they stand. With server "srv", user "u", database "x" and port
        ' "3306", the result reads server=srv;user=u;pwd=…;database=x;port=3306;
        Return "server=" & MySQL_Server & ";user=" & MySQL_User & ";pwd=" & MySQL_PW & ";database=" & sDatabase & ";port=" & MySQL_Port & ";"
    End Function

    ''' <summary>
    ''' Reads all settings. False when the ERP folder, its hw2000.ini, the MySQL server or the
    ''' settings table can't be read.
    ''' </summary>
    Public Function Read_All() As Boolean
        Try
            ' Cleared first, so a Config.xml without a "Handwerk-Directory" row leaves it empty
            ' instead of keeping the value from an earlier call.
            PathHandwerk = ""
            Dim sConfig As String = Path.Combine(ApplicationPath(), "Config.xml")
            If Not File.Exists(sConfig) Then Return False
            Dim dsConfig As New DataSet
            dsConfig.ReadXml(sConfig)
            ' If the XML has no table "Config", Tables returns Nothing and the loop throws. The
            ' Catch below then turns that into False. If several rows carry the name, the last one
            ' wins.
            For Each row As DataRow In dsConfig.Tables("Config").Rows
                If c_str(row("Name")) = "Handwerk-Directory" Then PathHandwerk = c_path(row("Value"))
            Next
            If Not File.Exists(PathHandwerk & "hw2000.ini") Then Return False

            ' Replaces any ini reader from an earlier call. Every read below uses a 1024-character
            ' buffer.
            cIniFile = New IniFile(PathHandwerk & "hw2000.ini")
            MySQL_Aktiviert = c_bool(cIniFile.ReadValue("SQLServer", "Aktiviert", "", 1024))
            MySQL_Server = cIniFile.ReadValue("SQLServer", "server", "", 1024)
            MySQL_User = cIniFile.ReadValue("SQLServer", "user", "", 1024)
            MySQL_PW = cIniFile.ReadValue("SQLServer", "password", "", 1024)
            MySQL_Port = cIniFile.ReadValue("SQLServer", "port", "3306", 1024)
            MySQL_DB_Adressen = cIniFile.ReadValue("SQLServerKataloge", "ADRESSEN", "", 1024)
            MySQL_DB_Auftrag = cIniFile.ReadValue("SQLServerKataloge", "AUFTRAG", "", 1024)
            PathDaten = c_path(cIniFile.ReadValue("System", "DatenPfad", "", 1024))
            ' If any one of the three is missing, the method stops before the settings table is
            ' read. Values set above stay, and dsEinfVar keeps whatever it held before.
            If Not MySQL_Aktiviert Or c_len(MySQL_Server) = 0 Or c_len(PathDaten) = 0 Then Return False
            ' Both folders are derived from the data folder. For example, a DatenPfad of D:\Daten
            ' gives Temp and Briefe beneath it.
            PathTemp = c_path(Path.Combine(PathDaten, "Temp"))
            PathBriefe = c_path(Path.Combine(PathDaten, "Briefe"))

            Dim dt As DataTable = Nothing
            ' DB_Check_Init builds the DATEN DB object on first use or reuses it. The data adapter
            ' opens and closes the still-closed connection itself, and Using disposes it
            ' afterwards.
            Using conn As MySql.Data.MySqlClient.MySqlConnection = DB_Check_Init("DATEN").getConnMySQL()
                ' The aliases give the table its Name and Wert columns whatever the field names
                ' are in Stdrdwerte.
                DT_FromSQL_MySQL(conn, dt, "SELECT feld AS Name, Wert FROM Stdrdwerte", "Variablen")
            End Using
            dsEinfVar = New DataSet
            dsEinfVar.Tables.Add(dt)
            ' gdsEinfVar shares this same DataSet, not a copy.
            gdsEinfVar = dsEinfVar
            ' Read_Werte runs before the return below, because it sets Ws_URL, which decides the
            ' result.
            Read_Werte(dt)
            Read_Google(dsEinfVar)
            Read_eTermin(dsEinfVar)
            ' The clsWsLog constructor reads cEinst.PathDaten, not Me. The log therefore lands on
            ' the folder just read only when this object is cEinst.
            cWSLog = New clsWsLog ' on the data folder just read
            ' The settings stay loaded even when this is False. False here means only that no
            ' transfer-service URL is configured.
            Return c_len(Ws_URL) > 0
        Catch ex As Exception
            ' Any failure goes through here: reading the XML, the ini or MySQL, or a value that
            ' CTypeDynamic cannot convert. The method then falls through to Return False.
            msgError(ex, "Read_All")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The six reads below take their type from the default argument. For example, IsActive_Android
    ''' defaults to False when the table has no such row.
    ''' </summary>
    Private Sub Read_Werte(tb As DataTable)
        UNC_PathDaten = getWertFromDS("UNC_PathDaten", "", tb)
        Ws_URL = getWertFromDS("Ws_URL", "", tb)
        Ws_Firma_User = getWertFromDS("Ws_Firma_User", "", tb)
        Ws_Firma_PW = getWertFromDS("Ws_Firma_PW", "", tb)
        IsActive_Android = getWertFromDS("IsActive_Android", False, tb)
        IsActive_Backup = getWertFromDS("IsActive_Backup", False, tb)
        ' Properties declared in any partial part of clsEinstellungen are included. A new property
        ' anywhere in the class whose name starts with a listed prefix is therefore read from the
        ' table too.
        For Each p As Reflection.PropertyInfo In GetType(clsEinstellungen).GetProperties()
            ' Every ERP value of the region above has the name of its property in the table.
            If p.DeclaringType Is GetType(clsEinstellungen) AndAlso IsErpWert(p.Name) Then
                ' String properties default to "". Value types default to their zero value, so
                ' AufschlagMat gets 0.0, KzAutoNum gets False and ZahlZiel gets 0.
                Dim vDefault As Object = If(p.PropertyType Is GetType(String), "", Activator.CreateInstance(p.PropertyType))
                ' A table text that cannot be converted to the property type throws. That aborts
                ' the loop, and properties visited later keep their old values.
                p.SetValue(Me, CTypeDynamic(getWertFromDS(p.Name, vDefault, tb), p.PropertyType))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Decides by case-sensitive prefix. LohnartNr matches "Lohn" and Arbeitstunden2BelegOhneDatum
    ''' matches "Arbeits". None of the other properties in the class, such as MySQL_Server or
    ''' IsActive_Android, starts with a listed prefix.
    ''' </summary>
    Private Shared Function IsErpWert(sName As String) As Boolean
        For Each sPrefix As String In {"AndroidEinst_", "Arbeits", "Aufschlag", "AutoNumStep", "BelegHis_", "BuO_", "CuNotierung", "EKLohn", "ErloesGrp", "Flag", "HTMLRichtext", "IsBuO_BA", "Kz", "Lohn", "MWSt", "Mobil", "RegelLetzteWartung", "Skonto", "StdME", "ZahlZiel"}
            If sName.StartsWith(sPrefix) Then Return True
        Next
        Return False
    End Function

End Class
