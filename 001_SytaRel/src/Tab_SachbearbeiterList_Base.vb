''' <summary>
''' Loads rows of the Sachbearbeiter table into Items as Tab_Sachbearbeiter objects, from MySQL or
''' Access depending on dbBlgEinst.IsMySQL. Fill picks the backend. The private Fill_MySQL or
''' Fill_Access then clears Items, builds a SELECT with optional WHERE and ORDER BY, and passes it
''' to the matching public _U loader, which maps each row and appends it. Exceptions are caught and
''' handed to msgError, so callers get False instead of an error. Both constructors call
''' DB_Check_Init(DBGrp) first.
''' </summary>
Public MustInherit Class Tab_SachbearbeiterList_Base
    ''' <summary>
    ''' Initializers run before the constructor body, so DB_Check_Init always receives this default
    ''' value.
    ''' </summary>
    Public Property DBGrp As String = "BLGEINST"
    ''' <summary>
    ''' Set only by Fill_MySQL and Fill_Access; calling a _U loader directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_Sachbearbeiter)

    Public Sub New()
        Const sSource As String = "Sub Tab_SachbearbeiterList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' sFilter and sOrderBy are appended to the SQL verbatim, so they must use the active backend's
    ''' syntax (backticks for MySQL, brackets for Access).
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sSource As String = "Sub Tab_SachbearbeiterList.new " & sFilter   'or Sub
        Try
            DB_Check_Init(DBGrp)
            ' If init or Fill throws, msgError reports it and the object stays usable with an
            ' empty Items.
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Const ssource As String = "Function Tab_SachbearbeiterList.Fill "  'or Sub
        Dim b As Boolean = False
        Try
            If dbBlgEinst.IsMySQL Then
                b = Fill_MySQL(sFilter, sOrderBy)
            Else
                b = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        Finally
        End Try
        Return b
    End Function

#Region "MySQL"
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim ssource As String = "Function Tab_SachbearbeiterList.Fill " & sFilter
        Dim b As Boolean = False
        Try
            OK = False
            ' Clearing before the query means a failed load leaves Items empty, not stale.
            Items.Clear()

            Dim SQL As String = "SELECT `ID`, `Name`, `Nr`, `Tel`, `Kuerzel`, `Kostenstelle`, `EMail`  FROM Sachbearbeiter "
            ' Example: sFilter "Kuerzel = 'AB'" and sOrderBy "Name" give "...FROM Sachbearbeiter
            ' WHERE Kuerzel = 'AB' ORDER BY Name"; empty strings add no clause.
            If c_len(sFilter) <> 0 Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL = SQL & " ORDER BY " + sOrderBy

            b = Fill_MySQL_U(SQL)
            OK = b

        Catch ex As Exception
            msgError(ex, "")
        Finally
        End Try
        Return b
    End Function

    ''' <summary>
    ''' Appends to Items without clearing it. The SQL must return all seven columns under these
    ''' names, because each row is read by column name.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Const ssource As String = "Function Tab_SachbearbeiterList.Fill_U "
        Dim b As Boolean = False
        Try
            Dim dt As New Data.DataTable
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL

            ' A missing connection or a failed query skips the loop and falls through to return b,
            ' which is still False.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "Sachbearbeiter") Then
                    For Each row As Object In dt.Rows
                        Dim DSB As New Tab_Sachbearbeiter
                        DSB.ID = c_int(row("ID"))
                        DSB.Name = c_str(row("Name"))
                        DSB.Nr = c_dbl(row("Nr"))
                        DSB.Tel = c_str(row("Tel"))
                        DSB.Kuerzel = c_str(row("Kuerzel"))
                        DSB.Kostenstelle = c_str(row("Kostenstelle"))
                        DSB.EMail = c_str(row("EMail"))

                        Items.Add(DSB)
                    Next

                    Return True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        Finally
        End Try
        Return b
    End Function
#End Region

#Region "ACCESS"
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim ssource As String = "Function Tab_SachbearbeiterList.Fill_Access " & sFilter
        Dim b As Boolean = False
        Try
            OK = False
            Items.Clear()

            ' Same statement as the MySQL path, but with Access bracket quoting.
            Dim SQL As String = "SELECT [ID], [Name], [Nr], [Tel], [Kuerzel], [Kostenstelle], [EMail]  FROM Sachbearbeiter "
            If c_len(sFilter) <> 0 Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) <> 0 Then SQL = SQL & " ORDER BY " + sOrderBy

            b = Fill_Access_U(SQL)
            OK = b

        Catch ex As Exception
            msgError(ex, "")
        Finally
        End Try
        Return b
    End Function

    ''' <summary>
    ''' Same row mapping as Fill_MySQL_U, over an OleDb connection.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Const ssource As String = "Function Tab_SachbearbeiterList.Fill_Access_U "
        Dim b As Boolean = False
        Try
            Dim dt As New Data.DataTable
            Dim conn As System.Data.OleDb.OleDbConnection = dbBlgEinst.getConnOleDB()

            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "Sachbearbeiter") Then
                    For Each row As Object In dt.Rows
                        Dim DSB As New Tab_Sachbearbeiter
                        DSB.ID = c_int(row("ID"))
                        DSB.Name = c_str(row("Name"))
                        DSB.Nr = c_dbl(row("Nr"))
                        DSB.Tel = c_str(row("Tel"))
                        DSB.Kuerzel = c_str(row("Kuerzel"))
                        DSB.Kostenstelle = c_str(row("Kostenstelle"))
                        DSB.EMail = c_str(row("EMail"))

                        Items.Add(DSB)
                    Next

                    Return True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        Finally

        End Try
        ' b is never set True in this method, so reaching here always means the load failed.
        Return b
    End Function
#End Region

End Class
