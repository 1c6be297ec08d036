' Loads one row of the table named in TableName into the properties and writes those values back
' through insert, update and delete. Each public operation checks dbMaterial.IsMySQL on every call
' and hands the work to a private twin. The OleDb twin uses positional ? parameters and bracketed
' column names, and the MySQL twin uses named @ parameters and backticked column names. Reads copy
' the first result row into the properties and set NoMatch. Insert and Update write whatever the
' properties hold at that moment, so a caller reads or fills them first. No method throws: errors
' go to msgError and show up as a False result or as NoMatch staying True.
Option Compare Text

Public MustInherit Class Tab_Preisliste_Base
    ''' <summary>
    ''' Both constructors pass this to DB_Check_Init; the table methods below always work through
    ''' dbMaterial.
    ''' </summary>
    Public Property DBGrp As String = "MATERIAL"
    ''' <summary>
    ''' Concatenated unquoted into every SQL statement, so it must be a plain table name and must be
    ''' set before any database call.
    ''' </summary>
    Public Property TableName As String = "Preisliste"
    ''' <summary>
    ''' Each read sets this True before it connects and resets it to False only once a row is
    ''' copied. It starts as False, so a fresh object reports a match before any read has run.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Key for the Nr filter in Read and the constructor, and for the WHERE clause in Update.
    ''' Insert writes it as given, so the caller supplies the value.
    ''' </summary>
    Public Property Nr As Integer = 0
    Public Property Bez As String = ""
    Public Property Beschreibung As String = ""
    ''' <summary>
    ''' Holds the Date default until a read or the caller sets it, and is written through
    ''' cmdPars_AddDate.
    ''' </summary>
    Public Property Datum As Date
    Public Property BuO_MandantenNr As Integer = 0

    ''' <summary>
    ''' Creates an empty record and does no read.
    ''' </summary>
    Sub New()
        DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Loads the row whose Nr equals _Nr; for example, New(7) reads with the filter "Nr = 7". On a
    ''' miss, Nr keeps 7 and the other properties keep their defaults.
    ''' </summary>
    Sub New(_Nr As Integer)
        Dim sFuncName As String = "Sub Tab_Preisliste_Base.new "
        ' An exception here is passed to msgError, and construction still completes with whatever
        ' state was reached.
        Try
            DB_Check_Init(DBGrp)
            Nr = _Nr
            Dim sFilter As String = "Nr = " & Nr
            ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Sets Nr before reading, so after a miss Nr holds the requested value. Any other properties
    ''' copied by an earlier read are not cleared.
    ''' </summary>
    Public Function Read(_Nr As Integer) As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.Read "
        Try
            Nr = _Nr
            Dim sFilter As String = "Nr = " & Nr
            ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (NoMatch = False)
    End Function
    ''' <summary>
    ''' sFilter is the body of a WHERE clause without the keyword, such as "Nr = 7", and sOrderBy is
    ''' a raw ORDER BY list; an empty string skips either clause. The result comes from NoMatch, not
    ''' from the private method's return value.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.ReadByFilter " & sFilter
        Try
            If dbMaterial.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (NoMatch = False)
    End Function
    ''' <summary>
    ''' Builds and runs the SELECT over OleDb and copies at most one row into the properties.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before connecting, so a missing connection or a failure to open leaves the
            ' record flagged as not found.
            NoMatch = True
            Dim conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
            ' If no connection is returned, nothing is queried and the method returns False.
            If IsNothing(conn) = False Then
                ' The Using block owns the returned connection and disposes it when the block
                ' ends.
                Using conn
                    Dim strSQL As String = "SELECT * FROM " & TableName
                    ' Len returns a non-zero length for a non-empty filter, which converts to
                    ' True.
                    If Len(sFilter) Then
                        ' Turns every asterisk into the SQL wildcard, including one inside a
                        ' quoted value; for example, "Bez LIKE 'Stahl*'" becomes "Bez LIKE
                        ' 'Stahl%'".
                        sFilter = Replace(sFilter, "*", "%")
                        ' With the default TableName and the filter "Nr = 7", this gives "SELECT *
                        ' FROM Preisliste WHERE Nr = 7".
                        strSQL = strSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        strSQL = strSQL & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As New OleDb.OleDbCommand(strSQL, conn)
                        Try
                            conn.Open()
                            Dim reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                            ' Only the first row is copied because Exit While follows it. When
                            ' several rows match, sOrderBy decides which one is loaded.
                            While (reader.Read())
                                Nr = col_int(reader, "Nr")
                                Bez = col_Str(reader, "Bez", 0)
                                Beschreibung = col_Str(reader, "Beschreibung", 0)
                                Datum = col_date(reader, "Datum")
                                BuO_MandantenNr = col_int(reader, "BuO_MandantenNr")
                                NoMatch = False
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (NoMatch = False)
    End Function
    ''' <summary>
    ''' Same as the OleDb read, but uses the MySQL connection and command types, with the same
    ''' wildcard replacement and single-row copy.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.Read "
        Try
            NoMatch = True
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    Dim strSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        strSQL = strSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        strSQL = strSQL & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(strSQL, conn)
                        Try
                            conn.Open()
                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = cmd.ExecuteReader()
                            While (reader.Read())
                                Nr = col_int(reader, "Nr")
                                Bez = col_Str(reader, "Bez", 0)
                                Beschreibung = col_Str(reader, "Beschreibung", 0)
                                Datum = col_date(reader, "Datum")
                                BuO_MandantenNr = col_int(reader, "BuO_MandantenNr")
                                NoMatch = False
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return (NoMatch = False)
    End Function
    ''' <summary>
    ''' Returns True only when the statement ran without an exception; the number of inserted rows
    ''' is not checked.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.Insert "
        Dim bRet As Boolean = False
        Try
            If dbMaterial.IsMySQL Then
                bRet = InsertMySQL()
            Else
                bRet = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' OleDb binds ? markers by position, so the parameters must be added in the same order as the
    ''' column list.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.InsertAccess "
        Dim bRet As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn
                    Dim strSQL As String = "INSERT INTO " & TableName
                    strSQL = strSQL & " ([Nr], [Bez], [Beschreibung], [Datum], [BuO_MandantenNr]) VALUES (?, ?, ?, ?, ?)"
                    Using cmd As New OleDb.OleDbCommand(strSQL, conn)
                        ' For OleDb these names are labels only; the position in the collection is
                        ' what binds the value.
                        cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Nr
                        ' Only Bez goes through c_left with 50. The property itself is not
                        ' changed, and Beschreibung is passed as it is.
                        cmd.Parameters.Add("@Bez", OleDb.OleDbType.VarChar).Value = c_left(Bez, 50)
                        cmd.Parameters.Add("@Beschreibung", OleDb.OleDbType.VarChar).Value = Beschreibung
                        ' Stays between the Beschreibung and BuO_MandantenNr parameters so the
                        ' positions match the fourth ? marker.
                        cmdPars_AddDate(cmd, "Datum", Datum)
                        cmd.Parameters.Add("@BuO_MandantenNr", OleDb.OleDbType.Integer).Value = BuO_MandantenNr
                        Try
                            conn.Open()
                            ' Runs the INSERT; the scalar result is ignored.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRet = True
                        Catch ex As Exception
                            ' Closes the connection if the failure left it open; the enclosing
                            ' Using still disposes it afterwards.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Parameters are bound by name here, so their order does not matter, and AddWithValue takes
    ''' each type from the .NET value.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.InsertMySQL "
        Dim bRet As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    Dim strSQL As String = "INSERT INTO " & TableName
                    strSQL = strSQL & " (`Nr`, `Bez`, `Beschreibung`, `Datum`, `BuO_MandantenNr`) VALUES (@Nr, @Bez, @Beschreibung, @Datum, @BuO_MandantenNr)"
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(strSQL, conn)
                        cmd.Parameters.AddWithValue("@Nr", Nr)
                        cmd.Parameters.AddWithValue("@Bez", c_left(Bez, 50))
                        cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmdPars_AddDate(cmd, "Datum", Datum)
                        cmd.Parameters.AddWithValue("@BuO_MandantenNr", BuO_MandantenNr)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Overwrites all non-key columns of the row whose Nr equals the current Nr. It returns True
    ''' even when no row matched, because the affected row count is not read.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.Update "
        Dim bRet As Boolean = False
        Try
            If dbMaterial.IsMySQL Then
                bRet = UpdateMySQL()
            Else
                bRet = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Binds the four ? markers in the order Bez, Beschreibung, Datum, BuO_MandantenNr, matching
    ''' the SET list.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.Update "
        Dim bRet As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn
                    Dim strSQL As String = "UPDATE " & TableName
                    strSQL = strSQL & " SET  [Bez] = ?, [Beschreibung] = ?, [Datum] = ?, [BuO_MandantenNr] = ? "
                    ' Nr is an Integer, so Nr = 7 gives "WHERE Nr = 7". Nr itself is never changed
                    ' by an update.
                    strSQL = strSQL & " WHERE Nr = " & Nr
                    Using cmd As New OleDb.OleDbCommand(strSQL, conn)
                        cmd.Parameters.Add("@Bez", OleDb.OleDbType.VarChar).Value = c_left(Bez, 50)
                        cmd.Parameters.Add("@Beschreibung", OleDb.OleDbType.VarChar).Value = Beschreibung
                        cmdPars_AddDate(cmd, "Datum", Datum)
                        cmd.Parameters.Add("@BuO_MandantenNr", OleDb.OleDbType.Integer).Value = BuO_MandantenNr
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' MySQL form of the update, with named parameters matching the @ names in the SET list.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.Update "
        Dim bRet As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    Dim strSQL As String = "UPDATE " & TableName
                    strSQL = strSQL & " SET  `Bez`=@Bez, `Beschreibung`=@Beschreibung, `Datum`=@Datum, `BuO_MandantenNr`=@BuO_MandantenNr "
                    strSQL = strSQL & " WHERE Nr = " & Nr
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(strSQL, conn)
                        cmd.Parameters.AddWithValue("@Bez", c_left(Bez, 50))
                        cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
                        cmdPars_AddDate(cmd, "Datum", Datum)
                        cmd.Parameters.AddWithValue("@BuO_MandantenNr", BuO_MandantenNr)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' sFilter is a WHERE body without the keyword. Unlike the reads, asterisks are not replaced.
    ''' An empty filter leaves a bare "where", so the statement fails, msgError is called and the
    ''' result is False.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.DeleteByFilter "
        Dim bRet As Boolean = False
        Try
            If dbMaterial.IsMySQL Then
                bRet = DeleteByFilterMySQL(sFilter)
            Else
                bRet = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.DeleteByFilterMySQL "
        Dim bRet As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn
                    ' For example, the filter "Nr = 7" produces "Delete from Preisliste where Nr =
                    ' 7".
                    Dim strSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As New OleDb.OleDbCommand(strSQL, conn)
                        Try
                            conn.Open()
                            ' Runs the DELETE; how many rows were removed is not reported.
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' MySQL form of the delete; the statement is built from sFilter in the same way.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sFuncName As String = "Function Tab_Preisliste_Base.DeleteByFilterAccess "
        Dim bRet As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    Dim strSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(strSQL, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

End Class
