Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

''' <summary>
''' Holds one row of the RabattKdnLF table, keyed by RabattHptGrp plus LfKennz, and runs every read,
''' insert, update and delete through either a MySQL or an OleDb (Access) path chosen by
''' dbMaterial.IsMySQL. Being MustInherit, it is used through a derived class.
''' </summary>
Public MustInherit Class Tab_RabattKdnLF_Base

    ''' <summary>
    ''' Group name passed to DB_Check_Init by both constructors before any database work.
    ''' </summary>
    Public Property DBGrp As String = "MATERIAL"
    Public Property TableName As String = "RabattKdnLF"
    ''' <summary>
    ''' Each ReadByFilterAccess and ReadByFilterMySQL call sets this to True first and back to False
    ''' only after a row is loaded, so Read and ReadByFilter return its inverse. Insert, Update and
    ''' Delete never change it.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    ''' <summary>
    ''' These five properties mirror the table columns. On a miss they are not cleared: Read and the
    ''' keyed constructor leave the key values they assigned, and the other three keep whatever they
    ''' held before.
    ''' </summary>
    Public Property RabattHptGrp As String = ""
    Public Property LfKennz As String = ""
    Public Property VKRabattsatz As Double = 0.0
    Public Property EKAufschlagsatz As Double = 0.0
    Public Property Beschreibung As String = ""


    ''' <summary>
    ''' Only prepares the database group, so all properties keep their defaults until Read,
    ''' ReadByFilter or the caller sets them.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row for the given key at construction. Any exception is reported through msgError
    ''' and swallowed, so callers must check NoMatch instead of relying on an exception.
    ''' </summary>
    Public Sub New(ByVal _RabattHptGrp As String, ByVal _LfKennz As String)
        Dim msg As String = "Sub Tab_RabattKdnLF_Base.new "
        Try
            DB_Check_Init(DBGrp)

            RabattHptGrp = _RabattHptGrp
            LfKennz = _LfKennz

            ' Example: a group of O'Neil gives RabattHptGrp = 'O''Neil'. The filter is built from
            ' the properties just set, so they and the query always agree.
            Dim cFilter As String = "RabattHptGrp = '" & SqlValue(RabattHptGrp) & "' and LfKennz = '" & SqlValue(LfKennz) & "'"
            ' ReadByFilter catches its own exceptions, so the reset on the next line is always
            ' reached once the read starts.
            bExactKey = True
            ReadByFilter(cFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' Same keyed lookup as the two-argument constructor but without DB_Check_Init, so it suits an
    ''' object created earlier. Returns True when a row was found.
    ''' </summary>
    Public Function Read(ByVal _RabattHptGrp As String, ByVal _LfKennz As String) As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.Read "
        Try
            RabattHptGrp = _RabattHptGrp
            LfKennz = _LfKennz

            Dim cFilter As String = "RabattHptGrp = '" & SqlValue(RabattHptGrp) & "' and LfKennz = '" & SqlValue(LfKennz) & "'"
            bExactKey = True
            ReadByFilter(cFilter)
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Escapes a value for use inside single quotes by doubling each quote. On MySQL it also
    ''' doubles backslashes, because MySQL treats a backslash in a string literal as an escape by
    ''' default. Example: a'b\c becomes a''b\\c on MySQL and a''b\c on Access. A * is not escaped
    ''' here; bExactKey covers that.
    ''' </summary>
    Private Function SqlValue(ByVal sValue As String) As String
        sValue = Replace(sValue, "'", "''")
        If dbMaterial.IsMySQL Then
            sValue = Replace(sValue, "\", "\\")
        End If
        Return sValue
    End Function

    ''' <summary>
    ''' sFilter is raw SQL placed after WHERE, and sOrderBy is raw SQL placed after ORDER BY. Unless
    ''' bExactKey is set, each * in the filter becomes %, so Beschreibung LIKE 'Rab*' searches as
    ''' 'Rab%'. Only the first returned row is loaded into the properties.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msg As String = "Function Tab_RabattKdnLF_Base.ReadByFilter " & sFilter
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
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim msg As String = "Function Tab_RabattKdnLF_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before the connection is fetched, so a missing connection or any failure leaves
            ' the object reporting no match.
            NoMatch = True

            Dim dbConn As OleDbConnection = dbMaterial.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    Dim sqlSelect As String = "SELECT * FROM " & TableName

                    ' Len returns 0 for an empty filter, which is treated as False, so the WHERE
                    ' clause is dropped. Every row is then selected and only the first one is
                    ' loaded, by sOrderBy if given.
                    If Len(sFilter) Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")

                        sqlSelect &= " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) Then
                        sqlSelect &= " ORDER BY " & sOrderBy
                    End If

                    Using dbComm As New System.Data.OleDb.OleDbCommand(sqlSelect, dbConn)
                        Try
                            dbConn.Open()
                            Dim dr As OleDbDataReader = dbComm.ExecuteReader()

                            ' Exit While stops after the first row. With several matches, the row
                            ' kept is whichever comes first, so pass sOrderBy when that choice
                            ' matters.
                            While dr.Read()
                                RabattHptGrp = col_Str(dr, "RabattHptGrp", 0)
                                LfKennz = col_Str(dr, "LfKennz", 0)
                                VKRabattsatz = col_dbl(dr, "VKRabattsatz")
                                EKAufschlagsatz = col_dbl(dr, "EKAufschlagsatz")
                                Beschreibung = col_Str(dr, "Beschreibung", 0)
                                NoMatch = False
                                Exit While
                            End While

                            dbConn.Close()
                        Catch ex As Exception
                            ' If reading a column fails, the properties assigned before the
                            ' failure keep their new values while NoMatch stays True.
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
    ''' Same steps as the Access variant, using MySqlConnection and MySqlCommand instead of their
    ''' OleDb counterparts.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.Read "
        Try
            NoMatch = True

            Dim dbConn As MySqlConnection = dbMaterial.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn
                    Dim sqlSelect As String = "SELECT * FROM " & TableName

                    If Len(sFilter) Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")

                        sqlSelect &= " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) Then
                        sqlSelect &= " ORDER BY " & sOrderBy
                    End If

                    Using dbComm As New MySqlCommand(sqlSelect, dbConn)
                        Try
                            dbConn.Open()
                            Dim dr As MySqlDataReader = dbComm.ExecuteReader()

                            While dr.Read()
                                RabattHptGrp = col_Str(dr, "RabattHptGrp", 0)
                                LfKennz = col_Str(dr, "LfKennz", 0)
                                VKRabattsatz = col_dbl(dr, "VKRabattsatz")
                                EKAufschlagsatz = col_dbl(dr, "EKAufschlagsatz")
                                Beschreibung = col_Str(dr, "Beschreibung", 0)
                                NoMatch = False
                                Exit While
                            End While

                            dbConn.Close()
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
    ''' Writes all five properties as a new row. Returns True only when the statement ran without an
    ''' exception; errors are reported through msgError and give False.
    ''' </summary>
    Public Function Insert() As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.Insert "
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
        Const msg As String = "Function Tab_RabattKdnLF_Base.InsertAccess "
        Dim bRet As Boolean = False
        Try
            Dim dbConn As OleDbConnection = dbMaterial.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    ' OleDb binds ? placeholders by position and ignores parameter names, so the
                    ' Add calls below must stay in the same order as this column list.
                    Dim sqlInsert As String = "INSERT INTO " & TableName &
                                              " ([RabattHptGrp], [LfKennz], [VKRabattsatz], [EKAufschlagsatz], [Beschreibung]) " &
                                              "VALUES (?, ?, ?, ?, ?)"

                    Using dbComm As New System.Data.OleDb.OleDbCommand(sqlInsert, dbConn)
                        ' The text values go through c_left with 40, 4 and 50 before binding,
                        ' while the two doubles are bound unchanged.
                        dbComm.Parameters.Add("@RabattHptGrp", OleDb.OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
                        dbComm.Parameters.Add("@LfKennz", OleDb.OleDbType.VarChar).Value = c_left(LfKennz, 4)
                        dbComm.Parameters.Add("@VKRabattsatz", OleDb.OleDbType.Double).Value = VKRabattsatz
                        dbComm.Parameters.Add("@EKAufschlagsatz", OleDb.OleDbType.Double).Value = EKAufschlagsatz
                        dbComm.Parameters.Add("@Beschreibung", OleDb.OleDbType.VarChar).Value = c_left(Beschreibung, 50)

                        Try
                            dbConn.Open()
                            ' ExecuteScalar only runs the statement and its result is discarded,
                            ' so success here means only that no exception occurred.
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            ' Closes the connection only if Open succeeded. The surrounding Using
                            ' disposes it in any case.
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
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
    Private Function InsertMySQL() As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.InsertMySQL "
        Dim bRet As Boolean = False
        Try
            Dim dbConn As MySqlConnection = dbMaterial.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    ' Uses named @ parameters and backtick-quoted columns, so binding depends on
                    ' matching names rather than order.
                    Dim sqlInsert As String = "INSERT INTO " & TableName &
                                             " (`RabattHptGrp`, `LfKennz`, `VKRabattsatz`, `EKAufschlagsatz`, `Beschreibung`) " &
                                             "VALUES (@RabattHptGrp, @LfKennz, @VKRabattsatz, @EKAufschlagsatz, @Beschreibung)"

                    Using dbComm As New MySqlCommand(sqlInsert, dbConn)
                        ' AddWithValue takes the parameter type from the .NET value, so the two
                        ' rates are sent as Double and the texts as String.
                        dbComm.Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
                        dbComm.Parameters.AddWithValue("@LfKennz", c_left(LfKennz, 4))
                        dbComm.Parameters.AddWithValue("@VKRabattsatz", VKRabattsatz)
                        dbComm.Parameters.AddWithValue("@EKAufschlagsatz", EKAufschlagsatz)
                        dbComm.Parameters.AddWithValue("@Beschreibung", c_left(Beschreibung, 50))
                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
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
    ''' Rewrites the three non-key columns of the row whose RabattHptGrp and LfKennz equal the
    ''' current properties. The key itself is never changed by this method. True means no exception
    ''' occurred, even if no row matched.
    ''' </summary>
    Public Function Update() As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.Update "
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
    ''' Public, unlike UpdateMySQL, so calling it directly skips the IsMySQL dispatch in Update.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.Update "
        Dim bRet As Boolean = False
        Try
            Dim dbConn As OleDbConnection = dbMaterial.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    Dim sqlUpdate As String = "UPDATE " & TableName & " SET " &
                                              " [VKRabattsatz] = ?, [EKAufschlagsatz] = ?, [Beschreibung] = ? " &
                                              " WHERE RabattHptGrp = ? and LfKennz = ?"

                    Using dbComm As New System.Data.OleDb.OleDbCommand(sqlUpdate, dbConn)
                        ' The positional order here is the three SET values followed by the two
                        ' WHERE key values, matching the ? order in the statement.
                        dbComm.Parameters.Add("@VKRabattsatz", OleDb.OleDbType.Double).Value = VKRabattsatz
                        dbComm.Parameters.Add("@EKAufschlagsatz", OleDb.OleDbType.Double).Value = EKAufschlagsatz
                        dbComm.Parameters.Add("@Beschreibung", OleDb.OleDbType.VarChar).Value = c_left(Beschreibung, 50)
                        ' If turns a Nothing key into an empty string, so the parameter is never
                        ' null; a null value would make the = comparison match no row.
                        dbComm.Parameters.Add("@RabattHptGrp", OleDb.OleDbType.VarChar).Value = If(RabattHptGrp, "")
                        dbComm.Parameters.Add("@LfKennz", OleDb.OleDbType.VarChar).Value = If(LfKennz, "")
                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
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
    Private Function UpdateMySQL() As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.Update "
        Dim bRet As Boolean = False
        Try
            Dim dbConn As MySqlConnection = dbMaterial.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    Dim sqlUpdate As String = "UPDATE " & TableName & " SET " &
                                           " `VKRabattsatz`=@VKRabattsatz, `EKAufschlagsatz`=@EKAufschlagsatz, `Beschreibung`=@Beschreibung " &
                                           " WHERE RabattHptGrp = @RabattHptGrp and LfKennz = @LfKennz"

                    Using dbComm As New MySqlCommand(sqlUpdate, dbConn)
                        dbComm.Parameters.AddWithValue("@VKRabattsatz", VKRabattsatz)
                        dbComm.Parameters.AddWithValue("@EKAufschlagsatz", EKAufschlagsatz)
                        dbComm.Parameters.AddWithValue("@Beschreibung", c_left(Beschreibung, 50))
                        ' The same Nothing-to-empty key handling as the Access variant, bound by
                        ' name here.
                        dbComm.Parameters.AddWithValue("@RabattHptGrp", If(RabattHptGrp, ""))
                        dbComm.Parameters.AddWithValue("@LfKennz", If(LfKennz, ""))
                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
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
    ''' sFilter is placed verbatim after WHERE, with no * to % replacement, unlike ReadByFilter. An
    ''' empty filter leaves a bare WHERE; that SQL fails, the error is reported and False is
    ''' returned. True does not mean any row was removed.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.DeleteByFilter "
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

    ''' <summary>
    ''' Runs the filter through the OleDb connection; same result rules as DeleteByFilter.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.DeleteByFilterMySQL "
        Dim bRet As Boolean = False
        Try
            Dim dbConn As OleDbConnection = dbMaterial.getConnOleDB()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    Dim sqlDelete As String = "Delete from " & TableName & " where " & sFilter
                    Using dbComm As New System.Data.OleDb.OleDbCommand(sqlDelete, dbConn)
                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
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
    ''' Runs the filter through the MySQL connection; same result rules as DeleteByFilter.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Const msg As String = "Function Tab_RabattKdnLF_Base.DeleteByFilterAccess "
        Dim bRet As Boolean = False
        Try
            Dim dbConn As MySqlConnection = dbMaterial.getConnMySQL()
            If Not IsNothing(dbConn) Then
                Using dbConn

                    Dim sqlDelete As String = "Delete  from " & TableName & " where " & sFilter
                    Using dbComm As New MySqlCommand(sqlDelete, dbConn)
                        Try
                            dbConn.Open()
                            dbComm.ExecuteScalar()
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If dbConn.State <> ConnectionState.Closed Then
                                dbConn.Close()
                            End If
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
