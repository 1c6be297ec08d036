Option Explicit On

Imports System.Data.SqlClient

Imports System.Data
Imports System.Data.SqlTypes

Imports MySql.Data
Imports MySql.Data.Types
Imports MySql.Data.MySqlClient

''' <summary>
''' Loads rows of the MitarbMobilAndroid table into Items as Tab_MitarbMobilAndroid objects, using a
''' MySQL or an OleDb (Access) path depending on dbAdressen.IsMySQL. Fill builds a SELECT of eight
''' columns, appends the caller's WHERE and ORDER BY text, and hands it to the matching _U method,
''' which gets a connection, loads a DataTable and maps each row to a new item. The private Fill_
''' methods clear Items and reset OK before querying, then set OK to the result; the public _U
''' methods only append. Errors are caught and passed to msgError rather than thrown.
''' </summary>
Public MustInherit Class Tab_MitarbMobilAndroidList_Base

    ''' <summary>
    ''' The initializer runs before either constructor body, so DB_Check_Init always receives this
    ''' value unless a derived class changes it later.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Set only by Fill_MySQL and Fill_Access; calling a _U method directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False

    Public Property Items As New List(Of Tab_MitarbMobilAndroid)

    Public Sub New()

        Const csFunc As String = "Sub Tab_MitarbMobilAndroidList.new "

        Try

            DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Loads data at once; because failures are swallowed, callers should check OK after
    ''' construction.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")

        Dim csFunc As String = "Sub Tab_MitarbMobilAndroidList.new " & sFilter

        Try

            DB_Check_Init(DBGrp)

            Call Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Const csFunc As String = "Function Tab_MitarbMobilAndroidList.Fill "

        Fill = False

        Try

            ' The backend is chosen from dbAdressen alone; DBGrp is not consulted here.
            If dbAdressen.IsMySQL Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim csFunc As String = "Function Tab_MitarbMobilAndroidList.Fill " & sFilter

        Fill_MySQL = False

        Try

            OK = False
            Items.Clear()

            ' Backtick quoting suits MySQL; the Access query uses square brackets for the same
            ' columns.
            Dim sSQL As String = "SELECT `MitArbNr`, `Passwort`, `RechtEK`, `RechtVK`, `ArtikelAbw`, `DelOldDataDays`, `VersIst_AndroidApp`, `kzNurZeit` " &
                                 " FROM MitarbMobilAndroid "

            ' Filter text is inserted unchanged after WHERE, so it must be valid SQL for the
            ' active backend, e.g. "MitArbNr = 5".
            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If
            ' An empty or Nothing sOrderBy gives Len 0, which converts to False, so no ORDER BY
            ' clause is added.
            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            Fill_MySQL = Fill_MySQL_U(sSQL)
            OK = Fill_MySQL

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' Appends to Items without clearing it, so a direct call on a filled list adds to the existing
    ''' entries.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean

        Const csFunc As String = "Function Tab_MitarbMobilAndroidList.Fill_U "

        Fill_MySQL_U = False

        Dim mDt As New DataTable
        Dim mConn As MySqlConnection
        Dim iItem As Tab_MitarbMobilAndroid

        Try

            ' wird aktuell in der Func-Fill gerufen und dort ggf. vorbelegt !!!

            mConn = dbAdressen.getConnMySQL()

            ' With no connection, the result stays False and Items keeps whatever it held before.
            If Not IsNothing(mConn) Then
                If DT_FromSQL_MySQL(mConn, mDt, SQL, "MitarbMobilAndroid") Then

                    For Each mRow In mDt.Rows

                        iItem = New Tab_MitarbMobilAndroid

                        iItem.MitArbNr = c_int(mRow.Item("MitArbNr"))
                        iItem.Passwort = c_str(mRow.Item("Passwort"))
                        iItem.RechtEK = c_bool(mRow.Item("RechtEK"))
                        iItem.RechtVK = c_bool(mRow.Item("RechtVK"))
                        iItem.ArtikelAbw = c_str(mRow.Item("ArtikelAbw"))
                        iItem.DelOldDataDays = c_int(mRow.Item("DelOldDataDays"))
                        iItem.VersIst_AndroidApp = c_str(mRow.Item("VersIst_AndroidApp"))
                        iItem.kzNurZeit = c_bool(mRow.Item("kzNurZeit"))

                        Items.Add(iItem)

                    Next

                    ' Reached only after every row is mapped; a query with zero rows still returns
                    ' True with no items added, while an exception mid-loop leaves the earlier
                    ' rows in Items and the result False.
                    Fill_MySQL_U = True

                End If

            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim csFunc As String = "Function Tab_MitarbMobilAndroidList.Fill_Access " & sFilter

        Fill_Access = False

        Try

            OK = False
            Items.Clear()

            ' Same eight columns as the MySQL query, so both _U mappers can read identical column
            ' names.
            Dim sSQL As String = "SELECT [MitArbNr], [Passwort], [RechtEK], [RechtVK], [ArtikelAbw], [DelOldDataDays], [VersIst_AndroidApp], [kzNurZeit] " &
                                 " FROM MitarbMobilAndroid "

            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            Fill_Access = Fill_Access_U(sSQL)
            OK = Fill_Access

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' Mirrors Fill_MySQL_U over an OleDb connection and also appends without clearing.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean

        Const csFunc As String = "Function Tab_MitarbMobilAndroidList.Fill_Access_U "

        Fill_Access_U = False

        Dim mDt As New DataTable
        Dim mConn As OleDb.OleDbConnection
        Dim iItem As Tab_MitarbMobilAndroid

        Try

            ' wird aktuell in der Func-Fill gerufen und dort ggf. vorbelegt !!!

            mConn = dbAdressen.getConnOleDB()

            If Not IsNothing(mConn) Then
                If DT_FromSQL_Access(mConn, mDt, SQL, "MitarbMobilAndroid") Then

                    For Each mRow In mDt.Rows

                        iItem = New Tab_MitarbMobilAndroid

                        iItem.MitArbNr = c_int(mRow.Item("MitArbNr"))
                        iItem.Passwort = c_str(mRow.Item("Passwort"))
                        iItem.RechtEK = c_bool(mRow.Item("RechtEK"))
                        iItem.RechtVK = c_bool(mRow.Item("RechtVK"))
                        iItem.ArtikelAbw = c_str(mRow.Item("ArtikelAbw"))
                        iItem.DelOldDataDays = c_int(mRow.Item("DelOldDataDays"))
                        iItem.VersIst_AndroidApp = c_str(mRow.Item("VersIst_AndroidApp"))
                        iItem.kzNurZeit = c_bool(mRow.Item("kzNurZeit"))

                        Items.Add(iItem)

                    Next

                    ' As in the MySQL path, True means the query succeeded, not that any rows were
                    ' found.
                    Fill_Access_U = True

                End If

            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function


End Class
