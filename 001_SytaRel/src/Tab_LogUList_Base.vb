Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_LogUList_Base

#Region "Public Properties"
    ''' <summary>
    ''' DBGrp is the connection group passed to DB_Check_Init in the constructor. Property
    ''' initializers run before the constructor body, so "DATEN" is already set when that call
    ''' happens.
    ''' </summary>
    Public Property DBGrp As String = "DATEN"
    ''' <summary>
    ''' OK is set only by Fill_MySQL and Fill_Access, which clear it before loading and then set it
    ''' to the load result. The public _U methods leave it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False

    ''' <summary>
    ''' Items holds one Tab_LogU per row loaded. Only Fill_MySQL and Fill_Access clear it.
    ''' </summary>
    Public Property Items As List(Of Tab_LogU) = New List(Of Tab_LogU)
#End Region

#Region "New"
    ''' <summary>
    ''' The constructor passes any exception to msgError and does not rethrow it, so an object is
    ''' always returned and callers must check OK to see whether the load worked.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_LogUList.new " & sFilter

        Try
            Call DB_Check_Init(DBGrp)
            Call Fill(sFilter, sOrderBy)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
#End Region

#Region "Fill"
    ''' <summary>
    ''' Both branches build the same seven-column query on LogU. They differ only in identifier
    ''' quoting (backticks for MySQL, square brackets for Access) and in the connection type used.
    ''' </summary>
    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_LogUList.Fill "
        Dim b As Boolean = False

        Try
            If dbDaten.IsMySQL Then
                b = Fill_MySQL(sFilter, sOrderBy)
            Else
                b = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return b
    End Function
#End Region

#Region "Fill_MySQL"
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_LogUList.Fill " & sFilter
        Dim b As Boolean = False

        Try
            Me.OK = False
            Me.Items.Clear()

            Dim SQL As String
            SQL = "SELECT `ID`, `PNGUID`, `DatumZeit`, `Nr`, `LogText`, `Funktion`, `kzError` "
            SQL = SQL & " FROM LogU "
            ' sFilter is appended unchanged after WHERE, so it must be a complete condition in the
            ' active backend's syntax; an empty filter selects every row. For example, sFilter
            ' "kzError = 1" with sOrderBy "DatumZeit DESC" gives "... FROM LogU WHERE kzError = 1
            ' ORDER BY DatumZeit DESC".
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            b = Fill_MySQL_U(SQL)
            Me.OK = b

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return b 'RC
    End Function

    ''' <summary>
    ''' This public method runs any SQL whose result contains these seven columns. It appends to
    ''' Items without clearing them first, so calling it directly after Fill adds rows to the
    ''' earlier ones.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_LogUList.Fill_U "
        Dim b As Boolean = False

        Try
            Dim t As New DataTable
            Dim myConn As MySqlConnection = dbDaten.getConnMySQL
            ' If there is no connection, or if DT_FromSQL_MySQL reports failure, the method
            ' returns False and leaves Items as they were.
            If Not IsNothing(myConn) Then
                If DT_FromSQL_MySQL(myConn, t, SQL, "LogU", "LogU") Then
                    For Each r In t.Rows
                        Dim o As New Tab_LogU
                        o.ID = c_int(r("ID"))
                        o.PNGUID = c_str(r("PNGUID"))
                        o.DatumZeit = c_Date(r("DatumZeit"))
                        o.Nr = c_int(r("Nr"))
                        o.LogText = c_str(r("LogText"))
                        o.Funktion = c_str(r("Funktion"))
                        o.kzError = c_bool(r("kzError"))

                        Me.Items.Add(o)
                    Next
                    ' The result is True even when the query returns zero rows, so OK = True with
                    ' an empty Items means that no log entries matched.
                    b = True
                End If
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return b 'RC
    End Function
#End Region

#Region "Fill_Access"
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_LogUList.Fill_Access " & sFilter
        Dim b As Boolean = False

        Try
            Me.OK = False
            Me.Items.Clear()

            Dim SQL As String
            SQL = "SELECT [ID], [PNGUID], [DatumZeit], [Nr], [LogText], [Funktion], [kzError] "
            SQL = SQL & " FROM LogU "
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            b = Fill_Access_U(SQL)
            Me.OK = b

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return b 'RC
    End Function

    ''' <summary>
    ''' This is the OleDb counterpart of Fill_MySQL_U, with the same column-to-property mapping and
    ''' the same append-without-clear behaviour.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_LogUList.Fill_Access_U "
        Dim b As Boolean = False

        Try
            Dim t As New DataTable
            Dim myConn As OleDb.OleDbConnection = dbDaten.getConnOleDB
            If Not IsNothing(myConn) Then
                If DT_FromSQL_Access(myConn, t, SQL, "LogU", "LogU") Then
                    For Each r In t.Rows
                        Dim o As New Tab_LogU
                        o.ID = c_int(r("ID"))
                        o.PNGUID = c_str(r("PNGUID"))
                        o.DatumZeit = c_Date(r("DatumZeit"))
                        o.Nr = c_int(r("Nr"))
                        o.LogText = c_str(r("LogText"))
                        o.Funktion = c_str(r("Funktion"))
                        o.kzError = c_bool(r("kzError"))

                        Me.Items.Add(o)
                    Next
                    b = True
                End If
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return b 'RC
    End Function
#End Region
End Class
