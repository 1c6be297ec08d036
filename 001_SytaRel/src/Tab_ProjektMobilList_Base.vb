' Loads rows of the ProjektMobil table into a list of Tab_ProjektMobil objects, from either a
' MySQL or an Access database chosen by dbProjekt.IsMySQL. Fill picks the backend, the private
' Fill_MySQL or Fill_Access clears Items and builds a SELECT from the filter and sort order, and
' the public _U method runs that SQL and turns each row into one object. OK and Items are the
' shared state. OK reflects only the last Fill call, while the _U methods can be called directly
' with any SQL and append to Items without resetting it.
Imports MySql.Data.MySqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb

Public MustInherit Class Tab_ProjektMobilList_Base
    '#######################################################################################################################
    '################ MUSTER-Prozeduren
    '################ Mit diesen Prozeduren kann immer folgendes erzeugt/ausgeführt werden:
    'Dim RC As New Tab_ProjektMobilList
    'erzeugen aus Datenbank:
    ' RC.Fill("1=1", "")
    '  For Each oDatensatz In RC.Items
    '#######################################################################################################################

    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Set to False at the start of each backend fill and to that fill's result at the end of Fill;
    ''' the _U methods never touch it.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_ProjektMobil)

    ''' <summary>
    ''' Only runs the database group check; Items stays empty until Fill is called. Exceptions go to
    ''' msgError and the object is still created.
    ''' </summary>
    Public Sub New()
        Dim sSub As String = "Sub Tab_ProjektMobilList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same as New() followed by Fill. A constructor cannot return the Boolean, so callers read OK
    ''' afterwards.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_ProjektMobilList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub


    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ProjektMobilList.Fill "
        Dim Ret As Boolean = False
        Try
            ' Both branches query the same five columns and map them identically; only the SQL
            ' quoting and connection type differ.
            If dbProjekt.IsMySQL Then
                Ret = Fill_MySQL(sFilter, sOrderBy)
            Else
                Ret = Fill_Access(sFilter, sOrderBy)
            End If
            OK = Ret
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Ret
    End Function


    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ProjektMobilList.Fill " & sFilter
        Dim Ret As Boolean = False
        Try
            ' OK is reset before clearing, so a failed query leaves OK False and Items empty even
            ' after an earlier successful fill.
            OK = False
            Items.Clear()
            ' Backticks are MySQL identifier quoting, matching the bracket form in the Access
            ' variant.
            Dim SQL As String = "SELECT `ProjektID`, `ZuSenden`, `SendenAb`, `SendeDat`, `Zeitpunkt`  FROM ProjektMobil "

            ' sFilter and sOrderBy are inserted as raw SQL text; for example "ProjektID=5" and
            ' "Zeitpunkt" give "... FROM ProjektMobil  WHERE ProjektID=5 ORDER BY Zeitpunkt".
            If c_len(sFilter) Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy
            Ret = Fill_MySQL_U(SQL)
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Items is not cleared here, so calling this directly adds to whatever a previous fill left in
    ''' the list.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_ProjektMobilList.Fill_U "
        Dim Ret As Boolean = False
        Try
            Dim DT As New DataTable
            Dim DBConn As MySqlConnection = dbProjekt.getConnMySQL()
            If Not IsNothing(DBConn) Then
                If DT_FromSQL_MySQL(DBConn, DT, SQL, "ProjektMobil") Then
                    With DT
                        ' Rows are added in the order the query returns them, one Tab_ProjektMobil
                        ' per row.
                        For Each row In DT.Rows
                            Dim o As New Tab_ProjektMobil
                            o.ProjektID = c_int(row("ProjektID"))
                            o.ZuSenden = c_bool(row("ZuSenden"))
                            o.SendenAb = c_Date(row("SendenAb"))
                            o.SendeDat = c_Date(row("SendeDat"))
                            o.Zeitpunkt = c_Date(row("Zeitpunkt"))
                            Items.Add(o)
                        Next
                    End With
                    ' True even for zero rows, so OK True with an empty Items means nothing
                    ' matched; False means no connection or the query failed.
                    Ret = True
                End If
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return Ret
    End Function


    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_ProjektMobilList.Fill_Access " & sFilter
        Dim Ret As Boolean = False
        Try
            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT [ProjektID], [ZuSenden], [SendenAb], [SendeDat], [Zeitpunkt]  FROM ProjektMobil "

            If c_len(sFilter) Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy
            Ret = Fill_Access_U(SQL)
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Ret
    End Function


    ''' <summary>
    ''' Works the same way as Fill_MySQL_U but over an OLE DB connection, with the same column
    ''' mapping and the same append-without-clear behaviour.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_ProjektMobilList.Fill_Access_U "
        Dim Ret As Boolean = False
        Try
            Dim DT As New DataTable
            Dim DBConn As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(DBConn) Then
                If DT_FromSQL_Access(DBConn, DT, SQL, "ProjektMobil") Then
                    With DT
                        For Each row In DT.Rows
                            Dim o As New Tab_ProjektMobil
                            o.ProjektID = c_int(row("ProjektID"))
                            o.ZuSenden = c_bool(row("ZuSenden"))
                            o.SendenAb = c_Date(row("SendenAb"))
                            o.SendeDat = c_Date(row("SendeDat"))
                            o.Zeitpunkt = c_Date(row("Zeitpunkt"))
                            Items.Add(o)
                        Next
                    End With
                    Ret = True
                End If
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        Return Ret
    End Function


End Class
