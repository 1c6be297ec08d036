' Maps one row of the ProjektMobil table in the PROJEKT database group onto properties, and reads,
' inserts, updates and deletes such rows. Each public operation checks dbProjekt.IsMySQL and hands
' off to a twin method: one uses OleDb for an Access file and the other uses MySqlClient. The twin
' builds the SQL, takes a connection from dbProjekt, runs the statement and closes it. Reads copy
' the first returned row into the properties and clear NoMatch; Insert and Update write the
' current property values, and Update finds its row by ProjektID. Errors go to msgError and are
' not rethrown, so callers learn the outcome only from the Boolean results and NoMatch.
Option Compare Text

Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Declared MustInherit, so it is only instantiated through a derived class, which gets all the
''' read and write methods below.
''' </summary>
Public MustInherit Class Tab_ProjektMobil_Base
    ''' <summary>
    ''' Property initializers run before the constructor bodies, so DBGrp already holds "PROJEKT"
    ''' when the constructors pass it to DB_Check_Init.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Concatenated into every SELECT, INSERT, UPDATE and DELETE statement below, so changing it
    ''' retargets all of them at once.
    ''' </summary>
    Public Property TableName As String = "ProjektMobil"
    ''' <summary>
    ''' Set True at the start of each read and back to False only once a row has been copied. It
    ''' starts False, so an object made with the parameterless constructor reports a match until a
    ''' read is done.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    Public Property ProjektID As Integer = 0
    Public Property ZuSenden As Boolean = False '1 = zum senden markiert
    ''' <summary>
    ''' The date properties keep Date's default value until a row is read or a caller sets them; on
    ''' writes they go through cmdPars_AddDate rather than being added as plain parameters.
    ''' </summary>
    Public Property SendenAb As Date
    Public Property SendeDat As Date
    Public Property Zeitpunkt As Date

    '--- for Insert or general
    Public Sub New()
        DB_Check_Init(DBGrp) 'ensure clean opened and existing database file/existing server
    End Sub

    ''' <summary>
    ''' Loads the row whose key is _ProjektID. If none exists, NoMatch ends True, ProjektID keeps
    ''' the requested value and the other properties keep their defaults, so a caller can fill them
    ''' in and call Insert.
    ''' </summary>
    Public Sub New(_ProjektID As Integer)
        'Reads the record PK
        Dim sSub As String = "Sub Tab_ProjektMobil_Base.new "
        Try
            DB_Check_Init(DBGrp) 'ensure clean opened and existing database file/existing server
            ProjektID = _ProjektID
            ' Example: _ProjektID 42 gives the filter "ProjektID = 42", which ReadByFilter turns
            ' into SELECT * FROM ProjektMobil WHERE ProjektID = 42.
            Dim sFilter As String = "ProjektID = " & ProjektID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads this object from the row with the given key and returns True when it was found;
    ''' unlike the keyed constructor it does not call DB_Check_Init first.
    ''' </summary>
    Public Function Read(_ProjektID As Integer) As Boolean
        'Read by PK + fill data fields
        Dim sSub As String = "Function Tab_ProjektMobil_Base.Read "
        Try
            ProjektID = _ProjektID
            Dim sFilter As String = "ProjektID = " & ProjektID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' The result mirrors NoMatch as left by the read, so it is False both for a missing row
        ' and for a query that threw.
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' sFilter is the text of a WHERE clause without the keyword, and sOrderBy is the text of an
    ''' ORDER BY clause; both go into the SQL as given. Only the first result row is loaded, so when
    ''' several rows match, sOrderBy decides which one. With "SendenAb" it is the row with the
    ''' smallest SendenAb; with "SendenAb DESC" it is the largest.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_ProjektMobil_Base.ReadByFilter " & sFilter
        Try
            If dbProjekt.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Access form of the read; ReadByFilterMySQL repeats the same steps with the MySqlClient
    ''' types.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        'Returns 1 table record filled into class via first column = pk value
        Dim sSub As String = "Function Tab_ProjektMobil_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before the connection is even fetched, so a missing connection or any failure
            ' afterwards leaves the read reported as no match.
            NoMatch = True
            Dim conn As OleDbConnection = dbProjekt.getConnOleDB
            ' getConnOleDB may hand back Nothing; the read is then skipped and False is returned.
            If Not IsNothing(conn) Then
                ' The Using block disposes the connection when it ends, so the connection is not
                ' reused after this call.
                Using conn
                    Dim sSql As String = "SELECT * FROM " & TableName
                    ' Len returns 0 for an empty filter, and If treats 0 as False. No WHERE is
                    ' then added, and the first row of the whole table is loaded.
                    If Len(sFilter) Then
                        ' Every '*' in the filter becomes '%', so callers may write LIKE wildcards
                        ' as '*': "X LIKE 'A*'" is sent as "X LIKE 'A%'". A '*' inside any quoted
                        ' value is changed too.
                        sFilter = Replace(sFilter, "*", "%")
                        sSql = sSql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSql = sSql & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As New OleDbCommand(sSql, conn)
                        Try
                            conn.Open()
                            Dim rdr As OleDbDataReader = cmd.ExecuteReader()
                            ' Exit While stops after the first row, so at most one record is
                            ' copied no matter how many match.
                            While rdr.Read
                                '1. Felder füllen
                                ProjektID = col_int(rdr, "ProjektID")
                                ZuSenden = col_bool(rdr, "ZuSenden")
                                SendenAb = col_date(rdr, "SendenAb")
                                SendeDat = col_date(rdr, "SendeDat")
                                Zeitpunkt = col_date(rdr, "Zeitpunkt")
                                ' NoMatch is cleared only after all five columns were copied. If a
                                ' col_ call throws, NoMatch stays True while the properties may
                                ' already hold part of that row.
                                NoMatch = False
                                Exit While
                            End While
                            ' Close runs only on the success path; after an exception the
                            ' enclosing Using still disposes the connection.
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
        Return Not NoMatch
    End Function


    ''' <summary>
    ''' MySQL form of ReadByFilterAccess with identical steps: the same SQL text, the same '*' to
    ''' '%' conversion and the same first-row-only copy.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        'Returns 1 table record filled into class via first column = pk value
        Dim sSub As String = "Function Tab_ProjektMobil_Base.Read "
        Try
            NoMatch = True
            Dim conn As MySqlConnection = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    Dim sSql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        sSql = sSql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSql = sSql & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As New MySqlCommand(sSql, conn)
                        Try
                            conn.Open()
                            Dim rdr As MySqlDataReader = cmd.ExecuteReader()
                            While rdr.Read
                                '1. Felder füllen
                                ProjektID = col_int(rdr, "ProjektID")
                                ZuSenden = col_bool(rdr, "ZuSenden")
                                SendenAb = col_date(rdr, "SendenAb")
                                SendeDat = col_date(rdr, "SendeDat")
                                Zeitpunkt = col_date(rdr, "Zeitpunkt")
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
        Return Not NoMatch
    End Function



    '--- Insert
    Public Function Insert() As Boolean
        'returns success
        Dim sSub As String = "Function Tab_ProjektMobil_Base.Insert "
        ' Insert writes all five properties as a new row, so the caller must set ProjektID first.
        ' The result is True only when the statement ran without an exception.
        Dim bSuccess As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bSuccess = InsertMySQL()
            Else
                bSuccess = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

    Private Function InsertAccess() As Boolean
        'returns success
        Dim sSub As String = "Function Tab_ProjektMobil_Base.InsertAccess "
        Dim bSuccess As Boolean = False
        Try
            Dim conn As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn
                    ' OleDb binds '?' placeholders by position, not by name. The parameters below
                    ' must therefore be added in the same order as the column list: ProjektID,
                    ' ZuSenden, SendenAb, SendeDat, Zeitpunkt.
                    Dim sSql As String = "INSERT INTO " & TableName & " ([ProjektID], [ZuSenden], [SendenAb], [SendeDat], [Zeitpunkt]) VALUES (?, ?, ?, ?, ?)"
                    Using cmd As New OleDbCommand(sSql, conn)
                        cmd.Parameters.Add("@ProjektID", OleDbType.Integer).Value = ProjektID
                        cmd.Parameters.Add("@ZuSenden", OleDbType.Boolean).Value = ZuSenden
                        cmdPars_AddDate(cmd, "SendenAb", SendenAb)
                        cmdPars_AddDate(cmd, "SendeDat", SendeDat)
                        cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                        Try
                            conn.Open()
                            ' The statement runs through ExecuteScalar, and its return value is
                            ' not used.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' Reached only when the statement ran; any database error, such as a
                            ' rejected row, jumps to the Catch and leaves bSuccess False.
                            bSuccess = True
                        Catch ex As Exception
                            ' ConnectionState used as a condition: Closed is 0 and Open is 1, so a
                            ' connection that the failure left open is closed before the error is
                            ' reported.
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

    Private Function InsertMySQL() As Boolean
        'returns success
        Dim sSub As String = "Function Tab_ProjektMobil_Base.InsertMySQL "
        Dim bSuccess As Boolean = False
        Try
            Dim conn As MySqlConnection = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    ' MySqlClient binds the @ placeholders by name, so here the order of the Add
                    ' calls does not matter; the backticks quote the column names.
                    Dim sSql As String = "INSERT INTO " & TableName & " (`ProjektID`, `ZuSenden`, `SendenAb`, `SendeDat`, `Zeitpunkt`) VALUES (@ProjektID, @ZuSenden, @SendenAb, @SendeDat, @Zeitpunkt)"
                    Using cmd As New MySqlCommand(sSql, conn)
                        ' AddWithValue takes the parameter type from the .NET value, which is
                        ' Integer and Boolean here.
                        cmd.Parameters.AddWithValue("@ProjektID", ProjektID)
                        cmd.Parameters.AddWithValue("@ZuSenden", ZuSenden)
                        cmdPars_AddDate(cmd, "SendenAb", SendenAb)
                        cmdPars_AddDate(cmd, "SendeDat", SendeDat)
                        cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bSuccess = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

    '--- Update
    Public Function Update() As Boolean
        ' Update writes the four non-key columns of the row whose ProjektID equals the current
        ' property; the key column itself is never changed.
        Dim sSub As String = "Function Tab_ProjektMobil_Base.Update "
        Dim bSuccess As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bSuccess = UpdateMySQL()
            Else
                bSuccess = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Declared without an access modifier, so unlike its twins it is Public and can be called
    ''' directly.
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim sSub As String = "Function Tab_ProjektMobil_Base.Update "
        Dim bSuccess As Boolean = False
        Try
            Dim conn As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn
                    ' ProjektID is written into the SQL text, not passed as a parameter, so only
                    ' four '?' remain; they bind in the order ZuSenden, SendenAb, SendeDat,
                    ' Zeitpunkt. Example: ProjektID 42 ends the statement with WHERE ProjektID =
                    ' 42.
                    Dim sSql As String = "UPDATE " & TableName & " SET " &
                                        " [ZuSenden] = ?, [SendenAb] = ?, [SendeDat] = ?, [Zeitpunkt] = ? " &
                                         " WHERE ProjektID = " & ProjektID
                    Using cmd As New OleDbCommand(sSql, conn)
                        cmd.Parameters.Add("@ZuSenden", OleDbType.Boolean).Value = ZuSenden
                        cmdPars_AddDate(cmd, "SendenAb", SendenAb)
                        cmdPars_AddDate(cmd, "SendeDat", SendeDat)
                        cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' True means the statement ran, not that a row changed. If no row has
                            ' this ProjektID, nothing is updated and the result is still True.
                            bSuccess = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' MySQL form of UpdateAccess: it uses named parameters, and the key is again written into the
    ''' WHERE text.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sSub As String = "Function Tab_ProjektMobil_Base.Update "
        Dim bSuccess As Boolean = False
        Try
            Dim conn As MySqlConnection = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    Dim sSql As String = "UPDATE " & TableName & " SET " &
                                        " `ZuSenden`=@ZuSenden, `SendenAb`=@SendenAb, `SendeDat`=@SendeDat, `Zeitpunkt`=@Zeitpunkt " &
                                         " WHERE ProjektID = " & ProjektID
                    Using cmd As New MySqlCommand(sSql, conn)
                        cmd.Parameters.AddWithValue("@ZuSenden", ZuSenden)
                        cmdPars_AddDate(cmd, "SendenAb", SendenAb)
                        cmdPars_AddDate(cmd, "SendeDat", SendeDat)
                        cmdPars_AddDate(cmd, "Zeitpunkt", Zeitpunkt)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bSuccess = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

    '--- Delete
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_ProjektMobil_Base.DeleteByFilter "
        ' DeleteByFilter removes every row matching the WHERE text in sFilter and returns True
        ' when the statement ran.
        Dim bSuccess As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bSuccess = DeleteByFilterMySQL(sFilter)
            Else
                bSuccess = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_ProjektMobil_Base.DeleteByFilterMySQL "
        Dim bSuccess As Boolean = False
        Try
            Dim conn As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(conn) Then
                Using conn
                    ' Unlike the reads, WHERE is always appended here and '*' is not turned into
                    ' '%'. An empty filter leaves the statement ending in "where", so execution
                    ' throws and the method returns False.
                    Dim sSql As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As New OleDbCommand(sSql, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bSuccess = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_ProjektMobil_Base.DeleteByFilterAccess "
        Dim bSuccess As Boolean = False
        Try
            Dim conn As MySqlConnection = dbProjekt.getConnMySQL
            If Not IsNothing(conn) Then
                Using conn
                    ' The same delete statement as the Access form, sent through MySqlClient.
                    Dim sSql As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As New MySqlCommand(sSql, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            bSuccess = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bSuccess
    End Function

End Class
