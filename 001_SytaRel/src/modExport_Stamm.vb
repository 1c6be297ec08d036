''' <summary>
''' Builds a single multi-row INSERT OR IGNORE statement from the order list selected by a document
''' type and a filter. Each order contributes one value tuple holding its number, its project name
''' and two address lines. The statement is empty when no orders match or when an exception occurs.
''' </summary>
Module modExport_Stamm

#Region "e10_AuftragListe"
  Public Function getSQLInsert_AuftragListe(ByVal sBelegart As String, ByVal sFilter As String) As String
    Dim sJSON As String = ""

    Try
      Dim oAuftragList As New Tab_AuftragList(sBelegart, sFilter, "")

      If oAuftragList.Items.Count > 0 Then
        'Head
        sJSON = "INSERT OR IGNORE INTO """ & Replace(sBelegart, """", """""") & """ (AuftragNr, ProjektBez, Zeile1, Zeile2) "

        Dim sValues As String = ""
        For Each oAuftrag As Tab_Auftrag In oAuftragList.Items
          'ProjektBez
          Dim sProjekt As String = ""
          ' Project IDs below 10 skip the lookup, so their ProjektBez stays empty.
          If oAuftrag.ProjektID >= 10 Then
            Dim oProjekt As New Tab_Projekt(oAuftrag.ProjektID)
            If oProjekt.NoMatch = False Then
              sProjekt = oProjekt.Bez
            End If
          End If

          'Zeile1 / 2
          Dim sZ1 As String = ""
          ' Zeile1 chains name, street and place with ", ", and Zeile2 does the same for the
          ' object address.
          sZ1 = str_sTrenners(oAuftrag.Name1, ", ", oAuftrag.Strasse)
          sZ1 = str_sTrenners(sZ1, ", ", oAuftrag.SOrt)

          Dim sZ2 As String = str_sTrenners(oAuftrag.ObjName1, ", ", oAuftrag.ObjStrasse)
          sZ2 = str_sTrenners(sZ2, ", ", oAuftrag.ObjSOrt)

          'Value
          Dim sValue As String = "('" & c_SQLValue(oAuftrag.Nr) & "', '" &
                                         c_SQLValue(sProjekt) & "', '" &
                                         c_SQLValue(sZ1) & "', '" &
                                         c_SQLValue(sZ2) & "')"

          ' The tuples are collected as one comma-separated list, which follows VALUES in the
          ' statement.
          sValues = str_sTrenners(sValues, ", ", sValue)

        Next

        sValues = " VALUES " & sValues

        'ValueList
        sJSON += sValues

      End If

    Catch ex As Exception
      ' The error is recorded in the send status before it is shown, and the empty statement is
      ' returned.
      MobilStatus_SetSendefehler(ex.Message & " " & ex.StackTrace)
      msgError(ex, "")
    End Try

    Return sJSON
  End Function


#End Region

End Module
