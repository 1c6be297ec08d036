' Loads rows of the BelegNr table into Items as Tab_BelegNr objects, each holding a feld/wert pair
' as strings. Fill picks the Access or MySQL path from dbBlgEinst.IsMySQL. Each path clears Items,
' builds a SELECT of the two columns with the caller's filter and order appended as given, and
' hands the statement to its _U method. The _U method reads the result into a DataTable and
' appends one object per row. OK records whether the last Fill succeeded, and errors go to
' msgError and give a False result.
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_BelegNrList_Base

    Public Property DBGrp() As String = "BLGEINST"
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_BelegNr)

    ''' <summary>
    ''' DB_Check_Init runs for the DBGrp group. Fill must then be called before Items holds
    ''' anything.
    ''' </summary>
    Public Sub New()
        Dim csFuncName As String = "Sub Tab_BelegNrList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fill catches its own errors, so a failed load shows only through OK staying False.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
        Dim csFuncName As String = "Sub Tab_BelegNrList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the query ran, even with no matching rows, so True with an empty Items
    ''' means nothing matched.
    ''' </summary>
    Public Function Fill(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim csFuncName As String = "Function Tab_BelegNrList.Fill "
        Dim ret As Boolean = False

        Try
            If Not dbBlgEinst.IsMySQL Then
                ret = Fill_Access(sFilter, sOrderBy)
            Else
                ret = Fill_MySQL(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim csFuncName As String = "Function Tab_BelegNrList.Fill " & sFilter
        Dim ret As Boolean = False

        Try
            ' Resetting first means a failed call never leaves OK reporting an earlier success,
            ' and rows from an earlier Fill are dropped.
            OK = False
            Items.Clear()

            Dim SQL As String = "SELECT `feld`, `wert` " & _
            " FROM BelegNr "

            ' The filter gets no * to % rewrite here, unlike the reads in Tab_BelegNr_Base. For
            ' example, Fill("feld LIKE 'RE%'", "feld") yields SELECT `feld`, `wert`  FROM BelegNr
            ' WHERE feld LIKE 'RE%' ORDER BY feld.
            If c_len(sFilter) <> 0 Then
                SQL &= " WHERE " & sFilter
            End If

            If Len(sOrderBy) <> 0 Then
                SQL &= " ORDER BY " & sOrderBy
            End If

            ret = Fill_MySQL_U(SQL)
            OK = ret

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Runs any SQL that returns feld and wert columns and appends the rows without clearing Items
    ''' and without setting OK, so calling it directly adds to what the list already holds.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean

        Dim csFuncName As String = "Function Tab_BelegNrList.Fill_U "
        Dim ret As Boolean = False

        Try
            Dim dt As New DataTable
            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL()
            If Not IsNothing(conn) Then

                If DT_FromSQL_MySQL(conn, dt, SQL, "BelegNr") Then
                    For Each row As Object In dt.Rows
                        Dim dr As New Tab_BelegNr
                        dr.feld = c_str(row("feld"))
                        dr.wert = c_str(row("wert"))
                        Items.Add(dr)
                    Next
                    ret = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim csFuncName As String = "Function Tab_BelegNrList.Fill_Access " & sFilter
        Dim ret As Boolean = False

        Try
            OK = False
            Items.Clear()

            ' Same as the MySQL path except for square-bracket column quoting.
            Dim SQL As String = "SELECT [feld], [wert] " & _
            " FROM BelegNr "

            If c_len(sFilter) <> 0 Then
                SQL &= " WHERE " & sFilter
            End If

            If Len(sOrderBy) <> 0 Then
                SQL &= " ORDER BY " & sOrderBy
            End If

            ret = Fill_Access_U(SQL)
            OK = ret

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function
    
    ''' <summary>
    ''' Access counterpart of Fill_MySQL_U, with the same append-only handling of Items.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean

        Dim csFuncName As String = "Function Tab_BelegNrList.Fill_Access_U "
        Dim ret As Boolean = False

        Try
            Dim dt As New DataTable
            Dim conn As OleDb.OleDbConnection = dbBlgEinst.getConnOleDB()
            If Not IsNothing(conn) Then

                If DT_FromSQL_Access(conn, dt, SQL, "BelegNr") Then
                    For Each row As Object In dt.Rows
                        Dim dr As New Tab_BelegNr
                        dr.feld = c_str(row("feld"))
                        dr.wert = c_str(row("wert"))
                        Items.Add(dr)
                    Next
                    ret = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function

End Class
