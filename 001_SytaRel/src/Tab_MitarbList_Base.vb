''' <summary>
''' Loads employee records from the Mitarb table into the Items list as Tab_Mitarb objects, from
''' either a MySQL or an Access (OleDB) database. Fill chooses the backend through
''' dbAdressen.IsMySQL. It calls a private builder that clears Items and assembles a SELECT from the
''' filter and ordering. That builder hands the SQL to a public _U method, which runs the query and
''' maps each row. OK holds the outcome of the last Fill. Every method catches its own exceptions,
''' reports them through msgError and returns False instead of throwing.
''' </summary>
Public MustInherit Class Tab_MitarbList_Base


    ''' <summary>
    ''' Property initializers run before the constructor bodies, so both constructors pass this
    ''' value to DB_Check_Init.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"  'Adressen
    ''' <summary>
    ''' Set to False when a private fill starts and then to Fill's result. The public _U methods
    ''' never change it.
    ''' </summary>
    Public Property OK As Boolean = False

    ''' <summary>
    ''' Cleared only by Fill_MySQL and Fill_Access, so calling a _U method directly appends to
    ''' whatever the list already holds.
    ''' </summary>
    Public Property Items As New List(Of Tab_Mitarb)

    ''' <summary>
    ''' Only prepares the database group, so Items stays empty until Fill is called.
    ''' </summary>
    Public Sub New()
        Dim csFunc As String = "Sub Tab_MitarbList.new "
        Try

            DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' An error in the init or in Fill goes to msgError rather than escaping the constructor, so
    ''' callers should check OK afterwards.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim csFunc As String = "Sub Tab_MitarbList.new " & sFilter
        Try

            DB_Check_Init(DBGrp)

            Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim csFunc As String = "Function Tab_MitarbList.Fill "
        Dim ret As Boolean = False

        Try

            ' Both backends fill the same list with the same fields and differ only in identifier
            ' quoting and connection type.
            If dbAdressen.IsMySQL Then
                ret = Fill_MySQL(sFilter, sOrderBy)
            Else
                ret = Fill_Access(sFilter, sOrderBy)
            End If
            ' Skipped if an exception escapes, which leaves OK at the False the private fill
            ' already set.
            OK = ret

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function

#Region "MySQL"

    ''' <summary>
    ''' Backticks quote the column names because several contain characters such as ß or a hyphen.
    ''' </summary>
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim csFunc As String = "Function Tab_MitarbList.Fill " & sFilter
        Dim ret As Boolean = False

        Try
            OK = False

            Items.Clear()

            Dim SQL = "SELECT `Nr`, `Grp`, `LohnHptGrp`, `LohnGrp`, `Matchcode`, `Name1`, `Straße`, `S-PLZ`, `S-Ort`, `Tel1`, `Tel2`, `Tel3`, `Tel4`, `Austrittsdatum`, `Eintrittsdatum`, `GoogleCalEmail`, `GoogleCalPasswd`, `GoogleCalReToken`, `GoogleCalToken`, `GoogleCalTokenEndTime`, `GoogleCalLastSyncTime`, `GoogleCalVersion`, `GoogleCalNextSyncToken` " &
                         " FROM Mitarb "
            ' With filter Grp='A' and order Name1, this builds "... FROM Mitarb  WHERE Grp='A'
            ' ORDER BY Name1". The filter is inserted verbatim, so it must already be valid SQL
            ' for this backend.
            If c_len(sFilter) Then
                SQL = SQL & " WHERE " & sFilter
            End If
            ' Len returns 0 for an empty string, which converts to False, so no ORDER BY is added.
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            ret = Fill_MySQL_U(SQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Returns True only when a connection is obtained and DT_FromSQL_MySQL succeeds. A query that
    ''' matches no rows still returns True and adds nothing.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim csFunc As String = "Function Tab_MitarbList.Fill_U "
        Dim ret As Boolean = False

        Try
            Dim Dt As New DataTable

            Dim Conn = dbAdressen.getConnMySQL()
            If Not IsNothing(Conn) Then
                If DT_FromSQL_MySQL(Conn, Dt, SQL, "Mitarb") Then

                    ' The SQL must return every column read below. A missing column throws, the
                    ' exception is caught with ret still False, and any rows added before it stay
                    ' in Items.
                    For Each ro In Dt.Rows
                        Dim c As New Global.SytaRel.Tab_Mitarb()

                        ' Each cell passes through c_int, c_str or c_Date before it is stored on
                        ' the new object.
                        c.Nr = c_int(ro("Nr"))
                        c.Grp = c_str(ro("Grp"))

                        c.LohnHptGrp = c_int(ro("LohnHptGrp"))
                        c.LohnGrp = c_int(ro("LohnGrp"))

                        c.Matchcode = c_str(ro("Matchcode"))
                        c.Name1 = c_str(ro("Name1"))
                        c.Strasse = c_str(ro("Straße"))
                        c.SPLZ = c_str(ro("S-PLZ"))
                        c.SOrt = c_str(ro("S-Ort"))

                        c.Tel1 = c_str(ro("Tel1"))
                        c.Tel2 = c_str(ro("Tel2"))
                        c.Tel3 = c_str(ro("Tel3"))
                        c.Tel4 = c_str(ro("Tel4"))

                        c.Austrittsdatum = c_Date(ro("Austrittsdatum"))
                        c.Eintrittsdatum = c_Date(ro("Eintrittsdatum"))

                        ' GoogleCalendar
                        c.GoogleCalEmail = c_str(ro("GoogleCalEmail"))
                        c.GoogleCalPasswd = c_str(ro("GoogleCalPasswd"))
                        c.GoogleCalReToken = c_str(ro("GoogleCalReToken"))
                        c.GoogleCalToken = c_str(ro("GoogleCalToken"))

                        c.GoogleCalTokenEndTime = c_Date(ro("GoogleCalTokenEndTime"))
                        c.GoogleCalLastSyncTime = c_Date(ro("GoogleCalLastSyncTime"))

                        c.GoogleCalVersion = c_int(ro("GoogleCalVersion"))
                        c.GoogleCalNextSyncToken = c_str(ro("GoogleCalNextSyncToken"))

                        Items.Add(c)

                    Next

                    ret = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function
#End Region


#Region "Access"

    ''' <summary>
    ''' Mirrors Fill_MySQL but uses square brackets to quote the column names.
    ''' </summary>
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim csFunc As String = "Function Tab_MitarbList.Fill_Access " & sFilter
        Dim ret As Boolean = False

        Try
            OK = False


            Items.Clear()

            Dim SQL = "SELECT [Nr], [Grp], [LohnHptGrp], [LohnGrp], [Matchcode], [Name1], [Straße], [S-PLZ], [S-Ort], [Tel1], [Tel2], [Tel3], [Tel4], [Austrittsdatum], [Eintrittsdatum], [GoogleCalEmail], [GoogleCalPasswd], [GoogleCalReToken], [GoogleCalToken], [GoogleCalTokenEndTime], [GoogleCalLastSyncTime], [GoogleCalVersion], [GoogleCalNextSyncToken] " &
                         " FROM Mitarb "
            If c_len(sFilter) Then
                SQL = SQL & " WHERE " & sFilter
            End If
            ' A nonzero length converts to True, just as in the MySQL branch.
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            ret = Fill_Access_U(SQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function
    ''' <summary>
    ''' Has the same contract as Fill_MySQL_U but uses the OleDB connection and DT_FromSQL_Access.
    ''' It likewise appends to Items without clearing it.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim csFunc As String = "Function Tab_MitarbList.Fill_Access_U "
        Dim ret As Boolean = False

        Try
            Dim Dt As New DataTable

            Dim Conn = dbAdressen.getConnOleDB()
            If Not IsNothing(Conn) Then
                If DT_FromSQL_Access(Conn, Dt, SQL, "Mitarb") Then

                    ' The row mapping must stay field-for-field identical to the MySQL loop so
                    ' that both backends produce the same objects.
                    For Each ro In Dt.Rows
                        Dim c As New Global.SytaRel.Tab_Mitarb()

                        c.Nr = c_int(ro("Nr"))
                        c.Grp = c_str(ro("Grp"))

                        c.LohnHptGrp = c_int(ro("LohnHptGrp"))
                        c.LohnGrp = c_int(ro("LohnGrp"))

                        c.Matchcode = c_str(ro("Matchcode"))
                        c.Name1 = c_str(ro("Name1"))
                        c.Strasse = c_str(ro("Straße"))
                        c.SPLZ = c_str(ro("S-PLZ"))
                        c.SOrt = c_str(ro("S-Ort"))

                        c.Tel1 = c_str(ro("Tel1"))
                        c.Tel2 = c_str(ro("Tel2"))
                        c.Tel3 = c_str(ro("Tel3"))
                        c.Tel4 = c_str(ro("Tel4"))

                        c.Austrittsdatum = c_Date(ro("Austrittsdatum"))
                        c.Eintrittsdatum = c_Date(ro("Eintrittsdatum"))

                        ' GoogleCalendar
                        c.GoogleCalEmail = c_str(ro("GoogleCalEmail"))
                        c.GoogleCalPasswd = c_str(ro("GoogleCalPasswd"))
                        c.GoogleCalReToken = c_str(ro("GoogleCalReToken"))
                        c.GoogleCalToken = c_str(ro("GoogleCalToken"))

                        c.GoogleCalTokenEndTime = c_Date(ro("GoogleCalTokenEndTime"))
                        c.GoogleCalLastSyncTime = c_Date(ro("GoogleCalLastSyncTime"))

                        c.GoogleCalVersion = c_int(ro("GoogleCalVersion"))
                        c.GoogleCalNextSyncToken = c_str(ro("GoogleCalNextSyncToken"))

                        Items.Add(c)

                    Next

                    ' Reached only after every row has been mapped without error.
                    ret = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function
#End Region


End Class
