''' <summary>
''' Loads rows of the Preisliste table into Items as Tab_Preisliste objects, reading from either a
''' MySQL or an Access database. Both constructors first run DB_Check_Init for the DBGrp group, and
''' the filtering constructor then calls Fill. Fill picks a back end by dbMaterial.IsMySQL. The
''' private builders clear Items and assemble a SELECT, and the public _U methods run that statement
''' and map each row. OK records whether the last builder-driven load succeeded, and errors go to
''' msgError instead of being thrown.
''' </summary>
Public MustInherit Class Tab_PreislisteList_Base
    Public Property DBGrp As String = "MATERIAL"
    ''' <summary>
    ''' Reset to False before each query and set only from the loader's result, so it stays False if
    ''' the load failed or threw.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_Preisliste)
    Public Sub New()
        Dim sFnName As String = "Sub Tab_PreislisteList.new "
        Try
            Call DB_Check_Init(DBGrp)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sFnName As String = "Sub Tab_PreislisteList.new " & sFilter
        Try
            Call DB_Check_Init(DBGrp)
            Call Fill(sFilter, sOrderBy)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False when the chosen loader fails. The same sFilter and sOrderBy text is used for
    ''' either back end, so it must be valid in the active SQL dialect.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFnName As String = "Function Tab_PreislisteList.Fill "
        Dim bRC As Boolean = False
        Try
            If dbMaterial.IsMySQL Then
                bRC = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRC = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRC
    End Function
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFnName As String = "Function Tab_PreislisteList.Fill " & sFilter
        Dim bRC As Boolean = False
        Try
            OK = False
            Items.Clear()
            Dim SQL = "SELECT `Nr`, `Bez`, `Beschreibung`, `Datum`, `BuO_MandantenNr` " & " FROM Preisliste "
            ' sFilter is inserted as given after WHERE, so "Nr = 5" yields "... FROM Preisliste
            ' WHERE Nr = 5". An empty filter or sort string has a length of zero, which counts as
            ' False, so that clause is left out.
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

            bRC = Fill_MySQL_U(SQL)
            OK = bRC

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRC
    End Function
    ''' <summary>
    ''' Appends to Items without clearing it and leaves OK unchanged, so a direct call adds to any
    ''' rows already loaded.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFnName As String = "Function Tab_PreislisteList.Fill_U "
        Dim bRC As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn = dbMaterial.getConnMySQL
            ' With no connection, nothing is added and the method returns False.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "Preisliste") Then
                    For Each row In dt.Rows
                        Dim it As New Tab_Preisliste
                        it.Nr = c_int(row("Nr"))
                        it.Bez = c_str(row("Bez"))
                        it.Beschreibung = c_str(row("Beschreibung"))
                        it.Datum = c_Date(row("Datum"))
                        it.BuO_MandantenNr = c_int(row("BuO_MandantenNr"))
                        Items.Add(it)
                    Next
                    ' This is True even when the query returned no rows, so an empty Items
                    ' together with OK True means no matches.
                    bRC = True
                End If
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRC
    End Function
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFnName As String = "Function Tab_PreislisteList.Fill_Access " & sFilter
        Dim bRC As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' Access uses square brackets around the column names where MySQL uses backticks; the
            ' column list and its order are the same.
            Dim SQL = "SELECT [Nr], [Bez], [Beschreibung], [Datum], [BuO_MandantenNr] " & " FROM Preisliste "
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

            bRC = Fill_Access_U(SQL)
            OK = bRC

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRC
    End Function
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim sFnName As String = "Function Tab_PreislisteList.Fill_Access_U "
        Dim bRC As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn = dbMaterial.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "Preisliste") Then
                    For Each row In dt.Rows
                        Dim it As New Tab_Preisliste
                        it.Nr = c_int(row("Nr"))
                        it.Bez = c_str(row("Bez"))
                        it.Beschreibung = c_str(row("Beschreibung"))
                        it.Datum = c_Date(row("Datum"))
                        it.BuO_MandantenNr = c_int(row("BuO_MandantenNr"))
                        Items.Add(it)
                    Next
                    bRC = True
                End If
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRC
    End Function
End Class
