''' <summary>
''' Loads rows of the Projekt table into Items as Tab_Projekt objects, reading either through a
''' MySQL connection or through an OleDb (Access) connection depending on dbProjekt.IsMySQL. Fill
''' picks the backend, and Fill_MySQL or Fill_Access clears Items and builds the SELECT with that
''' backend's identifier quoting. Either one then hands the statement to Fill_MySQL_U or
''' Fill_Access_U, which read it into a DataTable and map each row onto a new Tab_Projekt. Errors
''' are passed to msgError instead of being thrown, so callers learn of failure only from a False
''' result.
''' </summary>
Public MustInherit Class Tab_ProjektList_Base

#Region "Properties..."
    ''' <summary>
    ''' Property initializers run before the constructor bodies, so both constructors pass "PROJEKT"
    ''' to DB_Check_Init.
    ''' </summary>
    Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Only Fill assigns its result here; calling Fill_MySQL_U or Fill_Access_U directly leaves OK
    ''' unchanged.
    ''' </summary>
    Property OK As Boolean = False
    ''' <summary>
    ''' The _U methods only append to this list; the private fill methods clear it before querying.
    ''' </summary>
    Property Items As New List(Of Tab_Projekt)
#End Region

#Region "New..."
    ''' <summary>
    ''' Prepares the database group only; Items stays empty until Fill is called.
    ''' </summary>
    Public Sub New()
        Dim SN As String = "Sub Tab_ProjektList.new "
        Try
            modDB.DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' sFilter is a raw SQL condition without the WHERE keyword, and sOrderBy is a raw column list
    ''' without ORDER BY. If DB_Check_Init throws, Fill is skipped and Items stays empty.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim SN As String = "Sub Tab_ProjektList.new " & sFilter
        Try
            modDB.DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
#End Region

#Region "Fill, Get..."

    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim SN As String = "Function Tab_ProjektList.Fill "
        Dim b As Boolean = False

        Try

            ' The backend is chosen again on every call, so one instance can be refilled from
            ' either database.
            If dbProjekt.IsMySQL = True Then
                b = Fill_MySQL(sFilter, sOrderBy)
            Else
                b = Fill_Access(sFilter, sOrderBy)
            End If
            ' Both fill paths catch their own exceptions, so OK ends up equal to the returned
            ' value.
            OK = b

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return b
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim SN As String = "Function Tab_ProjektList.Fill " & sFilter
        Dim b As Boolean = False

        Try
            ' Resetting before the query means a failed load leaves an empty list rather than
            ' stale rows from an earlier fill.
            OK = False
            Items.Clear()

            ' Backticks are needed because several names contain ß or hyphens; this list must
            ' match the 24 columns read in Fill_MySQL_U.
            Dim SQL As String = "SELECT `ProjektID`, `Bez`, `Suchwort`, `Beschreibung`, `Datum`, `KundenNr`, `Name1`, `Name2`, `Name3`, `Straße`, `S-PLZ`, `S-Ort`, `ObjID`, `Objekt`, `ObjMatchcode`, `ObjName1`, `ObjName2`, `ObjName3`, `ObjPostfach`, `ObjStraße`, `ObjS-PLZ`, `ObjS-Ort`, `ObjAnsprechpartner`, `Kostenstelle`  FROM Projekt "
            ' The filter and ordering are appended verbatim, e.g. "KundenNr = 5" and "Datum DESC"
            ' give "... FROM Projekt  WHERE KundenNr = 5 ORDER BY Datum DESC".
            If c_len(sFilter) <> 0 Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL = SQL & " ORDER BY " & sOrderBy

            b = Fill_MySQL_U(SQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return b
    End Function

    ''' <summary>
    ''' Accepts any statement whose result contains all 24 columns read below. If a column is
    ''' missing, the DataRow indexer throws on the first row, so the method returns False and Items
    ''' is not changed.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim SN As String = "Function Tab_ProjektList.Fill_U "
        Dim b As Boolean = False

        Try
            Dim dt As DataTable = New DataTable
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()

            ' Without a connection the method returns False and reports nothing.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "Projekt") Then
                    For Each row In dt.Rows
                        Dim item As New Tab_Projekt

                        item.ProjektID = c_int(row("ProjektID"))
                        item.Bez = c_str(row("Bez"))
                        item.Suchwort = c_str(row("Suchwort"))
                        item.Beschreibung = c_str(row("Beschreibung"))
                        item.Datum = c_Date(row("Datum"))
                        item.KundenNr = c_int(row("KundenNr"))
                        item.Name1 = c_str(row("Name1"))
                        item.Name2 = c_str(row("Name2"))
                        item.Name3 = c_str(row("Name3"))
                        ' The database columns Straße and ObjStraße are stored in the properties
                        ' Strasse and ObjStrasse.
                        item.Strasse = c_str(row("Straße"))
                        item.SPLZ = c_str(row("S-PLZ"))
                        item.SOrt = c_str(row("S-Ort"))
                        item.ObjID = c_int(row("ObjID"))
                        item.Objekt = c_str(row("Objekt"))
                        item.ObjMatchcode = c_str(row("ObjMatchcode"))
                        item.ObjName1 = c_str(row("ObjName1"))
                        item.ObjName2 = c_str(row("ObjName2"))
                        item.ObjName3 = c_str(row("ObjName3"))
                        item.ObjPostfach = c_str(row("ObjPostfach"))
                        item.ObjStrasse = c_str(row("ObjStraße"))
                        item.ObjSPLZ = c_str(row("ObjS-PLZ"))
                        item.ObjSOrt = c_str(row("ObjS-Ort"))
                        item.ObjAnsprechpartner = c_str(row("ObjAnsprechpartner"))
                        item.Kostenstelle = c_str(row("Kostenstelle"))

                        Items.Add(item)
                    Next

                    ' An empty result still counts as success, leaving Items with no rows added.
                    b = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return b
    End Function

    ''' <summary>
    ''' Same as Fill_MySQL except for identifier quoting, which uses square brackets for Access.
    ''' </summary>
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim SN As String = "Function Tab_ProjektList.Fill_Access " & sFilter
        Dim b As Boolean = False

        Try
            OK = False
            Items.Clear()

            Dim SQL As String = "SELECT [ProjektID], [Bez], [Suchwort], [Beschreibung], [Datum], [KundenNr], [Name1], [Name2], [Name3], [Straße], [S-PLZ], [S-Ort], [ObjID], [Objekt], [ObjMatchcode], [ObjName1], [ObjName2], [ObjName3], [ObjPostfach], [ObjStraße], [ObjS-PLZ], [ObjS-Ort], [ObjAnsprechpartner], [Kostenstelle]  FROM Projekt "
            If c_len(sFilter) <> 0 Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL = SQL & " ORDER BY " & sOrderBy

            b = Fill_Access_U(SQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return b
    End Function

    ''' <summary>
    ''' Uses the same column-to-property mapping as Fill_MySQL_U, so a change to the columns must be
    ''' made in both methods and both SELECT lists.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim SN As String = "Function Tab_ProjektList.Fill_Access_U "
        Dim b As Boolean = False

        Try
            Dim dt As DataTable = New DataTable
            Dim conn As OleDb.OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "Projekt") Then
                    For Each row In dt.Rows
                        Dim item As New Tab_Projekt

                        item.ProjektID = c_int(row("ProjektID"))
                        item.Bez = c_str(row("Bez"))
                        item.Suchwort = c_str(row("Suchwort"))
                        item.Beschreibung = c_str(row("Beschreibung"))
                        item.Datum = c_Date(row("Datum"))
                        item.KundenNr = c_int(row("KundenNr"))
                        item.Name1 = c_str(row("Name1"))
                        item.Name2 = c_str(row("Name2"))
                        item.Name3 = c_str(row("Name3"))
                        item.Strasse = c_str(row("Straße"))
                        item.SPLZ = c_str(row("S-PLZ"))
                        item.SOrt = c_str(row("S-Ort"))
                        item.ObjID = c_int(row("ObjID"))
                        item.Objekt = c_str(row("Objekt"))
                        item.ObjMatchcode = c_str(row("ObjMatchcode"))
                        item.ObjName1 = c_str(row("ObjName1"))
                        item.ObjName2 = c_str(row("ObjName2"))
                        item.ObjName3 = c_str(row("ObjName3"))
                        item.ObjPostfach = c_str(row("ObjPostfach"))
                        item.ObjStrasse = c_str(row("ObjStraße"))
                        item.ObjSPLZ = c_str(row("ObjS-PLZ"))
                        item.ObjSOrt = c_str(row("ObjS-Ort"))
                        item.ObjAnsprechpartner = c_str(row("ObjAnsprechpartner"))
                        item.Kostenstelle = c_str(row("Kostenstelle"))

                        Items.Add(item)
                    Next

                    ' As with MySQL, reaching this line with zero rows returns True with nothing
                    ' appended.
                    b = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return b
    End Function

#End Region

End Class
