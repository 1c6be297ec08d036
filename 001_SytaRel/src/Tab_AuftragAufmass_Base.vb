Option Compare Text
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

''' <summary>
''' Abstract base class that holds one Aufmass row in its properties. Init binds it to a table and
''' database; Read and ReadByFilter load a row into the properties; Insert, Update and
''' DeleteByFilter write from them. Each public database method checks dbBeleg.IsMySQL and hands off
''' to a MySQL twin or an OleDb twin, and those twins build the same SQL. Exceptions are caught and
''' passed to msgError instead of being rethrown, so callers learn the outcome only from the Boolean
''' results and NoMatch.
''' </summary>
Public MustInherit Class Tab_AuftragAufmass_Base

#Region "Properities und Member "

    ''' <summary>
    ''' Set by Init. Together with Zus it forms TableName, so "Auftrag" plus the default "Aufmass"
    ''' gives the table AuftragAufmass.
    ''' </summary>
    Public Property Belegart As String = ""
    ''' <summary>
    ''' Init assigns this only for the Belegart values "Auftrag" and "WaBericht". For any other
    ''' value it stays Nothing, so each later database call fails inside its Try and is reported
    ''' through msgError.
    ''' </summary>
    Public Property dbBeleg As DB
    ''' <summary>
    ''' Init reads this suffix when it builds TableName. The property initializer runs before any
    ''' constructor body, so the default is already set when the constructor calls Init.
    ''' </summary>
    Public Property Zus As String = "Aufmass"
    Public Property DBGrp As String = ""
    Public Property TableName As String = ""

    ''' <summary>
    ''' Each read method sets this to True first and clears it only after a row has been copied.
    ''' Read and ReadByFilter return its negation. If ReadByFilter throws before the branch method
    ''' runs, the value from the previous read remains.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Record key. Read sets it, and Update uses it in its WHERE clause. Insert does not write it
    ''' and does not fetch the new key back, so after Insert it still holds its earlier value.
    ''' </summary>
    Public Property AufmassID As Integer = 0
    Public Property AufmassNr As Integer = 0
    Public Property PosID As Integer = 0
    Public Property Ort As String = ""
    Public Property ZeilenNr As Integer = 0
    Public Property ZeilenArt As Integer = 0
    Public Property Ergebnis As Double = 0.0
    ''' <summary>
    ''' The properties a to d and Ergebnis are stored and written as Double in both branches, with
    ''' no conversion or rounding in this class.
    ''' </summary>
    Public Property a As Double = 0.0
    Public Property b As Double = 0.0
    Public Property c As Double = 0.0
    Public Property d As Double = 0.0
    ''' <summary>
    ''' On Insert and Update this value goes through c_left with 20. Ort goes through c_left with
    ''' 40. Zeile is passed as it is.
    ''' </summary>
    Public Property WerkzeugNr As String = ""
    Public Property FormelID As Integer = 0
    Public Property BelegNr As Integer = 0
    Public Property Zeile As String = ""
    Public Property SegmentRest As Double = 0.0
    Public Property SegmentVerbrauch As Double = 0.0
    Public Property WerkzeugKosten As Double = 0.0
    Public Property IstMin As Double = 0.0
#End Region

#Region "Init Funktionen"
    ''' <summary>
    ''' Binds the object to a table and database without loading anything. All properties keep their
    ''' defaults until Read or ReadByFilter is called.
    ''' </summary>
    Public Sub New(sBelegart As String)
        Init(sBelegart)
    End Sub

    ''' <summary>
    ''' Init has to run before Read, because Read depends on the TableName and dbBeleg that Init
    ''' sets. If loading fails, the error is reported and the object keeps its defaults. Callers can
    ''' check NoMatch to tell whether a row was found.
    ''' </summary>
    Public Sub New(sBelegart As String, _AufmassID As Integer)
        Dim sFunc As String = "Sub Tab_AuftragAufmass_Base.new " & _AufmassID
        Try
            Init(sBelegart)
            AufmassID = _AufmassID
            Read(AufmassID)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Can be called again on an existing object to rebind it. The current property values stay as
    ''' they are, so a later Insert writes them into the new table.
    ''' </summary>
    Public Sub Init(sBelegart As String)
        Dim sFunc As String = "Sub Tab_Auftrag_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            ' With Belegart "WaBericht", TableName becomes "WaBerichtAufmass", while DBGrp and the
            ' database come from the Wartung group.
            TableName = Belegart & Zus
            ' Option Compare Text makes this Select Case compare without regard to case, so
            ' "auftrag" also selects the first branch. Any value that matches neither case leaves
            ' DBGrp empty and dbBeleg unset.
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    ' DB_Check_Init is called with the group name before the shared dbAuftrag
                    ' object is taken over, and the same order holds in the Wartung branch.
                    DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    DB_Check_Init(DBGrp)
                    dbBeleg = dbWartung
            End Select

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
#End Region

#Region "READ"
    ''' <summary>
    ''' Loads the single row whose AufmassID matches and returns True if it was found. The ID is
    ''' stored before the query runs, so it stays set even when no row matches.
    ''' </summary>
    Public Function Read(_AufmassID As Integer) As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.Read " & _AufmassID
        Try
            AufmassID = _AufmassID
            ' The ID is put straight into the text. For 17 the filter is "AufmassID = 17", and no
            ' ORDER BY is needed because the key picks out one row.
            Dim sFilter As String = "AufmassID = " & AufmassID & ""
            ReadByFilter(sFilter, "")
        Catch ex As Exception
            msgError(ex, "")
        End Try
        ' This runs even after an exception has been reported, so the return value depends only on
        ' the state of NoMatch.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' sFilter is raw SQL for a WHERE clause and sOrderBy is raw SQL for an ORDER BY clause. Only
    ''' the first row returned is loaded into the properties, so when more than one row matches,
    ''' sOrderBy decides which one that is.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.ReadByFilter " & sFilter
        Try
            ' Picks the MySQL or the OleDb implementation. The return value of the branch is
            ' ignored here, and the result is read from NoMatch instead.
            If dbBeleg.IsMySQL Then ReadByFilterMySQL(sFilter, sOrderBy) Else ReadByFilterAccess(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' OleDb branch for the non-MySQL database. It fills the same properties in the same order as
    ''' ReadByFilterMySQL, so a column added here also has to be added there.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.ReadByFilterAccess " & sFilter
        Try
            ' Reset before any I/O. Without this reset, a failed or empty query would report the
            ' previous row as found.
            NoMatch = True
            Using myConn As OleDbConnection = dbBeleg.getConnOleDB
                If IsNothing(myConn) = False Then
                    Dim cmdText = "SELECT * FROM " & TableName
                    ' Len returns 0 for an empty string or Nothing, and 0 converts to False. In
                    ' that case there is no WHERE clause and the first row of the whole table is
                    ' loaded.
                    If Len(sFilter) Then
                        ' Every asterisk becomes a percent sign, so a filter such as Ort LIKE 'A*'
                        ' is sent as Ort LIKE 'A%'. This also changes asterisks that appear inside
                        ' quoted literals.
                        sFilter = Replace(sFilter, "*", "%")
                        cmdText += " WHERE " & sFilter
                    End If
                    ' The sort text is added without any changes. For example, "ZeilenNr DESC"
                    ' would load the row with the highest ZeilenNr first.
                    If Len(sOrderBy) Then cmdText += " ORDER BY " & sOrderBy
                    Using command As New OleDbCommand(cmdText, myConn)
                        Try
                            myConn.Open()
                            Dim dr As OleDbDataReader = command.ExecuteReader()
                            ' The Exit While below means the loop body runs at most once, so only
                            ' the first row is read.
                            While dr.Read()
                                AufmassID = col_int(dr, "AufmassID")
                                AufmassNr = col_int(dr, "AufmassNr")
                                PosID = col_int(dr, "PosID")
                                Ort = col_Str(dr, "Ort", 0)
                                ZeilenNr = col_int(dr, "ZeilenNr")
                                ZeilenArt = col_int(dr, "ZeilenArt")
                                Ergebnis = col_dbl(dr, "Ergebnis")
                                a = col_dbl(dr, "a")
                                b = col_dbl(dr, "b")
                                c = col_dbl(dr, "c")
                                d = col_dbl(dr, "d")
                                WerkzeugNr = col_Str(dr, "WerkzeugNr", 0)
                                FormelID = col_int(dr, "FormelID")
                                BelegNr = col_int(dr, "BelegNr")
                                Zeile = col_Str(dr, "Zeile", 0)
                                SegmentRest = col_dbl(dr, "SegmentRest")
                                SegmentVerbrauch = col_dbl(dr, "SegmentVerbrauch")
                                WerkzeugKosten = col_dbl(dr, "WerkzeugKosten")
                                IstMin = col_dbl(dr, "IstMin")

                                ' Cleared only after all nineteen columns have been copied. If a
                                ' column read throws partway through, some properties are already
                                ' overwritten while NoMatch stays True.
                                NoMatch = False
                                Exit While
                            End While
                            ' Closes the connection explicitly on success. The Using block still
                            ' disposes it on every path, including when the Catch below handles an
                            ' error.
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
    ''' MySQL twin of ReadByFilterAccess. It has the same filter handling, the same one-row rule and
    ''' the same column mapping.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.Read " & _AufmassID
        Try
            NoMatch = True
            Using myConn As MySqlConnection = dbBeleg.getConnMySQL
                If IsNothing(myConn) = False Then
                    Dim cmdText = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' The same conversion from asterisk to percent, and percent is also the
                        ' LIKE wildcard in MySQL, so one filter string works in both branches.
                        sFilter = Replace(sFilter, "*", "%")
                        cmdText += " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then cmdText += " ORDER BY " & sOrderBy
                    Using command As New MySqlCommand(cmdText, myConn)
                        Try
                            myConn.Open()
                            Dim dr As MySqlDataReader = command.ExecuteReader()
                            While dr.Read()
                                AufmassID = col_int(dr, "AufmassID")
                                AufmassNr = col_int(dr, "AufmassNr")
                                PosID = col_int(dr, "PosID")
                                Ort = col_Str(dr, "Ort", 0)
                                ZeilenNr = col_int(dr, "ZeilenNr")
                                ZeilenArt = col_int(dr, "ZeilenArt")
                                Ergebnis = col_dbl(dr, "Ergebnis")
                                a = col_dbl(dr, "a")
                                b = col_dbl(dr, "b")
                                c = col_dbl(dr, "c")
                                d = col_dbl(dr, "d")
                                WerkzeugNr = col_Str(dr, "WerkzeugNr", 0)
                                FormelID = col_int(dr, "FormelID")
                                BelegNr = col_int(dr, "BelegNr")
                                Zeile = col_Str(dr, "Zeile", 0)
                                SegmentRest = col_dbl(dr, "SegmentRest")
                                SegmentVerbrauch = col_dbl(dr, "SegmentVerbrauch")
                                WerkzeugKosten = col_dbl(dr, "WerkzeugKosten")
                                IstMin = col_dbl(dr, "IstMin")
                                ' NoMatch changes only here after a row has been fully copied. An
                                ' empty result leaves it True from the reset above.
                                NoMatch = False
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
#End Region

#Region "Insert"
    ''' <summary>
    ''' Adds a new row from the current property values. AufmassID is left to the database. The
    ''' return value is True when no exception occurred.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.Insert "
        Dim bResult As Boolean = False
        Try
            If dbBeleg.IsMySQL Then bResult = InsertMySQL() Else bResult = InsertAccess()
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' OleDb matches the ? placeholders by position, not by name. The Parameters.Add calls below
    ''' have to stay in the same order as the column list, and the names given to them are ignored.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.InsertAccess "
        Dim bResult As Boolean = False
        Try
            Using myConn As OleDbConnection = dbBeleg.getConnOleDB
                If IsNothing(myConn) = False Then
                    ' The column names are in square brackets for the Access dialect, and the
                    ' table name is joined in from TableName.
                    Dim cmdText = "INSERT INTO " & TableName & " ([AufmassNr], [PosID], [Ort], [ZeilenNr], [ZeilenArt], [Ergebnis], [a], [b], [c], [d], [WerkzeugNr], [FormelID], [BelegNr], [Zeile], [SegmentRest], [SegmentVerbrauch], [WerkzeugKosten], [IstMin]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using command As New OleDbCommand(cmdText, myConn)
                        command.Parameters.Add("@AufmassNr", OleDbType.Integer).Value = AufmassNr
                        command.Parameters.Add("@PosID", OleDbType.Integer).Value = PosID
                        ' Only Ort and WerkzeugNr go through c_left, with 40 and 20. Every other
                        ' value is passed as it is.
                        command.Parameters.Add("@Ort", OleDbType.VarChar).Value = c_left(Ort, 40)
                        command.Parameters.Add("@ZeilenNr", OleDbType.Integer).Value = ZeilenNr
                        command.Parameters.Add("@ZeilenArt", OleDbType.Integer).Value = ZeilenArt
                        command.Parameters.Add("@Ergebnis", OleDbType.Double).Value = Ergebnis
                        command.Parameters.Add("@a", OleDbType.Double).Value = a
                        command.Parameters.Add("@b", OleDbType.Double).Value = b
                        command.Parameters.Add("@c", OleDbType.Double).Value = c
                        command.Parameters.Add("@d", OleDbType.Double).Value = d
                        command.Parameters.Add("@WerkzeugNr", OleDbType.VarChar).Value = c_left(WerkzeugNr, 20)
                        command.Parameters.Add("@FormelID", OleDbType.Integer).Value = FormelID
                        command.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                        command.Parameters.Add("@Zeile", OleDbType.VarChar).Value = Zeile
                        command.Parameters.Add("@SegmentRest", OleDbType.Double).Value = SegmentRest
                        command.Parameters.Add("@SegmentVerbrauch", OleDbType.Double).Value = SegmentVerbrauch
                        command.Parameters.Add("@WerkzeugKosten", OleDbType.Double).Value = WerkzeugKosten
                        command.Parameters.Add("@IstMin", OleDbType.Double).Value = IstMin
                        Try
                            myConn.Open()
                            ' ExecuteScalar runs the INSERT, and its result is thrown away.
                            ' bResult means only that nothing threw, not that a row count was
                            ' checked.
                            command.ExecuteScalar()
                            myConn.Close()
                            bResult = True
                        Catch ex As Exception
                            ' State is a ConnectionState value. It is zero only when the
                            ' connection is Closed, so any other state counts as True and the
                            ' connection is closed before the error is reported.
                            If myConn.State Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function
    ''' <summary>
    ''' MySQL twin of InsertAccess. Here the parameters are matched by their @ names, so their order
    ''' does not matter, but each name has to match a placeholder in cmdText.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.InsertMySQL "
        Dim bResult As Boolean = False
        Try
            Using myConn As MySqlConnection = dbBeleg.getConnMySQL
                If IsNothing(myConn) = False Then
                    Dim cmdText = "INSERT INTO " & TableName & " (`AufmassNr`, `PosID`, `Ort`, `ZeilenNr`, `ZeilenArt`, `Ergebnis`, `a`, `b`, `c`, `d`, `WerkzeugNr`, `FormelID`, `BelegNr`, `Zeile`, `SegmentRest`, `SegmentVerbrauch`, `WerkzeugKosten`, `IstMin`) VALUES (@AufmassNr, @PosID, @Ort, @ZeilenNr, @ZeilenArt, @Ergebnis, @a, @b, @c, @d, @WerkzeugNr, @FormelID, @BelegNr, @Zeile, @SegmentRest, @SegmentVerbrauch, @WerkzeugKosten, @IstMin)"
                    Using command As New MySqlCommand(cmdText, myConn)
                        ' AddWithValue takes the database type from the .NET value. Integer
                        ' properties go as integers, Double properties as doubles, and strings as
                        ' text.
                        command.Parameters.AddWithValue("@AufmassNr", AufmassNr)
                        command.Parameters.AddWithValue("@PosID", PosID)
                        command.Parameters.AddWithValue("@Ort", c_left(Ort, 40))
                        command.Parameters.AddWithValue("@ZeilenNr", ZeilenNr)
                        command.Parameters.AddWithValue("@ZeilenArt", ZeilenArt)
                        command.Parameters.AddWithValue("@Ergebnis", Ergebnis)
                        command.Parameters.AddWithValue("@a", a)
                        command.Parameters.AddWithValue("@b", b)
                        command.Parameters.AddWithValue("@c", c)
                        command.Parameters.AddWithValue("@d", d)
                        command.Parameters.AddWithValue("@WerkzeugNr", c_left(WerkzeugNr, 20))
                        command.Parameters.AddWithValue("@FormelID", FormelID)
                        command.Parameters.AddWithValue("@BelegNr", BelegNr)
                        command.Parameters.AddWithValue("@Zeile", Zeile)
                        command.Parameters.AddWithValue("@SegmentRest", SegmentRest)
                        command.Parameters.AddWithValue("@SegmentVerbrauch", SegmentVerbrauch)
                        command.Parameters.AddWithValue("@WerkzeugKosten", WerkzeugKosten)
                        command.Parameters.AddWithValue("@IstMin", IstMin)
                        Try
                            myConn.Open()
                            command.ExecuteScalar()
                            myConn.Close()
                            bResult = True
                        Catch ex As Exception
                            If myConn.State Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function
#End Region

#Region "Update"
    ''' <summary>
    ''' Writes every column except the key into the row named by AufmassID. Call it after Read, or
    ''' after setting AufmassID, so that the intended row is targeted.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.Update "
        Dim bResult As Boolean = False
        Try
            ' Same dispatch as Insert. Only UpdateAccess is Public, so a caller that uses it
            ' directly skips this check of IsMySQL.
            If dbBeleg.IsMySQL Then bResult = UpdateMySQL() Else bResult = UpdateAccess()
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function

    Public Function UpdateAccess() As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.Update "
        Dim bResult As Boolean = False
        Try
            Using myConn As OleDbConnection = dbBeleg.getConnOleDB
                If IsNothing(myConn) = False Then
                    ' There are nineteen placeholders in total: eighteen in SET and one in WHERE,
                    ' with the key last.
                    Dim cmdText = "UPDATE " & TableName & " SET  [AufmassNr] = ?, [PosID] = ?, [Ort] = ?, [ZeilenNr] = ?, [ZeilenArt] = ?, [Ergebnis] = ?, [a] = ?, [b] = ?, [c] = ?, [d] = ?, [WerkzeugNr] = ?, [FormelID] = ?, [BelegNr] = ?, [Zeile] = ?, [SegmentRest] = ?, [SegmentVerbrauch] = ?, [WerkzeugKosten] = ?, [IstMin] = ?  WHERE [AufmassID] = ?"
                    Using command As New OleDbCommand(cmdText, myConn)
                        command.Parameters.Add("@AufmassNr", OleDbType.Integer).Value = AufmassNr
                        command.Parameters.Add("@PosID", OleDbType.Integer).Value = PosID
                        command.Parameters.Add("@Ort", OleDbType.VarChar).Value = c_left(Ort, 40)
                        command.Parameters.Add("@ZeilenNr", OleDbType.Integer).Value = ZeilenNr
                        command.Parameters.Add("@ZeilenArt", OleDbType.Integer).Value = ZeilenArt
                        command.Parameters.Add("@Ergebnis", OleDbType.Double).Value = Ergebnis
                        command.Parameters.Add("@a", OleDbType.Double).Value = a
                        command.Parameters.Add("@b", OleDbType.Double).Value = b
                        command.Parameters.Add("@c", OleDbType.Double).Value = c
                        command.Parameters.Add("@d", OleDbType.Double).Value = d
                        command.Parameters.Add("@WerkzeugNr", OleDbType.VarChar).Value = c_left(WerkzeugNr, 20)
                        command.Parameters.Add("@FormelID", OleDbType.Integer).Value = FormelID
                        command.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                        command.Parameters.Add("@Zeile", OleDbType.VarChar).Value = Zeile
                        command.Parameters.Add("@SegmentRest", OleDbType.Double).Value = SegmentRest
                        command.Parameters.Add("@SegmentVerbrauch", OleDbType.Double).Value = SegmentVerbrauch
                        command.Parameters.Add("@WerkzeugKosten", OleDbType.Double).Value = WerkzeugKosten
                        command.Parameters.Add("@IstMin", OleDbType.Double).Value = IstMin
                        ' The key is added last because it fills the final ? in the WHERE clause.
                        ' Moving it would bind the wrong values by position.
                        command.Parameters.Add("@AufmassID", OleDbType.Integer).Value = AufmassID
                        Try
                            myConn.Open()
                            ' No affected-row count is read. An AufmassID with no matching row
                            ' still gives True.
                            command.ExecuteScalar()
                            myConn.Close()
                            bResult = True
                        Catch ex As Exception
                            If myConn.State Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' MySQL twin of UpdateAccess, with the same columns and the same key in WHERE, bound by name.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.Update "
        Dim bResult As Boolean = False
        Try
            Using myConn As MySqlConnection = dbBeleg.getConnMySQL
                If IsNothing(myConn) = False Then
                    Dim cmdText = "UPDATE " & TableName & " SET  `AufmassNr`=@AufmassNr, `PosID`=@PosID, `Ort`=@Ort, `ZeilenNr`=@ZeilenNr, `ZeilenArt`=@ZeilenArt, `Ergebnis`=@Ergebnis, `a`=@a, `b`=@b, `c`=@c, `d`=@d, `WerkzeugNr`=@WerkzeugNr, `FormelID`=@FormelID, `BelegNr`=@BelegNr, `Zeile`=@Zeile, `SegmentRest`=@SegmentRest, `SegmentVerbrauch`=@SegmentVerbrauch, `WerkzeugKosten`=@WerkzeugKosten, `IstMin`=@IstMin  WHERE AufmassID = @AufmassID"
                    Using command As New MySqlCommand(cmdText, myConn)
                        command.Parameters.AddWithValue("@AufmassNr", AufmassNr)
                        command.Parameters.AddWithValue("@PosID", PosID)
                        command.Parameters.AddWithValue("@Ort", c_left(Ort, 40))
                        command.Parameters.AddWithValue("@ZeilenNr", ZeilenNr)
                        command.Parameters.AddWithValue("@ZeilenArt", ZeilenArt)
                        command.Parameters.AddWithValue("@Ergebnis", Ergebnis)
                        command.Parameters.AddWithValue("@a", a)
                        command.Parameters.AddWithValue("@b", b)
                        command.Parameters.AddWithValue("@c", c)
                        command.Parameters.AddWithValue("@d", d)
                        command.Parameters.AddWithValue("@WerkzeugNr", c_left(WerkzeugNr, 20))
                        command.Parameters.AddWithValue("@FormelID", FormelID)
                        command.Parameters.AddWithValue("@BelegNr", BelegNr)
                        command.Parameters.AddWithValue("@Zeile", Zeile)
                        command.Parameters.AddWithValue("@SegmentRest", SegmentRest)
                        command.Parameters.AddWithValue("@SegmentVerbrauch", SegmentVerbrauch)
                        command.Parameters.AddWithValue("@WerkzeugKosten", WerkzeugKosten)
                        command.Parameters.AddWithValue("@IstMin", IstMin)
                        ' Matches @AufmassID in the WHERE clause. With a key of 0 from a new
                        ' object, the statement only hits a row that really has ID 0.
                        command.Parameters.AddWithValue("@AufmassID", AufmassID)
                        Try
                            myConn.Open()
                            command.ExecuteScalar()
                            myConn.Close()
                            bResult = True
                        Catch ex As Exception
                            If myConn.State Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function
#End Region

#Region "Delete"

    ''' <summary>
    ''' Deletes every row that matches sFilter, which is raw SQL for the WHERE clause. Unlike
    ''' ReadByFilter, it does not replace asterisks with percent signs.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.DeleteByFilter "
        Dim bResult As Boolean = False
        Try
            ' The return value reports only whether an exception occurred, never how many rows
            ' were deleted.
            If dbBeleg.IsMySQL Then bResult = DeleteByFilterMySQL(sFilter) Else bResult = DeleteByFilterAccess(sFilter)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' OleDb branch. An empty sFilter produces a statement that ends in "where ", which the
    ''' database rejects. The error is reported and the result is False.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.DeleteByFilterMySQL "
        Dim bResult As Boolean = False
        Try
            Using myConn As OleDbConnection = dbBeleg.getConnOleDB
                If IsNothing(myConn) = False Then
                    ' The WHERE keyword is always appended. A caller can remove every row only by
                    ' passing a condition that is always true.
                    Dim cmdText = "Delete from " & TableName & " where " & sFilter
                    Using command As New OleDbCommand(cmdText, myConn)
                        Try
                            myConn.Open()
                            ' ExecuteScalar runs the DELETE, and its result is ignored. When zero
                            ' rows match, the method still sets bResult to True.
                            command.ExecuteScalar()
                            myConn.Close()
                            bResult = True
                        Catch ex As Exception
                            If myConn.State Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' MySQL twin of DeleteByFilterAccess, with the same raw filter and the same result rule.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_AuftragAufmass.DeleteByFilterAccess "
        Dim bResult As Boolean = False
        Try
            Using myConn As MySqlConnection = dbBeleg.getConnMySQL
                If IsNothing(myConn) = False Then
                    ' Built the same way as the OleDb statement, so the same filter text deletes
                    ' the same rows in either database.
                    Dim cmdText = "Delete  from " & TableName & " where " & sFilter
                    Using command As New MySqlCommand(cmdText, myConn)
                        Try
                            myConn.Open()
                            ' As in the OleDb branch, success means only that no exception
                            ' occurred.
                            command.ExecuteScalar()
                            myConn.Close()
                            bResult = True
                        Catch ex As Exception
                            If myConn.State Then myConn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bResult
    End Function
#End Region
End Class
