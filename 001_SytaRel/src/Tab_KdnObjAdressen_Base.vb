Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
''' <summary>
''' Holds one row of the KdnObjAdressen table in public properties and reads, inserts, updates or
''' deletes it. Each public operation checks dbAdressen.IsMySQL and calls a private OleDb or MySQL
''' twin that builds the same SQL in that dialect. Exceptions are reported through msgError and not
''' rethrown, so callers learn of failure only from the Boolean results or from NoMatch.
''' </summary>
Public MustInherit Class Tab_KdnObjAdressen_Base
    ''' <summary>
    ''' Group name that both constructors pass to DB_Check_Init.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Concatenated into every SELECT, INSERT, UPDATE and DELETE statement below.
    ''' </summary>
    Public Property TableName As String = "KdnObjAdressen"
    ''' <summary>
    ''' Set to True at the start of each read and cleared only when a row is copied; Read and
    ''' ReadByFilter return its negation.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key used in the UPDATE WHERE clause; Insert neither writes it nor reads it back, so it keeps
    ''' its old value after Insert.
    ''' </summary>
    Public Property AdrID As Integer = 0
    Public Property ObjID As Integer = 0
    Public Property KundenNr As Integer = 0
    Public Property Adressart As String = ""
    Public Property KzObjAdresse As Boolean = False

    Sub New()

        ' Prepares the ADRESSEN database group; this constructor reads nothing, so the properties
        ' keep their defaults.
        DB_Check_Init(DBGrp)

    End Sub
    ''' <summary>
    ''' Loads the row with this AdrID at construction; on a miss the object is still built with
    ''' NoMatch True, so callers must check it.
    ''' </summary>
    Sub New(_AdrID As Integer)
        Dim sSub As String = "Sub Tab_KdnObjAdressen_Base.new "
        Try
            DB_Check_Init(DBGrp)
            AdrID = _AdrID
            Dim sFilter As String = "AdrID = " & AdrID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    Public Function Read(_AdrID As Integer) As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.Read "
        Try
            ' AdrID is set before reading, so after a miss it still holds the requested key while
            ' the other properties keep their previous values.
            AdrID = _AdrID
            Dim sFilter As String = "AdrID = " & AdrID
            ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not Me.NoMatch
    End Function
    ''' <summary>
    ''' sFilter is raw SQL placed after WHERE and sOrderBy after ORDER BY; since only the first
    ''' returned row is copied, sOrderBy decides which row wins when several match.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.ReadByFilter " & sFilter
        Try
            If (dbAdressen.IsMySQL) Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try
        ' Also False when a dialect method reported an exception, because those set NoMatch to
        ' True before doing anything else.
        Return Not Me.NoMatch
    End Function
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.ReadByFilterAccess " & sFilter
        Try
            ' Reset first so that a missing connection, an empty result or an exception all leave
            ' NoMatch True and make the function return False.
            NoMatch = True
            Dim pCon As OleDbConnection = dbAdressen.getConnOleDB
            If (IsNothing(pCon) = False) Then
                ' Using disposes the connection returned by getConnOleDB when the block ends, on
                ' success or failure.
                Using (pCon)
                    Dim strSQL As String = "SELECT * FROM " & TableName
                    If (Len(sFilter) <> 0) Then
                        ' Each asterisk, including any inside quoted literals, becomes %, so a
                        ' filter such as Adressart like 'Rech*' is sent as Adressart like 'Rech%'.
                        sFilter = Replace(sFilter, "*", "%", Compare:=vbTextCompare)
                        strSQL = strSQL & " WHERE " & sFilter
                    End If
                    If (Len(sOrderBy) <> 0) Then
                        ' Example: filter KundenNr = 5 with order AdrID DESC gives SELECT * FROM
                        ' KdnObjAdressen WHERE KundenNr = 5 ORDER BY AdrID DESC.
                        strSQL = strSQL & " ORDER BY " & sOrderBy
                    End If

                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, pCon)
                        Try
                            pCon.Open()
                            ' insert existing record in a DataReader object  
                            Dim dr As OleDbDataReader = cmd.ExecuteReader()
                            ' Only the first row is copied and Exit While ends the loop; with no
                            ' rows the properties are left untouched.
                            While dr.Read()
                                AdrID = col_int(dr, "AdrID")
                                ObjID = col_int(dr, "ObjID")
                                KundenNr = col_int(dr, "KundenNr")
                                Adressart = col_Str(dr, "Adressart")
                                KzObjAdresse = col_bool(dr, "KzObjAdresse")
                                NoMatch = False
                                Exit While
                            End While
                            ' Reached only when no exception occurs; otherwise the outer Using
                            ' releases the connection.
                            pCon.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not Me.NoMatch
    End Function
    ''' <summary>
    ''' Same steps as ReadByFilterAccess, using the MySQL client objects and the connection from
    ''' getConnMySQL.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.Read "
        Try
            NoMatch = True
            Dim pCon As MySqlConnection = dbAdressen.getConnMySQL
            If (IsNothing(pCon) = False) Then
                Using (pCon)
                    Dim strSQL As String = "SELECT * FROM " & TableName
                    If (Len(sFilter) <> 0) Then
                        ' The same * to % rewrite as in the Access variant, so one filter string
                        ' works against either database.
                        sFilter = Replace(sFilter, "*", "%", Compare:=vbTextCompare)
                        strSQL = strSQL & " WHERE " & sFilter
                    End If
                    If (Len(sOrderBy) <> 0) Then
                        strSQL = strSQL & " ORDER BY " & sOrderBy
                    End If

                    Using cmd As MySqlCommand = New MySqlCommand(strSQL, pCon)
                        Try
                            pCon.Open()
                            ' insert existing record in a DataReader object  
                            Dim dr As MySqlDataReader = cmd.ExecuteReader()
                            While dr.Read()
                                AdrID = col_int(dr, "AdrID")
                                ObjID = col_int(dr, "ObjID")
                                KundenNr = col_int(dr, "KundenNr")
                                Adressart = col_Str(dr, "Adressart")
                                KzObjAdresse = col_bool(dr, "KzObjAdresse")
                                NoMatch = False
                                Exit While
                            End While
                            pCon.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not Me.NoMatch
    End Function


    ''' <summary>
    ''' Adds a new row from the current properties and returns True when the statement ran without
    ''' an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.Insert "
        Dim pOK As Boolean = False
        Try
            If (dbAdressen.IsMySQL) Then
                pOK = InsertMySQL()
            Else
                pOK = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function

    Private Function InsertAccess() As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.InsertAccess "
        Dim pOK As Boolean = False
        Try
            Dim pCon As OleDbConnection = dbAdressen.getConnOleDB
            If (IsNothing(pCon) = False) Then
                Using (pCon)
                    ' OleDb binds the ? placeholders by position, so the four Parameters.Add calls
                    ' must stay in the order of the column list; their names are not used for
                    ' matching.
                    Dim strSQL As String = "INSERT INTO " & TableName & " ([ObjID], [KundenNr], [Adressart], [KzObjAdresse]) VALUES (?, ?, ?, ?)"
                    Using cmd As OleDbCommand = New OleDbCommand(strSQL, pCon)
                        cmd.Parameters.Add("@ObjID", OleDbType.Integer).Value = ObjID
                        cmd.Parameters.Add("@KundenNr", OleDbType.Integer).Value = KundenNr
                        ' Insert and Update, in both dialects, pass Adressart through c_left with
                        ' 50, so that limit has to be changed in all four places together.
                        cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = c_left(Adressart, 50)
                        cmd.Parameters.Add("@KzObjAdresse", OleDbType.Boolean).Value = KzObjAdresse
                        Try
                            pCon.Open()
                            ' ExecuteScalar runs the INSERT and its result is ignored; success
                            ' means only that no exception was raised.
                            cmd.ExecuteScalar()
                            pCon.Close()
                            pOK = True
                        Catch ex As Exception
                            ' Closes the connection if Open succeeded but the command failed,
                            ' before msgError reports the exception.
                            If (pCon.State <> ConnectionState.Closed) Then
                                pCon.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function
    ''' <summary>
    ''' Mirrors InsertAccess with a MySqlConnection and named parameters.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.InsertMySQL "
        Dim pOK As Boolean = False
        Try
            Dim pCon As MySqlConnection = dbAdressen.getConnMySQL
            If (IsNothing(pCon) = False) Then
                Using (pCon)
                    ' MySQL binds the @ names, so parameter order does not matter here;
                    ' AddWithValue takes each type from the property's .NET type.
                    Dim strSQL As String = "INSERT INTO " & TableName & " (`ObjID`, `KundenNr`, `Adressart`, `KzObjAdresse`) VALUES (@ObjID, @KundenNr, @Adressart, @KzObjAdresse)"
                    Using cmd As MySqlCommand = New MySqlCommand(strSQL, pCon)
                        cmd.Parameters.AddWithValue("@ObjID", ObjID)
                        cmd.Parameters.AddWithValue("@KundenNr", KundenNr)
                        cmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 50))
                        cmd.Parameters.AddWithValue("@KzObjAdresse", KzObjAdresse)
                        Try
                            pCon.Open()
                            cmd.ExecuteScalar()
                            pCon.Close()
                            pOK = True
                        Catch ex As Exception
                            If (pCon.State <> ConnectionState.Closed) Then
                                pCon.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function

    ''' <summary>
    ''' Writes the current properties to the row whose key is AdrID; True is returned even when no
    ''' row has that key, because the affected-row count is not checked.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.Update "
        Dim pOK As Boolean = False
        Try
            If (dbAdressen.IsMySQL) Then
                pOK = UpdateMySQL()
            Else
                pOK = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function
    Function UpdateAccess() As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.Update "
        Dim pOK As Boolean = False
        Try
            Dim pCon As OleDbConnection = dbAdressen.getConnOleDB
            If (IsNothing(pCon) = False) Then
                Using (pCon)
                    ' AdrID is an Integer, so concatenation yields a plain number such as WHERE
                    ' AdrID = 42; the four ? values must follow the SET order.
                    Dim strSQL As String = "UPDATE " & TableName & " SET  [ObjID] = ?, [KundenNr] = ?, [Adressart] = ?, [KzObjAdresse] = ?  WHERE AdrID = " & AdrID
                    Using cmd As OleDbCommand = New OleDbCommand(strSQL, pCon)
                        cmd.Parameters.Add("@ObjID", OleDbType.Integer).Value = ObjID
                        cmd.Parameters.Add("@KundenNr", OleDbType.Integer).Value = KundenNr
                        cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = c_left(Adressart, 50)
                        cmd.Parameters.Add("@KzObjAdresse", OleDbType.Boolean).Value = KzObjAdresse
                        Try
                            pCon.Open()
                            cmd.ExecuteScalar()
                            pCon.Close()
                            pOK = True
                        Catch ex As Exception
                            If (pCon.State <> ConnectionState.Closed) Then
                                pCon.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.Update "
        Dim pOK As Boolean = False
        Try
            Dim pCon As MySqlConnection = dbAdressen.getConnMySQL
            If (IsNothing(pCon) = False) Then
                Using (pCon)
                    ' The key is concatenated as in UpdateAccess, while the SET values bind by
                    ' name.
                    Dim strSQL As String = "UPDATE " & TableName & " SET  `ObjID`=@ObjID, `KundenNr`=@KundenNr, `Adressart`=@Adressart, `KzObjAdresse`=@KzObjAdresse  WHERE AdrID = " & AdrID
                    Using cmd As MySqlCommand = New MySqlCommand(strSQL, pCon)
                        cmd.Parameters.AddWithValue("@ObjID", ObjID)
                        cmd.Parameters.AddWithValue("@KundenNr", KundenNr)
                        cmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 50))
                        cmd.Parameters.AddWithValue("@KzObjAdresse", KzObjAdresse)
                        Try
                            pCon.Open()
                            cmd.ExecuteScalar()
                            pCon.Close()
                            pOK = True
                        Catch ex As Exception
                            If (pCon.State <> ConnectionState.Closed) Then
                                pCon.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function


    ''' <summary>
    ''' Removes every row matching sFilter. Unlike the reads, the filter is not rewritten from * to
    ''' %, and an empty filter yields a statement ending in where, which fails, is reported and
    ''' returns False.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.DeleteByFilter "
        Dim pOK As Boolean = False
        Try
            If (dbAdressen.IsMySQL) Then
                pOK = DeleteByFilterMySQL(sFilter)
            Else
                pOK = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.DeleteByFilterMySQL "
        Dim pOK As Boolean = False
        Try
            Dim pCon As OleDbConnection = dbAdressen.getConnOleDB
            If (IsNothing(pCon) = False) Then
                Using (pCon)
                    ' The filter is inserted verbatim: KundenNr = 5 gives Delete from
                    ' KdnObjAdressen where KundenNr = 5.
                    Dim strSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As OleDbCommand = New OleDbCommand(strSQL, pCon)
                        Try
                            pCon.Open()
                            cmd.ExecuteScalar()
                            pCon.Close()
                            pOK = True
                        Catch ex As Exception
                            If (pCon.State <> ConnectionState.Closed) Then
                                pCon.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function
    ''' <summary>
    ''' Same steps as DeleteByFilterAccess against the MySQL connection.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_KdnObjAdressen_Base.DeleteByFilterAccess "
        Dim pOK As Boolean = False
        Try
            Dim pCon As MySqlConnection = dbAdressen.getConnMySQL
            If (IsNothing(pCon) = False) Then
                Using (pCon)
                    ' Same statement as the Access variant; the doubled space after Delete has no
                    ' effect.
                    Dim strSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As MySqlCommand = New MySqlCommand(strSQL, pCon)
                        Try
                            pCon.Open()
                            cmd.ExecuteScalar()
                            pCon.Close()
                            pOK = True
                        Catch ex As Exception
                            If (pCon.State <> ConnectionState.Closed) Then
                                pCon.Close()
                            End If
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return pOK
    End Function
End Class
