Imports System.Data.OleDb
Imports MySql.Data.MySqlClient


Public MustInherit Class Tab_KostenstellenList_Base

    ''' <summary>
    ''' Both constructors pass this database group name to DB_Check_Init.
    ''' </summary>
    Property DBGrp As String = "BLGEINST"
    '''<summary>gibt an ob alles okay ist</summary>
    Property OK As Boolean = False
    ''' <summary>
    ''' The filter-based fills clear this list first, but the _U methods only append, so calling
    ''' them directly adds to whatever entries are already there.
    ''' </summary>
    Property Items As New List(Of Tab_Kostenstellen)

    ''' <summary>
    ''' Only prepares the database group, so Items stays empty until Fill or a _U method runs.
    ''' </summary>
    Public Sub New()

        Dim sSub As String = "Sub Tab_KostenstellenList.new "
        Try
            Call DB_Check_Init(Me.DBGrp)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

    End Sub

    Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")

        Dim sSub As String = "Sub Tab_KostenstellenList.new " & sFilter
        Try
            ' The database group is checked before Fill runs the query, and an exception here
            ' skips the fill and leaves OK False.
            Call DB_Check_Init(Me.DBGrp)
            Call Fill(sFilter, sOrderBy)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the query dialect from dbBlgEinst.IsMySQL. Both branches select the same five
    ''' columns and differ only in identifier quoting (backticks versus square brackets) and
    ''' connection type.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KostenstellenList.Fill "
        Fill = False
        Try
            If dbBlgEinst.IsMySQL Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Befüllt unsere Properties aus der DataTable
    ''' </summary>
    ''' <param name="sFilter">SQL-Filter</param>
    ''' <param name="sOrderBy">Sortierung</param>
    ''' <returns>True wenn es geklappt hat</returns>
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KostenstellenList.Fill " & sFilter
        Fill_MySQL = False
        Try
            ' Resetting before the query means a failed or throwing fill leaves an empty list and
            ' OK False, not stale rows.
            Me.OK = False
            Me.Items.Clear()
            Dim SQL As String = "SELECT `Kostenstelle`, `Beschreibung`, `KzProduktiv`, `BelegdruckAbsenderZeile`, `BelegdruckKopftext` " &
                                " FROM Kostenstellen "

            ' sFilter and sOrderBy are appended verbatim, and empty values add no clause. For
            ' example, sFilter "KzProduktiv = 1" with sOrderBy "Kostenstelle" gives "... FROM
            ' Kostenstellen  WHERE KzProduktiv = 1 ORDER BY Kostenstelle".
            If c_len(sFilter) <> 0 Then SQL += " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL += " ORDER BY " & sOrderBy

            Fill_MySQL = Fill_MySQL_U(SQL)
            Me.OK = Fill_MySQL

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Runs any SQL string, but the result must contain the five columns read by name below. A
    ''' missing column throws inside the loop, which leaves the rows added so far in Items and
    ''' returns False.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_KostenstellenList.Fill_U "
        Fill_MySQL_U = False
        Try

            Dim dt As New System.Data.DataTable
            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL
            ' Returns False without touching Items when there is no connection or DT_FromSQL_MySQL
            ' reports failure.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "Kostenstellen") Then
                    For Each dr As DataRow In dt.Rows
                        ' Each row becomes a new record built with the parameterless constructor,
                        ' and its fields are set through the c_str and c_bool conversions.
                        Dim loE As New Tab_Kostenstellen()

                        loE.Kostenstelle = c_str(dr("Kostenstelle"))
                        loE.Beschreibung = c_str(dr("Beschreibung"))
                        loE.KzProduktiv = c_bool(dr("KzProduktiv"))
                        loE.BelegdruckAbsenderZeile = c_str(dr("BelegdruckAbsenderZeile"))
                        loE.BelegdruckKopftext = c_str(dr("BelegdruckKopftext"))

                        Me.Items.Add(loE)
                    Next
                    ' Also True when the query matches no rows, so True does not mean Items is
                    ' non-empty.
                    Fill_MySQL_U = True
                End If
            End If                                                           'nur wenn der Tab. True liefert
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Befüllt unsere Properties aus der DataTable
    ''' </summary>
    ''' <param name="sFilter">SQL-Filter</param>
    ''' <param name="sOrderBy">Sortierung</param>
    ''' <returns>True wenn es geklappt hat</returns>
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KostenstellenList.Fill_Access " & sFilter
        Fill_Access = False
        Try
            ' As in the MySQL path, the reset keeps a failed Access fill from leaving old entries
            ' behind.
            Me.OK = False
            Me.Items.Clear()
            Dim SQL As String = "SELECT [Kostenstelle], [Beschreibung], [KzProduktiv], [BelegdruckAbsenderZeile], [BelegdruckKopftext] " &
                                " FROM Kostenstellen "

            If c_len(sFilter) <> 0 Then SQL += " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL += " ORDER BY " & sOrderBy

            Fill_Access = Fill_Access_U(SQL)
            Me.OK = Fill_Access

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Fill_MySQL_U but uses the OleDb connection and DT_FromSQL_Access. The same
    ''' five-column requirement and partial-fill behaviour on a thrown exception apply.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_KostenstellenList.Fill_Access_U "
        Fill_Access_U = False
        Try

            Dim dt As New System.Data.DataTable
            Dim conn As OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "Kostenstellen") Then
                    For Each dr As DataRow In dt.Rows
                        Dim loE As New Tab_Kostenstellen()

                        loE.Kostenstelle = c_str(dr("Kostenstelle"))
                        loE.Beschreibung = c_str(dr("Beschreibung"))
                        loE.KzProduktiv = c_bool(dr("KzProduktiv"))
                        loE.BelegdruckAbsenderZeile = c_str(dr("BelegdruckAbsenderZeile"))
                        loE.BelegdruckKopftext = c_str(dr("BelegdruckKopftext"))

                        Me.Items.Add(loE)
                    Next
                    ' Set after the loop, so an empty result set still returns True.
                    Fill_Access_U = True
                End If
            End If                                                           'nur wenn der Tab. True liefert
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Function

End Class
