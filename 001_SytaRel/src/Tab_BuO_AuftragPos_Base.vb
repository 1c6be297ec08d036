Option Compare Text
Imports MySql.Data.MySqlClient
''' <summary>
''' Abstract base that holds the columns of one row of the table named by TableName as properties.
''' The read methods fill these properties, and Insert and Update write them back. Each public
''' operation checks dbAuftrag.IsMySQL on every call and hands off to an OleDb twin or a MySQL twin.
''' Both twins build the same statement and bind the same values in the same way.
''' </summary>
Public MustInherit Class Tab_BuO_AuftragPos_Base

    ''' <summary>
    ''' DBGrp is passed to modDB.DB_Check_Init by both constructors. TableName is put into every
    ''' SELECT, INSERT, UPDATE and DELETE built below, so a subclass that changes it redirects all
    ''' of them.
    ''' </summary>
    Public Property DBGrp As String = "AUFTRAG"
    Public Property TableName As String = "BuO_AuftragPos"

    ''' <summary>
    ''' The read methods set this to True before querying and set it back to False only after a row
    ''' has been copied into the properties. Read and ReadByFilter return Not NoMatch. Because it
    ''' starts as False, an object that has never been read still reports a match.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' PosiD is the key used in the WHERE clause of Update and in the filter built by the
    ''' constructor and Read. It is not part of the INSERT column list, and it is not read back
    ''' after Insert.
    ''' </summary>
    Public Property PosiD As Integer = 0
    Public Property Nr As Integer = 0
    Public Property SchadenLfdNr As Integer = 0
    Public Property PosNrInt As Integer = 0
    Public Property PosNr As String = ""
    Public Property IdentNr As String = ""
    Public Property Text As String = ""
    Public Property TextSpeicher As String = ""
    Public Property VK As Double = 0.0
    Public Property PosVK As Double = 0.0
    Public Property pME As String = ""
    Public Property PE As Integer = 0
    Public Property VPE As Double = 0.0
    Public Property Menge As Double = 0.0
    Public Property PosAufschlag As Double = 0.0
    ''' <summary>
    ''' These defaults (0, 0.0 and "") are exactly what Insert writes for any property the caller
    ''' never sets.
    ''' </summary>
    Public Property posGUID As String = ""

    ''' <summary>
    ''' This constructor only prepares the database group and does not read anything, so every
    ''' property keeps its default until Read or ReadByFilter is called.
    ''' </summary>
    Public Sub New()
        modDB.DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' This constructor loads the row for the given key at once. Errors go to modSonst.msgError
    ''' instead of being thrown, so the caller has to check NoMatch to learn whether the row was
    ''' found.
    ''' </summary>
    Public Sub New(ByVal _PosiD As Integer)
        Dim strMethodeName As String = "Sub Tab_BuO_AuftragPos_Base.new "
        Try
            modDB.DB_Check_Init(DBGrp)
            Me.PosiD = _PosiD
            ' The integer is concatenated into the filter text. For example, 42 gives "PosiD =
            ' 42".
            Dim sFilter = "PosiD = " & PosiD
            ReadByFilter(sFilter)
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' PosiD is assigned before the query runs. When no row matches, PosiD keeps the requested
    ''' value while every other property keeps whatever it held before.
    ''' </summary>
    Public Function Read(ByVal _PosiD As Integer) As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.Read "
        Try
            Me.PosiD = _PosiD
            Dim sFilter = "PosiD = " & PosiD
            ReadByFilter(sFilter)
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        ' This returns True only when a row was actually copied. It returns False both when
        ' nothing matched and when the query failed, because NoMatch is already True before the
        ' query runs.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' The result of the chosen private reader is ignored. The outcome is taken from NoMatch, which
    ''' that reader has set.
    ''' </summary>
    Public Overloads Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.ReadByFilter " & sFilter
        Try
            If dbAuftrag.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' This opens a fresh OleDb connection from dbAuftrag.getConnOleDB. If that call returns
    ''' Nothing, the method skips everything, and NoMatch stays True, so the result is False.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.ReadByFilterAccess " & sFilter
        Try
            NoMatch = True
            Dim conn As OleDb.OleDbConnection = dbAuftrag.getConnOleDB
            If Not IsNothing(conn) Then
                ' The Using block disposes the connection even when an exception leaves the block
                ' before conn.Close runs.
                Using (conn)
                    Dim sSQL As String = "SELECT * FROM " & Me.TableName
                    ' Len returns a number, which VB treats as True when it is nonzero. An empty
                    ' filter therefore adds no WHERE clause, and the first row of the whole table
                    ' is loaded.
                    If Len(sFilter) Then
                        ' Every asterisk in the filter becomes "%", including any asterisk inside
                        ' a quoted literal. For example, "PosNr LIKE '1*'" becomes "PosNr LIKE
                        ' '1%'".
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    ' When several rows match, sOrderBy decides which one comes first, and only
                    ' that first row is kept.
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim dr As OleDb.OleDbDataReader = cmd.ExecuteReader
                            ' The loop body runs at most once. It copies the first row and then
                            ' leaves the loop through Exit While, so any further matching rows are
                            ' never looked at.
                            While dr.Read
                                ' Each column is fetched by name through the col_int, col_Str and
                                ' col_dbl helpers. A rename in the schema has to be made here and
                                ' in the MySQL reader as well.
                                Me.PosiD = col_int(dr, "PosiD")
                                Me.Nr = col_int(dr, "Nr")
                                Me.SchadenLfdNr = col_int(dr, "SchadenLfdNr")
                                Me.PosNrInt = col_int(dr, "PosNrInt")
                                Me.PosNr = col_Str(dr, "PosNr", 0)
                                Me.IdentNr = col_Str(dr, "IdentNr", 0)
                                Me.Text = col_Str(dr, "Text", 0)
                                Me.TextSpeicher = col_Str(dr, "TextSpeicher", 0)
                                Me.VK = col_dbl(dr, "VK")
                                Me.PosVK = col_dbl(dr, "PosVK")
                                Me.pME = col_Str(dr, "ME", 0)
                                Me.PE = col_int(dr, "PE")
                                Me.VPE = col_dbl(dr, "VPE")
                                Me.Menge = col_dbl(dr, "Menge")
                                Me.PosAufschlag = col_dbl(dr, "PosAufschlag")
                                Me.posGUID = col_Str(dr, "posGUID", 0)
                                ' NoMatch becomes False only after every property has been
                                ' assigned. If any column read throws, the flag stays True.
                                NoMatch = False
                                Exit While
                            End While
                            ' The connection is closed only on the success path. On an exception,
                            ' the catch below reports the error, and the Using block disposes the
                            ' connection.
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
    ''' This is the MySQL twin of ReadByFilterAccess. It builds the same SQL text, replaces
    ''' asterisks in the same way, keeps only the first row, and sets NoMatch in the same way.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.Read "
        Try
            NoMatch = True
            Dim conn As MySqlConnection = dbAuftrag.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim sSQL As String = "SELECT * FROM " & Me.TableName
                    ' As in the Access reader, a nonzero Len counts as True, so an empty filter
                    ' means the whole table is read.
                    If Len(sFilter) Then
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim dr As MySqlDataReader = cmd.ExecuteReader
                            ' Only the first row returned is copied into the properties, and Exit
                            ' While ends the loop right after it.
                            While dr.Read
                                Me.PosiD = col_int(dr, "PosiD")
                                Me.Nr = col_int(dr, "Nr")
                                Me.SchadenLfdNr = col_int(dr, "SchadenLfdNr")
                                Me.PosNrInt = col_int(dr, "PosNrInt")
                                Me.PosNr = col_Str(dr, "PosNr", 0)
                                Me.IdentNr = col_Str(dr, "IdentNr", 0)
                                Me.Text = col_Str(dr, "Text", 0)
                                Me.TextSpeicher = col_Str(dr, "TextSpeicher", 0)
                                Me.VK = col_dbl(dr, "VK")
                                Me.PosVK = col_dbl(dr, "PosVK")
                                Me.pME = col_Str(dr, "ME", 0)
                                Me.PE = col_int(dr, "PE")
                                Me.VPE = col_dbl(dr, "VPE")
                                Me.Menge = col_dbl(dr, "Menge")
                                Me.PosAufschlag = col_dbl(dr, "PosAufschlag")
                                Me.posGUID = col_Str(dr, "posGUID", 0)
                                NoMatch = False
                                Exit While
                            End While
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
    ''' This returns True when the INSERT ran without an exception, and False when it failed or no
    ''' connection was available. PosiD is neither written nor refreshed here, so it keeps its
    ''' previous value.
    ''' </summary>
    Public Overloads Function Insert() As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.Insert "
        Dim blnRet As Boolean = False
        Try
            If dbAuftrag.IsMySQL Then
                blnRet = InsertMySQL()
            Else
                blnRet = InsertAccess()
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function
    ''' <summary>
    ''' Writes the fifteen non-key properties as a new row through OleDb.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.InsertAccess "
        Dim blnRet As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbAuftrag.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    ' OleDb binds "?" placeholders by position, not by name. The fifteen
                    ' Parameters.Add calls below must therefore stay in the same order as the
                    ' fifteen columns listed here.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([Nr], [SchadenLfdNr], [PosNrInt], [PosNr], [IdentNr], [Text], [TextSpeicher], [VK], [PosVK], [ME], [PE], [VPE], [Menge], [PosAufschlag], [posGUID]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, conn)
                        cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Me.Nr
                        cmd.Parameters.Add("@SchadenLfdNr", OleDb.OleDbType.Integer).Value = Me.SchadenLfdNr
                        cmd.Parameters.Add("@PosNrInt", OleDb.OleDbType.Integer).Value = Me.PosNrInt
                        ' PosNr, IdentNr, pME and posGUID pass through c_left with 10, 20, 4 and
                        ' 36. Update uses the same numbers for the first three of these.
                        cmd.Parameters.Add("@PosNr", OleDb.OleDbType.VarChar).Value = c_left(Me.PosNr, 10)
                        cmd.Parameters.Add("@IdentNr", OleDb.OleDbType.VarChar).Value = c_left(Me.IdentNr, 20)
                        cmd.Parameters.Add("@Text", OleDb.OleDbType.VarChar).Value = Me.Text
                        cmd.Parameters.Add("@TextSpeicher", OleDb.OleDbType.VarChar).Value = Me.TextSpeicher
                        cmd.Parameters.Add("@VK", OleDb.OleDbType.Double).Value = Me.VK
                        cmd.Parameters.Add("@PosVK", OleDb.OleDbType.Double).Value = Me.PosVK
                        cmd.Parameters.Add("@pME", OleDb.OleDbType.VarChar).Value = c_left(Me.pME, 4)
                        cmd.Parameters.Add("@PE", OleDb.OleDbType.Integer).Value = Me.PE
                        cmd.Parameters.Add("@VPE", OleDb.OleDbType.Double).Value = Me.VPE
                        cmd.Parameters.Add("@Menge", OleDb.OleDbType.Double).Value = Me.Menge
                        cmd.Parameters.Add("@PosAufschlag", OleDb.OleDbType.Double).Value = Me.PosAufschlag
                        cmd.Parameters.Add("@posGUID", OleDb.OleDbType.VarChar).Value = c_left(Me.posGUID, 36)
                        Try
                            ' The connection is opened only after all parameters are bound, so any
                            ' exception while binding is caught by the outer handler and never
                            ' reaches the database.
                            conn.Open()

                            ' ExecuteScalar runs the INSERT, and its result is discarded. Success
                            ' is judged only by the absence of an exception.
                            cmd.ExecuteScalar()
                            conn.Close()
                            blnRet = True
                        Catch ex As Exception
                            ' The state check avoids calling Close on a connection that never
                            ' opened, for example when Open itself threw.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function
    ''' <summary>
    ''' This is the MySQL twin of InsertAccess, writing the same fifteen columns with the same
    ''' c_left lengths.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.InsertMySQL "
        Dim blnRet As Boolean = False
        Try
            Dim conn As MySqlConnection = dbAuftrag.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    ' MySQL parameters are bound by their @names, so the order of the AddWithValue
                    ' calls does not matter here. The ME column takes its value from @pME.
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`Nr`, `SchadenLfdNr`, `PosNrInt`, `PosNr`, `IdentNr`, `Text`, `TextSpeicher`, `VK`, `PosVK`, `ME`, `PE`, `VPE`, `Menge`, `PosAufschlag`, `posGUID`) VALUES (@Nr, @SchadenLfdNr, @PosNrInt, @PosNr, @IdentNr, @Text, @TextSpeicher, @VK, @PosVK, @pME, @PE, @VPE, @Menge, @PosAufschlag, @posGUID)"
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)
                        ' AddWithValue infers each database type from the .NET type of the
                        ' property. The result is Integer for the whole numbers, Double for the
                        ' amounts and String for the text fields.
                        cmd.Parameters.AddWithValue("@Nr", Me.Nr)
                        cmd.Parameters.AddWithValue("@SchadenLfdNr", Me.SchadenLfdNr)
                        cmd.Parameters.AddWithValue("@PosNrInt", Me.PosNrInt)
                        cmd.Parameters.AddWithValue("@PosNr", c_left(Me.PosNr, 10))
                        cmd.Parameters.AddWithValue("@IdentNr", c_left(Me.IdentNr, 20))
                        cmd.Parameters.AddWithValue("@Text", Me.Text)
                        cmd.Parameters.AddWithValue("@TextSpeicher", Me.TextSpeicher)
                        cmd.Parameters.AddWithValue("@VK", Me.VK)
                        cmd.Parameters.AddWithValue("@PosVK", Me.PosVK)
                        cmd.Parameters.AddWithValue("@pME", c_left(Me.pME, 4))
                        cmd.Parameters.AddWithValue("@PE", Me.PE)
                        cmd.Parameters.AddWithValue("@VPE", Me.VPE)
                        cmd.Parameters.AddWithValue("@Menge", Me.Menge)
                        cmd.Parameters.AddWithValue("@PosAufschlag", Me.PosAufschlag)
                        cmd.Parameters.AddWithValue("@posGUID", c_left(Me.posGUID, 36))
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            blnRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' This writes the current properties back to the row whose key equals PosiD. It returns True
    ''' when the statement ran without an exception.
    ''' </summary>
    Public Overloads Function Update() As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.Update "
        Dim blnRet As Boolean = False
        Try
            If dbAuftrag.IsMySQL Then
                blnRet = UpdateMySQL()
            Else
                blnRet = UpdateAccess()
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' This method has no access modifier, so unlike the other twins it is Public. Callers can
    ''' reach it directly and bypass the IsMySQL dispatch in Update.
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.Update "
        Dim blnRet As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbAuftrag.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    ' SchadenLfdNr and posGUID are not in the SET list, so those stored columns
                    ' keep their values. The key is concatenated into the WHERE clause, so PosiD
                    ' must already hold the row's key, for example from a previous Read. If no row
                    ' has that key, nothing changes, and the method still returns True.
                    Dim sSQL As String = "UPDATE " & TableName & " SET  [Nr] = ?, [PosNrInt] = ?, [PosNr] = ?, [IdentNr] = ?, [Text] = ?, [TextSpeicher] = ?, [VK] = ?, [PosVK] = ?, [ME] = ?, [PE] = ?, [VPE] = ?, [Menge] = ?, [PosAufschlag] = ?  WHERE PosiD = " & Me.PosiD
                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, conn)
                        ' These thirteen positional parameters must stay in the same order as the
                        ' thirteen "?" marks in the SET list. For example, @PosNrInt must be the
                        ' second one added because [PosNrInt] is the second column.
                        cmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Me.Nr
                        cmd.Parameters.Add("@PosNrInt", OleDb.OleDbType.Integer).Value = Me.PosNrInt
                        cmd.Parameters.Add("@PosNr", OleDb.OleDbType.VarChar).Value = c_left(Me.PosNr, 10)
                        cmd.Parameters.Add("@IdentNr", OleDb.OleDbType.VarChar).Value = c_left(Me.IdentNr, 20)
                        cmd.Parameters.Add("@Text", OleDb.OleDbType.VarChar).Value = Me.Text
                        cmd.Parameters.Add("@TextSpeicher", OleDb.OleDbType.VarChar).Value = Me.TextSpeicher
                        cmd.Parameters.Add("@VK", OleDb.OleDbType.Double).Value = Me.VK
                        cmd.Parameters.Add("@PosVK", OleDb.OleDbType.Double).Value = Me.PosVK
                        cmd.Parameters.Add("@pME", OleDb.OleDbType.VarChar).Value = c_left(Me.pME, 4)
                        cmd.Parameters.Add("@PE", OleDb.OleDbType.Integer).Value = Me.PE
                        cmd.Parameters.Add("@VPE", OleDb.OleDbType.Double).Value = Me.VPE
                        cmd.Parameters.Add("@Menge", OleDb.OleDbType.Double).Value = Me.Menge
                        cmd.Parameters.Add("@PosAufschlag", OleDb.OleDbType.Double).Value = Me.PosAufschlag
                        Try
                            conn.Open()
                            ' The number of affected rows is not checked, so a successful run does
                            ' not show that any row was updated.
                            cmd.ExecuteScalar()
                            conn.Close()
                            blnRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' This is the MySQL twin of UpdateAccess. It uses the same thirteen columns, leaves out
    ''' SchadenLfdNr and posGUID, and puts the same concatenated PosiD in the WHERE clause.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.Update "
        Dim blnRet As Boolean = False
        Try

            Dim conn As MySqlConnection = dbAuftrag.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    ' The placeholders are named, so the binding order below does not have to
                    ' match the SET list. What matters is that each @name here has a matching
                    ' AddWithValue call.
                    Dim sSQL As String = "UPDATE " & TableName & " SET  `Nr`=@Nr, `PosNrInt`=@PosNrInt, `PosNr`=@PosNr, `IdentNr`=@IdentNr, `Text`=@Text, `TextSpeicher`=@TextSpeicher, `VK`=@VK, `PosVK`=@PosVK, `ME`=@pME, `PE`=@PE, `VPE`=@VPE, `Menge`=@Menge, `PosAufschlag`=@PosAufschlag  WHERE PosiD = " & Me.PosiD
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)
                        cmd.Parameters.AddWithValue("@Nr", Me.Nr)
                        cmd.Parameters.AddWithValue("@PosNrInt", Me.PosNrInt)
                        cmd.Parameters.AddWithValue("@PosNr", c_left(Me.PosNr, 10))
                        cmd.Parameters.AddWithValue("@IdentNr", c_left(Me.IdentNr, 20))
                        cmd.Parameters.AddWithValue("@Text", Me.Text)
                        cmd.Parameters.AddWithValue("@TextSpeicher", Me.TextSpeicher)
                        cmd.Parameters.AddWithValue("@VK", Me.VK)
                        cmd.Parameters.AddWithValue("@PosVK", Me.PosVK)
                        cmd.Parameters.AddWithValue("@pME", c_left(Me.pME, 4))
                        cmd.Parameters.AddWithValue("@PE", Me.PE)
                        cmd.Parameters.AddWithValue("@VPE", Me.VPE)
                        cmd.Parameters.AddWithValue("@Menge", Me.Menge)
                        cmd.Parameters.AddWithValue("@PosAufschlag", Me.PosAufschlag)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            blnRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' This removes every row that matches sFilter, not just the loaded row. It returns True when
    ''' the statement ran without an exception, even if nothing was deleted.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.DeleteByFilter "
        Dim blnRet As Boolean = False
        Try
            If dbAuftrag.IsMySQL Then
                blnRet = DeleteByFilterMySQL(sFilter)
            Else
                blnRet = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' Unlike the readers, this method does not replace asterisks. It also always writes "where"
    ''' before the filter, so the caller must pass a complete condition.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.DeleteByFilterMySQL "
        Dim blnRet As Boolean = False
        Try
            Dim conn As OleDb.OleDbConnection = dbAuftrag.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    ' The filter text goes into the statement exactly as given. For example, "Nr =
                    ' 7" produces "Delete from BuO_AuftragPos where Nr = 7" when TableName has its
                    ' default value.
                    Dim sSQL As String = "Delete from " & Me.TableName & " where " & sFilter
                    Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            ' ExecuteScalar runs the DELETE, and its result is thrown away. The
                            ' number of affected rows is never examined.
                            cmd.ExecuteScalar()
                            conn.Close()
                            blnRet = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' This is the MySQL twin of DeleteByFilterAccess. It builds the same unmodified WHERE clause
    ''' and returns True for any run that does not throw.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim strMethodeName As String = "Function Tab_BuO_AuftragPos_Base.DeleteByFilterAccess "
        Dim blnRet As Boolean = False
        Try
            Dim conn As MySqlConnection = dbAuftrag.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    ' The condition is placed after "where" exactly as given, with no asterisk
                    ' replacement, matching the Access version.
                    Dim sSQL As String = "Delete  from " & Me.TableName & " where " & sFilter
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            blnRet = True
                        Catch ex As Exception
                            ' The connection is closed before the error is reported, so a failed
                            ' DELETE does not leave the connection open while modSonst.msgError is
                            ' shown.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            modSonst.msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            modSonst.msgError(ex, "")
        End Try
        Return blnRet
    End Function

End Class
