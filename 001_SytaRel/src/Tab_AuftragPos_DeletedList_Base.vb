' Loads the deleted-position records of one document type into Items as Tab_AuftragPos_Deleted
' objects. The constructor runs Init and then Fill. Init derives the table name and the database
' from the document type. Fill picks a MySQL or Access path by backend, builds a SELECT with an
' optional WHERE and ORDER BY, and maps each returned row. Option Compare Text makes this file's
' string comparisons case-insensitive, including the Select Case on the document type.
Option Compare Text

Public MustInherit Class Tab_AuftragPos_DeletedList_Base
    Property Belegart As String = ""
    Property dbBeleg As DB
    ''' <summary>
    ''' Init appends this suffix to Belegart to form TableName, so "Auftrag" gives
    ''' "AuftragPos_Deleted".
    ''' </summary>
    Property Zus As String = "Pos_Deleted"
    Property DBGrp As String = ""
    Property TableName As String = ""
    Property OK As Boolean = False
    Property Items As New List(Of Tab_AuftragPos_Deleted)

    Sub New(ByVal sBelegart As String, ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim msg As String = "Sub Tab_AuftragPos_DeletedList_Base.new " & sFilter
        Try
            ' Init must run before Fill, because Fill reads the dbBeleg and TableName that Init
            ' sets. Both methods catch their own errors, so a failed load leaves OK False instead
            ' of throwing from the constructor.
            Init(sBelegart)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Sub Init(ByVal sBelegart As String)
        Dim msg As String = "Sub Tab_AuftragList_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            TableName = Belegart & Zus
            ' Only "Auftrag" and "WaBericht" set a database, in any letter case. Any other value
            ' leaves dbBeleg unset, so dbBeleg.IsMySQL in Fill raises and Fill returns False
            ' through its catch.
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    DB_Check_Init(DBGrp)
                    dbBeleg = dbWartung
            End Select
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msg As String = "Function Tab_AuftragPos_DeletedList_Base.Fill "
        Dim Read As Boolean = False
        Try
            ' The backend decides the SQL dialect. MySQL quotes column names with backticks and
            ' Access uses brackets.
            If dbBeleg.IsMySQL Then
                Read = Fill_MySQL(sFilter, sOrderBy)
            Else
                Read = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Read
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msg As String = "Function Tab_AuftragPos_DeletedList.Fill " & sFilter
        Dim Read As Boolean = False
        Try
            ' OK and Items are reset first, so a failed query leaves an empty list and OK False
            ' rather than results from an earlier Fill.
            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT `ID`, `posGUID`, `BelegNr`, `User`, `Bemerkungen`, `Zeitpunkt`  FROM " & TableName
            ' sFilter and sOrderBy are appended as SQL text, so callers must pass valid clause
            ' text for the backend. For example, the filter "BelegNr = 5" for Auftrag yields "...
            ' FROM AuftragPos_Deleted WHERE BelegNr = 5".
            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If
            ' Fill_MySQL_U is public and takes a complete statement. It only appends to Items and
            ' never clears them, so direct callers must clear the list themselves.
            Read = Fill_MySQL_U(SQL)
            OK = Read
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Read
    End Function

    Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim msg As String = "Function Tab_AuftragPos_DeletedList.Fill_U "
        Dim Read As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL()
            ' When there is no connection or DT_FromSQL_MySQL fails, Read stays False and no items
            ' are added.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, TableName) Then
                    For Each row In dt.Rows
                        ' Each row becomes a new record carrying the list's Belegart, with its
                        ' fields converted through c_int, c_str and c_Date.
                        Dim i As New Tab_AuftragPos_Deleted(Belegart)
                        i.ID = c_int(row("ID"))
                        i.posGUID = c_str(row("posGUID"))
                        i.BelegNr = c_int(row("BelegNr"))
                        i.User = c_str(row("User"))
                        i.Bemerkungen = c_str(row("Bemerkungen"))
                        i.Zeitpunkt = c_Date(row("Zeitpunkt"))
                        Items.Add(i)
                    Next
                    ' Read is True once the query succeeds, even when it returns zero rows. OK
                    ' therefore means the query ran, not that records exist.
                    Read = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Read
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msg As String = "Function Tab_AuftragPos_DeletedList.Fill_Access " & sFilter
        Dim Read As Boolean = False
        Try
            ' This mirrors Fill_MySQL, except that column names are bracket-quoted for Access.
            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT [ID], [posGUID], [BelegNr], [User], [Bemerkungen], [Zeitpunkt]  FROM " & TableName
            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If
            Read = Fill_Access_U(SQL)
            OK = Read
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Read
    End Function

    ''' <summary>
    ''' This uses the same row mapping as Fill_MySQL_U, but over an OleDb connection through
    ''' DT_FromSQL_Access. Like Fill_MySQL_U, it appends to Items without clearing them.
    ''' </summary>
    Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim msg As String = "Function Tab_AuftragPos_DeletedList.Fill_Access_U "
        Dim Read As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As OleDb.OleDbConnection = dbBeleg.getConnOleDB()
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, TableName) Then
                    For Each row In dt.Rows
                        Dim i As New Tab_AuftragPos_Deleted(Belegart)
                        i.ID = c_int(row("ID"))
                        i.posGUID = c_str(row("posGUID"))
                        i.BelegNr = c_int(row("BelegNr"))
                        i.User = c_str(row("User"))
                        i.Bemerkungen = c_str(row("Bemerkungen"))
                        i.Zeitpunkt = c_Date(row("Zeitpunkt"))
                        Items.Add(i)
                    Next
                    Read = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Read
    End Function

End Class
