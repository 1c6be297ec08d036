Option Compare Text

Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Imports SytaRel.modGlobals
Imports SytaRel.modAf
Imports SytaRel.modMa
Imports SytaRel.modAnl
Imports SytaRel.modDB
Imports SytaRel.modSonst

''' <summary>
''' Holds one surcharge row of a document position and moves it between its properties and the table
''' given by TableName. Each public operation checks dbBeleg.IsMySQL and hands off to an OleDb
''' (Access) variant or a MySQL variant. Every error is passed to msgError and not rethrown, so
''' callers learn of failure only through the Boolean results or NoMatch.
''' </summary>
Public MustInherit Class Tab_AuftragPosAufschlag_Base


    ''' <summary>
    ''' Document type chosen in Init; it selects the database and, together with Zus, the table
    ''' name.
    ''' </summary>
    Property Belegart As String = ""
    Property dbBeleg As DB
    ''' <summary>
    ''' Suffix appended to Belegart in Init. For example, "Auftrag" gives table AuftragPosAufschlag
    ''' and "WaBericht" gives WaBerichtPosAufschlag. TableName is built only once, so changing Zus
    ''' after Init has no effect.
    ''' </summary>
    Property Zus As String = "PosAufschlag"
    Property DBGrp As String = ""
    Property TableName As String = ""

    ''' <summary>
    ''' Set to True at the start of every read and cleared only when a row is loaded. Read and
    ''' ReadByFilter return its negation.
    ''' </summary>
    Property NoMatch As Boolean = False

    Property PosAufschlagID As Integer = 0
    Property PosID As Integer = 0
    Property AufschlagNr As String = ""
    Property Text As String = ""
    Property Aufschlagsatz As Double = 0
    Property Aufschlag As Double = 0



    ' ---------------------------------------------------------------------------------
    '   New()
    ' ---------------------------------------------------------------------------------
    Public Sub New(ByVal sBelegart As String)
        ' Only prepares the database and table. No row is loaded, so the data properties keep
        ' their defaults until Read or ReadByFilter is called.
        Call Init(sBelegart)
    End Sub
    ''' <summary>
    ''' Runs Init, then loads the row with the given ID. If anything throws, the error is reported
    ''' and the object is still created. In that case NoMatch shows whether the load succeeded.
    ''' </summary>
    Public Sub New(ByVal sBelegart As String, ByVal _PosAufschlagID As Integer)
        Dim sSub As String = "Sub Tab_AuftragPosAufschlag_Base.new " & _PosAufschlagID
        Try
            Call Init(sBelegart)
            PosAufschlagID = _PosAufschlagID
            Call Read(PosAufschlagID)
        Catch ex As Exception
            Call msgError(ex, sSub)
        End Try
    End Sub
    ''' <summary>
    ''' Must run before any read or write, because it sets TableName and dbBeleg, which every SQL
    ''' method uses.
    ''' </summary>
    Public Sub Init(sBelegart As String)
        Dim sSub As String = "Sub Tab_Auftrag_Base.Init " & sBelegart
        Try

            Belegart = sBelegart
            TableName = Belegart & Zus

            ' Option Compare Text makes these string cases case-insensitive, so "auftrag" also
            ' matches. Any other value leaves DBGrp empty and dbBeleg unset. Later database calls
            ' then fail inside their Try blocks and return False or a no-match result.
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    ' DB_Check_Init is called with the group name before the shared database
                    ' object for that group is assigned to dbBeleg.
                    Call DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    Call DB_Check_Init(DBGrp)
                    dbBeleg = dbWartung
            End Select

        Catch ex As Exception
            Call msgError(ex, sSub)
        End Try
    End Sub

    ' ---------------------------------------------------------------------------------
    '   Read
    ' ---------------------------------------------------------------------------------
    Public Function Read(ByVal _PosAufschlagID As Integer) As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.Read " & _PosAufschlagID
        Try

            ' The ID is stored before the query runs. If no row matches, PosAufschlagID keeps the
            ' requested value, while the other properties keep whatever they held before.
            PosAufschlagID = _PosAufschlagID
            ' The integer is appended directly to the SQL. For example, an ID of 42 gives the
            ' filter "PosAufschlagID = 42".
            Dim sFilter As String = "PosAufschlagID = " & PosAufschlagID & ""
            Call ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return Not NoMatch

    End Function
    ''' <summary>
    ''' Accepts a raw SQL WHERE fragment and an optional ORDER BY fragment. The return value of the
    ''' chosen variant is ignored, and the result is read from NoMatch instead.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.ReadByFilter " & sFilter
        Try
            If dbBeleg.IsMySQL Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return Not NoMatch
    End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.ReadByFilterAccess " & sFilter
        Try

            ' NoMatch is set first so that a missing connection, a failed query or an empty result
            ' all report as no match.
            NoMatch = True
            Dim conn = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim strSelect As String = "SELECT * FROM " & TableName
                    ' Len returns a number, and any non-zero length converts to True. An empty
                    ' filter therefore selects from the whole table.
                    If Len(sFilter) Then
                        ' Every asterisk in the filter is turned into a percent sign, including
                        ' any inside quoted values. For example, "AufschlagNr LIKE 'A*'" becomes
                        ' "AufschlagNr LIKE 'A%'".
                        sFilter = Replace(sFilter, "*", "%")
                        strSelect = strSelect & " WHERE " & sFilter
                    End If
                    ' When several rows match, the ORDER BY decides which of them is loaded, since
                    ' only the first row is read.
                    If Len(sOrderBy) Then
                        strSelect = strSelect & " ORDER BY " & sOrderBy
                    End If

                    Using cmdSelect As New OleDbCommand(strSelect, conn)
                        Try
                            conn.Open()
                            Dim dr As OleDbDataReader = cmdSelect.ExecuteReader
                            ' Copies only the first returned row into the properties, then leaves
                            ' the loop. With no rows, every property keeps its previous value.
                            While dr.Read

                                PosAufschlagID = col_int(dr, "PosAufschlagID")
                                PosID = col_int(dr, "PosID")
                                AufschlagNr = col_Str(dr, "AufschlagNr", 0)
                                Text = col_Str(dr, "Text", 0)
                                Aufschlagsatz = col_dbl(dr, "Aufschlagsatz")
                                Aufschlag = col_dbl(dr, "Aufschlag")


                                NoMatch = False

                                ' Stops after one row, so filters that match many rows still fill
                                ' just this one object.
                                Exit While
                            End While
                            conn.Close()

                        Catch ex As Exception
                            ' Errors raised while opening or reading are reported here. NoMatch
                            ' stays True unless a row had already been copied before the failure.
                            Call msgError(ex, sFunc)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return Not NoMatch

    End Function

    ''' <summary>
    ''' Same flow as the Access variant: NoMatch is set first, the same SQL text is built, and the
    ''' first row is copied. The only difference is that it uses a MySQL connection and reader.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.Read " & _PosAufschlagID
        Try

            NoMatch = True
            Dim conn = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim strSelect As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' The same asterisk-to-percent substitution is applied here, so callers
                        ' can write one filter for either database.
                        sFilter = Replace(sFilter, "*", "%")
                        strSelect = strSelect & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        strSelect = strSelect & " ORDER BY " & sOrderBy
                    End If

                    Using cmdSelect As New MySqlCommand(strSelect, conn)
                        Try
                            conn.Open()
                            Dim dr As MySqlDataReader = cmdSelect.ExecuteReader
                            ' As in the Access variant, only the first row is loaded and NoMatch
                            ' is cleared only when a row exists.
                            While dr.Read

                                PosAufschlagID = col_int(dr, "PosAufschlagID")
                                PosID = col_int(dr, "PosID")
                                AufschlagNr = col_Str(dr, "AufschlagNr", 0)
                                Text = col_Str(dr, "Text", 0)
                                Aufschlagsatz = col_dbl(dr, "Aufschlagsatz")
                                Aufschlag = col_dbl(dr, "Aufschlag")


                                NoMatch = False

                                Exit While
                            End While
                            conn.Close()

                        Catch ex As Exception
                            Call msgError(ex, sFunc)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return Not NoMatch

    End Function


    ' ---------------------------------------------------------------------------------
    '   Insert
    ' ---------------------------------------------------------------------------------
    Public Function Insert() As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.Insert "
        Dim bReturn As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                bReturn = InsertMySQL()
            Else
                bReturn = InsertAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn
    End Function

    Private Function InsertAccess() As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.InsertAccess "
        Dim bReturn As Boolean = False
        Try
            Dim conn = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    ' PosAufschlagID is neither written nor read back after the insert, so the
                    ' property keeps whatever value it had before.
                    Dim strInsert As String = "INSERT INTO " & TableName & " ([PosID], [AufschlagNr], [Text], [Aufschlagsatz], [Aufschlag]) VALUES (?, ?, ?, ?, ?)"
                    Using cmdInsert As New OleDbCommand(strInsert, conn)

                        ' OleDb binds "?" placeholders by position, not by name. The order of
                        ' these Add calls must match the column order in the statement.
                        cmdInsert.Parameters.Add("@PosID", OleDbType.Integer).Value = PosID
                        cmdInsert.Parameters.Add("@AufschlagNr", OleDbType.VarChar).Value = c_left(AufschlagNr, 20)
                        cmdInsert.Parameters.Add("@Text", OleDbType.VarChar).Value = c_left(Text, 30)
                        cmdInsert.Parameters.Add("@Aufschlagsatz", OleDbType.Double).Value = Aufschlagsatz
                        cmdInsert.Parameters.Add("@Aufschlag", OleDbType.Double).Value = Aufschlag

                        Try
                            conn.Open()
                            ' ExecuteScalar is used only to run the statement; its result is
                            ' discarded.
                            cmdInsert.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            ' ConnectionState.Closed is zero, so this closes the connection only
                            ' when it is in a state other than Closed.
                            If conn.State Then conn.Close()
                            Call msgError(ex, sFunc)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn

    End Function

    ''' <summary>
    ''' Same steps as the Access insert, except that MySQL binds the parameters by the @ names in
    ''' the statement, so their order does not matter.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.InsertMySQL "
        Dim bReturn As Boolean = False
        Try
            Dim conn = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim strInsert As String = "INSERT INTO " & TableName & " (`PosID`, `AufschlagNr`, `Text`, `Aufschlagsatz`, `Aufschlag`) VALUES (@PosID, @AufschlagNr, @Text, @Aufschlagsatz, @Aufschlag)"
                    Using cmdInsert As New MySqlCommand(strInsert, conn)


                        ' AddWithValue takes the parameter type from the .NET type of each
                        ' property: Integer for PosID and Double for the two amounts.
                        cmdInsert.Parameters.AddWithValue("@PosID", PosID)
                        cmdInsert.Parameters.AddWithValue("@AufschlagNr", c_left(AufschlagNr, 20))
                        cmdInsert.Parameters.AddWithValue("@Text", c_left(Text, 30))
                        cmdInsert.Parameters.AddWithValue("@Aufschlagsatz", Aufschlagsatz)
                        cmdInsert.Parameters.AddWithValue("@Aufschlag", Aufschlag)

                        Try
                            conn.Open()
                            cmdInsert.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            Call msgError(ex, sFunc)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn

    End Function

    ' ---------------------------------------------------------------------------------
    '   Update
    ' ---------------------------------------------------------------------------------
    Public Function Update() As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.Update "
        Dim bReturn As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                bReturn = UpdateMySQL()
            Else
                bReturn = UpdateAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Like the other Access methods, it returns True as soon as the statement runs. The number of
    ''' affected rows is not checked, so an ID that matches no row still returns True.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.Update "
        Dim bReturn As Boolean = False
        Try
            Dim conn = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim strUpdate As String = "UPDATE " & TableName & " SET " _
                                                          & " [PosID] = ?, [AufschlagNr] = ?, [Text] = ?, [Aufschlagsatz] = ?, [Aufschlag] = ? " _
                                                          & " WHERE [PosAufschlagID] = ?"

                    Using cmdUpdate As New OleDbCommand(strUpdate, conn)

                        cmdUpdate.Parameters.Add("@PosID", OleDbType.Integer).Value = PosID
                        cmdUpdate.Parameters.Add("@AufschlagNr", OleDbType.VarChar).Value = c_left(AufschlagNr, 20)
                        cmdUpdate.Parameters.Add("@Text", OleDbType.VarChar).Value = c_left(Text, 30)
                        cmdUpdate.Parameters.Add("@Aufschlagsatz", OleDbType.Double).Value = Aufschlagsatz
                        cmdUpdate.Parameters.Add("@Aufschlag", OleDbType.Double).Value = Aufschlag
                        ' This parameter is added last because it fills the final "?" in the WHERE
                        ' clause. Moving it would bind the values to the wrong columns.
                        cmdUpdate.Parameters.Add("@PosAufschlagID", OleDbType.Integer).Value = PosAufschlagID
                        Try
                            conn.Open()
                            cmdUpdate.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            Call msgError(ex, sFunc)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn

    End Function

    ''' <summary>
    ''' Named parameters let the ID be bound by name for the WHERE clause. Here too, a statement
    ''' that changes no rows still returns True.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.Update "
        Dim bReturn As Boolean = False
        Try
            Dim conn = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)
                    Dim strUpdate As String = "UPDATE " & TableName & " SET " _
                                                          & " `PosID`=@PosID, `AufschlagNr`=@AufschlagNr, `Text`=@Text, `Aufschlagsatz`=@Aufschlagsatz, `Aufschlag`=@Aufschlag " _
                                                          & " WHERE PosAufschlagID = @PosAufschlagID"

                    Using cmdUpdate As New MySqlCommand(strUpdate, conn)

                        cmdUpdate.Parameters.AddWithValue("@PosID", PosID)
                        cmdUpdate.Parameters.AddWithValue("@AufschlagNr", c_left(AufschlagNr, 20))
                        cmdUpdate.Parameters.AddWithValue("@Text", c_left(Text, 30))
                        cmdUpdate.Parameters.AddWithValue("@Aufschlagsatz", Aufschlagsatz)
                        cmdUpdate.Parameters.AddWithValue("@Aufschlag", Aufschlag)

                        cmdUpdate.Parameters.AddWithValue("@PosAufschlagID", PosAufschlagID)
                        Try
                            conn.Open()
                            cmdUpdate.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            Call msgError(ex, sFunc)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn

    End Function

    ' ---------------------------------------------------------------------------------
    '   Delete
    ' ---------------------------------------------------------------------------------
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.DeleteByFilter "
        Dim bReturn As Boolean = False
        Try
            If dbBeleg.IsMySQL Then
                bReturn = DeleteByFilterMySQL(sFilter)
            Else
                bReturn = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn

    End Function

    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.DeleteByFilterMySQL "
        Dim bReturn As Boolean = False
        Try
            Dim conn = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                Using (conn)

                    ' The condition is required. An empty filter leaves "where" with nothing after
                    ' it, the statement fails, the error is reported, and the method returns
                    ' False.
                    Dim strDelete As String = "Delete from " & TableName & " where " & sFilter
                    Using cmdDelete As New OleDbCommand(strDelete, conn)
                        Try
                            conn.Open()
                            ' Success means only that no exception occurred; a filter that matches
                            ' no rows still returns True.
                            cmdDelete.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            Call msgError(ex, sFunc)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn

    End Function

    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim sFunc As String = "Function Tab_AuftragPosAufschlag.DeleteByFilterAccess "
        Dim bReturn As Boolean = False
        Try
            Dim conn = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                Using (conn)

                    ' The same rule applies here: the filter text is appended unchanged, and the
                    ' result does not tell whether any rows were actually deleted.
                    Dim strDelete As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmdDelete As New MySqlCommand(strDelete, conn)
                        Try
                            conn.Open()
                            cmdDelete.ExecuteScalar()
                            conn.Close()
                            bReturn = True
                        Catch ex As Exception
                            If conn.State Then conn.Close()
                            Call msgError(ex, sFunc)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, sFunc)
        End Try
        Return bReturn

    End Function

End Class
