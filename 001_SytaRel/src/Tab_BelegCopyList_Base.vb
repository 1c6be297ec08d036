' Loads rows of the BelegCopy table into Items as Tab_BelegCopy objects, using MySQL or Access
' according to dbProjekt.IsMySQL. The filter constructor initialises the PROJEKT database group,
' then calls Fill. Fill dispatches to a backend builder, which clears Items, appends any WHERE and
' ORDER BY clauses, and passes the statement to the matching _U loader. Exceptions are passed to
' msgError and leave the result False.
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_BelegCopyList_Base

    ''' <summary>
    ''' Property initializers run before the constructor body, so DB_Check_Init already receives
    ''' "PROJEKT".
    ''' </summary>
    Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Fill_MySQL and Fill_Access set this to False first and to their result last; calling a _U
    ''' loader directly leaves it unchanged.
    ''' </summary>
    Property OK As Boolean = False
    ''' <summary>
    ''' The _U loaders never clear this list themselves, so calling them directly appends to
    ''' whatever rows are already loaded.
    ''' </summary>
    Property Items As New List(Of Tab_BelegCopy)

    Sub New()
        Dim sSub As String = "Sub Tab_BelegCopyList.new "
        Try

            Call DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fill's result is discarded here, so callers check OK to tell an empty result (True) from a
    ''' failed load (False).
    ''' </summary>
    Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_BelegCopyList.new " & sFilter
        Try
            Call DB_Check_Init(DBGrp)

            Call Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the query ran, even if it matched no rows.
    ''' </summary>
    Function Fill(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_BelegCopyList.Fill "
        Dim rc As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                rc = Fill_MySQL(sFilter, sOrderBy)
            Else
                rc = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_BelegCopyList.Fill " & sFilter
        Dim rc As Boolean = False
        Try

            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT `BelegCopyID`, `QBelegart`, `QBelegNr`, `ZBelegart`, `ZBelegNr`, `Datum`, `User` " & _
                " FROM BelegCopy "
            ' The filter is inserted verbatim, e.g. "QBelegNr = 12" gives "... FROM BelegCopy
            ' WHERE QBelegNr = 12", so literals must arrive already quoted.
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            ' Len returns 0 for an empty or Nothing string, which converts to False, so no ORDER
            ' BY is added.
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

            rc = Fill_MySQL_U(SQL)
            OK = rc

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' The statement must return all seven columns by name; a missing column throws inside the
    ''' loop, and the call returns False with Items possibly partly filled.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_BelegCopyList.Fill_U "
        Dim rc As Boolean = False
        Try
            Dim DT As New DataTable

            Dim conny As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL()

            ' Without a connection no query runs, and Items stays as it was.
            If IsNothing(conny) = False Then

                If DT_FromSQL_MySQL(conny, DT, SQL, "BelegCopy") Then
                    For Each DR In DT.Rows
                        Dim X As New Tab_BelegCopy
                        X.BelegCopyID = c_int(DR("BelegCopyID"))
                        X.QBelegart = c_str(DR("QBelegart"))
                        X.QBelegNr = c_int(DR("QBelegNr"))
                        X.ZBelegart = c_str(DR("ZBelegart"))
                        X.ZBelegNr = c_int(DR("ZBelegNr"))
                        X.Datum = c_Date(DR("Datum"))
                        X.User = c_str(DR("User"))

                        Items.Add(X)
                    Next
                    rc = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_BelegCopyList.Fill_Access " & sFilter
        Dim rc As Boolean = False
        Try

            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT [BelegCopyID], [QBelegart], [QBelegNr], [ZBelegart], [ZBelegNr], [Datum], [User] " & _
                " FROM BelegCopy "
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

            rc = Fill_Access_U(SQL)
            OK = rc

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

    ''' <summary>
    ''' Counterpart of Fill_MySQL_U over an OleDb connection, with the same column requirements and
    ''' failure behaviour.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_BelegCopyList.Fill_Access_U "
        Dim rc As Boolean = False
        Try
            Dim DT As New DataTable

            Dim conny As System.Data.OleDb.OleDbConnection = dbProjekt.getConnOleDB()

            If IsNothing(conny) = False Then

                If DT_FromSQL_Access(conny, DT, SQL, "BelegCopy") Then
                    For Each DR In DT.Rows
                        Dim X As New Tab_BelegCopy
                        X.BelegCopyID = c_int(DR("BelegCopyID"))
                        X.QBelegart = c_str(DR("QBelegart"))
                        X.QBelegNr = c_int(DR("QBelegNr"))
                        X.ZBelegart = c_str(DR("ZBelegart"))
                        X.ZBelegNr = c_int(DR("ZBelegNr"))
                        X.Datum = c_Date(DR("Datum"))
                        X.User = c_str(DR("User"))

                        Items.Add(X)
                    Next
                    rc = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return rc
    End Function

End Class
