Imports SytaRel.modAf
Imports SytaRel.modDB
Imports SytaRel.modGlobals
Imports SytaRel.modSonst

''' <summary>
''' Loads rows of the Log table into a list of Tab_Log objects, using MySQL or Access SQL depending
''' on dbDaten.IsMySQL. The constructor calls DB_Check_Init for DBGrp and then Fill. Fill picks a
''' builder, which clears Items, assembles a SELECT with an optional WHERE and ORDER BY, and passes
''' it to the matching _U method. That method runs the query, maps each row column by column into a
''' Tab_Log and appends it to Items. Errors go to msgError and make the call return False.
''' </summary>
Public MustInherit Class Tab_LogList_Base
    Public Property DBGrp As String = "DATEN"
    Public Property OK As Boolean = False
    Public Property Items As List(Of Tab_Log) = New List(Of Tab_Log)()
    Public Sub New(sFilter As String,
                   Optional sOrderBy As String = "")
        Dim sFnName As String = "Sub Tab_LogList.new " & sFilter
        Try
            ' An exception here skips Fill entirely, so the object is left with OK False and an
            ' empty Items.
            DB_Check_Init(DBGrp)

            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Public Function Fill(ByVal sFilter As String,
                         Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFnName As String = "Function Tab_LogList.Fill "
        Dim bRet As Boolean = False
        Try
            If dbDaten.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
            ' The builders reset OK to False before querying, so a failed reload never leaves an
            ' earlier True in place.
            OK = bRet
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    Private Function Fill_MySQL(ByVal sFilter As String,
                        Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFnName As String = "Function Tab_LogList.Fill " & sFilter
        Dim bRet As Boolean = False

        Try
            OK = False
            ' Clearing here makes each Fill replace the list, because Fill_MySQL_U only appends.
            Items.Clear()

            Dim sSQL As String = "SELECT `PNGUID`, `Version`, `Vorgang`, " &
                                       "`StartDateTime`, `PC`, `Programmpfad`, " &
                                       "`Datenpfad`, `PNBenutzer`, `WinBenutzer`, " &
                                       "`EndeDateTime`  " &
                                 "FROM Log "
            ' The filter and sort text are inserted verbatim and must use MySQL syntax. For
            ' example, sFilter "`PC` = 'A'" and sOrderBy "`StartDateTime` DESC" give "...FROM Log
            ' WHERE `PC` = 'A' ORDER BY `StartDateTime` DESC". An empty string omits the clause.
            If c_len(sFilter) Then
                sSQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                sSQL &= " ORDER BY " & sOrderBy
            End If

            bRet = Fill_MySQL_U(sSQL)
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Callable directly with complete SQL. It neither clears Items nor sets OK, so its rows are
    ''' added to whatever the list already holds. The query must return all ten columns read below.
    ''' A missing one throws inside the loop, which returns False but keeps the rows already added.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFnName As String = "Function Tab_LogList.Fill_U "
        Dim bRet As Boolean = False

        Try
            Dim DT As DataTable = New DataTable
            Dim conn = dbDaten.getConnMySQL()
            If Not IsNothing(conn) Then
                ' The result is True only when a connection exists and the query helper succeeds.
                ' A query matching no rows still returns True and adds nothing.
                If DT_FromSQL_MySQL(conn, DT, SQL, "Log", "Log") Then
                    For Each DR In DT.Rows
                        Dim Tab As Tab_Log = New Tab_Log()

                        Tab.PNGUID = c_str(DR("PNGUID"))
                        Tab.Version = c_str(DR("Version"))
                        Tab.Vorgang = c_str(DR("Vorgang"))
                        Tab.StartDateTime = c_Date(DR("StartDateTime"))
                        Tab.PC = c_str(DR("PC"))
                        Tab.Programmpfad = c_str(DR("Programmpfad"))
                        Tab.Datenpfad = c_str(DR("Datenpfad"))
                        Tab.PNBenutzer = c_str(DR("PNBenutzer"))
                        Tab.WinBenutzer = c_str(DR("WinBenutzer"))
                        Tab.EndeDateTime = c_Date(DR("EndeDateTime"))

                        Me.Items.Add(Tab)
                    Next

                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function
    Private Function Fill_Access(ByVal sFilter As String,
                        Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFnName As String = "Function Tab_LogList.Fill_Access " & sFilter
        Dim bRet As Boolean = False

        Try
            OK = False
            Items.Clear()

            ' Same query as the MySQL builder but with bracket quoting, so the caller's filter and
            ' sort text must be written in Access syntax instead.
            Dim sSQL As String = "SELECT [PNGUID], [Version], [Vorgang], " &
                                       "[StartDateTime], [PC], [Programmpfad], " &
                                       "[Datenpfad], [PNBenutzer], [WinBenutzer], " &
                                       "[EndeDateTime]  " &
                                 "FROM Log "
            If c_len(sFilter) Then
                sSQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                sSQL &= " ORDER BY " & sOrderBy
            End If

            bRet = Fill_Access_U(sSQL)
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Mirrors Fill_MySQL_U but takes its connection from getConnOleDB and runs the query through
    ''' DT_FromSQL_Access. It has the same append-only behaviour and the same column requirements.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFnName As String = "Function Tab_LogList.Fill_Access_U "
        Dim bRet As Boolean = False

        Try
            Dim DT As DataTable = New DataTable
            Dim conn = dbDaten.getConnOleDB()
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, DT, SQL, "Log", "Log") Then
                    For Each DR In DT.Rows
                        Dim Tab As Tab_Log = New Tab_Log()

                        Tab.PNGUID = c_str(DR("PNGUID"))
                        Tab.Version = c_str(DR("Version"))
                        Tab.Vorgang = c_str(DR("Vorgang"))
                        Tab.StartDateTime = c_Date(DR("StartDateTime"))
                        Tab.PC = c_str(DR("PC"))
                        Tab.Programmpfad = c_str(DR("Programmpfad"))
                        Tab.Datenpfad = c_str(DR("Datenpfad"))
                        Tab.PNBenutzer = c_str(DR("PNBenutzer"))
                        Tab.WinBenutzer = c_str(DR("WinBenutzer"))
                        Tab.EndeDateTime = c_Date(DR("EndeDateTime"))

                        Me.Items.Add(Tab)
                    Next

                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function
End Class
