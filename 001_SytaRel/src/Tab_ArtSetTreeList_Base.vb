Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

''' <summary>
''' Base class that loads ArtSetTree rows into Items from either a MySQL or an Access (OleDb)
''' database. Fill picks the backend, builds the SELECT and hands it to the matching _U method,
''' which turns each result row into a Tab_ArtSetTree.
''' </summary>
Public MustInherit Class Tab_ArtSetTreeList_Base
    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors; the property initializer runs before the
    ''' constructor body, so the value is already set there.
    ''' </summary>
    Public Property DBGrp As String = "SET"
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_ArtSetTree)

#Region "Constructor.."
    Public Sub New()
        Dim csFuncName As String = "Sub Tab_ArtSetTreeList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the list and loads it in one step; an exception is only reported, leaving OK False.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim csFuncName As String = "Sub Tab_ArtSetTreeList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

#End Region

#Region "Laden"

#Region "Fill"
    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim csFuncName As String = "Function Tab_ArtSetTreeList.Fill "

        Dim ret As Boolean = False
        Try
            ' The two branches run the same query and differ only in identifier quoting: backticks
            ' for MySQL, square brackets for Access.
            If dbSet.IsMySQL Then
                ret = Fill_MySQL(sFilter, sOrderBy)
            Else
                ret = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (ret)
    End Function
#End Region

#Region "Fill_MySQL"
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim csFuncName As String = "Function Tab_ArtSetTreeList.Fill " & sFilter

        Dim ret As Boolean = False
        Try
            ' Clearing first means a failed query still leaves OK False and Items empty, never
            ' showing rows from an earlier load.
            OK = False
            Items.Clear()
            Dim sSQL As String = "SELECT `ID`, `Nr`, `ParentID`, `Text`, `BildName`, `ParentNr`  FROM ArtSetTree "
            ' Example: sFilter "ParentID = 3" with sOrderBy "Nr" yields "SELECT ... FROM
            ' ArtSetTree  WHERE ParentID = 3 ORDER BY Nr"; an empty sOrderBy adds no ORDER BY
            ' clause.
            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If
            '----- Sortierung
            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If
            ret = Fill_MySQL_U(sSQL)
            ' OK mirrors the result, so callers can check the property after constructing with a
            ' filter.
            OK = ret
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (ret)
    End Function

    ''' <summary>
    ''' Appends to Items without clearing it and never sets OK, so a direct call adds to whatever is
    ''' already loaded. Returns False when no connection is available or the query helper reports
    ''' failure.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim csFuncName As String = "Function Tab_ArtSetTreeList.Fill_U "

        Dim ret As Boolean = False
        Try
            Dim dt As New DataTable
            Dim loConn As MySqlConnection = dbSet.getConnMySQL
            If Not IsNothing(loConn) Then
                If DT_FromSQL_MySQL(loConn, dt, SQL, "ArtSetTree") Then
                    ' Each row becomes one item in result order, so any ORDER BY in the SQL
                    ' decides the order of Items.
                    For Each rw In dt.Rows
                        Dim art As New Tab_ArtSetTree

                        art.ID = c_int(rw("ID"))
                        art.Nr = c_str(rw("Nr"))
                        art.ParentID = c_int(rw("ParentID"))
                        art.Text = c_str(rw("Text"))
                        art.BildName = c_str(rw("BildName"))
                        art.ParentNr = c_str(rw("ParentNr"))
                        Items.Add(art)
                    Next

                    ' True as soon as the query succeeds, even when it returned no rows.
                    ret = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (ret)
    End Function
#End Region

#Region "Fill_Access"
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim csFuncName As String = "Function Tab_ArtSetTreeList.Fill_Access " & sFilter

        Dim ret As Boolean = False
        Try
            ' The same reset as in the MySQL path, so both backends leave the same state after a
            ' failure.
            OK = False
            Items.Clear()
            Dim sSQL As String = "SELECT [ID], [Nr], [ParentID], [Text], [BildName], [ParentNr]  FROM ArtSetTree "
            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If
            '----- Sortierung
            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If
            ret = Fill_Access_U(sSQL)
            OK = ret
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (ret)
    End Function

    ''' <summary>
    ''' Same mapping as Fill_MySQL_U, but over an OleDb connection; it also appends to Items and
    ''' leaves OK untouched.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim csFuncName As String = "Function Tab_ArtSetTreeList.Fill_Access_U "

        Dim ret As Boolean = False
        Try
            Dim dt As New DataTable
            Dim loConn As OleDbConnection = dbSet.getConnOleDB
            If Not IsNothing(loConn) Then
                If DT_FromSQL_Access(loConn, dt, SQL, "ArtSetTree") Then
                    For Each rw In dt.Rows
                        Dim art As New Tab_ArtSetTree

                        art.ID = c_int(rw("ID"))
                        art.Nr = c_str(rw("Nr"))
                        art.ParentID = c_int(rw("ParentID"))
                        art.Text = c_str(rw("Text"))
                        art.BildName = c_str(rw("BildName"))
                        art.ParentNr = c_str(rw("ParentNr"))
                        Items.Add(art)
                    Next

                    ' As with MySQL, an empty result still counts as success.
                    ret = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (ret)
    End Function
#End Region


#End Region

End Class
