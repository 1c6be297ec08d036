Imports Google.Apis.Calendar.v3.Data
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

''' <summary>
''' Holds rows of MobilStatusBelege loaded over the project connection, taking the MySQL or the OLE
''' DB path depending on dbProjekt.IsMySQL.
''' </summary>
Public MustInherit Class Tab_MobilStatusBelegeList_Base
    ' In dieser Klasse wird nur das Grundgerüst (ohne Optionsfelder) codiert.
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' True only after the latest Fill succeeded; Fill_MySQL and Fill_Access reset it to False
    ''' before querying.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_MobilStatusBelege)

    Sub New()
        Dim sFn As String = "Sub Tab_MobilStatusBelegeList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Errors in initialization or filling are reported rather than thrown, so callers should check
    ''' OK instead of relying on an exception.
    ''' </summary>
    Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sFn As String = "Sub Tab_MobilStatusBelegeList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Dispatches to one backend and copies that backend's result into OK.
    ''' </summary>
    Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFn As String = "Function Tab_MobilStatusBelegeList.Fill "

        Fill = False

        Try
            If dbProjekt.IsMySQL Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)
            End If
            ' The backend methods catch their own exceptions and return False, so this line still
            ' runs and OK mirrors the returned flag.
            OK = Fill
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function


    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFn As String = "Function Tab_MobilStatusBelegeList.Fill " & sFilter

        Fill_MySQL = False

        Try
            OK = False
            ' Clearing here makes a refill replace the list, whereas calling Fill_MySQL_U directly
            ' appends to the existing items.
            Items.Clear

            Dim SQL = "SELECT `GUID`, `Belegart`, `BelegNr`, `ProjektID`, `MitarbeiterNr`, `DatumZeit`, `Status`, `Mitarbeiter`, `Bemerkungen`, `Dateiname`  FROM MobilStatusBelege "

            ' Example: sFilter "BelegNr = 5" and sOrderBy "DatumZeit" yield "...FROM
            ' MobilStatusBelege  WHERE BelegNr = 5 ORDER BY DatumZeit"; an empty string adds no
            ' clause.
            If c_len(sFilter) Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy

            Fill_MySQL = Fill_MySQL_U(SQL)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function


    ''' <summary>
    ''' Takes any full SELECT whose result has the ten MobilStatusBelege columns and appends one
    ''' item per row.
    ''' </summary>
    Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFn As String = "Function Tab_MobilStatusBelegeList.Fill_U "

        Fill_MySQL_U = False

        Try
            Dim DT = New DataTable
            ' With no connection, the method returns False and leaves Items untouched.
            Dim con = dbProjekt.getConnMySQL

            If Not IsNothing(con) Then
                If DT_FromSQL_MySQL(con, DT, SQL, "MobilStatusBelege") Then
                    For Each R In DT.Rows
                        Dim I = New Tab_MobilStatusBelege

                        ' Columns are read by name, so the SELECT must supply each of these ten
                        ' fields or the lookup throws into the Catch.
                        I.GUID = c_int(R("GUID"))
                        I.Belegart = c_str(R("Belegart"))
                        I.BelegNr = c_int(R("BelegNr"))
                        I.ProjektID = c_int(R("ProjektID"))
                        I.MitarbeiterNr = c_int(R("MitarbeiterNr"))
                        I.DatumZeit = c_Date(R("DatumZeit"))
                        I.Status = c_str(R("Status"))
                        I.Mitarbeiter = c_str(R("Mitarbeiter"))
                        I.Bemerkungen = c_str(R("Bemerkungen"))
                        I.Dateiname = c_str(R("Dateiname"))
                        Items.Add(I)
                    Next

                    ' If a row fails midway, the Catch leaves the items read so far in the list
                    ' and the result False.
                    Fill_MySQL_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function


    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFn As String = "Function Tab_MobilStatusBelegeList.Fill_Access " & sFilter

        Fill_Access = False

        Try
            OK = False
            Items.Clear

            ' Uses the same columns as the MySQL query, quoted with square brackets for Access SQL
            ' instead of backticks.
            Dim SQL = "SELECT [GUID], [Belegart], [BelegNr], [ProjektID], [MitarbeiterNr], [DatumZeit], [Status], [Mitarbeiter], [Bemerkungen], [Dateiname]  FROM MobilStatusBelege "

            If c_len(sFilter) Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy

            Fill_Access = Fill_Access_U(SQL)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function


    ''' <summary>
    ''' Mirrors Fill_MySQL_U over the OLE DB connection and DT_FromSQL_Access, appending without
    ''' clearing Items.
    ''' </summary>
    Function Fill_Access_U(SQL As String) As Boolean
        Dim sFn As String = "Function Tab_MobilStatusBelegeList.Fill_Access_U "

        Fill_Access_U = False

        Try
            Dim DT = New DataTable
            Dim con = dbProjekt.getConnOleDB

            If Not IsNothing(con) Then
                If DT_FromSQL_Access(con, DT, SQL, "MobilStatusBelege") Then
                    For Each R In DT.Rows
                        Dim I = New Tab_MobilStatusBelege

                        I.GUID = c_int(R("GUID"))
                        I.Belegart = c_str(R("Belegart"))
                        I.BelegNr = c_int(R("BelegNr"))
                        I.ProjektID = c_int(R("ProjektID"))
                        I.MitarbeiterNr = c_int(R("MitarbeiterNr"))
                        I.DatumZeit = c_Date(R("DatumZeit"))
                        I.Status = c_str(R("Status"))
                        I.Mitarbeiter = c_str(R("Mitarbeiter"))
                        I.Bemerkungen = c_str(R("Bemerkungen"))
                        I.Dateiname = c_str(R("Dateiname"))
                        Items.Add(I)
                    Next

                    Fill_Access_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function


End Class
