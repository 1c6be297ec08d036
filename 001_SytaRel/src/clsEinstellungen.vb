' Copies the Google calendar and eTermin settings from the table Variablen of a settings DataSet
' into fields of this object, each through modImportMtk.getWertFromDS by key name with a default
' value; the overloads without argument read the global gdsEinfVar. The defaults turn permissions
' and auto-sync off, loading all days on, and set the start and end limits to 2 and 5. Both sync
' intervals are stored in hours and multiplied by 3600 to give the seconds that
' ServiceWorkerThread adds to Now: a setting of 2 becomes 7200, while the default 0 makes an
' enabled sync run on every pass.
Partial Class clsEinstellungen

    Public Sub Read_Google()
        Read_Google(gdsEinfVar)
    End Sub

    Public Sub Read_Google(dsEinfVar As DataSet)
        With Me

            Dim tb As DataTable
            tb = dsEinfVar.Tables("Variablen")  'Tabelle "Variablen" muss vorhanden sein, auch wenn keine Datensätze vohanden sind
            .GoogleCal_eMailDesBenutzers = modImportMtk.getWertFromDS("GoogleCal_eMailDesBenutzers", "", tb)
            .Google_ServiceAccount_Mail = modImportMtk.getWertFromDS("Google_ServiceAccount_Mail", "", tb)
            .Google_ServiceAccount_P12PrivateKey = modImportMtk.getWertFromDS("Google_ServiceAccount_P12PrivateKey", "", tb)
            .GoogleCal_ApplicationName = modImportMtk.getWertFromDS("GoogleCal_ApplicationName", "", tb)
            .GoogleCal_KalenderLesenErlaubt = modImportMtk.getWertFromDS("GoogleCal_KalenderLesenErlaubt", False, tb)
            .GoogleCal_KalenderErstellenErlaubt = modImportMtk.getWertFromDS("GoogleCal_KalenderErstellenErlaubt", False, tb)
            .GoogleCal_KalenderSchreibenErlaubt = modImportMtk.getWertFromDS("GoogleCal_KalenderSchreibenErlaubt", False, tb)
            .GoogleCal_AutoSync = modImportMtk.getWertFromDS("GoogleCal_AutoSync", False, tb)
            .GoogleCal_syncIntervall = modImportMtk.getWertFromDS("GoogleCal_syncIntervall", 0, tb) * 3600
            .GoogleCal_AutoSync_LoadAllDaysOnStart = modImportMtk.getWertFromDS("GoogleCal_AutoSync_LoadAllDaysOnStart", False, tb)
            .GoogleCal_AutoSync_LoadAllDays = modImportMtk.getWertFromDS("GoogleCal_AutoSync_LoadAllDays", True, tb)
            .GoogleCal_AutoSync_LimitStartDays = modImportMtk.getWertFromDS("GoogleCal_AutoSync_LimitStartDays", 2, tb)
            .GoogleCal_AutoSync_LimitEndDays = modImportMtk.getWertFromDS("GoogleCal_AutoSync_LimitEndDays", 5, tb)

        End With
    End Sub

    Public Sub Read_eTermin()
        Read_eTermin(gdsEinfVar)
    End Sub

    Public Sub Read_eTermin(dsEinfVar As DataSet)
        With Me

            Dim tb As DataTable
            tb = dsEinfVar.Tables("Variablen")
            .eTermin_AutoSync = modImportMtk.getWertFromDS("eTermin_AutoSync", False, tb)
            .eTermin_SyncIntervall = modImportMtk.getWertFromDS("eTermin_SyncIntervall", 0, tb) * 3600
            .eTermin_AutoSync_LoadAllDaysOnStart = modImportMtk.getWertFromDS("eTermin_AutoSync_LoadAllDaysOnStart", False, tb)
            .eTermin_AutoSync_LoadAllDays = modImportMtk.getWertFromDS("eTermin_AutoSync_LoadAllDays", True, tb)
            .eTermin_AutoSync_LimitStartDays = modImportMtk.getWertFromDS("eTermin_AutoSync_LimitStartDays", 2, tb)
            .eTermin_AutoSync_LimitEndDays = modImportMtk.getWertFromDS("eTermin_AutoSync_LimitEndDays", 5, tb)

        End With
    End Sub

End Class
