''' <summary>
''' Holds one row of the PreislistePos table, keyed by Nr and IdentNr, and reads, inserts, updates
''' and deletes it on either an Access database through OleDb or a MySQL database, chosen by
''' dbMaterial.IsMySQL at each call. Read, ReadByFilter, Insert, Update and DeleteByFilter each hand
''' off to a backend-specific private twin that opens its own connection, runs one statement and
''' closes it. Reads copy the first matching row into the properties and clear NoMatch, while Insert
''' and Update send the current property values. Errors are reported through msgError and end in a
''' False return instead of an exception.
''' </summary>
Public MustInherit Class Tab_PreislistePos_Base
    ''' <summary>
    ''' Passed to modDB.DB_Check_Init by both constructors before any database access.
    ''' </summary>
    Public Property DBGrp As String = "MATERIAL"
    ''' <summary>
    ''' Concatenated into every SQL statement of this class, so changing it redirects all reads,
    ''' writes and deletes.
    ''' </summary>
    Public Property TableName As String = "PreislistePos"
    ''' <summary>
    ''' Set True at the start of each read and back to False only when a row is copied, so it stays
    ''' True when nothing matched, the connection was Nothing or the query failed.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Nr together with IdentNr forms the key that Read and Update put into their WHERE clauses.
    ''' </summary>
    Public Property Nr As Integer = 0
    Public Property IdentNr As String = ""

    ''' <summary>
    ''' Value columns written by Insert and Update; a read that finds nothing leaves them at their
    ''' previous values.
    ''' </summary>
    Public Property VK As Double = 0
    Public Property VKinclMwst As Double = 0
    Public Property SollAufschlag As Double = 0
    Public Property Grp As String = ""
    Public Property Referenz As Integer = 0
    Public Property Rabatt As Double = 0
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    ''' <summary>
    ''' Leaves all properties at their defaults and does not query the table; a later Read or
    ''' ReadByFilter fills them.
    ''' </summary>
    Sub New()
        modDB.DB_Check_Init(DBGrp)
    End Sub
    ''' <summary>
    ''' Performs the same lookup as Read, but because a constructor returns no result, a missing row
    ''' only shows afterwards through NoMatch.
    ''' </summary>
    Sub New(_Nr As Integer, _IdentNr As String)
        Dim Tag As String = "Sub Tab_PreislistePos_Base.new "
        Try
            modDB.DB_Check_Init(DBGrp)
            Nr = _Nr
            IdentNr = _IdentNr
            ' IdentNr is escaped by SqlText before going into the quoted literal; Nr is an Integer
            ' and is concatenated without quotes.
            Dim sFilter As String = "Nr = " & Nr & " and IdentNr = '" & SqlText(IdentNr) & "'"
            bExactKey = True
            ReadByFilter(sFilter)
            ' ReadByFilter catches its own errors, so this reset is reached even when the query
            ' fails, and later filtered reads get wildcard handling again.
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Escapes a value for use inside a single-quoted SQL literal: each ' becomes '', so O'Brien
    ''' becomes O''Brien. MySQL also treats a backslash as an escape character in string literals,
    ''' so only there each \ is doubled, turning A\B into A\\B; Access keeps backslashes literal.
    ''' </summary>
    Private Function SqlText(sValue As String) As String
        Dim sRet As String = Replace(sValue, "'", "''")
        If dbMaterial.IsMySQL Then
            sRet = Replace(sRet, "\", "\\")
        End If
        Return sRet
    End Function
    ''' <summary>
    ''' Loads the row with exactly this Nr and IdentNr and returns True when it was found. Nr and
    ''' IdentNr keep the requested values even when nothing matches, while the other properties keep
    ''' whatever they held before.
    ''' </summary>
    Public Function Read(_Nr As Integer, _IdentNr As String) As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.Read "
        Try
            Nr = _Nr
            IdentNr = _IdentNr
            Dim sFilter As String = "Nr = " & Nr & " and IdentNr = '" & SqlText(IdentNr) & "'"
            bExactKey = True
            ReadByFilter(sFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Builds SELECT * FROM the table with the caller's raw SQL filter and order, and copies only
    ''' the first returned row, so with several matches sOrderBy decides which one is loaded.
    ''' Outside an exact-key read each * becomes %, so "IdentNr like 'AB*'" is sent as "IdentNr like
    ''' 'AB%'".
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.ReadByFilter " & sFilter
        Try
            If dbMaterial.IsMySQL Then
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
    ''' Access branch of ReadByFilter over OleDb; its query text is built the same way as in the
    ''' MySQL branch.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.ReadByFilterAccess " & sFilter
        Try
            NoMatch = True
            Using myConn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
                ' When no connection is returned the query is skipped and the method returns
                ' False, because NoMatch is already True.
                If Not IsNothing(myConn) Then
                    Dim mySQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Replace with start 1 and count -1 swaps every *, not just the first one.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        mySQL = mySQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        mySQL = mySQL & " ORDER BY " & sOrderBy
                    End If

                    Using myCMD As New OleDb.OleDbCommand(mySQL, myConn)
                        Try
                            myConn.Open()
                            Dim myReader As OleDb.OleDbDataReader = myCMD.ExecuteReader
                            ' Runs at most once, since Exit While stops after the first row.
                            While myReader.Read()
                                Me.Nr = col_int(myReader, "Nr")
                                Me.IdentNr = col_Str(myReader, "IdentNr", 0)

                                Me.VK = col_dbl(myReader, "VK")
                                Me.VKinclMwst = col_dbl(myReader, "VKinclMwst")
                                Me.SollAufschlag = col_dbl(myReader, "SollAufschlag")
                                Me.Grp = col_Str(myReader, "Grp", 0)
                                Me.Referenz = col_int(myReader, "Referenz")
                                Me.Rabatt = col_dbl(myReader, "Rabatt")
                                ' The only place NoMatch is cleared, so it becomes False only when
                                ' a row was actually read.
                                Me.NoMatch = False
                                Exit While
                            End While

                            myConn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' MySQL twin of ReadByFilterAccess with the same filter handling, column mapping and first-row
    ''' rule.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.Read "
        Try
            NoMatch = True
            Using myConn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
                If Not IsNothing(myConn) Then
                    Dim mySQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        mySQL = mySQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then
                        mySQL = mySQL & " ORDER BY " & sOrderBy
                    End If
                    Using myCMD As New MySql.Data.MySqlClient.MySqlCommand(mySQL, myConn)
                        Try
                            myConn.Open()
                            Dim myReader As MySql.Data.MySqlClient.MySqlDataReader = myCMD.ExecuteReader
                            ' As in the Access branch, only the first row is copied.
                            While myReader.Read()
                                Me.Nr = col_int(myReader, "Nr")
                                Me.IdentNr = col_Str(myReader, "IdentNr", 0)

                                Me.VK = col_dbl(myReader, "VK")
                                Me.VKinclMwst = col_dbl(myReader, "VKinclMwst")
                                Me.SollAufschlag = col_dbl(myReader, "SollAufschlag")
                                Me.Grp = col_Str(myReader, "Grp", 0)
                                Me.Referenz = col_int(myReader, "Referenz")
                                Me.Rabatt = col_dbl(myReader, "Rabatt")
                                Me.NoMatch = False
                                Exit While
                            End While

                            myConn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Adds a new row from the current property values and returns True when the statement ran
    ''' without an exception; any database error is reported by msgError and gives False.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.Insert "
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
    Private Function InsertAccess() As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.InsertAccess "
        Dim bRet As Boolean = False
        Try
            Using myConn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
                If Not IsNothing(myConn) Then
                    ' OleDb binds ? placeholders by position, not by name, so the Parameters.Add
                    ' calls below must stay in the same order as this column list.
                    Dim mySQL As String = "INSERT INTO " & TableName & " ([Nr], [IdentNr], [VK], [VKinclMwst], [SollAufschlag], [Grp], [Referenz], [Rabatt]) VALUES (?, ?, ?, ?, ?, ?, ?, ?)"
                    Using myCMD As New OleDb.OleDbCommand(mySQL, myConn)
                        myCMD.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Nr
                        ' IdentNr and Grp are passed through c_left with length 20 before being
                        ' stored.
                        myCMD.Parameters.Add("@IdentNr", OleDb.OleDbType.VarChar).Value = c_left(IdentNr, 20)

                        myCMD.Parameters.Add("@VK", OleDb.OleDbType.Double).Value = VK
                        myCMD.Parameters.Add("@VKinclMwst", OleDb.OleDbType.Double).Value = VKinclMwst
                        myCMD.Parameters.Add("@SollAufschlag", OleDb.OleDbType.Double).Value = SollAufschlag
                        myCMD.Parameters.Add("@Grp", OleDb.OleDbType.VarChar).Value = c_left(Grp, 20)
                        myCMD.Parameters.Add("@Referenz", OleDb.OleDbType.Integer).Value = Referenz
                        myCMD.Parameters.Add("@Rabatt", OleDb.OleDbType.Double).Value = Rabatt
                        Try
                            myConn.Open()
                            ' ExecuteScalar only runs the statement here; its return value is
                            ' ignored.
                            myCMD.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch ex As Exception
                            ' The ConnectionState value converts to Boolean: Closed is 0 and so
                            ' False, and any other state closes the connection before the error is
                            ' reported.
                            If myConn.State Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' MySQL twin of InsertAccess; here parameters are bound by their @ names, so their order does
    ''' not matter.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.InsertMySQL "
        Dim bRet As Boolean = False
        Try
            Using myConn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
                If Not IsNothing(myConn) Then
                    Dim mySQL As String = "INSERT INTO " & TableName & " (`Nr`, `IdentNr`, `VK`, `VKinclMwst`, `SollAufschlag`, `Grp`, `Referenz`, `Rabatt`) VALUES (@Nr, @IdentNr, @VK, @VKinclMwst, @SollAufschlag, @Grp, @Referenz, @Rabatt)"
                    Using myCMD As New MySql.Data.MySqlClient.MySqlCommand(mySQL, myConn)

                        myCMD.Parameters.AddWithValue("@Nr", Nr)
                        myCMD.Parameters.AddWithValue("@IdentNr", c_left(IdentNr, 20))
                        myCMD.Parameters.AddWithValue("@VK", VK)
                        myCMD.Parameters.AddWithValue("@VKinclMwst", VKinclMwst)
                        myCMD.Parameters.AddWithValue("@SollAufschlag", SollAufschlag)
                        myCMD.Parameters.AddWithValue("@Grp", c_left(Grp, 20))
                        myCMD.Parameters.AddWithValue("@Referenz", Referenz)
                        myCMD.Parameters.AddWithValue("@Rabatt", Rabatt)
                        Try
                            myConn.Open()
                            myCMD.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If myConn.State Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Writes the six value columns of the row whose Nr and IdentNr equal the current properties.
    ''' The key columns appear only in the WHERE clause, so Update cannot change a row's key. True
    ''' means the statement ran without error, also when no row matched.
    ''' </summary>
    Public Function Update() As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.Update "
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
    Public Function UpdateAccess() As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.Update "
        Dim bRet As Boolean = False
        Try
            Using myConn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
                If Not IsNothing(myConn) Then
                    ' The eight ? are bound in order: six SET values, then Nr and IdentNr for the
                    ' WHERE clause, matching the Parameters.Add sequence below.
                    Dim mySQL As String = "UPDATE " & TableName & " SET  [VK] = ?, [VKinclMwst] = ?, [SollAufschlag] = ?, [Grp] = ?, [Referenz] = ?, [Rabatt] = ?  WHERE Nr = ? and IdentNr = ?"
                    Using myCMD As New OleDb.OleDbCommand(mySQL, myConn)
                        myCMD.Parameters.Add("@VK", OleDb.OleDbType.Double).Value = VK
                        myCMD.Parameters.Add("@VKinclMwst", OleDb.OleDbType.Double).Value = VKinclMwst
                        myCMD.Parameters.Add("@SollAufschlag", OleDb.OleDbType.Double).Value = SollAufschlag
                        myCMD.Parameters.Add("@Grp", OleDb.OleDbType.VarChar).Value = c_left(Grp, 20)
                        myCMD.Parameters.Add("@Referenz", OleDb.OleDbType.Integer).Value = Referenz
                        myCMD.Parameters.Add("@Rabatt", OleDb.OleDbType.Double).Value = Rabatt
                        myCMD.Parameters.Add("@WhereNr", OleDb.OleDbType.Integer).Value = Me.Nr
                        ' If turns a Nothing IdentNr into an empty string so the parameter always
                        ' carries a value.
                        myCMD.Parameters.Add("@WhereIdentNr", OleDb.OleDbType.VarChar).Value = If(Me.IdentNr, "")


                        Try
                            myConn.Open()
                            myCMD.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If myConn.State Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' MySQL twin of UpdateAccess with named parameters and the same WHERE on Nr and IdentNr.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.Update "
        Dim bRet As Boolean = False
        Try
            Using myConn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
                If Not IsNothing(myConn) Then
                    Dim mySQL As String = "UPDATE " & TableName & " SET  `VK`=@VK, `VKinclMwst`=@VKinclMwst, `SollAufschlag`=@SollAufschlag, `Grp`=@Grp, `Referenz`=@Referenz, `Rabatt`=@Rabatt  WHERE Nr = @WhereNr and IdentNr = @WhereIdentNr"
                    Using myCMD As New MySql.Data.MySqlClient.MySqlCommand(mySQL, myConn)

                        myCMD.Parameters.AddWithValue("@VK", VK)
                        myCMD.Parameters.AddWithValue("@VKinclMwst", VKinclMwst)
                        myCMD.Parameters.AddWithValue("@SollAufschlag", SollAufschlag)
                        myCMD.Parameters.AddWithValue("@Grp", c_left(Grp, 20))
                        myCMD.Parameters.AddWithValue("@Referenz", Referenz)
                        myCMD.Parameters.AddWithValue("@Rabatt", Rabatt)
                        myCMD.Parameters.AddWithValue("@WhereNr", Me.Nr)
                        myCMD.Parameters.AddWithValue("@WhereIdentNr", If(Me.IdentNr, ""))
                        Try
                            myConn.Open()
                            myCMD.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If myConn.State Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Deletes every row matching a raw SQL filter and returns True when the statement ran without
    ''' error, whatever number of rows it removed. Unlike ReadByFilter, * is not turned into %, and
    ''' the Nr and IdentNr properties are not used.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.DeleteByFilter "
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
        Dim Tag As String = "Function Tab_PreislistePos_Base.DeleteByFilterMySQL "
        Dim bRet As Boolean = False
        Try
            Using myConn As OleDb.OleDbConnection = dbMaterial.getConnOleDB
                If Not IsNothing(myConn) Then
                    ' An empty sFilter leaves the statement ending in where with no condition,
                    ' which the database rejects, so the call reports the error and returns False.
                    Dim mySQL As String = "Delete from " & TableName & " where " & sFilter

                    Using myCMD As New OleDb.OleDbCommand(mySQL, myConn)
                        Try
                            myConn.Open()
                            myCMD.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If myConn.State Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' MySQL twin of DeleteByFilterAccess; the filter text is sent unchanged.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim Tag As String = "Function Tab_PreislistePos_Base.DeleteByFilterAccess "
        Dim bRet As Boolean = False
        Try
            Using myConn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
                If Not IsNothing(myConn) Then
                    Dim mySQL As String = "Delete  from " & TableName & " where " & sFilter

                    Using myCMD As New MySql.Data.MySqlClient.MySqlCommand(mySQL, myConn)
                        Try
                            myConn.Open()
                            myCMD.ExecuteScalar()
                            myConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If myConn.State Then
                                myConn.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function
End Class
