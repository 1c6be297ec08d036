Option Compare Text
Option Strict Off
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Holds one row of the Sachbearbeiter table in its properties and reads, inserts, updates and
''' deletes it through either an OleDb or a MySQL connection from dbBlgEinst. Each public operation
''' checks dbBlgEinst.IsMySQL and calls the matching private backend method. Both backends build the
''' same statements and catch and report their own errors through msgError, so callers only see a
''' Boolean result.
''' </summary>
Public MustInherit Class Tab_Sachbearbeiter_Base

    ''' <summary>
    ''' Database group name; both constructors pass it to DB_Check_Init before any query runs.
    ''' </summary>
    Property DBGrp As String

    ''' <summary>
    ''' Concatenated directly into every SELECT, INSERT, UPDATE and DELETE string, so it must be a
    ''' valid table name for both backends.
    ''' </summary>
    Property TableName As String

    ''' <summary>
    ''' Each ReadByFilter backend sets this to True before querying and back to False only when a
    ''' row is loaded. A failed connection, an exception or an empty result therefore all leave it
    ''' True, and Read/ReadByFilter return its negation.
    ''' </summary>
    Property NoMatch As Boolean

    ''' <summary>
    ''' Key of the row. Insert leaves it out of the column list, so the table supplies the value and
    ''' this property is not changed by Insert. Update uses it as the WHERE key.
    ''' </summary>
    Property ID As Integer
    Property Name As String
    ''' <summary>
    ''' Stored as a Double and bound with OleDbType.Double on the Access path; on MySQL the
    ''' parameter type comes from the value.
    ''' </summary>
    Property Nr As Double
    Property Tel As String
    Property Kuerzel As String
    Property Kostenstelle As String
    Property EMail As String

    ''' <summary>
    ''' Only sets defaults and initialises the database group; no row is read, so ID stays 0 until
    ''' Read or ReadByFilter is called.
    ''' </summary>
    Sub New()

        DBGrp = "BLGEINST"
        TableName = "Sachbearbeiter"

        NoMatch = False

        ID = 0
        Name = ""
        Nr = 0
        Tel = ""
        Kuerzel = ""
        Kostenstelle = ""
        EMail = ""
        Call DB_Check_Init(DBGrp)

    End Sub

    ''' <summary>
    ''' Loads the row with the given ID immediately. If no row matches, NoMatch is True, ID keeps
    ''' the requested value and the other properties keep their empty defaults. For example, New(42)
    ''' with no such row leaves ID = 42, Name = "" and NoMatch = True.
    ''' </summary>
    Sub New(_ID As Integer)

        DBGrp = "BLGEINST"
        TableName = "Sachbearbeiter"

        NoMatch = False

        ID = 0
        Name = ""
        Nr = 0
        Tel = ""
        Kuerzel = ""
        Kostenstelle = ""
        EMail = ""

        Dim msg As String = "Sub Tab_Sachbearbeiter_Base.new "

        Try

            Call DB_Check_Init(DBGrp)
            ' ID is assigned before the read, so it holds the requested key even when nothing is
            ' found.
            ID = _ID
            ' For _ID = 42 this produces the filter "ID = 42".
            Dim sFilter As String = "ID = " & ID
            Call ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Re-reads an existing object by key. The other properties are not cleared first, so on no
    ''' match they keep the values of the previously loaded row while ID already holds the new key.
    ''' </summary>
    Function Read(_ID As Integer) As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.Read "

        Try

            ID = _ID
            Dim sFilter As String = "ID = " & ID
            Call ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' sFilter is raw SQL placed after WHERE, and sOrderBy is raw SQL placed after ORDER BY. Only
    ''' the first returned row is loaded, so when several rows match, sOrderBy decides which one.
    ''' For example, ("Kuerzel = 'AB*'", "Name") uses LIKE-free equality, but ("Name LIKE 'M*'",
    ''' "Name") loads the alphabetically first name starting with M.
    ''' </summary>
    Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.ReadByFilter " & sFilter

        Try

            If dbBlgEinst.IsMySQL Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function

    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.ReadByFilterAccess " & sFilter

        Try

            ' Set before anything else so that every early exit and every exception reports no
            ' match.
            NoMatch = True

            Dim conn As OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(conn) Then
                ' The connection returned by getConnOleDB is disposed when this block ends, so
                ' each call needs a fresh connection from dbBlgEinst.
                Using (conn)
                    Dim sqlstr As String = "SELECT * FROM " & TableName
                    ' With Option Strict Off, a nonzero length counts as True. An empty filter
                    ' therefore selects the whole table and loads its first row.
                    If Len(sFilter) Then
                        ' Every asterisk in the filter becomes a percent sign, so callers can
                        ' write wildcards as * on both backends. For example, "Name LIKE 'Mü*'"
                        ' becomes "Name LIKE 'Mü%'".
                        sFilter = Replace(sFilter, "*", "%")
                        sqlstr = sqlstr & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sqlstr = sqlstr & " ORDER BY " & sOrderBy
                    Using cmd As OleDbCommand = New OleDbCommand(sqlstr, conn)
                        Try
                            conn.Open()
                            Dim reader As OleDbDataReader = cmd.ExecuteReader()
                            ' Reads at most one row: after the first row is mapped, Exit While
                            ' leaves the loop.
                            While reader.Read
                                ID = col_int(reader, "ID")
                                Name = col_Str(reader, "Name", 0)
                                Nr = col_dbl(reader, "Nr")
                                Tel = col_Str(reader, "Tel", 0)
                                Kuerzel = col_Str(reader, "Kuerzel", 0)
                                Kostenstelle = col_Str(reader, "Kostenstelle", 0)
                                EMail = col_Str(reader, "EMail", 0)
                                ' Only reached once a row has been mapped, which makes a found row
                                ' the single way to clear NoMatch.
                                NoMatch = False
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' Same flow as ReadByFilterAccess, using the MySQL connection, command and reader types.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.Read "

        Try

            NoMatch = True

            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim sqlstr As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' Same asterisk-to-percent translation as the Access path, so one filter
                        ' string works on either backend.
                        sFilter = Replace(sFilter, "*", "%")
                        sqlstr = sqlstr & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then sqlstr = sqlstr & " ORDER BY " & sOrderBy
                    Using cmd As MySqlCommand = New MySqlCommand(sqlstr, conn)
                        Try
                            conn.Open()
                            Dim reader As MySqlDataReader = cmd.ExecuteReader()
                            While reader.Read
                                ID = col_int(reader, "ID")
                                Name = col_Str(reader, "Name", 0)
                                Nr = col_dbl(reader, "Nr")
                                Tel = col_Str(reader, "Tel", 0)
                                Kuerzel = col_Str(reader, "Kuerzel", 0)
                                Kostenstelle = col_Str(reader, "Kostenstelle", 0)
                                EMail = col_Str(reader, "EMail", 0)
                                NoMatch = False
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' Returns False unless the chosen backend executed the INSERT without an exception.
    ''' </summary>
    Function Insert() As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.Insert "
        Insert = False

        Try

            If dbBlgEinst.IsMySQL Then
                Insert = InsertMySQL()
            Else
                Insert = InsertAccess()
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Insert

    End Function

    Private Function InsertAccess() As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.InsertAccess "
        InsertAccess = False

        Try

            Dim conn As OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    ' OleDb binds ? placeholders by position, not by name. The Parameters.Add
                    ' calls below must therefore stay in exactly this column order, and their "@"
                    ' names only serve as labels.
                    Dim sqlstr As String = "INSERT INTO " & TableName & " ([Name], [Nr], [Tel], [Kuerzel], [Kostenstelle], [EMail]) VALUES (?, ?, ?, ?, ?, ?)"
                    Using cmd2 = New OleDbCommand(sqlstr, conn)
                        ' Each text value goes through c_left with the lengths 20, 50, 3, 50, 50;
                        ' UpdateAccess and both MySQL methods use the same lengths, so all write
                        ' paths store alike.
                        cmd2.Parameters.Add("@Name", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Name, 20)
                        cmd2.Parameters.Add("@Nr", System.Data.OleDb.OleDbType.Double).Value = Nr
                        cmd2.Parameters.Add("@Tel", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Tel, 50)
                        cmd2.Parameters.Add("@Kuerzel", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Kuerzel, 3)
                        cmd2.Parameters.Add("@Kostenstelle", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Kostenstelle, 50)
                        cmd2.Parameters.Add("@EMail", System.Data.OleDb.OleDbType.VarChar).Value = c_left(EMail, 50)
                        Try
                            conn.Open()
                            ' ExecuteScalar runs the statement and its result is discarded;
                            ' success is judged only by the absence of an exception.
                            cmd2.ExecuteScalar()
                            conn.Close()
                            InsertAccess = True
                        Catch ex As Exception
                            ' The connection is closed before the error is reported, whether Open
                            ' or the statement failed.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return InsertAccess

    End Function

    Private Function InsertMySQL() As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.InsertMySQL "
        InsertMySQL = False

        Try

            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    ' MySQL binds by the @ names here, so parameter order does not matter.
                    ' Backticks quote the column names where the Access path uses brackets.
                    Dim sqlstr As String = "INSERT INTO " & TableName & " (`Name`, `Nr`, `Tel`, `Kuerzel`, `Kostenstelle`, `EMail`) VALUES (@Name, @Nr, @Tel, @Kuerzel, @Kostenstelle, @EMail)"
                    Using cmd2 = New MySqlCommand(sqlstr, conn)
                        cmd2.Parameters.AddWithValue("@Name", c_left(Name, 20))
                        cmd2.Parameters.AddWithValue("@Nr", Nr)
                        cmd2.Parameters.AddWithValue("@Tel", c_left(Tel, 50))
                        cmd2.Parameters.AddWithValue("@Kuerzel", c_left(Kuerzel, 3))
                        cmd2.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 50))
                        cmd2.Parameters.AddWithValue("@EMail", c_left(EMail, 50))
                        Try
                            conn.Open()
                            cmd2.ExecuteScalar()
                            conn.Close()
                            InsertMySQL = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return InsertMySQL

    End Function

    ''' <summary>
    ''' Writes all properties into the row whose key equals the current ID, so ID must first be set
    ''' by the constructor, by Read or by ReadByFilter. On success it returns True even if no row
    ''' has that ID.
    ''' </summary>
    Function Update() As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.Update "
        Update = False

        Try

            If dbBlgEinst.IsMySQL Then
                Update = UpdateMySQL()
            Else
                Update = UpdateAccess()
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Update

    End Function

    ''' <summary>
    ''' Unlike the other backend methods it is Public, so callers can reach the Access path directly
    ''' without the IsMySQL dispatch.
    ''' </summary>
    Function UpdateAccess() As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.Update "
        UpdateAccess = False

        Try

            Dim conn As OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    ' The key is concatenated rather than bound. After New() without a read, ID is
                    ' 0 and the statement targets WHERE ID = 0.
                    Dim sqlstr As String = "UPDATE " & TableName & " SET  [Name] = ?, [Nr] = ?, [Tel] = ?, [Kuerzel] = ?, [Kostenstelle] = ?, [EMail] = ?  WHERE ID = " & ID
                    Using cmd2 = New OleDbCommand(sqlstr, conn)
                        ' Positional binding again: the order of these Add calls must match the
                        ' SET list.
                        cmd2.Parameters.Add("@Name", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Name, 20)
                        cmd2.Parameters.Add("@Nr", System.Data.OleDb.OleDbType.Double).Value = Nr
                        cmd2.Parameters.Add("@Tel", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Tel, 50)
                        cmd2.Parameters.Add("@Kuerzel", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Kuerzel, 3)
                        cmd2.Parameters.Add("@Kostenstelle", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Kostenstelle, 50)
                        cmd2.Parameters.Add("@EMail", System.Data.OleDb.OleDbType.VarChar).Value = c_left(EMail, 50)
                        Try
                            conn.Open()
                            cmd2.ExecuteScalar()
                            conn.Close()
                            UpdateAccess = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return UpdateAccess

    End Function

    Private Function UpdateMySQL() As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.Update "
        UpdateMySQL = False

        Try

            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    ' Same statement as UpdateAccess, with named MySQL parameters and the key
                    ' concatenated into the WHERE clause.
                    Dim sqlstr As String = "UPDATE " & TableName & " SET  `Name`=@Name, `Nr`=@Nr, `Tel`=@Tel, `Kuerzel`=@Kuerzel, `Kostenstelle`=@Kostenstelle, `EMail`=@EMail  WHERE ID = " & ID
                    Using cmd2 = New MySqlCommand(sqlstr, conn)
                        cmd2.Parameters.AddWithValue("@Name", c_left(Name, 20))
                        cmd2.Parameters.AddWithValue("@Nr", Nr)
                        cmd2.Parameters.AddWithValue("@Tel", c_left(Tel, 50))
                        cmd2.Parameters.AddWithValue("@Kuerzel", c_left(Kuerzel, 3))
                        cmd2.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 50))
                        cmd2.Parameters.AddWithValue("@EMail", c_left(EMail, 50))
                        Try
                            conn.Open()
                            cmd2.ExecuteScalar()
                            conn.Close()
                            UpdateMySQL = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return UpdateMySQL

    End Function

    ''' <summary>
    ''' sFilter is required and used verbatim after WHERE; unlike ReadByFilter, asterisks are not
    ''' translated. An empty filter leaves the statement ending in "where", which the database
    ''' rejects; the error is reported and False is returned. True means only that the statement
    ''' ran, not that any row was deleted.
    ''' </summary>
    Function DeleteByFilter(sFilter As String) As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.DeleteByFilter "
        DeleteByFilter = False

        Try

            If dbBlgEinst.IsMySQL Then
                DeleteByFilter = DeleteByFilterMySQL(sFilter)
            Else
                DeleteByFilter = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return DeleteByFilter

    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.DeleteByFilterMySQL "
        DeleteByFilterAccess = False

        Try

            Dim conn As OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    ' Deletes every row matching the filter, not just the row held in this
                    ' object's properties.
                    Dim sqlstr As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd = New OleDbCommand(sqlstr, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            DeleteByFilterAccess = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return DeleteByFilterAccess

    End Function

    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean

        Dim msg As String = "Function Tab_Sachbearbeiter_Base.DeleteByFilterAccess "
        DeleteByFilterMySQL = False

        Try

            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    ' Same statement as the Access path; the extra space after Delete has no
                    ' effect on the SQL.
                    Dim sqlstr As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd = New MySqlCommand(sqlstr, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            DeleteByFilterMySQL = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return DeleteByFilterMySQL

    End Function

End Class
