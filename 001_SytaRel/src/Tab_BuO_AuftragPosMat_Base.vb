Option Compare Text

Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
''' <summary>
''' Base class for one row of the BuO_AuftragPosMat table. Each public property from Nr to posGUID
''' holds one column value. The read, insert, update and delete entry points each check
''' dbAuftrag.IsMySQL and pass the work to a MySQL or an OleDb (Access) variant with the same logic.
''' Derived classes get the column properties and these operations without repeating the SQL.
''' </summary>
Public MustInherit Class Tab_BuO_AuftragPosMat_Base
    Public Property DBGrp As String = "AUFTRAG"
    Public Property TableName As String = "BuO_AuftragPosMat"
    ''' <summary>
    ''' Set to True at the start of every read and back to False only when a row has been copied in,
    ''' so callers can test it after ReadByFilter or the constructor. The default False only holds
    ''' until the first read.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ''' <summary>
    ''' Key of the loaded row. Update uses it in its WHERE clause, so it must hold the target row's
    ''' key before Update is called. Insert neither uses nor changes it, so after an insert it does
    ''' not hold the new row's key.
    ''' </summary>
    Public Property iD As Integer = 0
    Public Property Nr As Integer = 0
    Public Property SchadenLfdNr As Integer = 0
    Public Property IdentNr As String = ""
    Public Property Text As String = ""
    Public Property TextSpeicher As String = ""
    Public Property PosArt As String = ""
    Public Property EKMat As Double = 0
    Public Property PosEKMat As Double = 0
    Public Property pME As String = ""
    Public Property PE As Integer = 0
    Public Property VPE As Double = 0
    Public Property Menge As Double = 0
    Public Property MitarbNr As Integer = 0
    Public Property NUMatchcode As String = ""
    Public Property posGUID As String = ""


    ' Bei Veränderungen Datenbankstruktur hier
    ' Im Programm überall nachziehen.
    ' Bei Bedarf auch die Procedures
    ' - als Properties ??
    ' - Dataset
    ' diverse Berichte


    Public Sub New()
        ' Property initializers run before this body, so DBGrp already holds "AUFTRAG" when it is
        ' passed to DB_Check_Init. No row is read, and every column property keeps its default.
        modDB.DB_Check_Init(Me.DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row with the given key as soon as the object is created. If no row matches,
    ''' NoMatch is True, iD still equals _iD, and the other properties keep their defaults.
    ''' </summary>
    Public Sub New(ByVal _iD As Integer)
        Dim jobname_for_Error As String = "Sub Tab_BuO_AuftragPosMat_Base.new "
        Dim sFilter As String
        Try
            modDB.DB_Check_Init(Me.DBGrp)

            ' iD is assigned before the read. If no row is found, iD still reports the requested
            ' key rather than 0.
            iD = _iD
            sFilter = "iD = " & iD

            ReadByFilter(sFilter)


        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup as the keyed constructor, but on an existing instance, with a result to test.
    ''' For example, Read(42) builds the filter "iD = 42" and returns True only if such a row was
    ''' copied into the properties. When nothing matches, properties from an earlier read keep their
    ''' old values; only iD changes to 42.
    ''' </summary>
    Public Function Read(_iD As Integer) As Boolean

        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.Read "

        Try

            iD = _iD
            Dim sFilter As String = "iD = " & iD

            ReadByFilter(sFilter)


        Catch ex As Exception
            msgError(ex)
        End Try


        ' ReadByFilter handles its own exceptions, so this result reflects only NoMatch as the
        ' chosen variant left it.
        Return Not NoMatch


    End Function


    ''' <summary>
    ''' sFilter is a raw SQL condition without the word WHERE, and sOrderBy is a raw column list
    ''' without ORDER BY. Both are appended to the statement unchanged apart from the asterisk
    ''' substitution. Only the first returned row is loaded, so sOrderBy decides which row wins when
    ''' several match.
    ''' </summary>
    Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.ReadByFilter " & sFilter

        Try
            ' Every public operation checks this flag on each call, so one instance follows
            ' whichever backend dbAuftrag reports at that moment.
            If dbAuftrag.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)

            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' OleDb variant of the single-row read. It returns the same value it leaves in NoMatch.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.ReadByFilterAccess " & sFilter

        Try
            ' Set before any early exit. A missing connection, an empty result or an exception
            ' therefore all leave NoMatch True and the result False.
            NoMatch = True

            Using conn As OleDbConnection = dbAuftrag.getConnOleDB
                ' Exit Try skips the rest of the Try block. The Using blocks are left and the
                ' method returns with NoMatch still True.
                If IsNothing(conn) Then
                    Exit Try
                End If

                Dim SQL As String = "SELECT * FROM " & TableName

                ' Len returns the string length, which Visual Basic converts to Boolean. Any
                ' non-empty filter counts as True. An empty filter adds no WHERE clause, so the
                ' first row of the whole table is loaded.
                If Len(sFilter) Then
                    ' Every asterisk becomes the SQL wildcard, including any inside quoted values.
                    ' For example, "IdentNr LIKE 'A*'" is sent as "... WHERE IdentNr LIKE 'A%'".
                    sFilter = Replace(sFilter, "*", "%")
                    SQL &= " WHERE " & sFilter
                End If

                If Len(sOrderBy) Then
                    SQL &= " ORDER BY " & sOrderBy
                End If


                Using cmd As OleDbCommand = New OleDbCommand(SQL, conn)
                    Try
                        conn.Open()

                        Dim myReader As OleDbDataReader = cmd.ExecuteReader()

                        ' The loop body runs at most once because of Exit While. Extra matching
                        ' rows are never read.
                        While myReader.Read()
                            iD = col_int(myReader, "iD")

                            Me.Nr = col_int(myReader, "Nr")
                            Me.SchadenLfdNr = col_int(myReader, "SchadenLfdNr")
                            Me.IdentNr = col_Str(myReader, "IdentNr", 0)
                            Me.Text = col_Str(myReader, "Text", 0)
                            Me.TextSpeicher = col_Str(myReader, "TextSpeicher", 0)
                            Me.PosArt = col_Str(myReader, "PosArt", 0)
                            Me.EKMat = col_dbl(myReader, "EKMat")
                            Me.PosEKMat = col_dbl(myReader, "PosEKMat")
                            ' Column-to-property copy. If an exception occurs partway through, the
                            ' properties already assigned keep their new values while NoMatch
                            ' stays True.
                            Me.pME = col_Str(myReader, "ME", 0)
                            Me.PE = col_int(myReader, "PE")
                            Me.VPE = col_dbl(myReader, "VPE")
                            Me.Menge = col_dbl(myReader, "Menge")
                            Me.MitarbNr = col_int(myReader, "MitarbNr")
                            Me.NUMatchcode = col_Str(myReader, "NUMatchcode", 0)
                            Me.posGUID = col_Str(myReader, "posGUID", 0)

                            ' Cleared only after all fifteen columns and iD have been copied.
                            NoMatch = False
                            Exit While
                        End While

                        conn.Close()

                    Catch ex As Exception
                        ' Errors from opening the connection, running the query or reading columns
                        ' are handed to msgError here. The method then continues and returns the
                        ' current NoMatch state.
                        msgError(ex)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not NoMatch

    End Function
    ''' <summary>
    ''' MySQL variant of the read. It builds the same SQL text and follows the same first-row and
    ''' NoMatch rules as the OleDb variant, using a MySqlConnection and a MySqlDataReader.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.Read "

        Try
            NoMatch = True

            Using conn As MySqlConnection = dbAuftrag.getConnMySQL
                If IsNothing(conn) Then
                    Exit Try
                End If

                Dim SQL As String = "SELECT * FROM " & TableName

                If Len(sFilter) Then
                    sFilter = Replace(sFilter, "*", "%")
                    SQL &= " WHERE " & sFilter
                End If

                If Len(sOrderBy) Then
                    SQL &= " ORDER BY " & sOrderBy
                End If


                Using cmd As MySqlCommand = New MySqlCommand(SQL, conn)
                    Try
                        conn.Open()

                        Dim myReader As MySqlDataReader = cmd.ExecuteReader()

                        ' As in the OleDb variant, only the first row is copied and the loop is
                        ' left at once.
                        While myReader.Read()
                            iD = col_int(myReader, "iD")

                            Me.Nr = col_int(myReader, "Nr")
                            Me.SchadenLfdNr = col_int(myReader, "SchadenLfdNr")
                            Me.IdentNr = col_Str(myReader, "IdentNr", 0)
                            Me.Text = col_Str(myReader, "Text", 0)
                            Me.TextSpeicher = col_Str(myReader, "TextSpeicher", 0)
                            Me.PosArt = col_Str(myReader, "PosArt", 0)
                            Me.EKMat = col_dbl(myReader, "EKMat")
                            Me.PosEKMat = col_dbl(myReader, "PosEKMat")
                            Me.pME = col_Str(myReader, "ME", 0)
                            Me.PE = col_int(myReader, "PE")
                            Me.VPE = col_dbl(myReader, "VPE")
                            Me.Menge = col_dbl(myReader, "Menge")
                            Me.MitarbNr = col_int(myReader, "MitarbNr")
                            Me.NUMatchcode = col_Str(myReader, "NUMatchcode", 0)
                            Me.posGUID = col_Str(myReader, "posGUID", 0)

                            NoMatch = False
                            Exit While
                        End While

                        conn.Close()

                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' Writes the current property values as a new row. It returns True only if the chosen variant
    ''' ran the statement without an exception. The outcome does not depend on how many rows were
    ''' affected.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.Insert "
        Insert = False
        Try
            If dbAuftrag.IsMySQL Then
                Insert = InsertMySQL()
            Else
                Insert = InsertAccess()
            End If


        Catch ex As Exception
            msgError(ex)
        End Try

    End Function

    ''' <summary>
    ''' OleDb insert. The iD column is not listed, so the database supplies the key. That key is not
    ''' read back into iD.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.InsertAccess "
        InsertAccess = False
        Try

            Using conn As OleDbConnection = dbAuftrag.getConnOleDB
                If IsNothing(conn) Then
                    Exit Try
                End If
                ' Fifteen placeholders for fifteen columns. OleDb matches ? placeholders by
                ' position, not by name.
                Dim SQL As String = "INSERT INTO " & TableName &
                                " ([Nr], [SchadenLfdNr], [IdentNr], [Text], [TextSpeicher], [PosArt], [EKMat], [PosEKMat], [ME], [PE], [VPE], [Menge], [MitarbNr], [NUMatchcode], [posGUID])" &
                                " VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                ' The Parameters.Add calls below must stay in the same order as the column list
                ' above. Reordering them would put values into the wrong columns, because the
                ' parameter names are ignored for ? placeholders.
                Using CMD As OleDbCommand = New OleDbCommand(SQL, conn)
                    CMD.Parameters.Add("@Nr", OleDbType.Integer).Value = Me.Nr
                    CMD.Parameters.Add("@SchadenLfdNr", OleDbType.Integer).Value = Me.SchadenLfdNr
                    ' IdentNr, PosArt, pME, NUMatchcode and posGUID pass through c_left with
                    ' limits of 20, 10, 4, 50 and 36. Text and TextSpeicher are passed without a
                    ' limit.
                    CMD.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = c_left(Me.IdentNr, 20)
                    CMD.Parameters.Add("@Text", OleDbType.VarChar).Value = Me.Text
                    CMD.Parameters.Add("@TextSpeicher", OleDbType.VarChar).Value = Me.TextSpeicher
                    CMD.Parameters.Add("@PosArt", OleDbType.VarChar).Value = c_left(Me.PosArt, 10)
                    CMD.Parameters.Add("@EKMat", OleDbType.Double).Value = Me.EKMat
                    CMD.Parameters.Add("@PosEKMat", OleDbType.Double).Value = Me.PosEKMat
                    CMD.Parameters.Add("@pME", OleDbType.VarChar).Value = c_left(Me.pME, 4)
                    CMD.Parameters.Add("@PE", OleDbType.Integer).Value = Me.PE
                    CMD.Parameters.Add("@VPE", OleDbType.Double).Value = Me.VPE
                    CMD.Parameters.Add("@Menge", OleDbType.Double).Value = Me.Menge
                    CMD.Parameters.Add("@MitarbNr", OleDbType.Integer).Value = Me.MitarbNr
                    CMD.Parameters.Add("@NUMatchcode", OleDbType.VarChar).Value = c_left(Me.NUMatchcode, 50)
                    CMD.Parameters.Add("@posGUID", OleDbType.VarChar).Value = c_left(Me.posGUID, 36)

                    ' The result of ExecuteScalar is discarded. Success is recorded only after the
                    ' statement and Close have both completed.
                    Try
                        conn.Open()
                        CMD.ExecuteScalar()
                        conn.Close()
                        InsertAccess = True
                    Catch ex As Exception
                        ' Open may fail before the connection opens, so Close is called only when
                        ' the state shows it is not already closed. The Using block disposes the
                        ' connection either way.
                        If conn.State <> ConnectionState.Closed Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try

    End Function
    ''' <summary>
    ''' MySQL insert, with the same columns, limits and result rules as the OleDb variant. Here the
    ''' parameters are matched by name.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.InsertMySQL "
        InsertMySQL = False
        Try

            Using conn As MySqlConnection = dbAuftrag.getConnMySQL
                If IsNothing(conn) Then
                    Exit Try
                End If
                ' The ME column receives @pME. The parameter name comes from the property, not the
                ' column, and must match the AddWithValue call below.
                Dim SQL As String = "INSERT INTO " & TableName &
                                " (`Nr`, `SchadenLfdNr`, `IdentNr`, `Text`, `TextSpeicher`, `PosArt`, `EKMat`, `PosEKMat`, `ME`, `PE`, `VPE`, `Menge`, `MitarbNr`, `NUMatchcode`, `posGUID`)" &
                                " VALUES (@Nr, @SchadenLfdNr, @IdentNr, @Text, @TextSpeicher, @PosArt, @EKMat, @PosEKMat, @pME, @PE, @VPE, @Menge, @MitarbNr, @NUMatchcode, @posGUID)"
                ' AddWithValue takes the parameter type from each property's .NET type. Integer,
                ' Double and String values are sent as such.
                Using CMD As MySqlCommand = New MySqlCommand(SQL, conn)
                    CMD.Parameters.AddWithValue("@Nr", Me.Nr)
                    CMD.Parameters.AddWithValue("@SchadenLfdNr", Me.SchadenLfdNr)
                    CMD.Parameters.AddWithValue("@IdentNr", c_left(Me.IdentNr, 20))
                    CMD.Parameters.AddWithValue("@Text", Me.Text)
                    CMD.Parameters.AddWithValue("@TextSpeicher", Me.TextSpeicher)
                    CMD.Parameters.AddWithValue("@PosArt", c_left(Me.PosArt, 10))
                    CMD.Parameters.AddWithValue("@EKMat", Me.EKMat)
                    CMD.Parameters.AddWithValue("@PosEKMat", Me.PosEKMat)
                    CMD.Parameters.AddWithValue("@pME", c_left(Me.pME, 4))
                    CMD.Parameters.AddWithValue("@PE", Me.PE)
                    CMD.Parameters.AddWithValue("@VPE", Me.VPE)
                    CMD.Parameters.AddWithValue("@Menge", Me.Menge)
                    CMD.Parameters.AddWithValue("@MitarbNr", Me.MitarbNr)
                    CMD.Parameters.AddWithValue("@NUMatchcode", c_left(Me.NUMatchcode, 50))
                    CMD.Parameters.AddWithValue("@posGUID", c_left(Me.posGUID, 36))

                    Try
                        conn.Open()
                        CMD.ExecuteScalar()
                        conn.Close()
                        InsertMySQL = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            msgError(ex)
        End Try

    End Function


    ''' <summary>
    ''' Writes the current property values over the row whose key equals iD. It returns True
    ''' whenever the statement runs without an exception, even if no row had that key.
    ''' </summary>
    Function Update() As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.Update "
        Update = False

        Try
            If dbAuftrag.IsMySQL Then
                Update = UpdateMySQL()
            Else
                Update = UpdateAccess()
            End If


        Catch ex As Exception
            msgError(ex)
        End Try
    End Function

    ''' <summary>
    ''' OleDb update. Unlike the other backend variants, it has no Private modifier, so it is Public
    ''' and can be called directly, bypassing the backend check in Update.
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.Update "
        UpdateAccess = False

        Try

            Using conn As OleDbConnection = dbAuftrag.getConnOleDB
                If IsNothing(conn) Then
                    Exit Try
                End If
                ' Fourteen columns are set; posGUID is not among them, so an update leaves the
                ' stored posGUID as it was at insert. The key is concatenated as a number, e.g. iD
                ' 42 gives "... WHERE iD = 42".
                Dim SQL As String = "UPDATE " & TableName &
                    " SET  [Nr] = ?, [SchadenLfdNr] = ?, [IdentNr] = ?, [Text] = ?, [TextSpeicher] = ?, [PosArt] = ?, [EKMat] = ?, [PosEKMat] = ?, [ME] = ?, [PE] = ?, [VPE] = ?, [Menge] = ?, [MitarbNr] = ?, [NUMatchcode] = ? " &
                    " WHERE iD = " & iD

                ' The fourteen parameters must follow the SET order exactly, because OleDb binds ?
                ' by position.
                Using CMD As OleDbCommand = New OleDbCommand(SQL, conn)

                    CMD.Parameters.Add("@Nr", OleDbType.Integer).Value = Me.Nr
                    CMD.Parameters.Add("@SchadenLfdNr", OleDbType.Integer).Value = Me.SchadenLfdNr
                    CMD.Parameters.Add("@IdentNr", OleDbType.VarChar).Value = c_left(Me.IdentNr, 20)
                    CMD.Parameters.Add("@Text", OleDbType.VarChar).Value = Me.Text
                    CMD.Parameters.Add("@TextSpeicher", OleDbType.VarChar).Value = Me.TextSpeicher
                    CMD.Parameters.Add("@PosArt", OleDbType.VarChar).Value = c_left(Me.PosArt, 10)
                    CMD.Parameters.Add("@EKMat", OleDbType.Double).Value = Me.EKMat
                    CMD.Parameters.Add("@PosEKMat", OleDbType.Double).Value = Me.PosEKMat
                    CMD.Parameters.Add("@pME", OleDbType.VarChar).Value = c_left(Me.pME, 4)
                    CMD.Parameters.Add("@PE", OleDbType.Integer).Value = Me.PE
                    CMD.Parameters.Add("@VPE", OleDbType.Double).Value = Me.VPE
                    CMD.Parameters.Add("@Menge", OleDbType.Double).Value = Me.Menge
                    CMD.Parameters.Add("@MitarbNr", OleDbType.Integer).Value = Me.MitarbNr
                    CMD.Parameters.Add("@NUMatchcode", OleDbType.VarChar).Value = c_left(Me.NUMatchcode, 50)

                    Try
                        conn.Open()
                        ' ExecuteScalar runs the UPDATE, and its result is ignored. The
                        ' affected-row count is not checked.
                        CMD.ExecuteScalar()
                        conn.Close()
                        UpdateAccess = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

    End Function


    ''' <summary>
    ''' MySQL update with the same fourteen columns, the same iD condition and the same result rules
    ''' as the OleDb variant. Parameters are bound by name.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.Update "
        UpdateMySQL = False

        Try

            Using conn As MySqlConnection = dbAuftrag.getConnMySQL
                If IsNothing(conn) Then
                    Exit Try
                End If
                ' The ME column is set from @pME, matching the name used in AddWithValue below.
                Dim SQL As String = "UPDATE " & TableName &
                    " SET  `Nr`=@Nr, `SchadenLfdNr`=@SchadenLfdNr, `IdentNr`=@IdentNr, `Text`=@Text, `TextSpeicher`=@TextSpeicher, `PosArt`=@PosArt, `EKMat`=@EKMat, `PosEKMat`=@PosEKMat, `ME`=@pME, `PE`=@PE, `VPE`=@VPE, `Menge`=@Menge, `MitarbNr`=@MitarbNr, `NUMatchcode`=@NUMatchcode " &
                    " WHERE iD = " & iD

                Using CMD As MySqlCommand = New MySqlCommand(SQL, conn)

                    CMD.Parameters.AddWithValue("@Nr", Me.Nr)
                    CMD.Parameters.AddWithValue("@SchadenLfdNr", Me.SchadenLfdNr)
                    CMD.Parameters.AddWithValue("@IdentNr", c_left(Me.IdentNr, 20))
                    CMD.Parameters.AddWithValue("@Text", Me.Text)
                    CMD.Parameters.AddWithValue("@TextSpeicher", Me.TextSpeicher)
                    CMD.Parameters.AddWithValue("@PosArt", c_left(Me.PosArt, 10))
                    CMD.Parameters.AddWithValue("@EKMat", Me.EKMat)
                    CMD.Parameters.AddWithValue("@PosEKMat", Me.PosEKMat)
                    CMD.Parameters.AddWithValue("@pME", c_left(Me.pME, 4))
                    CMD.Parameters.AddWithValue("@PE", Me.PE)
                    CMD.Parameters.AddWithValue("@VPE", Me.VPE)
                    CMD.Parameters.AddWithValue("@Menge", Me.Menge)
                    CMD.Parameters.AddWithValue("@MitarbNr", Me.MitarbNr)
                    CMD.Parameters.AddWithValue("@NUMatchcode", c_left(Me.NUMatchcode, 50))

                    Try
                        conn.Open()
                        CMD.ExecuteScalar()
                        conn.Close()
                        UpdateMySQL = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Deletes every row matching a raw SQL condition. Unlike ReadByFilter, asterisks are not
    ''' turned into %, so wildcard patterns must already use the SQL form. It returns True when the
    ''' statement ran without an exception, regardless of how many rows were removed.
    ''' </summary>
    Function DeleteByFilter(sFilter As String) As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.DeleteByFilter "
        DeleteByFilter = False

        Try

            If dbAuftrag.IsMySQL Then
                DeleteByFilter = DeleteByFilterMySQL(sFilter)
            Else
                DeleteByFilter = DeleteByFilterAccess(sFilter)
            End If


        Catch ex As Exception
            msgError(ex)
        End Try

    End Function
    ''' <summary>
    ''' OleDb delete. A missing connection exits early and returns False.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.DeleteByFilterMySQL "
        DeleteByFilterAccess = False

        Try

            Using conn As OleDbConnection = dbAuftrag.getConnOleDB
                If IsNothing(conn) Then
                    Exit Try
                End If
                ' sFilter is appended as given. An empty filter produces a statement ending in
                ' "where ", which the database rejects; the exception goes to msgError and the
                ' method returns False, so an empty filter never deletes the whole table.
                Dim SQL As String = "Delete from " & TableName &
                                    " where " & sFilter

                Using CMD As OleDbCommand = New OleDbCommand(SQL, conn)

                    Try
                        conn.Open()
                        CMD.ExecuteScalar()
                        conn.Close()
                        DeleteByFilterAccess = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

    End Function
    ''' <summary>
    ''' MySQL delete, with the same raw-filter handling, result rules and connection cleanup as the
    ''' OleDb variant.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim jobname_for_Error As String = "Function Tab_BuO_AuftragPosMat_Base.DeleteByFilterAccess "
        DeleteByFilterMySQL = False

        Try

            Using conn As MySqlConnection = dbAuftrag.getConnMySQL
                If IsNothing(conn) Then
                    Exit Try
                End If
                ' The double space after Delete has no effect on the SQL. The filter text is
                ' appended after WHERE exactly as passed in.
                Dim SQL As String = "Delete  from " & TableName &
                                    " where " & sFilter

                Using CMD As MySqlCommand = New MySqlCommand(SQL, conn)

                    Try
                        conn.Open()
                        CMD.ExecuteScalar()
                        conn.Close()
                        DeleteByFilterMySQL = True
                    Catch ex As Exception
                        If conn.State <> ConnectionState.Closed Then
                            conn.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            msgError(ex)
        End Try

    End Function


End Class
