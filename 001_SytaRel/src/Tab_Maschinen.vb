''' <summary>
''' Loads rows of the Maschinen table into a list of Tab_Maschinen objects, using MySQL or Access
''' (OleDb) depending on dbMaterial.IsMySQL. The list constructor first initializes the "MATERIAL"
''' database group; given a filter, it then calls Fill, which builds a SELECT with an optional WHERE
''' and ORDER BY and passes it to the matching _U method. Each _U method reads the result into a
''' DataTable and appends one Tab_Maschinen per row to Items. Errors go to msgError, and the method
''' then returns False.
''' </summary>
Public Class Tab_Maschinen
    Inherits Tab_Maschinen_Base

    Sub New()
        MyBase.New
    End Sub

    Sub New(ByVal _Nr As String)
        MyBase.New(_Nr)
    End Sub

End Class

Public Class Tab_MaschinenList
    Inherits Tab_MaschinenList_Base

    ''' <summary>
    ''' An empty filter still runs Fill through the base constructor, and because no WHERE clause is
    ''' added, every row is loaded.
    ''' </summary>
    Sub New(Optional sFilter As String = "", Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class

Public MustInherit Class Tab_MaschinenList_Base

    ''' <summary>
    ''' The property initializer runs before the constructor body, so DB_Check_Init already sees
    ''' "MATERIAL".
    ''' </summary>
    Public Property DBGrp As String = "MATERIAL"
    Public Property OK As Boolean = False
    ''' <summary>
    ''' The private fill methods clear this list first, but calling a _U method directly appends to
    ''' whatever is already in it.
    ''' </summary>
    Public Property Items As New List(Of Tab_Maschinen)

    ''' <summary>
    ''' Only initializes the database group, so Items stays empty and OK stays False until Fill is
    ''' called.
    ''' </summary>
    Sub New()
        Dim sFunc As String = "Sub Tab_MaschinenList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sFunc As String = "Sub Tab_MaschinenList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_MaschinenList.Fill "
        Fill = False
        Try
            ' The same filter and order text go to either backend, so they must suit the active
            ' database's SQL dialect.
            If dbMaterial.IsMySQL Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_MaschinenList.Fill " & sFilter
        Fill_MySQL = False
        Try
            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT `Nr`, `GrpNr`, `Maschine`, `Beschreibung`, `Kategorie` " &
                                " FROM Maschinen "
            ' The filter is inserted verbatim, so "Kategorie = 'A'" yields "SELECT … FROM
            ' Maschinen  WHERE Kategorie = 'A'".
            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If
            Fill_MySQL = Fill_MySQL_U(SQL)
            ' OK mirrors the load result; if an exception occurs before this line, OK keeps the
            ' False set above.
            OK = Fill_MySQL
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function

    Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_MaschinenList.Fill_U "
        Fill_MySQL_U = False
        Try
            Dim loT As New DataTable
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL()
            ' Without a connection, nothing is added and the result stays False.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, loT, SQL, "Maschinen") Then
                    For Each loR In loT.Rows
                        Dim newR As New Tab_Maschinen
                        newR.Nr = c_str(loR("Nr"))
                        newR.GrpNr = c_str(loR("GrpNr"))
                        newR.Maschine = c_str(loR("Maschine"))
                        newR.Beschreibung = c_str(loR("Beschreibung"))
                        newR.Kategorie = c_str(loR("Kategorie"))
                        Items.Add(newR)
                    Next loR
                    ' True even when the query returns zero rows, so success does not mean Items
                    ' has entries.
                    Fill_MySQL_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_MaschinenList.Fill_Access " & sFilter
        Fill_Access = False
        Try
            OK = False
            Items.Clear()
            ' Access quotes column names with brackets, whereas the MySQL path uses backticks.
            Dim SQL As String = "SELECT [Nr], [GrpNr], [Maschine], [Beschreibung], [Kategorie] " &
                                " FROM Maschinen "
            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If
            Fill_Access = Fill_Access_U(SQL)
            OK = Fill_Access
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function

    Function Fill_Access_U(SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_MaschinenList.Fill_Access_U "
        Fill_Access_U = False
        Try
            Dim loT As New DataTable
            Dim conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB()
            If Not IsNothing(conn) Then
                ' Mirrors Fill_MySQL_U column for column, so a column added to one path must also
                ' be added to the other.
                If DT_FromSQL_Access(conn, loT, SQL, "Maschinen") Then
                    For Each loR In loT.Rows
                        Dim newR As New Tab_Maschinen
                        newR.Nr = c_str(loR("Nr"))
                        newR.GrpNr = c_str(loR("GrpNr"))
                        newR.Maschine = c_str(loR("Maschine"))
                        newR.Beschreibung = c_str(loR("Beschreibung"))
                        newR.Kategorie = c_str(loR("Kategorie"))
                        Items.Add(newR)
                    Next loR
                    Fill_Access_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function
End Class
