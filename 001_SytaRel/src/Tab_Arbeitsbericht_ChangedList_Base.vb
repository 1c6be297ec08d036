''' <summary>
''' Loads rows of the Arbeitsbericht_Changed table into Items as Tab_Arbeitsbericht_Changed objects,
''' reading from MySQL or Access depending on dbArbeit.IsMySQL. Fill picks the backend. Fill_MySQL
''' or Fill_Access then resets OK, clears Items, builds a SELECT with an optional WHERE and ORDER
''' BY, and passes it to the matching _U method. That method gets the connection, loads a DataTable
''' and copies the nine columns of each row into a new object. Exceptions go to msgError, and the
''' method keeps its default result of False.
''' </summary>
Public MustInherit Class Tab_Arbeitsbericht_ChangedList_Base

    ''' <summary>
    ''' Group name passed to DB_Check_Init by both constructors; its initializer runs before either
    ''' constructor body reads it.
    ''' </summary>
    Public Property DBGrp As String = "ARBEIT"
    ''' <summary>
    ''' Reset to False at the start of each Fill_MySQL or Fill_Access run, so after a failed refill
    ''' it reads False rather than keeping an earlier success.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Only Fill_MySQL and Fill_Access clear this list; calling Fill_MySQL_U or Fill_Access_U
    ''' directly appends to whatever is already here.
    ''' </summary>
    Public Property Items As List(Of Tab_Arbeitsbericht_Changed) = New List(Of Tab_Arbeitsbericht_Changed)

    Public Sub New()
        Const constFuncName As String = "Sub Tab_Arbeitsbericht_ChangedList.new "
        ' Initialisierung

        Try
            ' This constructor only initialises the database group, so Items stays empty until
            ' Fill is called.
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Const constFuncName As String = "Sub Tab_Arbeitsbericht_ChangedList.new "
        ' Initialisierung
        Dim constFuncName2 As String = "Sub Tab_Arbeitsbericht_ChangedList.new " & sFilter

        Try
            DB_Check_Init(DBGrp)

            ' The Boolean returned by Fill is discarded here, so callers of this constructor must
            ' check OK instead.
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Const constFuncName As String = "Function Tab_Arbeitsbericht_ChangedList.Fill "

        Fill = False
        Try
            ' Bei MySQL hier 'SELECT' statt 'SELECT *' wg. evtl. veralteter Cache-Struktur
            ' Bei Access alle Felder einzeln aufführen,
            '    weil sonst Exception 'Varianten im OLE werden nicht unterstützt'
            If dbArbeit.IsMySQL Then
                Return Fill_MySQL(sFilter, sOrderBy)
            Else
                Return Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Const constFuncName As String = "Function Tab_Arbeitsbericht_ChangedList.Fill "
        Dim constFuncName2 As String = "Function Tab_Arbeitsbericht_ChangedList.Fill " & sFilter

        Fill_MySQL = False
        Try
            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT `GUID`, `Deleted`, `User`, `Bemerkungen`, `Zeitpunkt`, `ZuSenden`, `SendenAb`, `SendeDat`, `MitarbeiterListe` " &
                " FROM Arbeitsbericht_Changed "

            ' sFilter is appended verbatim and must be valid SQL for the active backend. For
            ' example, "Deleted = 0" produces "... FROM Arbeitsbericht_Changed  WHERE Deleted =
            ' 0".
            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If

            ' Len returns 0 for an empty string, which converts to False, so no ORDER BY clause is
            ' added.
            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If
            Fill_MySQL = Fill_MySQL_U(SQL)
            ' OK mirrors the result of the load.
            OK = Fill_MySQL
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Const constFuncName As String = "Function Tab_Arbeitsbericht_ChangedList.Fill_U "

        Fill_MySQL_U = False
        Try
            Dim dt As DataTable = New DataTable
            Dim myConn As MySql.Data.MySqlClient.MySqlConnection
            myConn = dbArbeit.getConnMySQL
            ' With no connection the function returns False and leaves Items unchanged.
            If IsNothing(myConn) Then Exit Function
            If DT_FromSQL_MySQL(myConn, dt, SQL, "Arbeitsbericht_Changed") Then
                ' Each field is read by name, so these names must match the SELECT list. An
                ' exception part-way through the loop leaves Items partly filled while the
                ' function returns False.
                For Each dr In dt.Rows
                    Dim Service As Tab_Arbeitsbericht_Changed = New Tab_Arbeitsbericht_Changed
                    With Service
                        .GUID = c_str(dr("GUID"))
                        .Deleted = c_bool(dr("Deleted"))
                        .User = c_str(dr("User"))
                        .Bemerkungen = c_str(dr("Bemerkungen"))
                        .Zeitpunkt = c_Date(dr("Zeitpunkt"))
                        .ZuSenden = c_bool(dr("ZuSenden"))
                        .SendenAb = c_Date(dr("SendenAb"))
                        .SendeDat = c_Date(dr("SendeDat"))
                        .MitarbeiterListe = c_str(dr("MitarbeiterListe"))
                    End With
                    Me.Items.Add(Service)
                Next
                ' Success means the query ran, so an empty result set still returns True with no
                ' items.
                Fill_MySQL_U = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Const constFuncName As String = "Function Tab_Arbeitsbericht_ChangedList.Fill_Access "
        Dim constFuncName2 As String = "Function Tab_Arbeitsbericht_ChangedList.Fill_Access " & sFilter

        Fill_Access = False
        Try
            OK = False
            Items.Clear()
            ' Same column list as the MySQL branch, quoted with brackets for Access.
            Dim SQL As String = "SELECT [GUID], [Deleted], [User], [Bemerkungen], [Zeitpunkt], [ZuSenden], [SendenAb], [SendeDat], [MitarbeiterListe] " &
                " FROM Arbeitsbericht_Changed "

            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If

            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If
            Fill_Access = Fill_Access_U(SQL)
            OK = Fill_Access
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function
    Public Function Fill_Access_U(SQL As String) As Boolean
        Const constFuncName As String = "Function Tab_Arbeitsbericht_ChangedList.Fill_Access_U "

        Fill_Access_U = False
        Try
            Dim dt As DataTable = New DataTable
            Dim myConn As Data.OleDb.OleDbConnection
            myConn = dbArbeit.getConnOleDB
            If IsNothing(myConn) Then Exit Function
            ' Same mapping as Fill_MySQL_U, but run over an OleDb connection. A failed query
            ' returns False without adding items.
            If DT_FromSQL_Access(myConn, dt, SQL, "Arbeitsbericht_Changed") Then
                For Each dr In dt.Rows
                    Dim Service As Tab_Arbeitsbericht_Changed = New Tab_Arbeitsbericht_Changed
                    With Service
                        .GUID = c_str(dr("GUID"))
                        .Deleted = c_bool(dr("Deleted"))
                        .User = c_str(dr("User"))
                        .Bemerkungen = c_str(dr("Bemerkungen"))
                        .Zeitpunkt = c_Date(dr("Zeitpunkt"))
                        .ZuSenden = c_bool(dr("ZuSenden"))
                        .SendenAb = c_Date(dr("SendenAb"))
                        .SendeDat = c_Date(dr("SendeDat"))
                        .MitarbeiterListe = c_str(dr("MitarbeiterListe"))
                    End With
                    Me.Items.Add(Service)
                Next
                ' As in the MySQL branch, True means the query ran, even if no rows came back.
                Fill_Access_U = True
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

End Class
