Option Compare Text

''' <summary>
''' Maps one row of the KdnObj table onto the public properties below. Every read, insert, update
''' and delete checks dbAdressen.IsMySQL and then runs either the MySQL version or the OleDb
''' (Access) version of the same statement. Errors are handed to msgError rather than thrown, so
''' callers learn of failure only through the Boolean results and NoMatch.
''' </summary>
Public MustInherit Class Tab_KdnObj_Base
    ''' <summary>
    ''' DBGrp is passed to DB_Check_Init by both constructors. TableName is concatenated into every
    ''' SQL statement in the class, so a subclass that changes it redirects all reads and writes.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    Public Property TableName As String = "KdnObj"
    ''' <summary>
    ''' Each read sets this to True before querying and sets it back to False only after a row has
    ''' been copied, and the read methods return Not NoMatch. It starts as False, so a new object
    ''' reports a match until a read has run.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key of the row. The ObjID constructor, Read and both Update variants use it in their WHERE
    ''' clause. Insert leaves it out of the column list, so the value is never sent on insert and is
    ''' not refreshed afterwards.
    ''' </summary>
    Public Property ObjID As Integer = 0
    Public Property KundenNr As Integer = 0
    Public Property GUID As String = ""
    Public Property Objekt As String = ""
    Public Property ObjAnrede As String = ""
    Public Property ObjBriefanrede As String = ""
    Public Property ObjMatchcode As String = ""
    Public Property ObjAnsprechpartner As String = ""
    ''' <summary>
    ''' ObjName1 to ObjName3, ObjStrasse and ObjSOrt each go through c_left with 40 on insert and
    ''' update. ObjSPLZ goes through c_left with 10.
    ''' </summary>
    Public Property ObjName1 As String = ""
    Public Property ObjName2 As String = ""
    Public Property ObjName3 As String = ""
    Public Property ObjStrasse As String = ""
    Public Property ObjSPLZ As String = ""
    Public Property ObjSOrt As String = ""
    Public Property ObjTel1 As String = ""
    Public Property ObjTel2 As String = ""
    Public Property ObjTel3 As String = ""
    Public Property ObjTel4 As String = ""
    Public Property ObjFax As String = ""
    Public Property Objwww As String = ""
    Public Property ObjBemerkungen As String = ""
    Public Property ObjHinweis As String = ""
    ''' <summary>
    ''' The longitude and latitude values are kept as strings and go through c_left with 32 on every
    ''' write.
    ''' </summary>
    Public Property ObjLaengengrad As String = ""
    Public Property ObjBreitengrad As String = ""

    ''' <summary>
    ''' Only runs DB_Check_Init. All properties keep their defaults, and nothing is read until Read
    ''' or ReadByFilter is called.
    ''' </summary>
    Public Sub New()

        Call DB_Check_Init(Me.DBGrp)
    End Sub
    ''' <summary>
    ''' Loads the row with the given ObjID straight away. Exceptions are reported through msgError
    ''' and not rethrown, so the caller must check NoMatch to know whether a row was found.
    ''' </summary>
    Public Sub New(ByVal _ObjID As Integer)
        Dim sFncTrc = "Sub Tab_KdnObj_Base.new "
        Try

            Call DB_Check_Init(Me.DBGrp)
            Me.ObjID = _ObjID
            ' For _ObjID = 42 the filter is "ObjID = 42", which becomes the WHERE text in
            ' ReadByFilter.
            Dim sFilter As String = "ObjID = " & Me.ObjID
            Call Me.ReadByFilter(sFilter)

        Catch ex As Exception

            Call msgError(ex)
        End Try

    End Sub
    ''' <summary>
    ''' ObjID is assigned before the query runs. When no row matches, ObjID keeps the requested
    ''' value while every other property keeps whatever it held before.
    ''' </summary>
    Public Function Read(ByVal _ObjID As Integer) As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.Read "
        Try
            Me.ObjID = _ObjID

            Dim sFilter As String = "ObjID = " & Me.ObjID
            Call Me.ReadByFilter(sFilter)
        Catch ex As Exception

            Call msgError(ex)
        End Try

        ' NoMatch is always set by the backend read, which catches its own errors. A missing
        ' connection or a failed query therefore also gives False here.
        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' sFilter is raw WHERE text and sOrderBy is raw ORDER BY text. An empty string omits that
    ''' clause. Only the first row returned is copied, so sOrderBy decides which row is loaded when
    ''' several match.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.ReadByFilter " & sFilter
        Try
            ' The backend is chosen afresh on every call, so the same object follows whatever
            ' dbAdressen reports at that moment.
            If dbAdressen.IsMySQL Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return Not Me.NoMatch
    End Function
    ''' <summary>
    ''' OleDb variant of ReadByFilter. It copies at most one row into the properties and returns Not
    ''' NoMatch.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.ReadByFilterAccess " & sFilter
        Try

            ' Setting NoMatch first makes a null connection, an open failure or an empty result
            ' all report no match. The properties are not cleared, so old values survive a failed
            ' read.
            Me.NoMatch = True
            ' The Using block below disposes this connection when it ends, so each call relies on
            ' getConnOleDB handing out a connection object that is not shared elsewhere.
            Dim connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB
            If Not IsNothing(connection) Then
                Using connection
                    Dim sSQL As String = "SELECT * FROM " & Me.TableName
                    ' Len is used as a Boolean: any non-zero length counts as True. An empty
                    ' filter selects the whole table, and only its first row is kept.
                    If Len(sFilter) Then
                        ' Every asterisk becomes a percent sign, so "Objekt LIKE 'Bau*'" becomes
                        ' "Objekt LIKE 'Bau%'". This also changes asterisks inside quoted literal
                        ' values.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL &= " ORDER BY " & sOrderBy
                    End If
                    Using command As New OleDb.OleDbCommand(sSQL, connection)
                        Try
                            connection.Open()

                            Dim reader As OleDb.OleDbDataReader = command.ExecuteReader()
                            ' Exit Do at the end of the body means at most one row is read, even
                            ' though this is a loop.
                            Do While reader.Read
                                Me.ObjID = col_int(reader, "ObjID")
                                Me.KundenNr = col_int(reader, "KundenNr")
                                Me.GUID = col_Str(reader, "GUID")
                                Me.Objekt = col_Str(reader, "Objekt")
                                Me.ObjAnrede = col_Str(reader, "ObjAnrede")
                                Me.ObjBriefanrede = col_Str(reader, "ObjBriefanrede")
                                Me.ObjMatchcode = col_Str(reader, "ObjMatchcode")
                                Me.ObjAnsprechpartner = col_Str(reader, "ObjAnsprechpartner")
                                Me.ObjName1 = col_Str(reader, "ObjName1")
                                Me.ObjName2 = col_Str(reader, "ObjName2")
                                Me.ObjName3 = col_Str(reader, "ObjName3")
                                ' Three column names differ from their properties: ObjStraße fills
                                ' ObjStrasse, ObjS-PLZ fills ObjSPLZ and ObjS-Ort fills ObjSOrt. A
                                ' rename on either side must keep this mapping in step.
                                Me.ObjStrasse = col_Str(reader, "ObjStraße")
                                Me.ObjSPLZ = col_Str(reader, "ObjS-PLZ")
                                Me.ObjSOrt = col_Str(reader, "ObjS-Ort")
                                Me.ObjTel1 = col_Str(reader, "ObjTel1")
                                Me.ObjTel2 = col_Str(reader, "ObjTel2")
                                Me.ObjTel3 = col_Str(reader, "ObjTel3")
                                Me.ObjTel4 = col_Str(reader, "ObjTel4")
                                Me.ObjFax = col_Str(reader, "ObjFax")
                                Me.Objwww = col_Str(reader, "Objwww")
                                Me.ObjBemerkungen = col_Str(reader, "ObjBemerkungen")
                                Me.ObjHinweis = col_Str(reader, "ObjHinweis")
                                Me.ObjLaengengrad = col_Str(reader, "ObjLaengengrad")
                                Me.ObjBreitengrad = col_Str(reader, "ObjBreitengrad")

                                ' NoMatch is cleared only after all columns are copied. If a col_
                                ' call throws part way through, NoMatch stays True even though
                                ' some properties already hold values from the new row.
                                Me.NoMatch = False
                                Exit Do
                            Loop
                            ' This line is skipped when an exception occurs. The surrounding Using
                            ' still disposes the connection in that case.
                            connection.Close()
                        Catch ex As Exception

                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return Not Me.NoMatch
    End Function
    ''' <summary>
    ''' MySQL variant of ReadByFilter. It builds the same SELECT, applies the same wildcard
    ''' substitution and column mapping, and copies at most one row.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.Read "
        Try

            Me.NoMatch = True
            Dim connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If Not IsNothing(connection) Then
                Using connection
                    Dim sSQL As String = "SELECT * FROM " & Me.TableName
                    If Len(sFilter) Then
                        ' Asterisks become percent signs here too, so one filter string gives the
                        ' same matches on both backends.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL &= " ORDER BY " & sOrderBy
                    End If
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, connection)
                        Try
                            connection.Open()

                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = command.ExecuteReader()
                            Do While reader.Read
                                Me.ObjID = col_int(reader, "ObjID")
                                Me.KundenNr = col_int(reader, "KundenNr")
                                Me.GUID = col_Str(reader, "GUID")
                                Me.Objekt = col_Str(reader, "Objekt")
                                Me.ObjAnrede = col_Str(reader, "ObjAnrede")
                                Me.ObjBriefanrede = col_Str(reader, "ObjBriefanrede")
                                Me.ObjMatchcode = col_Str(reader, "ObjMatchcode")
                                Me.ObjAnsprechpartner = col_Str(reader, "ObjAnsprechpartner")
                                Me.ObjName1 = col_Str(reader, "ObjName1")
                                Me.ObjName2 = col_Str(reader, "ObjName2")
                                Me.ObjName3 = col_Str(reader, "ObjName3")
                                ' The backtick-free column names with ß and hyphen are read by
                                ' name, exactly as in the OleDb variant.
                                Me.ObjStrasse = col_Str(reader, "ObjStraße")
                                Me.ObjSPLZ = col_Str(reader, "ObjS-PLZ")
                                Me.ObjSOrt = col_Str(reader, "ObjS-Ort")
                                Me.ObjTel1 = col_Str(reader, "ObjTel1")
                                Me.ObjTel2 = col_Str(reader, "ObjTel2")
                                Me.ObjTel3 = col_Str(reader, "ObjTel3")
                                Me.ObjTel4 = col_Str(reader, "ObjTel4")
                                Me.ObjFax = col_Str(reader, "ObjFax")
                                Me.Objwww = col_Str(reader, "Objwww")
                                Me.ObjBemerkungen = col_Str(reader, "ObjBemerkungen")
                                Me.ObjHinweis = col_Str(reader, "ObjHinweis")
                                Me.ObjLaengengrad = col_Str(reader, "ObjLaengengrad")
                                Me.ObjBreitengrad = col_Str(reader, "ObjBreitengrad")


                                ' As in the OleDb variant, the object reports a match only after
                                ' every column has been copied.
                                Me.NoMatch = False
                                Exit Do
                            Loop
                            connection.Close()
                        Catch ex As Exception

                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' Returns True only when the chosen backend ran its INSERT without an exception. Any other
    ''' outcome gives False.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.Insert "

        Dim bRet As Boolean = False
        Try

            If dbAdressen.IsMySQL Then
                bRet = Me.InsertMySQL()
            Else
                bRet = Me.InsertAccess()
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Inserts the current property values as a new row. ObjID is not part of the column list.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.InsertAccess "

        Dim bRet As Boolean = False
        Try
            Dim connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB
            If Not IsNothing(connection) Then
                Using connection
                    ' OleDb binds the ? placeholders by position, so the 23 Parameters.Add calls
                    ' below must stay in the same order as this column list. Their names serve
                    ' only as labels.
                    Dim sSQL As String = "INSERT INTO " & Me.TableName & " ([KundenNr], [GUID], [Objekt], [ObjAnrede], [ObjBriefanrede], [ObjMatchcode], [ObjAnsprechpartner], [ObjName1], [ObjName2], [ObjName3], [ObjStraße], [ObjS-PLZ], [ObjS-Ort], [ObjTel1], [ObjTel2], [ObjTel3], [ObjTel4], [ObjFax], [Objwww], [ObjBemerkungen], [ObjHinweis], [ObjLaengengrad], [ObjBreitengrad]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                    Using command As New OleDb.OleDbCommand(sSQL, connection)
                        command.Parameters.Add("@KundenNr", OleDb.OleDbType.Integer).Value = Me.KundenNr
                        ' Each text value goes through c_left with a fixed width before binding,
                        ' for example 36 for GUID and 50 for Objekt and the phone and fax fields.
                        command.Parameters.Add("@GUID", OleDb.OleDbType.VarChar).Value = c_left(Me.GUID, 36)
                        command.Parameters.Add("@Objekt", OleDb.OleDbType.VarChar).Value = c_left(Me.Objekt, 50)
                        command.Parameters.Add("@ObjAnrede", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjAnrede, 40)
                        command.Parameters.Add("@ObjBriefanrede", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjBriefanrede, 80)
                        command.Parameters.Add("@ObjMatchcode", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjMatchcode, 30)
                        command.Parameters.Add("@ObjAnsprechpartner", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjAnsprechpartner, 40)
                        command.Parameters.Add("@ObjName1", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjName1, 40)
                        command.Parameters.Add("@ObjName2", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjName2, 40)
                        command.Parameters.Add("@ObjName3", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjName3, 40)
                        command.Parameters.Add("@ObjStrasse", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjStrasse, 40)
                        command.Parameters.Add("@ObjSPLZ", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjSPLZ, 10)
                        command.Parameters.Add("@ObjSOrt", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjSOrt, 40)
                        command.Parameters.Add("@ObjTel1", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjTel1, 50)
                        command.Parameters.Add("@ObjTel2", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjTel2, 50)
                        command.Parameters.Add("@ObjTel3", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjTel3, 50)
                        command.Parameters.Add("@ObjTel4", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjTel4, 50)
                        command.Parameters.Add("@ObjFax", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjFax, 50)
                        ' Objwww, ObjBemerkungen and ObjHinweis are bound without c_left, so their
                        ' full text is sent.
                        command.Parameters.Add("@Objwww", OleDb.OleDbType.VarChar).Value = Me.Objwww
                        command.Parameters.Add("@ObjBemerkungen", OleDb.OleDbType.VarChar).Value = Me.ObjBemerkungen
                        command.Parameters.Add("@ObjHinweis", OleDb.OleDbType.VarChar).Value = Me.ObjHinweis
                        command.Parameters.Add("@ObjLaengengrad", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjLaengengrad, 32)
                        command.Parameters.Add("@ObjBreitengrad", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjBreitengrad, 32)

                        Try
                            connection.Open()

                            ' ExecuteScalar runs the statement and its return value is ignored.
                            ' Success means only that no exception occurred.
                            command.ExecuteScalar()

                            connection.Close()

                            bRet = True
                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so any non-zero state counts as True
                            ' here and the connection is closed before the error is reported.
                            If connection.State Then connection.Close()

                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' MySQL variant of the insert. It uses named @ parameters, so the binding order does not
    ''' matter, but every name must match a placeholder in the SQL text.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.InsertMySQL "

        Dim bRet As Boolean = False
        Try
            Dim connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If Not IsNothing(connection) Then
                Using connection
                    ' The placeholder names follow the property names, not the column names. For
                    ' example, column ObjStraße receives @ObjStrasse and ObjS-PLZ receives
                    ' @ObjSPLZ.
                    Dim sSQL As String = "INSERT INTO " & Me.TableName & " (`KundenNr`, `GUID`, `Objekt`, `ObjAnrede`, `ObjBriefanrede`, `ObjMatchcode`, `ObjAnsprechpartner`, `ObjName1`, `ObjName2`, `ObjName3`, `ObjStraße`, `ObjS-PLZ`, `ObjS-Ort`, `ObjTel1`, `ObjTel2`, `ObjTel3`, `ObjTel4`, `ObjFax`, `Objwww`, `ObjBemerkungen`, `ObjHinweis`, `ObjLaengengrad`, `ObjBreitengrad`) VALUES (@KundenNr, @GUID, @Objekt, @ObjAnrede, @ObjBriefanrede, @ObjMatchcode, @ObjAnsprechpartner, @ObjName1, @ObjName2, @ObjName3, @ObjStrasse, @ObjSPLZ, @ObjSOrt, @ObjTel1, @ObjTel2, @ObjTel3, @ObjTel4, @ObjFax, @Objwww, @ObjBemerkungen, @ObjHinweis, @ObjLaengengrad, @ObjBreitengrad)"

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, connection)
                        ' AddWithValue takes the parameter type from the .NET value: Integer for
                        ' KundenNr and String for every other column.
                        command.Parameters.AddWithValue("@KundenNr", Me.KundenNr)
                        command.Parameters.AddWithValue("@GUID", c_left(Me.GUID, 36))
                        command.Parameters.AddWithValue("@Objekt", c_left(Me.Objekt, 50))
                        command.Parameters.AddWithValue("@ObjAnrede", c_left(Me.ObjAnrede, 40))
                        command.Parameters.AddWithValue("@ObjBriefanrede", c_left(Me.ObjBriefanrede, 80))
                        command.Parameters.AddWithValue("@ObjMatchcode", c_left(Me.ObjMatchcode, 30))
                        command.Parameters.AddWithValue("@ObjAnsprechpartner", c_left(Me.ObjAnsprechpartner, 40))
                        command.Parameters.AddWithValue("@ObjName1", c_left(Me.ObjName1, 40))
                        command.Parameters.AddWithValue("@ObjName2", c_left(Me.ObjName2, 40))
                        command.Parameters.AddWithValue("@ObjName3", c_left(Me.ObjName3, 40))
                        command.Parameters.AddWithValue("@ObjStrasse", c_left(Me.ObjStrasse, 40))
                        command.Parameters.AddWithValue("@ObjSPLZ", c_left(Me.ObjSPLZ, 10))
                        command.Parameters.AddWithValue("@ObjSOrt", c_left(Me.ObjSOrt, 40))
                        command.Parameters.AddWithValue("@ObjTel1", c_left(Me.ObjTel1, 50))
                        command.Parameters.AddWithValue("@ObjTel2", c_left(Me.ObjTel2, 50))
                        command.Parameters.AddWithValue("@ObjTel3", c_left(Me.ObjTel3, 50))
                        command.Parameters.AddWithValue("@ObjTel4", c_left(Me.ObjTel4, 50))
                        command.Parameters.AddWithValue("@ObjFax", c_left(Me.ObjFax, 50))
                        command.Parameters.AddWithValue("@Objwww", Me.Objwww)
                        command.Parameters.AddWithValue("@ObjBemerkungen", Me.ObjBemerkungen)
                        command.Parameters.AddWithValue("@ObjHinweis", Me.ObjHinweis)
                        command.Parameters.AddWithValue("@ObjLaengengrad", c_left(Me.ObjLaengengrad, 32))
                        command.Parameters.AddWithValue("@ObjBreitengrad", c_left(Me.ObjBreitengrad, 32))

                        Try
                            connection.Open()

                            command.ExecuteScalar()

                            connection.Close()

                            bRet = True
                        Catch ex As Exception
                            If connection.State Then connection.Close()

                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Overwrites all 23 columns of the row whose ObjID matches the current property. Properties
    ''' that were never loaded are written with their defaults, so a caller normally reads the row
    ''' first. Returns True when no exception occurred.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.Update "

        Dim bRet As Boolean = False
        Try

            If dbAdressen.IsMySQL Then
                bRet = Me.UpdateMySQL()
            Else
                bRet = Me.UpdateAccess()
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Unlike the other backend helpers this one is Public, so it can be called directly without
    ''' the IsMySQL check in Update.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.Update "

        Dim bRet As Boolean = False
        Try
            Dim connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB
            If Not IsNothing(connection) Then
                Using connection
                    ' The SET list uses positional ? placeholders, so the parameter order below
                    ' must match this column order exactly.
                    Dim sSQL As String = "UPDATE " & Me.TableName & " SET  [KundenNr] = ?, [GUID] = ?, [Objekt] = ?, [ObjAnrede] = ?, [ObjBriefanrede] = ?, [ObjMatchcode] = ?, [ObjAnsprechpartner] = ?, [ObjName1] = ?, [ObjName2] = ?, [ObjName3] = ?, [ObjStraße] = ?, [ObjS-PLZ] = ?, [ObjS-Ort] = ?, [ObjTel1] = ?, [ObjTel2] = ?, [ObjTel3] = ?, [ObjTel4] = ?, [ObjFax] = ?, [Objwww] = ?, [ObjBemerkungen] = ?, [ObjHinweis] = ?, [ObjLaengengrad] = ?, [ObjBreitengrad] = ? "
                    ' ObjID is appended as a number literal, so ObjID 42 gives " WHERE ObjID =
                    ' 42". If no row has that ID nothing changes, yet the method still returns
                    ' True.
                    sSQL &= " WHERE ObjID = " & Me.ObjID

                    Using command As New OleDb.OleDbCommand(sSQL, connection)
                        command.Parameters.Add("@KundenNr", OleDb.OleDbType.Integer).Value = Me.KundenNr
                        command.Parameters.Add("@GUID", OleDb.OleDbType.VarChar).Value = c_left(Me.GUID, 36)
                        command.Parameters.Add("@Objekt", OleDb.OleDbType.VarChar).Value = c_left(Me.Objekt, 50)
                        command.Parameters.Add("@ObjAnrede", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjAnrede, 40)
                        command.Parameters.Add("@ObjBriefanrede", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjBriefanrede, 80)
                        command.Parameters.Add("@ObjMatchcode", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjMatchcode, 30)
                        command.Parameters.Add("@ObjAnsprechpartner", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjAnsprechpartner, 40)
                        command.Parameters.Add("@ObjName1", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjName1, 40)
                        command.Parameters.Add("@ObjName2", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjName2, 40)
                        command.Parameters.Add("@ObjName3", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjName3, 40)
                        command.Parameters.Add("@ObjStrasse", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjStrasse, 40)
                        command.Parameters.Add("@ObjSPLZ", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjSPLZ, 10)
                        command.Parameters.Add("@ObjSOrt", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjSOrt, 40)
                        command.Parameters.Add("@ObjTel1", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjTel1, 50)
                        command.Parameters.Add("@ObjTel2", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjTel2, 50)
                        command.Parameters.Add("@ObjTel3", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjTel3, 50)
                        command.Parameters.Add("@ObjTel4", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjTel4, 50)
                        command.Parameters.Add("@ObjFax", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjFax, 50)
                        ' As in the insert, the three free-text fields are bound at full length.
                        command.Parameters.Add("@Objwww", OleDb.OleDbType.VarChar).Value = Me.Objwww
                        command.Parameters.Add("@ObjBemerkungen", OleDb.OleDbType.VarChar).Value = Me.ObjBemerkungen
                        command.Parameters.Add("@ObjHinweis", OleDb.OleDbType.VarChar).Value = Me.ObjHinweis
                        command.Parameters.Add("@ObjLaengengrad", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjLaengengrad, 32)
                        command.Parameters.Add("@ObjBreitengrad", OleDb.OleDbType.VarChar).Value = c_left(Me.ObjBreitengrad, 32)

                        Try
                            connection.Open()

                            ' Zero affected rows is not detected. Only an exception makes the
                            ' result False.
                            command.ExecuteScalar()

                            connection.Close()

                            bRet = True
                        Catch ex As Exception
                            If connection.State Then connection.Close()

                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' MySQL variant of the update. It uses named parameters, so each SET placeholder must match an
    ''' AddWithValue name. Order does not matter.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.Update "

        Dim bRet As Boolean = False
        Try
            Dim connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If Not IsNothing(connection) Then
                Using connection
                    ' The SET list writes the same 23 columns as the OleDb variant, with column
                    ' names in backticks.
                    Dim sSQL As String = "UPDATE " & Me.TableName & " SET  `KundenNr`=@KundenNr, `GUID`=@GUID, `Objekt`=@Objekt, `ObjAnrede`=@ObjAnrede, `ObjBriefanrede`=@ObjBriefanrede, `ObjMatchcode`=@ObjMatchcode, `ObjAnsprechpartner`=@ObjAnsprechpartner, `ObjName1`=@ObjName1, `ObjName2`=@ObjName2, `ObjName3`=@ObjName3, `ObjStraße`=@ObjStrasse, `ObjS-PLZ`=@ObjSPLZ, `ObjS-Ort`=@ObjSOrt, `ObjTel1`=@ObjTel1, `ObjTel2`=@ObjTel2, `ObjTel3`=@ObjTel3, `ObjTel4`=@ObjTel4, `ObjFax`=@ObjFax, `Objwww`=@Objwww, `ObjBemerkungen`=@ObjBemerkungen, `ObjHinweis`=@ObjHinweis, `ObjLaengengrad`=@ObjLaengengrad, `ObjBreitengrad`=@ObjBreitengrad "
                    ' The row is chosen by the ObjID property. KundenNr and GUID are ordinary SET
                    ' columns and can change.
                    sSQL &= " WHERE ObjID = " & Me.ObjID

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, connection)
                        command.Parameters.AddWithValue("@KundenNr", Me.KundenNr)
                        command.Parameters.AddWithValue("@GUID", c_left(Me.GUID, 36))
                        command.Parameters.AddWithValue("@Objekt", c_left(Me.Objekt, 50))
                        command.Parameters.AddWithValue("@ObjAnrede", c_left(Me.ObjAnrede, 40))
                        command.Parameters.AddWithValue("@ObjBriefanrede", c_left(Me.ObjBriefanrede, 80))
                        command.Parameters.AddWithValue("@ObjMatchcode", c_left(Me.ObjMatchcode, 30))
                        command.Parameters.AddWithValue("@ObjAnsprechpartner", c_left(Me.ObjAnsprechpartner, 40))
                        command.Parameters.AddWithValue("@ObjName1", c_left(Me.ObjName1, 40))
                        command.Parameters.AddWithValue("@ObjName2", c_left(Me.ObjName2, 40))
                        command.Parameters.AddWithValue("@ObjName3", c_left(Me.ObjName3, 40))
                        command.Parameters.AddWithValue("@ObjStrasse", c_left(Me.ObjStrasse, 40))
                        command.Parameters.AddWithValue("@ObjSPLZ", c_left(Me.ObjSPLZ, 10))
                        command.Parameters.AddWithValue("@ObjSOrt", c_left(Me.ObjSOrt, 40))
                        command.Parameters.AddWithValue("@ObjTel1", c_left(Me.ObjTel1, 50))
                        command.Parameters.AddWithValue("@ObjTel2", c_left(Me.ObjTel2, 50))
                        command.Parameters.AddWithValue("@ObjTel3", c_left(Me.ObjTel3, 50))
                        command.Parameters.AddWithValue("@ObjTel4", c_left(Me.ObjTel4, 50))
                        command.Parameters.AddWithValue("@ObjFax", c_left(Me.ObjFax, 50))
                        command.Parameters.AddWithValue("@Objwww", Me.Objwww)
                        command.Parameters.AddWithValue("@ObjBemerkungen", Me.ObjBemerkungen)
                        command.Parameters.AddWithValue("@ObjHinweis", Me.ObjHinweis)
                        command.Parameters.AddWithValue("@ObjLaengengrad", c_left(Me.ObjLaengengrad, 32))
                        command.Parameters.AddWithValue("@ObjBreitengrad", c_left(Me.ObjBreitengrad, 32))

                        Try
                            connection.Open()

                            command.ExecuteScalar()

                            connection.Close()

                            bRet = True
                        Catch ex As Exception
                            If connection.State Then connection.Close()

                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' sFilter is raw WHERE text, and unlike the read path no asterisk substitution is done.
    ''' Returns True when the DELETE ran without an exception, however many rows it removed.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.DeleteByFilter "

        Dim bRet As Boolean = False
        Try

            ' The backend check matches the one in ReadByFilter, so a filter tested with a read
            ' goes to the same engine. Note that on a read asterisks are replaced, and here they
            ' are not.
            If dbAdressen.IsMySQL Then
                bRet = Me.DeleteByFilterMySQL(sFilter)
            Else
                bRet = Me.DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' OleDb variant of the delete. It builds "Delete from &lt;TableName&gt; where &lt;filter&gt;"
    ''' and runs it.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.DeleteByFilterMySQL "

        Dim bRet As Boolean = False
        Try
            Dim connection As OleDb.OleDbConnection = dbAdressen.getConnOleDB
            If Not IsNothing(connection) Then
                Using connection
                    Dim sSQL As String = "Delete from " & Me.TableName
                    ' " where " is always appended. An empty filter leaves a bare WHERE, the
                    ' provider rejects the statement, msgError reports it, the result is False and
                    ' no rows are removed.
                    sSQL &= " where " & sFilter

                    Using command As New OleDb.OleDbCommand(sSQL, connection)

                        Try
                            connection.Open()

                            ' The statement returns no result set. ExecuteScalar only runs it, and
                            ' the outcome is judged by whether an exception occurred.
                            command.ExecuteScalar()

                            connection.Close()

                            bRet = True
                        Catch ex As Exception
                            If connection.State Then connection.Close()

                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' MySQL variant of the delete. It builds the same statement text and handles errors the same
    ''' way as the OleDb variant.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim sFncTrc = "Function Tab_KdnObj_Base.DeleteByFilterAccess "

        Dim bRet As Boolean = False
        Try
            Dim connection As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            If Not IsNothing(connection) Then
                Using connection
                    Dim sSQL As String = "Delete  from " & Me.TableName
                    ' As in the OleDb variant, an empty sFilter produces a statement with a bare
                    ' WHERE, which fails and yields False.
                    sSQL &= " where " & sFilter

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSQL, connection)

                        Try
                            connection.Open()

                            command.ExecuteScalar()

                            connection.Close()

                            bRet = True
                        Catch ex As Exception
                            ' A non-zero ConnectionState means the connection was opened, so it is
                            ' closed before the error is passed to msgError.
                            If connection.State Then connection.Close()

                            Call msgError(ex)
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception

            Call msgError(ex)
        End Try

        Return bRet
    End Function

End Class
