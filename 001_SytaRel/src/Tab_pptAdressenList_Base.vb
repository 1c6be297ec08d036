''' <summary>
''' Holds the pptAdressen rows in Items. The backend, MySQL or Access, is chosen on each Fill from
''' dbAdressen.IsMySQL. Errors go to msgError and are not thrown.
''' </summary>
Public MustInherit Class Tab_pptAdressenList_Base

    Public Property DBGrp As String                          ' DB-Gruppe
    ''' <summary>
    ''' Set to False by both constructors and at the start of each Fill_MySQL or Fill_Access, and to
    ''' the load's result at its end.
    ''' </summary>
    Public Property OK As Boolean                            ' Status nach Aktion
    Public Property Items As List(Of Tab_pptAdressen)    ' Main-Objects

    '---------------------------------------------------------------------------
    ' constructor
    '----------------------------------------------------------------------------
    Sub New()

        DBGrp = "ADRESSEN"                            ' DB Gruppe
        OK = False
        Items = New List(Of Tab_pptAdressen)()

        'Debugging + Fehlermeldung
        Dim csSub As String = "Sub Tab_pptAdressenList.new "     ' Subname für Messages

        '-- Init DB Connection
        Try
            ' Any error is reported rather than thrown, so the object is still built, with an
            ' empty Items list.
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    '---------------------------------------------------------------------------
    ' constructor mit Liste direkt füllen => wir rufen Fill() auf !
    '----------------------------------------------------------------------------
    Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")

        DBGrp = "ADRESSEN"                            ' DB Gruppe
        OK = False
        Items = New List(Of Tab_pptAdressen)()

        'Debugging + Fehlermeldung
        Dim csSub As String = "Sub Tab_pptAdressenList.new " & sFilter     ' Subname für Messages

        '-- Init DB Connection
        Try
            DB_Check_Init(DBGrp)
            ' Fill runs only after the connection is initialised. A failed init or fill leaves
            ' Items empty, and the constructor does not throw.
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub


    '-----------------------------------------------------------------------------------
    ' Fill List, get all Data by $sFilter and $sOrderBy 
    ' $sFilter is the SQL Where-Clause without the WHERE
    '--------------------------------------------------------------------------------------
    Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim csSub As String = "Function Tab_pptAdressenList.Fill "     ' Subname für Messages
        Dim bReturn As Boolean = False     ' what the function will retun
        Try

            ' The backend is checked on every call, so sFilter and sOrderBy must be in that
            ' backend's SQL dialect.
            If dbAdressen.IsMySQL Then
                bReturn = Fill_MySQL(sFilter, sOrderBy)
            Else
                bReturn = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function

    '-----------------------------------------------------------------------------------
    ' Fill List, get all Data by $sFilter and $sOrderBy 
    ' $sFilter is the SQL Where-Clause without the WHERE
    '--------------------------------------------------------------------------------------
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim csSub As String = "Function Tab_pptAdressenList.Fill " & sFilter     ' Subname für Messages
        Dim bReturn As Boolean = False     ' what the function will retun

        Try
            OK = False
            ' Items is cleared here and not in Fill_MySQL_U, so a repeated Fill replaces the list
            ' instead of adding to it.
            Items.Clear()

            Dim SQL As String
            ' MySQL quotes names with backticks. The Access branch uses brackets for the same two
            ' columns.
            SQL = "SELECT `Ppt`, `Value`  FROM pptAdressen "
            ' sFilter goes in verbatim after WHERE, so the caller must quote and escape any
            ' literals. An empty filter reads all rows. Example: "Ppt = 'DBVersion'" gives "SELECT
            ' `Ppt`, `Value`  FROM pptAdressen  WHERE Ppt = 'DBVersion'".
            If c_len(sFilter) Then
                SQL = SQL & " WHERE " & sFilter
            End If
            ' With no sOrderBy, no ORDER BY is added and the row order is left to the database.
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            bReturn = Fill_MySQL_U(SQL)
            OK = bReturn

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function


    '-----------------------------------------------------------------------------------
    ' Fill List, get all Data by incoming SQL 
    '--------------------------------------------------------------------------------------
    Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim csSub As String = "Function Tab_pptAdressenList.Fill_U "     ' Subname für Messages
        Dim bReturn As Boolean = False     ' what the function will retun

        Try
            Dim DT As New DataTable
            Dim Conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            ' With no connection it returns False and Items is unchanged.
            If Not IsNothing(Conn) Then
                If DT_FromSQL_MySQL(Conn, DT, SQL, "pptAdressen") Then
                    For Each oRow In DT.Rows
                        Dim itm As New Tab_pptAdressen()
                        itm.Ppt = c_str(oRow("Ppt"))
                        itm.Value = c_str(oRow("Value"))

                        Items.Add(itm)
                    Next
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function


    '-----------------------------------------------------------------------------------
    ' Fill List, get all Data by $sFilter and $sOrderBy 
    ' $sFilter is the SQL Where-Clause without the WHERE
    '--------------------------------------------------------------------------------------
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim csSub As String = "Function Tab_pptAdressenList.Fill_Access " & sFilter     ' Subname für Messages
        Dim bReturn As Boolean = False     ' what the function will retun

        Try
            OK = False
            Items.Clear()

            Dim SQL As String
            ' Access quotes names with brackets. The filter must use Access syntax.
            SQL = "SELECT [Ppt], [Value]  FROM pptAdressen "
            If c_len(sFilter) Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            bReturn = Fill_Access_U(SQL)
            OK = bReturn

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bReturn
    End Function


    '-----------------------------------------------------------------------------------
    ' Fill List, get all Data by incoming SQL 
    '--------------------------------------------------------------------------------------
    Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim csSub As String = "Function Tab_pptAdressenList.Fill_Access_U "     ' Subname für Messages
        Dim bReturn As Boolean = False     ' what the function will retun

        Try
            Dim DT As New DataTable
            Dim Conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB
            If Not IsNothing(Conn) Then
                If DT_FromSQL_Access(Conn, DT, SQL, "pptAdressen") Then
                    For Each oRow In DT.Rows
                        Dim itm As New Tab_pptAdressen()
                        itm.Ppt = c_str(oRow("Ppt"))
                        itm.Value = c_str(oRow("Value"))

                        Items.Add(itm)
                    Next
                    bReturn = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bReturn
    End Function


End Class
