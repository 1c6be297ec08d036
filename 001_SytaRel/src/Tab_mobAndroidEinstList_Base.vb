' Loads rows of the mobAndroidEinst table into Items as Tab_mobAndroidEinst objects, taking the
' MySQL or OleDb path according to dbProjekt.IsMySQL. Fill picks a private builder. The builder
' clears Items, appends the optional WHERE and ORDER BY text unchanged to a fixed three-column
' SELECT, and passes the statement to the matching _U method, which runs it and maps each row. The
' _U methods are public and run any statement that yields Name, Wert and DateiType columns, but
' they only append to Items and leave OK as it was. Errors go to msgError and end as a False
' result.
Imports System.Collections.Generic
Imports System.Data
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb


Public MustInherit Class Tab_mobAndroidEinstList_Base

    ''' <summary>
    ''' Database group that DB_Check_Init prepares in both constructors.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Holds the result of the last Fill. It is reset to False before each query, so a failed query
    ''' leaves it False.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Fill clears this list before loading. Calling a _U method directly adds to what is already
    ''' there.
    ''' </summary>
    Public Property Items As New List(Of Tab_mobAndroidEinst)
    Public Sub New()
        Dim Met As String = "Sub Tab_mobAndroidEinstList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub
    ''' <summary>
    ''' Fills at once, so the list is ready after New. Because errors are caught here, a failed load
    ''' shows only through OK.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim Met As String = "Sub Tab_mobAndroidEinstList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub
    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinstList.Fill "
        Dim bOk As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bOk = Fill_MySQL(sFilter, sOrderBy)
            Else
                bOk = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bOk
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinstList.Fill " & sFilter
        Dim bOk As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' The filter and order text must be valid MySQL, for example a filter of Name = 'x'
            ' produces SELECT `Name`, `Wert`, `DateiType` FROM mobAndroidEinst WHERE Name = 'x'.
            Dim sSQL As String = "SELECT `Name`, `Wert`, `DateiType`  FROM mobAndroidEinst "

            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If
            ' Len returns 0 for an empty or Nothing string, and VB treats 0 as False, so ORDER BY
            ' is added only when text is given.
            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If
            bOk = Fill_MySQL_U(sSQL)
            OK = bOk

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bOk
    End Function

    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinstList.Fill_U "
        Dim bOk As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As MySqlConnection = dbProjekt.getConnMySQL()
            ' Without a connection the query is skipped, and the method returns False with Items
            ' unchanged.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "mobAndroidEinst") Then
                    For Each r In dt.Rows
                        ' Each row gets an object built with the parameterless constructor, which
                        ' runs DB_Check_Init again for every row.
                        Dim tab As New Tab_mobAndroidEinst
                        tab.Name = c_str(r("Name"))
                        tab.Wert = c_str(r("Wert"))
                        tab.DateiType = c_str(r("DateiType"))
                        Items.Add(tab)
                    Next
                    ' True means the query ran, even when it returned no rows.
                    bOk = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bOk
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinstList.Fill_Access " & sFilter
        Dim bOk As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' The Access path quotes columns with square brackets, and the filter text must suit
            ' the OleDb provider.
            Dim sSQL As String = "SELECT [Name], [Wert], [DateiType]  FROM mobAndroidEinst "

            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If
            bOk = Fill_Access_U(sSQL)
            OK = bOk

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bOk
    End Function

    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinstList.Fill_Access_U "
        Dim bOk As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As OleDbConnection = dbProjekt.getConnOleDB()
            If Not IsNothing(conn) Then
                ' Row mapping is the same as on the MySQL path, so the two must be changed
                ' together when columns change.
                If DT_FromSQL_Access(conn, dt, SQL, "mobAndroidEinst") Then
                    For Each r In dt.Rows
                        Dim tab As New Tab_mobAndroidEinst
                        tab.Name = c_str(r("Name"))
                        tab.Wert = c_str(r("Wert"))
                        tab.DateiType = c_str(r("DateiType"))
                        Items.Add(tab)
                    Next
                    bOk = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bOk
    End Function
End Class
