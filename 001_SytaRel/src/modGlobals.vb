' Holds process-wide state shared by the service worker and the job modules: the next run times of
' its 30-second and hourly blocks, the settings object and settings DataSets, the SQLite and log
' helpers, and the current user.
Imports Google.Apis.Auth.OAuth2
Imports System.Threading

Partial Module modGlobals

    'Globale Variablen

    Public dNextIntevall As DateTime
    ''' <summary>
    ''' The SytaRel constructor sets this a minute in the past, while dNextIntevall keeps its
    ''' default, so both blocks run on the first pass.
    ''' </summary>
    Public dNextLongIntevall As DateTime

    Private AppPath As String
    Public gPassw As String
    Public isRunning As Boolean

    Public thisTimer As Timer

    Public gUserExportSID As Integer
    Public gUserImportSID As Integer
    Public mnuExportVisible As Boolean

    Public gdsEinfVar As DataSet
    Public gdsEinfVar_Bond As DataSet
    Public cEinst As New clsEinstellungen
    Public cSQLite As New clsSQLite
    Public cWSLog As New clsWsLog

    Public currentLanguage As String 'en-US

    Const C_DEFAULT_USER = "ANDROID"
    Public gUser As String = C_DEFAULT_USER
    Public gHostname As String

    ' One DB object per DB group of the ERP, created by modDB.DB_Check_Init; cIniFile is the ERP's hw2000.ini.
    Public cIniFile As IniFile
    Public dbAdressen, dbProjekt, dbMaterial, dbAuftrag, dbWartung, dbBlgEinst, dbDaten, dbArbeit, dbBriefe, dbSet As DB
    Public dbRechnung, dbLiefers, dbGutschr, dbBestell, dbAngebot As DB

End Module
