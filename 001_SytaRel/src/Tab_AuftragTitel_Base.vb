Option Compare Text
Imports MySql.Data.MySqlClient
Imports SytaRel.modDB
''' <summary>
''' Holds one row of a title table in public properties and moves it between those properties and
''' either an Access database through OleDb or a MySQL database. The provider is chosen on each call
''' from dbBeleg.IsMySQL. Each public operation (ReadByFilter, Insert, Update, DeleteByFilter) hands
''' off to an Access or a MySQL twin that builds the same SQL. Init has to run first, as both
''' constructors make sure, because it sets TableName and dbBeleg. Exceptions are caught and passed
''' to msgError, so a caller sees them only as a False result or as NoMatch.
''' </summary>
Public MustInherit Class Tab_AuftragTitel_Base
    Public Property Belegart As String = ""
    Public Property dbBeleg As DB
    ''' <summary>
    ''' Suffix that Init appends to Belegart to form TableName, e.g. "Auftrag" &amp; "Titel" gives
    ''' the table "AuftragTitel" and "WaBericht" gives "WaBerichtTitel".
    ''' </summary>
    Public Property Zus As String = "Titel"
    Public Property DBGrp As String = ""
    Public Property TableName As String = ""
    ''' <summary>
    ''' Each read sets this to True at its start and to False only once a row has been copied. Read
    ''' and ReadByFilter return its negation. Before the first read it is False.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Key of the row. The ID constructor and Read put it into the read filter, and Update uses it
    ''' in its WHERE clause. Insert never sends it.
    ''' </summary>
    Public Property TiteliD As Integer = 0
    Public Property Nr As Integer = 0
    Public Property ParentID As Integer = 0
    Public Property TitelNrInt As Double = 0
    Public Property TitelBez As String = ""
    Public Property TitelText As String = ""
    Public Property TitelBildID As Integer = 0
    Public Property TitelBildSize As Double = 0
    Public Property Titelart As String = ""
    Public Property TitelNr As String = ""
    Public Property ZusWerte As String = ""
    Public Property TitelGUID As String = ""
    Public Property KzMobilEdit As Boolean = False
    Public Property TitelStatusAbarbeitung As String = ""

    '#####################################################
    Public Sub New(sBelegart As String)
        ' Only prepares table and connection. No row is read, so every row property keeps its
        ' initial value.
        Init(sBelegart)
    End Sub
    '#####################################################
    Public Sub New(sBelegart As String, _TiteliD As Integer)
        Dim sSub As String = "Sub Tab_AuftragTitel_Base.new "
        Try
            ' Init must come before ReadByFilter, which needs TableName and dbBeleg.
            Init(sBelegart)
            TiteliD = _TiteliD
            ' Builds a numeric filter, e.g. an ID of 42 gives "TiteliD = 42". A constructor cannot
            ' return a result, so a caller learns whether the row exists only from NoMatch
            ' afterwards.
            Dim sFilter As String = "TiteliD = " & TiteliD
            ReadByFilter(sFilter)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    '#####################################################
    Public Sub Init(sBelegart As String)
        Dim sSub As String = "Sub Tab_Auftrag_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            ' Computed once here from the current Zus. Changing Belegart or Zus later does not
            ' change the table that the queries use.
            TableName = Belegart & Zus
            ' Only "Auftrag" and "WaBericht" are handled. Any other Belegart leaves DBGrp empty
            ' and dbBeleg unset, so every later call that goes through dbBeleg raises an exception
            ' that ends up in msgError.
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    ' DB_Check_Init runs with the group name before the module's dbAuftrag object
                    ' is taken into dbBeleg. The WaBericht branch follows the same order with
                    ' dbWartung.
                    DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    DB_Check_Init(DBGrp)
                    dbBeleg = dbWartung
            End Select
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub
    '#####################################################
    Public Function Read(sBelegart As String, _TiteliD As Integer) As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.Read "
        Try
            ' The sBelegart argument is not used; the table stays the one Init chose. If no row
            ' matches, TiteliD keeps the argument, while every other property keeps what an
            ' earlier read left in it.
            TiteliD = _TiteliD
            Dim sFilter As String = "TiteliD = " & TiteliD
            ReadByFilter(sFilter)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        ' Returns False for a missing row as well as for a failed query, since both leave NoMatch
        ' True.
        Return Not NoMatch
    End Function
    '#####################################################
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.ReadByFilter " & sFilter
        Try
            ' The provider is checked on every call, so the same object follows whatever dbBeleg
            ' reports at that moment.
            If dbBeleg.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        ' Returns the state of NoMatch rather than the branch's own result. If dbBeleg is unset,
        ' the exception comes before NoMatch is reset, so the value returned is still the one from
        ' the previous read.
        Return Not NoMatch
    End Function

    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.ReadByFilterAccess " & sFilter
        Try
            ' Set before the connection check, so a missing connection or a query that fails both
            ' count as no match.
            NoMatch = True
            Dim connB As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB
            ' When getConnOleDB gives back Nothing, no SQL is sent and the function returns False.
            If Not (IsNothing(connB)) Then
                ' The Using block disposes the connection at its end, so each call owns and ends
                ' the connection it received.
                Using connB
                    Dim sSql As String = "SELECT * FROM " & TableName
                    ' An empty filter adds no WHERE clause, and the first row of the whole table,
                    ' in sOrderBy order if given, is read.
                    If (Len(sFilter) <> 0) Then
                        ' Every "*" in the filter becomes "%", so "TitelBez LIKE 'Dach*'" turns
                        ' into "TitelBez LIKE 'Dach%'". Filter and order text go into the SQL
                        ' exactly as passed, so they must be valid SQL for this table.
                        sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text) ' "*" als Wildcard zulassen
                        sSql = sSql & " WHERE " & sFilter
                    End If
                    ' When several rows match, sOrderBy decides which one is copied, because only
                    ' the first row is used.
                    If (Len(sOrderBy) <> 0) Then
                        sSql = sSql & " ORDER BY " & sOrderBy
                    End If
                    Using cmdB = New System.Data.OleDb.OleDbCommand(sSql, connB)
                        Try
                            connB.Open()
                            Dim myRd As System.Data.OleDb.OleDbDataReader = cmdB.ExecuteReader()
                            ' Exit While leaves the loop after the first row, so further matches
                            ' are never looked at.
                            While myRd.Read
                                ' Columns are fetched by name and assigned one by one. An
                                ' exception partway through leaves some properties new and others
                                ' old, with NoMatch still True.
                                TiteliD = col_int(myRd, "TiteliD")
                                Nr = col_int(myRd, "Nr")
                                ParentID = col_int(myRd, "ParentID")
                                TitelNrInt = col_dbl(myRd, "TitelNrInt")
                                TitelBez = col_Str(myRd, "TitelBez", 0)
                                TitelText = col_Str(myRd, "TitelText", 0)
                                TitelBildID = col_int(myRd, "TitelBildID")
                                TitelBildSize = col_dbl(myRd, "TitelBildSize")
                                Titelart = col_Str(myRd, "Titelart", 0)
                                TitelNr = col_Str(myRd, "TitelNr", 0)
                                ZusWerte = col_Str(myRd, "ZusWerte", 0)
                                TitelGUID = col_Str(myRd, "TitelGUID", 0)
                                KzMobilEdit = col_bool(myRd, "KzMobilEdit")
                                TitelStatusAbarbeitung = col_Str(myRd, "TitelStatusAbarbeitung", 0)

                                ' Reached only after all fourteen columns have been copied without
                                ' error.
                                NoMatch = False
                                Exit While
                            End While
                            ' Reached only on success. When an exception occurs, the Using blocks
                            ' still dispose command and connection.
                            connB.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using ' connB
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' MySQL twin of ReadByFilterAccess. It builds the same SQL, applies the same "*" to "%" step
    ''' and copies the same fourteen columns of the first row.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.Read " & sFilter
        Try
            NoMatch = True
            Dim connB As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
            ' As in the Access path, a missing connection leaves NoMatch True and the result
            ' False.
            If Not (IsNothing(connB)) Then
                Using connB
                    Dim sSql As String = "SELECT * FROM " & TableName
                    If (Len(sFilter) <> 0) Then
                        sFilter = Replace(sFilter, "*", "%", , , CompareMethod.Text) ' "*" als Wildcard zulassen
                        sSql = sSql & " WHERE " & sFilter
                    End If
                    If (Len(sOrderBy) <> 0) Then
                        sSql = sSql & " ORDER BY " & sOrderBy
                    End If
                    Using cmdB = New MySql.Data.MySqlClient.MySqlCommand(sSql, connB)
                        Try
                            connB.Open()
                            Dim myRd As MySql.Data.MySqlClient.MySqlDataReader = cmdB.ExecuteReader()
                            ' Only the first row is taken here as well, so sOrderBy chooses among
                            ' several matches.
                            While myRd.Read
                                TiteliD = col_int(myRd, "TiteliD")
                                Nr = col_int(myRd, "Nr")
                                ParentID = col_int(myRd, "ParentID")
                                TitelNrInt = col_dbl(myRd, "TitelNrInt")
                                TitelBez = col_Str(myRd, "TitelBez", 0)
                                TitelText = col_Str(myRd, "TitelText", 0)
                                TitelBildID = col_int(myRd, "TitelBildID")
                                TitelBildSize = col_dbl(myRd, "TitelBildSize")
                                Titelart = col_Str(myRd, "Titelart", 0)
                                TitelNr = col_Str(myRd, "TitelNr", 0)
                                ZusWerte = col_Str(myRd, "ZusWerte", 0)
                                TitelGUID = col_Str(myRd, "TitelGUID", 0)
                                KzMobilEdit = col_bool(myRd, "KzMobilEdit")
                                TitelStatusAbarbeitung = col_Str(myRd, "TitelStatusAbarbeitung", 0)

                                NoMatch = False
                                Exit While
                            End While
                            connB.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using ' connB
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Returns the branch's isOk. An exception while choosing the branch, such as an unset dbBeleg,
    ''' gives False.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.Insert "
        Dim isOk As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                isOk = InsertMySQL()
            Else
                isOk = InsertAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function

    Private Function InsertAccess() As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.InsertAccess "
        Dim isOk As Boolean = False
        Try
            Dim conn As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB
            If Not (IsNothing(conn)) Then
                Using conn
                    ' Thirteen columns are listed. TiteliD is not one of them and is not read back
                    ' afterwards, so after Insert the property still holds its earlier value.
                    Dim sSQL As String = "INSERT INTO " & TableName
                    sSQL = sSQL & " ([Nr], [ParentID], [TitelNrInt], [TitelBez], [TitelText], [TitelBildID], [TitelBildSize], [Titelart], [TitelNr], [ZusWerte], [TitelGUID], [KzMobilEdit], [TitelStatusAbarbeitung]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using cmd = New System.Data.OleDb.OleDbCommand(sSQL, conn)
                        ' OleDb binds "?" placeholders by position and ignores the parameter
                        ' names. The order of these Add calls must therefore match the column list
                        ' exactly, and a column added to one must be added to the other at the
                        ' same place.
                        cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Nr
                        cmd.Parameters.Add("@ParentID", OleDb.OleDbType.Integer).Value = ParentID
                        cmd.Parameters.Add("@TitelNrInt", OleDb.OleDbType.Double).Value = TitelNrInt
                        ' Text values pass through c_left with a length for each column: 255, 10,
                        ' 20, 36 and 50. The LongVarChar fields TitelText and ZusWerte are passed
                        ' whole.
                        cmd.Parameters.Add("@TitelBez", OleDb.OleDbType.VarChar).Value = c_left(TitelBez, 255)
                        cmd.Parameters.Add("@TitelText", OleDb.OleDbType.LongVarChar).Value = TitelText
                        cmd.Parameters.Add("@TitelBildID", OleDb.OleDbType.Integer).Value = TitelBildID
                        cmd.Parameters.Add("@TitelBildSize", OleDb.OleDbType.Double).Value = TitelBildSize
                        cmd.Parameters.Add("@Titelart", OleDb.OleDbType.VarChar).Value = c_left(Titelart, 10)
                        cmd.Parameters.Add("@TitelNr", OleDb.OleDbType.VarChar).Value = c_left(TitelNr, 20)
                        cmd.Parameters.Add("@ZusWerte", OleDb.OleDbType.LongVarChar).Value = ZusWerte
                        cmd.Parameters.Add("@TitelGUID", OleDb.OleDbType.VarChar).Value = c_left(TitelGUID, 36)
                        cmd.Parameters.Add("@KzMobilEdit", OleDb.OleDbType.Boolean).Value = KzMobilEdit
                        cmd.Parameters.Add("@TitelStatusAbarbeitung", OleDb.OleDbType.VarChar).Value = c_left(TitelStatusAbarbeitung, 50)
                        Try
                            conn.Open()
                            ' ExecuteScalar runs the INSERT. The statement returns no row, so its
                            ' result is not used.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' True only when Open and the statement both ran without an exception.
                            isOk = True
                        Catch ex As Exception
                            ' A State of 0 is ConnectionState.Closed, so Close is called only when
                            ' the connection got past Open.
                            If (conn.State <> 0) Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function
    Private Function InsertMySQL() As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.InsertMySQL "
        Dim isOk As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
            If Not (IsNothing(conn)) Then
                Using conn
                    Dim sSQL As String = "INSERT INTO " & TableName
                    ' MySQL takes backtick-quoted names and named @ parameters, which bind by
                    ' name, so the order of the AddWithValue calls below does not matter.
                    sSQL = sSQL & " (`Nr`, `ParentID`, `TitelNrInt`, `TitelBez`, `TitelText`, `TitelBildID`, `TitelBildSize`, `Titelart`, `TitelNr`, `ZusWerte`, `TitelGUID`, `KzMobilEdit`, `TitelStatusAbarbeitung`) VALUES (@Nr, @ParentID, @TitelNrInt, @TitelBez, @TitelText, @TitelBildID, @TitelBildSize, @Titelart, @TitelNr, @ZusWerte, @TitelGUID, @KzMobilEdit, @TitelStatusAbarbeitung)"
                    Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        ' AddWithValue derives each database type from the .NET value: Integer,
                        ' Double, String or Boolean. c_left is applied with the same lengths as on
                        ' the Access side.
                        cmd.Parameters.AddWithValue("@Nr", Nr)
                        cmd.Parameters.AddWithValue("@ParentID", ParentID)
                        cmd.Parameters.AddWithValue("@TitelNrInt", TitelNrInt)
                        cmd.Parameters.AddWithValue("@TitelBez", c_left(TitelBez, 255))
                        cmd.Parameters.AddWithValue("@TitelText", TitelText)
                        cmd.Parameters.AddWithValue("@TitelBildID", TitelBildID)
                        cmd.Parameters.AddWithValue("@TitelBildSize", TitelBildSize)
                        cmd.Parameters.AddWithValue("@Titelart", c_left(Titelart, 10))
                        cmd.Parameters.AddWithValue("@TitelNr", c_left(TitelNr, 20))
                        cmd.Parameters.AddWithValue("@ZusWerte", ZusWerte)
                        cmd.Parameters.AddWithValue("@TitelGUID", c_left(TitelGUID, 36))
                        cmd.Parameters.AddWithValue("@KzMobilEdit", KzMobilEdit)
                        cmd.Parameters.AddWithValue("@TitelStatusAbarbeitung", c_left(TitelStatusAbarbeitung, 50))
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            isOk = True
                        Catch ex As Exception
                            If (conn.State <> 0) Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function

    ''' <summary>
    ''' Writes the current properties into the row whose TiteliD equals the property. The result is
    ''' the branch's isOk, or False if the choice itself fails.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.Update "
        Dim isOk As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                isOk = UpdateMySQL()
            Else
                isOk = UpdateAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function
    ''' <summary>
    ''' Public, so it can be called without the dispatch in Update. In that case it always takes the
    ''' OleDb connection, whatever IsMySQL says.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.Update "
        Dim isOk As Boolean = False
        Try
            Dim conn As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB
            If Not (IsNothing(conn)) Then
                Using conn
                    Dim sSQL As String = "UPDATE " & TableName
                    ' Fourteen placeholders. TiteliD is set to the same value the WHERE clause
                    ' looks for, so the key of the row does not change.
                    sSQL = sSQL & " SET  [TiteliD] = ?, [Nr] = ?, [ParentID] = ?, [TitelNrInt] = ?, [TitelBez] = ?, [TitelText] = ?, [TitelBildID] = ?, [TitelBildSize] = ?, [Titelart] = ?, [TitelNr] = ?, [ZusWerte] = ?, [TitelGUID] = ?, [KzMobilEdit] = ?, [TitelStatusAbarbeitung] = ? "
                    ' The key is appended as a literal, e.g. a TiteliD of 42 gives " WHERE TiteliD
                    ' = 42". This literal is not a parameter, so it does not count toward the
                    ' positional "?" list.
                    sSQL = sSQL & " WHERE TiteliD = " & TiteliD
                    Using cmd = New System.Data.OleDb.OleDbCommand(sSQL, conn)
                        ' Fills the first "?" ([TiteliD]). The remaining thirteen Add calls must
                        ' follow the SET list in the same order.
                        cmd.Parameters.Add("@TiteliD", OleDb.OleDbType.Integer).Value = TiteliD
                        cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Nr
                        cmd.Parameters.Add("@ParentID", OleDb.OleDbType.Integer).Value = ParentID
                        cmd.Parameters.Add("@TitelNrInt", OleDb.OleDbType.Double).Value = TitelNrInt
                        cmd.Parameters.Add("@TitelBez", OleDb.OleDbType.VarChar).Value = c_left(TitelBez, 255)
                        cmd.Parameters.Add("@TitelText", OleDb.OleDbType.LongVarChar).Value = TitelText
                        cmd.Parameters.Add("@TitelBildID", OleDb.OleDbType.Integer).Value = TitelBildID
                        cmd.Parameters.Add("@TitelBildSize", OleDb.OleDbType.Double).Value = TitelBildSize
                        cmd.Parameters.Add("@Titelart", OleDb.OleDbType.VarChar).Value = c_left(Titelart, 10)
                        cmd.Parameters.Add("@TitelNr", OleDb.OleDbType.VarChar).Value = c_left(TitelNr, 20)
                        cmd.Parameters.Add("@ZusWerte", OleDb.OleDbType.LongVarChar).Value = ZusWerte
                        cmd.Parameters.Add("@TitelGUID", OleDb.OleDbType.VarChar).Value = c_left(TitelGUID, 36)
                        cmd.Parameters.Add("@KzMobilEdit", OleDb.OleDbType.Boolean).Value = KzMobilEdit
                        cmd.Parameters.Add("@TitelStatusAbarbeitung", OleDb.OleDbType.VarChar).Value = c_left(TitelStatusAbarbeitung, 50)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' The number of affected rows is not checked, so an update for a
                            ' TiteliD that has no row still returns True.
                            isOk = True
                        Catch ex As Exception
                            If (conn.State <> 0) Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function
    Private Function UpdateMySQL() As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.Update "
        Dim isOk As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
            If Not (IsNothing(conn)) Then
                Using conn
                    Dim sSQL As String = "UPDATE " & TableName
                    ' Same fourteen columns as the Access update, with named parameters. The WHERE
                    ' literal is built from TiteliD in the same way.
                    sSQL = sSQL & " SET  `TiteliD`=@TiteliD, `Nr`=@Nr, `ParentID`=@ParentID, `TitelNrInt`=@TitelNrInt, `TitelBez`=@TitelBez, `TitelText`=@TitelText, `TitelBildID`=@TitelBildID, `TitelBildSize`=@TitelBildSize, `Titelart`=@Titelart, `TitelNr`=@TitelNr, `ZusWerte`=@ZusWerte, `TitelGUID`=@TitelGUID, `KzMobilEdit`=@KzMobilEdit, `TitelStatusAbarbeitung`=@TitelStatusAbarbeitung "
                    sSQL = sSQL & " WHERE TiteliD = " & TiteliD
                    Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        ' Named binding makes the order of these calls free, but each name must
                        ' appear in the SET text above.
                        cmd.Parameters.AddWithValue("@TiteliD", TiteliD)
                        cmd.Parameters.AddWithValue("@Nr", Nr)
                        cmd.Parameters.AddWithValue("@ParentID", ParentID)
                        cmd.Parameters.AddWithValue("@TitelNrInt", TitelNrInt)
                        cmd.Parameters.AddWithValue("@TitelBez", c_left(TitelBez, 255))
                        cmd.Parameters.AddWithValue("@TitelText", TitelText)
                        cmd.Parameters.AddWithValue("@TitelBildID", TitelBildID)
                        cmd.Parameters.AddWithValue("@TitelBildSize", TitelBildSize)
                        cmd.Parameters.AddWithValue("@Titelart", c_left(Titelart, 10))
                        cmd.Parameters.AddWithValue("@TitelNr", c_left(TitelNr, 20))
                        cmd.Parameters.AddWithValue("@ZusWerte", ZusWerte)
                        cmd.Parameters.AddWithValue("@TitelGUID", c_left(TitelGUID, 36))
                        cmd.Parameters.AddWithValue("@KzMobilEdit", KzMobilEdit)
                        cmd.Parameters.AddWithValue("@TitelStatusAbarbeitung", c_left(TitelStatusAbarbeitung, 50))
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' As in the Access path, True means only that the statement ran, not
                            ' that a row was changed.
                            isOk = True
                        Catch ex As Exception
                            If (conn.State <> 0) Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function

    ''' <summary>
    ''' Removes every row matching the filter, so a filter that does not hit exactly one row deletes
    ''' several rows or none.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.DeleteByFilter "
        Dim isOk As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                isOk = DeleteByFilterMySQL(sFilter)
            Else
                isOk = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function

    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.DeleteByFilterMySQL "
        Dim isOk As Boolean = False
        Try
            Dim conn As System.Data.OleDb.OleDbConnection = dbBeleg.getConnOleDB
            If Not (IsNothing(conn)) Then
                Using conn
                    ' sFilter is appended unchanged, with no "*" to "%" step as in the reads. An
                    ' empty filter leaves a bare "where" that the database rejects, so the error
                    ' goes to msgError and the result is False.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd = New System.Data.OleDb.OleDbCommand(sSQL, conn)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' True even when no row matched the filter.
                            isOk = True
                        Catch ex As Exception
                            If (conn.State <> 0) Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sSub As String = "Function Tab_AuftragTitel.DeleteByFilterAccess "
        Dim isOk As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
            If Not (IsNothing(conn)) Then
                Using conn
                    ' Same statement for MySQL. An empty filter fails here the same way, and True
                    ' likewise means only that the statement ran.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd = New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            isOk = True
                        Catch ex As Exception
                            ' Closes only a connection that is not in the Closed state, then
                            ' reports the error. isOk stays False.
                            If (conn.State <> 0) Then conn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return isOk
    End Function
End Class
