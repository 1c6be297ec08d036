Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

''' <summary>
''' Abstract list of price-list positions, filled from the PreislistePos table through either a
''' MySQL or an OleDb (Access) path, with the same eight columns on both paths.
''' </summary>
Public MustInherit Class Tab_PreislistePosList_Base

#Region "Eigenschaften"

    ''' <summary>
    ''' Database group name that both constructors pass to DB_Check_Init before any query runs.
    ''' </summary>
    Public Property DBGrp As String = "MATERIAL"
    ''' <summary>
    ''' Set only by Fill, to the result of the last load; the private fill helpers reset it to False
    ''' first, so a load that throws leaves it False.
    ''' </summary>
    Public Property OK As Boolean = False

    ''' <summary>
    ''' Holds the loaded rows; the filter-based fills clear it first, but the _U methods only
    ''' append.
    ''' </summary>
    Public Property Items As List(Of Tab_PreislistePos) = New List(Of Tab_PreislistePos)

#End Region

#Region "Init, Load, ..."

    Sub New()
        Dim sSub As String = "Sub Tab_PreislistePosList.new "

        Try

            DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub
    ''' <summary>
    ''' The object is built even when the load fails, because errors go to msgError and are not
    ''' thrown; check OK afterwards.
    ''' </summary>
    Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_PreislistePosList.new " + sFilter

        Try
            DB_Check_Init(DBGrp)

            Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the back end from dbMaterial.IsMySQL. It returns True only when the query ran and
    ''' every row was converted.
    ''' </summary>
    Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_PreislistePosList.Fill "
        Dim bRet As Boolean = False

        Try
            If dbMaterial.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
            OK = bRet

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function

#End Region

#Region "MySQL / Access"

    ''' <summary>
    ''' Builds the MySQL statement with back-quoted column names, appending the filter and order
    ''' text as given, with no keywords in them, and then delegates to Fill_MySQL_U.
    ''' </summary>
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_PreislistePosList.Fill " + sFilter
        Dim bRet As Boolean = False

        Try
            OK = False
            Items.Clear()

            Dim mySQL As String = "SELECT `Nr`, `IdentNr`, `VK`, `VKinclMwst`, `SollAufschlag`, `Grp`, `Referenz`, `Rabatt` " & _
            " FROM PreislistePos "
            ' An empty filter loads the whole table; for example, Fill("Grp = 'A'", "Nr") yields
            ' "... FROM PreislistePos WHERE Grp = 'A' ORDER BY Nr".
            If c_len(sFilter) <> 0 Then
                mySQL &= " WHERE " + sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                mySQL &= " ORDER BY " + sOrderBy
            End If

            bRet = Fill_MySQL_U(mySQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Runs any SQL whose result has the PreislistePos column names and maps each row to a
    ''' Tab_PreislistePos. A missing connection or a failed DT_FromSQL_MySQL returns False and adds
    ''' nothing.
    ''' </summary>
    Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_PreislistePosList.Fill_U "
        Dim bRet As Boolean = False
        Dim dt As New DataTable
        Dim conn As MySqlConnection

        Try
            conn = dbMaterial.getConnMySQL()
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "PreislistePos") = True Then
                    ' If a conversion throws partway through, the rows added so far stay in Items
                    ' while the result is False.
                    For Each Row As Object In dt.Rows
                        Dim x As Tab_PreislistePos = New Tab_PreislistePos()

                        x.Nr = c_int(Row("Nr"))
                        x.IdentNr = c_str(Row("IdentNr"))
                        x.VK = c_dbl(Row("VK"))
                        x.VKinclMwst = c_dbl(Row("VKinclMwst"))
                        x.SollAufschlag = c_dbl(Row("SollAufschlag"))
                        x.Grp = c_str(Row("Grp"))
                        x.Referenz = c_int(Row("Referenz"))
                        x.Rabatt = c_dbl(Row("Rabatt"))

                        Items.Add(x)
                    Next

                    ' Also True when the query returns zero rows, leaving Items empty.
                    bRet = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function


    ''' <summary>
    ''' Same as Fill_MySQL, but uses bracket-quoted columns for Access SQL.
    ''' </summary>
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_PreislistePosList.Fill_Access " + sFilter
        Dim bRet As Boolean = False

        Try
            OK = False
            Items.Clear()

            Dim mySQL As String = "SELECT [Nr], [IdentNr], [VK], [VKinclMwst], [SollAufschlag], [Grp], [Referenz], [Rabatt] " & _
            " FROM PreislistePos "
            If c_len(sFilter) <> 0 Then
                mySQL &= " WHERE " + sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                mySQL &= " ORDER BY " + sOrderBy
            End If

            bRet = Fill_Access_U(mySQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' OleDb counterpart of Fill_MySQL_U with the same row mapping and the same append-only
    ''' behaviour; both mappings must change together if a column is added.
    ''' </summary>
    Function Fill_Access_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_PreislistePosList.Fill_Access_U "
        Dim bRet As Boolean = False
        Dim dt As New DataTable
        Dim conn As OleDbConnection

        Try
            conn = dbMaterial.getConnOleDB()
            If Not IsNothing(conn) Then
                ' A False result here leaves bRet False, so Fill reports failure without adding
                ' rows.
                If DT_FromSQL_Access(conn, dt, SQL, "PreislistePos") = True Then
                    For Each Row As Object In dt.Rows
                        Dim x As Tab_PreislistePos = New Tab_PreislistePos()

                        x.Nr = c_int(Row("Nr"))
                        x.IdentNr = c_str(Row("IdentNr"))
                        x.VK = c_dbl(Row("VK"))
                        x.VKinclMwst = c_dbl(Row("VKinclMwst"))
                        x.SollAufschlag = c_dbl(Row("SollAufschlag"))
                        x.Grp = c_str(Row("Grp"))
                        x.Referenz = c_int(Row("Referenz"))
                        x.Rabatt = c_dbl(Row("Rabatt"))

                        Items.Add(x)
                    Next

                    bRet = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function

#End Region

End Class
