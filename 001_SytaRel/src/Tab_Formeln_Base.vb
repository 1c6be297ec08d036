Option Compare Text

''' <summary>
''' Base class for one record of a formula table, where ID is the key. Its properties mirror the
''' columns one to one. Each public operation (ReadByFilter, Insert, Update, DeleteByFilter) checks
''' dbMaterial.IsMySQL and hands off to an OleDb or a MySQL variant. Both variants build the same
''' statement shape, so a column change must be made in both.
''' </summary>
Public MustInherit Class Tab_Formeln_Base
    ''' <summary>
    ''' Passed to modDB.DB_Check_Init by both constructors. It has its initializer value "MATERIAL"
    ''' there, because property initializers run before the constructor body.
    ''' </summary>
    Public Property DBGrp As String = "MATERIAL"
    ''' <summary>
    ''' Concatenated unquoted into every SELECT, INSERT, UPDATE and DELETE built here, so changing
    ''' it redirects all of those statements to another table.
    ''' </summary>
    Public Property TableName As String = "Formeln"

    ''' <summary>
    ''' Set to True at the start of each read and back to False only when a row was loaded. After a
    ''' failed read, the other properties keep whatever values they had before.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Key column: Insert writes it explicitly, Update and the ID constructor put it into the WHERE
    ''' clause, and a successful read overwrites it with the value from the row.
    ''' </summary>
    Public Property ID As Integer = 0
    ''' <summary>
    ''' Text properties (Formelname to NameD, plus EPMulti) are loaded with col_Str and, on Insert
    ''' and Update, bound after passing through c_left with a limit of 50.
    ''' </summary>
    Public Property Formelname As String = ""
    Public Property Formel As String = ""
    Public Property NameA As String = ""
    Public Property NameB As String = ""
    Public Property NameC As String = ""
    Public Property NameD As String = ""
    ''' <summary>
    ''' Integer properties (Nachkommastellen, the NK and Len groups) are loaded with col_int and
    ''' bound as integer parameters; they default to 0 when nothing has been read.
    ''' </summary>
    Public Property Nachkommastellen As Integer = 0
    Public Property EPMulti As String = ""
    Public Property NKA As Integer = 0
    Public Property NKB As Integer = 0
    Public Property NKC As Integer = 0
    Public Property NKD As Integer = 0
    Public Property LenA As Integer = 0
    Public Property LenB As Integer = 0
    Public Property LenC As Integer = 0
    Public Property LenD As Integer = 0

    ''' <summary>
    ''' Only runs the database check for DBGrp and leaves every property at its default, ready to be
    ''' filled and passed to Insert.
    ''' </summary>
    Public Sub New()
        modDB.DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row with the given ID right away. Check NoMatch afterwards, because a constructor
    ''' cannot return the success flag. The read happens inside the base constructor, so it
    ''' completes before any derived-class initializer or constructor body runs.
    ''' </summary>
    Sub New(ByVal _ID As Integer)
        Dim strFunctionName As String = "Sub Tab_Formeln_Base.new "
        Try
            modDB.DB_Check_Init(DBGrp)
            ' ID is set before the read, so if no row matches, ID still holds the requested value
            ' while NoMatch is True.
            ID = _ID
            Dim sFilter As String = "ID = " & ID
            ReadByFilter(sFilter)
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads this object from the row with the given ID, for example Read(12) builds the filter
    ''' "ID = 12". It returns True only if a row was found.
    ''' </summary>
    Public Function Read(ByVal _ID As Integer) As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.Read "
        Try
            ID = _ID
            Dim sFilter As String = "ID = " & ID
            ReadByFilter(sFilter)
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        ' The result comes from NoMatch, not from ReadByFilter's return value. Both give the same
        ' answer because ReadByFilter also returns Not NoMatch.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter and sOrderBy are raw SQL fragments appended after WHERE and ORDER BY, so they must
    ''' be written in the dialect of the active database. An empty filter reads the whole table and
    ''' keeps the first row returned.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.ReadByFilter " & sFilter
        Try
            ' The backend is chosen again on every call, so switching dbMaterial between MySQL and
            ' Access takes effect with the next operation.
            If (dbMaterial.IsMySQL = True) Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else 'Access
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        ' If an exception escapes the variant, NoMatch still holds True from the variant's first
        ' step, so the call returns False.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' OleDb read path: it builds a SELECT, opens the connection from dbMaterial.getConnOleDB and
    ''' copies the first returned row into the properties.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.ReadByFilterAccess " & sFilter
        Try
            ' Reset first, so a missing connection, an empty result or an exception all leave
            ' NoMatch True.
            NoMatch = True
            Dim conn = dbMaterial.getConnOleDB
            If IsNothing(conn) = False Then
                ' The Using block disposes the connection when the block ends, even if the read
                ' throws.
                Using conn
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    ' Len returns 0 for an empty or Nothing string, and the If treats 0 as False.
                    ' For example, "" adds no WHERE clause, while "ID = 5" (length 6) adds " WHERE
                    ' ID = 5".
                    If Len(sFilter) Then
                        ' Every asterisk in the filter becomes a percent sign, so "Formelname LIKE
                        ' 'Ab*'" is sent as "Formelname LIKE 'Ab%'". Any other asterisk in the
                        ' filter text is changed the same way.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL += " WHERE " & sFilter
                    End If
                    ' Only matters when several rows match: the sort order decides which row is
                    ' first and therefore which one is loaded.
                    If Len(sOrderBy) Then
                        sSQL += " ORDER BY " & sOrderBy
                    End If
                    Using command As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            ' The connection is opened here and not earlier, so a failure to open
                            ' is caught by the inner handler and reported through msgError.
                            conn.Open()
                            Dim reader As OleDb.OleDbDataReader = command.ExecuteReader()
                            ' At most one row is read: the loop body runs once and leaves with
                            ' Exit Do, so any further matching rows are ignored.
                            Do While reader.Read()
                                ID = col_int(reader, "ID")
                                Formelname = col_Str(reader, "Formelname", 0)
                                Formel = col_Str(reader, "Formel", 0)
                                NameA = col_Str(reader, "NameA", 0)
                                NameB = col_Str(reader, "NameB", 0)
                                NameC = col_Str(reader, "NameC", 0)
                                NameD = col_Str(reader, "NameD", 0)
                                Nachkommastellen = col_int(reader, "Nachkommastellen")
                                EPMulti = col_Str(reader, "EPMulti", 0)
                                NKA = col_int(reader, "NKA")
                                NKB = col_int(reader, "NKB")
                                NKC = col_int(reader, "NKC")
                                NKD = col_int(reader, "NKD")
                                LenA = col_int(reader, "LenA")
                                LenB = col_int(reader, "LenB")
                                LenC = col_int(reader, "LenC")
                                LenD = col_int(reader, "LenD")
                                ' NoMatch is cleared only after all columns have been copied. If
                                ' col_int or col_Str throws partway through, NoMatch stays True
                                ' even though some properties have already changed.
                                NoMatch = False
                                Exit Do
                            Loop
                            ' Reached only on success. If something throws, the Using block that
                            ' ends the connection's scope disposes it instead.
                            conn.Close()
                        Catch ex As Exception
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' MySQL read path, the same as ReadByFilterAccess but with the connection from
    ''' dbMaterial.getConnMySQL and MySqlClient types. The asterisk replacement and the
    ''' first-row-only rule apply here too.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.Read "
        Try
            ' Reset so that any early exit reports no match.
            NoMatch = True
            Dim conn = dbMaterial.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL += " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL += " ORDER BY " & sOrderBy
                    End If
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = command.ExecuteReader()
                            ' Loads only the first row, in the same order as the Access path. Keep
                            ' the column list in step with it.
                            Do While reader.Read()
                                ID = col_int(reader, "ID")
                                Formelname = col_Str(reader, "Formelname", 0)
                                Formel = col_Str(reader, "Formel", 0)
                                NameA = col_Str(reader, "NameA", 0)
                                NameB = col_Str(reader, "NameB", 0)
                                NameC = col_Str(reader, "NameC", 0)
                                NameD = col_Str(reader, "NameD", 0)
                                Nachkommastellen = col_int(reader, "Nachkommastellen")
                                EPMulti = col_Str(reader, "EPMulti", 0)
                                NKA = col_int(reader, "NKA")
                                NKB = col_int(reader, "NKB")
                                NKC = col_int(reader, "NKC")
                                NKD = col_int(reader, "NKD")
                                LenA = col_int(reader, "LenA")
                                LenB = col_int(reader, "LenB")
                                LenC = col_int(reader, "LenC")
                                LenD = col_int(reader, "LenD")
                                NoMatch = False
                                Exit Do
                            Loop
                            conn.Close()
                        Catch ex As Exception
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Writes the current property values as a new row on the active backend. It returns True only
    ''' when the chosen variant ran its statement without an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.Insert "
        Dim ret As Boolean = False
        Try
            If (dbMaterial.IsMySQL = True) Then
                ret = InsertMySQL()
            Else 'Access
                ret = InsertAccess()
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' OleDb insert: every column, including ID, is bound as a parameter. The caller must therefore
    ''' set ID before the call.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.InsertAccess "
        Dim Ret As Boolean = False
        Try
            Dim conn = dbMaterial.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn
                    ' ID is listed as a column, so the value comes from the ID property. Two
                    ' inserts with the same ID try to create the same key.
                    Dim sSQL As String = "INSERT INTO " & TableName & " " &
                        "([ID], [Formelname], [Formel], [NameA], [NameB], [NameC], [NameD], [Nachkommastellen], [EPMulti], [NKA], [NKB], [NKC], [NKD], [LenA], [LenB], [LenC], [LenD]) " &
                        "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using command As New OleDb.OleDbCommand(sSQL, conn)
                        ' OleDb binds ? placeholders by position, not by name. The order of these
                        ' Add calls must match the column list exactly, and the "@" names serve
                        ' only as labels.
                        command.Parameters.Add("@ID", OleDb.OleDbType.Integer).Value = ID
                        command.Parameters.Add("@Formelname", OleDb.OleDbType.VarChar).Value = c_left(Formelname, 50)
                        command.Parameters.Add("@Formel", OleDb.OleDbType.VarChar).Value = c_left(Formel, 50)
                        command.Parameters.Add("@NameA", OleDb.OleDbType.VarChar).Value = c_left(NameA, 50)
                        command.Parameters.Add("@NameB", OleDb.OleDbType.VarChar).Value = c_left(NameB, 50)
                        command.Parameters.Add("@NameC", OleDb.OleDbType.VarChar).Value = c_left(NameC, 50)
                        command.Parameters.Add("@NameD", OleDb.OleDbType.VarChar).Value = c_left(NameD, 50)
                        command.Parameters.Add("@Nachkommastellen", OleDb.OleDbType.Integer).Value = Nachkommastellen
                        command.Parameters.Add("@EPMulti", OleDb.OleDbType.VarChar).Value = c_left(EPMulti, 50)
                        command.Parameters.Add("@NKA", OleDb.OleDbType.Integer).Value = NKA
                        command.Parameters.Add("@NKB", OleDb.OleDbType.Integer).Value = NKB
                        command.Parameters.Add("@NKC", OleDb.OleDbType.Integer).Value = NKC
                        command.Parameters.Add("@NKD", OleDb.OleDbType.Integer).Value = NKD
                        command.Parameters.Add("@LenA", OleDb.OleDbType.Integer).Value = LenA
                        command.Parameters.Add("@LenB", OleDb.OleDbType.Integer).Value = LenB
                        command.Parameters.Add("@LenC", OleDb.OleDbType.Integer).Value = LenC
                        command.Parameters.Add("@LenD", OleDb.OleDbType.Integer).Value = LenD
                        Try
                            conn.Open()
                            ' ExecuteScalar runs the INSERT, and its result is discarded. Ret
                            ' becomes True when no exception occurred, which does not prove that
                            ' any row was written.
                            command.ExecuteScalar()
                            conn.Close()
                            Ret = True
                        Catch ex As Exception
                            ' State is a ConnectionState enum in which Closed is 0. Used as a
                            ' Boolean, it closes the connection whenever it is in any other state.
                            If (conn.State) Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' MySQL insert with the same columns as InsertAccess. Here the parameters are matched by name,
    ''' so the order of AddWithValue calls does not affect binding.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.InsertMySQL "
        Dim Ret As Boolean = False
        Try
            Dim conn = dbMaterial.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    Dim sSQL As String = "INSERT INTO " & TableName & " " &
                        "(`ID`, `Formelname`, `Formel`, `NameA`, `NameB`, `NameC`, `NameD`, `Nachkommastellen`, `EPMulti`, `NKA`, `NKB`, `NKC`, `NKD`, `LenA`, `LenB`, `LenC`, `LenD`) " &
                        "VALUES (@ID, @Formelname, @Formel, @NameA, @NameB, @NameC, @NameD, @Nachkommastellen, @EPMulti, @NKA, @NKB, @NKC, @NKD, @LenA, @LenB, @LenC, @LenD)"
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        ' AddWithValue derives each parameter type from the value's type: Integer
                        ' for the integer properties and String for the c_left results.
                        command.Parameters.AddWithValue("@ID", ID)
                        command.Parameters.AddWithValue("@Formelname", c_left(Formelname, 50))
                        command.Parameters.AddWithValue("@Formel", c_left(Formel, 50))
                        command.Parameters.AddWithValue("@NameA", c_left(NameA, 50))
                        command.Parameters.AddWithValue("@NameB", c_left(NameB, 50))
                        command.Parameters.AddWithValue("@NameC", c_left(NameC, 50))
                        command.Parameters.AddWithValue("@NameD", c_left(NameD, 50))
                        command.Parameters.AddWithValue("@Nachkommastellen", Nachkommastellen)
                        command.Parameters.AddWithValue("@EPMulti", c_left(EPMulti, 50))
                        command.Parameters.AddWithValue("@NKA", NKA)
                        command.Parameters.AddWithValue("@NKB", NKB)
                        command.Parameters.AddWithValue("@NKC", NKC)
                        command.Parameters.AddWithValue("@NKD", NKD)
                        command.Parameters.AddWithValue("@LenA", LenA)
                        command.Parameters.AddWithValue("@LenB", LenB)
                        command.Parameters.AddWithValue("@LenC", LenC)
                        command.Parameters.AddWithValue("@LenD", LenD)
                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            Ret = True
                        Catch ex As Exception
                            If (conn.State) Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Saves the properties back to the row whose key equals ID, on the active backend. The result
    ''' is True when no exception occurred.
    ''' </summary>
    Public Function Update() As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.Update "
        Dim ret As Boolean = False
        Try
            If (dbMaterial.IsMySQL = True) Then
                ret = UpdateMySQL()
            Else 'Access
                ret = UpdateAccess()
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' OleDb update: every column except ID is set from the properties, and the row is picked by
    ''' the current ID.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.Update "
        Dim Ret As Boolean = False
        Try
            Dim conn = dbMaterial.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn
                    ' ID is an Integer, so concatenation only adds digits. For ID = 7 the
                    ' statement ends with " WHERE ID = 7". If no row has that ID, nothing changes
                    ' and the method still returns True.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " &
                    " [Formelname] = ?, [Formel] = ?, [NameA] = ?, [NameB] = ?, [NameC] = ?, [NameD] = ?, [Nachkommastellen] = ?, [EPMulti] = ?, [NKA] = ?, [NKB] = ?, [NKC] = ?, [NKD] = ?, [LenA] = ?, [LenB] = ?, [LenC] = ?, [LenD] = ? " &
                    " WHERE ID = " & ID

                    Using command As New OleDb.OleDbCommand(sSQL, conn)

                        ' These positional parameters must follow the order of the ? marks in the
                        ' SET list exactly. There is no ID parameter because ID is already in the
                        ' SQL text.
                        command.Parameters.Add("@Formelname", OleDb.OleDbType.VarChar).Value = c_left(Formelname, 50)
                        command.Parameters.Add("@Formel", OleDb.OleDbType.VarChar).Value = c_left(Formel, 50)
                        command.Parameters.Add("@NameA", OleDb.OleDbType.VarChar).Value = c_left(NameA, 50)
                        command.Parameters.Add("@NameB", OleDb.OleDbType.VarChar).Value = c_left(NameB, 50)
                        command.Parameters.Add("@NameC", OleDb.OleDbType.VarChar).Value = c_left(NameC, 50)
                        command.Parameters.Add("@NameD", OleDb.OleDbType.VarChar).Value = c_left(NameD, 50)
                        command.Parameters.Add("@Nachkommastellen", OleDb.OleDbType.Integer).Value = Nachkommastellen
                        command.Parameters.Add("@EPMulti", OleDb.OleDbType.VarChar).Value = c_left(EPMulti, 50)
                        command.Parameters.Add("@NKA", OleDb.OleDbType.Integer).Value = NKA
                        command.Parameters.Add("@NKB", OleDb.OleDbType.Integer).Value = NKB
                        command.Parameters.Add("@NKC", OleDb.OleDbType.Integer).Value = NKC
                        command.Parameters.Add("@NKD", OleDb.OleDbType.Integer).Value = NKD
                        command.Parameters.Add("@LenA", OleDb.OleDbType.Integer).Value = LenA
                        command.Parameters.Add("@LenB", OleDb.OleDbType.Integer).Value = LenB
                        command.Parameters.Add("@LenC", OleDb.OleDbType.Integer).Value = LenC
                        command.Parameters.Add("@LenD", OleDb.OleDbType.Integer).Value = LenD

                        Try
                            conn.Open()
                            ' Errors such as a missing column or a type mismatch land in the inner
                            ' Catch. There the connection is closed, the error is reported and Ret
                            ' stays False.
                            command.ExecuteScalar()
                            conn.Close()
                            Ret = True
                        Catch ex As Exception
                            If (conn.State) Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' MySQL update matching UpdateAccess. Named placeholders bind by name, and the WHERE clause
    ''' again takes ID from the property.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.Update "
        Dim Ret As Boolean = False
        Try
            Dim conn = dbMaterial.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    ' Each column is named in backticks and paired with a parameter of the same
                    ' name, so a column added here needs a matching AddWithValue below.
                    Dim sSQL As String = "UPDATE " & TableName & " SET " &
                    " `Formelname`=@Formelname, `Formel`=@Formel, `NameA`=@NameA, `NameB`=@NameB, `NameC`=@NameC, `NameD`=@NameD, `Nachkommastellen`=@Nachkommastellen, `EPMulti`=@EPMulti, `NKA`=@NKA, `NKB`=@NKB, `NKC`=@NKC, `NKD`=@NKD, `LenA`=@LenA, `LenB`=@LenB, `LenC`=@LenC, `LenD`=@LenD " &
                    " WHERE ID = " & ID

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)

                        ' Parameter names must match the @ names in the SET list. A name missing
                        ' from this list would leave its placeholder unbound when the statement
                        ' executes.
                        command.Parameters.AddWithValue("@Formelname", c_left(Formelname, 50))
                        command.Parameters.AddWithValue("@Formel", c_left(Formel, 50))
                        command.Parameters.AddWithValue("@NameA", c_left(NameA, 50))
                        command.Parameters.AddWithValue("@NameB", c_left(NameB, 50))
                        command.Parameters.AddWithValue("@NameC", c_left(NameC, 50))
                        command.Parameters.AddWithValue("@NameD", c_left(NameD, 50))
                        command.Parameters.AddWithValue("@Nachkommastellen", Nachkommastellen)
                        command.Parameters.AddWithValue("@EPMulti", c_left(EPMulti, 50))
                        command.Parameters.AddWithValue("@NKA", NKA)
                        command.Parameters.AddWithValue("@NKB", NKB)
                        command.Parameters.AddWithValue("@NKC", NKC)
                        command.Parameters.AddWithValue("@NKD", NKD)
                        command.Parameters.AddWithValue("@LenA", LenA)
                        command.Parameters.AddWithValue("@LenB", LenB)
                        command.Parameters.AddWithValue("@LenC", LenC)
                        command.Parameters.AddWithValue("@LenD", LenD)

                        Try
                            conn.Open()
                            command.ExecuteScalar()
                            conn.Close()
                            Ret = True
                        Catch ex As Exception
                            If (conn.State) Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' Deletes every row that matches a raw SQL condition on the active backend. The condition is
    ''' used as given, without the asterisk replacement that the read path applies.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.DeleteByFilter "
        Dim Ret As Boolean = False
        Try
            If (dbMaterial.IsMySQL = True) Then
                ' The return value is True when the chosen variant ran without an exception,
                ' whether or not any row matched.
                Ret = DeleteByFilterMySQL(sFilter)
            Else 'Access
                Ret = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' OleDb delete: the condition is appended directly after WHERE.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.DeleteByFilterMySQL "
        Dim Ret As Boolean = False
        Try
            Dim conn = dbMaterial.getConnOleDB
            If IsNothing(conn) = False Then
                Using conn
                    ' An empty sFilter leaves a bare WHERE. The statement then fails, the inner
                    ' Catch reports the error and the method returns False, so nothing is deleted.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using command As New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            ' ExecuteScalar only runs the DELETE here. The number of affected rows
                            ' is not read.
                            command.ExecuteScalar()
                            conn.Close()
                            Ret = True
                        Catch ex As Exception
                            If (conn.State) Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' MySQL delete, built the same way as DeleteByFilterAccess with a MySqlCommand on the
    ''' connection from getConnMySQL.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim strFunctionName As String = "Function Tab_Formeln_Base.DeleteByFilterAccess "
        Dim Ret As Boolean = False
        Try
            Dim conn = dbMaterial.getConnMySQL
            If IsNothing(conn) = False Then
                Using conn
                    ' The condition is concatenated unchanged, so it must be valid MySQL. For
                    ' example, "ID = 3" deletes the row with ID 3.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            ' The Using blocks around this call dispose the command and the
                            ' connection in both the success and the failure case.
                            command.ExecuteScalar()
                            conn.Close()
                            Ret = True
                        Catch ex As Exception
                            If (conn.State) Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Ret
    End Function
End Class
