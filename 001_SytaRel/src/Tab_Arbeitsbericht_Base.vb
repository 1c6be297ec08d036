Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Abstract record class for one row of the Arbeitsbericht table: each public property mirrors one
''' column, and the public Read, Insert, Update and DeleteByFilter methods copy between the
''' properties and the database. Each public operation checks dbArbeit.IsMySQL on every call and
''' hands off to a MySQL or an Access (OLE DB) variant that builds the same statement in that
''' backend's syntax. No method throws to its caller: every exception goes to msgError, and the
''' outcome is reported only through the Boolean result and NoMatch.
''' </summary>
Public MustInherit Class Tab_Arbeitsbericht_Base

    ''' <summary>
    ''' Group name passed to DB_Check_Init by both constructors; property initializers run before
    ''' the constructor body, so the constructors always see "ARBEIT" here.
    ''' </summary>
    Public Property DBGrp As String = "ARBEIT"
    ''' <summary>
    ''' Concatenated unquoted into every SELECT, INSERT, UPDATE and DELETE built below, so it must
    ''' be a plain table name the backend accepts as written.
    ''' </summary>
    Public Property TableName As String = "Arbeitsbericht"

    ''' <summary>
    ''' Set to True at the start of every read and back to False only when a row has actually been
    ''' loaded; Read and ReadByFilter return its negation. It stays True when no connection is
    ''' returned, when the query fails, or when the filter matches nothing.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    Public Property GUID As String = ""
    ''' <summary>
    ''' Primary key used only in filters and in the WHERE of Update; Insert leaves it out of the
    ''' column list and nothing here reads a new key back, so ID keeps its old value after Insert.
    ''' </summary>
    Public Property ID As Integer = 0
    Public Property ProjektID As Integer = 0
    Public Property Belegart As String = ""
    Public Property BelegNr As Integer = 0
    Public Property TitelID As Integer = 0
    Public Property TitelBez As String = ""
    Public Property MitarbeiterNr As Integer = 0
    ''' <summary>
    ''' Has no initializer, so a fresh object holds DateTime's default (year 1) here and in vonZeit,
    ''' bisZeit and Pause until a read or the caller sets them.
    ''' </summary>
    Public Property Datum As DateTime
    Public Property Arbeiten As String = ""
    ''' <summary>
    ''' Maps to the column spelled KzÜbernommen in every statement; only the property and parameter
    ''' names use the ue spelling.
    ''' </summary>
    Public Property Kzuebernommen As Boolean = False
    Public Property DMGesamt As Double = 0.0
    Public Property Basis As Double = 0.0
    Public Property Projektbez As String = ""
    Public Property Kostenstelle As String = ""
    Public Property LohnGrp As Integer = 0
    Public Property LohnartNr As String = ""
    Public Property LohnProStd As Double = 0.0
    Public Property EKLohn As Double = 0.0
    Public Property Stunden As Double = 0.0
    Public Property LohnProStdGes As Double = 0.0
    Public Property AuftragNr As Integer = 0
    Public Property vonZeit As DateTime
    Public Property bisZeit As DateTime
    ''' <summary>
    ''' Although it holds a duration-like value, it is read with col_date and written with
    ''' cmdPars_AddDate, unlike vonZeit and bisZeit, which go through the time helpers.
    ''' </summary>
    Public Property Pause As DateTime
    Public Property PosID As Integer = 0
    Public Property KzProduktiv As Boolean = False
    Public Property KundenNr As Integer = 0
    Public Property ObjID As Integer = 0


    ''' <summary>
    ''' Leaves every column property at its default, the starting point for building a new row
    ''' before calling Insert.
    ''' </summary>
    Public Sub New() ' Standard constructor

        ' Runs before any read or write so the ARBEIT group is prepared before dbArbeit is used.
        Call DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Loads the row whose key is _ID straight away; the outcome is not returned, so callers must
    ''' test NoMatch afterwards.
    ''' </summary>
    Public Sub New(ByVal _ID As Integer) ' constructor

        Dim sFilter As String
        Dim sFktName As String = "Sub Tab_Arbeitsbericht_Base.new "

        Try
            Call DB_Check_Init(DBGrp)

            ' ID is set before the read, so after a miss ID holds the requested key while the
            ' other properties keep their defaults.
            ID = _ID
            ' Built from an Integer, so the text holds only digits and an optional minus sign; _ID
            ' = 42 gives the filter "ID = 42" and the query SELECT * FROM Arbeitsbericht WHERE ID
            ' = 42.
            sFilter = "ID = " & ID
            ' ReadByFilter catches its own exceptions, so the Catch below is reached mainly when
            ' DB_Check_Init fails.
            ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Reloads this object from the row with key _ID and returns True when one was found. On a miss
    ''' the properties are not reset, so they still hold whatever the previous read or the caller
    ''' left there.
    ''' </summary>
    Public Function Read(ByVal _ID As Integer) As Boolean

        Dim sFilter As String
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.Read "

        Try
            ' Assigned before reading, so ID equals _ID even when no row matches.
            ID = _ID
            sFilter = "ID = " & ID
            ReadByFilter(sFilter)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function

    ''' <summary>
    ''' sFilter is raw SQL for the WHERE clause and sOrderBy raw SQL for ORDER BY; both are pasted
    ''' in unchanged apart from the asterisk replacement. Only the first returned row is loaded, so
    ''' sOrderBy decides which row wins when several match, and an empty filter loads the first row
    ''' of the whole table.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.ReadByFilter " & sFilter

        'columns load
        Try

            ' Checked on every call, so the backend can differ from one call to the next on the
            ' same object.
            If dbArbeit.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If


        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' Access path of ReadByFilter; its column-to-property mapping must stay identical to
    ''' ReadByFilterMySQL, since a column added to one and not the other loads differently on each
    ''' backend.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.ReadByFilterAccess " & sFilter

        'columns load
        Try

            ' Set before the connection check so that every early exit, including a missing
            ' connection, reports no match.
            NoMatch = True
            Dim conn As OleDbConnection = dbArbeit.getConnOleDB()

            If Not IsNothing(conn) Then

                ' The connection from getConnOleDB is disposed when this block ends, whether it
                ' ends normally or through an exception.
                Using (conn)

                    ' create command
                    Dim sql As String = "SELECT * FROM " & TableName
                    ' Len returns the length, and VB treats any non-zero length as True, so an
                    ' empty filter adds no WHERE clause.
                    If Len(sFilter) Then
                        ' Every asterisk in the filter becomes a percent sign, including one
                        ' inside a quoted value; "Kostenstelle LIKE 'A1*'" becomes "Kostenstelle
                        ' LIKE 'A1%'".
                        sFilter = Replace(sFilter, "*", "%", , , vbTextCompare)
                        sql = sql & " WHERE " & sFilter
                    End If
                    ' Same length test as the filter; an empty sort string adds no ORDER BY
                    ' clause.
                    If Len(sOrderBy) Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If

                    Using comm As New OleDbCommand(sql, conn)
                        ' run command and load values
                        Try
                            ' Opened inside the inner Try, so a failed open goes to msgError with
                            ' NoMatch still True.
                            conn.Open()

                            Dim reader As OleDbDataReader = comm.ExecuteReader()
                            ' The loop body runs at most once because of the Exit While below; it
                            ' is used as an "if a row exists" test.
                            While reader.Read()

                                ' Every string column is read through col_Str with the same third
                                ' argument 0, and numeric, date and flag columns through the
                                ' matching col_ helper.
                                GUID = col_Str(reader, "GUID", 0)
                                ID = col_int(reader, "ID")
                                ProjektID = col_int(reader, "ProjektID")
                                Belegart = col_Str(reader, "Belegart", 0)
                                BelegNr = col_int(reader, "BelegNr")
                                TitelID = col_int(reader, "TitelID")
                                TitelBez = col_Str(reader, "TitelBez", 0)
                                MitarbeiterNr = col_int(reader, "MitarbeiterNr")
                                Datum = col_date(reader, "Datum")
                                Arbeiten = col_Str(reader, "Arbeiten", 0)
                                ' The reader is looked up by the umlaut column name, which must
                                ' match the table's spelling exactly.
                                Kzuebernommen = col_bool(reader, "KzÜbernommen")
                                DMGesamt = col_dbl(reader, "DMGesamt")
                                Basis = col_dbl(reader, "Basis")
                                Projektbez = col_Str(reader, "Projektbez", 0)
                                Kostenstelle = col_Str(reader, "Kostenstelle", 0)
                                LohnGrp = col_int(reader, "LohnGrp")
                                LohnartNr = col_Str(reader, "LohnartNr", 0)
                                LohnProStd = col_dbl(reader, "LohnProStd")
                                EKLohn = col_dbl(reader, "EKLohn")
                                Stunden = col_dbl(reader, "Stunden")
                                LohnProStdGes = col_dbl(reader, "LohnProStdGes")
                                AuftragNr = col_int(reader, "AuftragNr")
                                ' The two time-of-day columns use col_Time, while Datum and Pause
                                ' use col_date.
                                vonZeit = col_Time(reader, "vonZeit")
                                bisZeit = col_Time(reader, "bisZeit")
                                Pause = col_date(reader, "Pause")
                                PosID = col_int(reader, "PosID")
                                KzProduktiv = col_bool(reader, "KzProduktiv")
                                KundenNr = col_int(reader, "KundenNr")
                                ObjID = col_int(reader, "ObjID")


                                ' Marks success only after every column has been copied; any rows
                                ' after the first are ignored.
                                NoMatch = False
                                Exit While
                            End While

                            ' Skipped when an exception occurs above; the enclosing Using still
                            ' disposes the connection in that case.
                            conn.Close()

                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try

                    End Using

                End Using

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' MySQL path of ReadByFilter, with the same SQL building and column mapping as
    ''' ReadByFilterAccess; only the connection, command and reader types differ.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.Read "
        'columns load
        Try

            ' Set first so a missing connection or a failed query reports no match.
            NoMatch = True
            Dim conn As MySqlConnection = dbArbeit.getConnMySQL()

            If Not IsNothing(conn) Then

                Using (conn)

                    ' create command
                    Dim sql As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' The asterisk-to-percent rewrite turns Access-style patterns into MySQL
                        ' LIKE wildcards, so callers can pass the same filter to either backend.
                        sFilter = Replace(sFilter, "*", "%", , , vbTextCompare)
                        sql = sql & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sql = sql & " ORDER BY " & sOrderBy
                    End If

                    Using comm As New MySqlCommand(sql, conn)
                        ' run command and load values
                        Try
                            conn.Open()

                            Dim reader As MySqlDataReader = comm.ExecuteReader()
                            ' As on the Access path, at most one row is copied because of the Exit
                            ' While below.
                            While reader.Read()

                                GUID = col_Str(reader, "GUID", 0)
                                ID = col_int(reader, "ID")
                                ProjektID = col_int(reader, "ProjektID")
                                Belegart = col_Str(reader, "Belegart", 0)
                                BelegNr = col_int(reader, "BelegNr")
                                TitelID = col_int(reader, "TitelID")
                                TitelBez = col_Str(reader, "TitelBez", 0)
                                MitarbeiterNr = col_int(reader, "MitarbeiterNr")
                                Datum = col_date(reader, "Datum")
                                Arbeiten = col_Str(reader, "Arbeiten", 0)
                                ' Backtick-free column name with an umlaut; the reader lookup
                                ' needs the exact stored spelling.
                                Kzuebernommen = col_bool(reader, "KzÜbernommen")
                                DMGesamt = col_dbl(reader, "DMGesamt")
                                Basis = col_dbl(reader, "Basis")
                                Projektbez = col_Str(reader, "Projektbez", 0)
                                Kostenstelle = col_Str(reader, "Kostenstelle", 0)
                                LohnGrp = col_int(reader, "LohnGrp")
                                LohnartNr = col_Str(reader, "LohnartNr", 0)
                                LohnProStd = col_dbl(reader, "LohnProStd")
                                EKLohn = col_dbl(reader, "EKLohn")
                                Stunden = col_dbl(reader, "Stunden")
                                LohnProStdGes = col_dbl(reader, "LohnProStdGes")
                                AuftragNr = col_int(reader, "AuftragNr")
                                vonZeit = col_Time(reader, "vonZeit")
                                bisZeit = col_Time(reader, "bisZeit")
                                Pause = col_date(reader, "Pause")
                                PosID = col_int(reader, "PosID")
                                KzProduktiv = col_bool(reader, "KzProduktiv")
                                KundenNr = col_int(reader, "KundenNr")
                                ObjID = col_int(reader, "ObjID")


                                NoMatch = False
                                Exit While
                            End While

                            conn.Close()

                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try

                    End Using

                End Using

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return Not NoMatch

    End Function

    ''' <summary>
    ''' Writes the current properties as a new row and returns True only when the statement ran
    ''' without an exception.
    ''' </summary>
    Public Function Insert() As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.Insert "

        Try

            If dbArbeit.IsMySQL Then
                fRet = InsertMySQL()
            Else    '  access
                fRet = InsertAccess()
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet
    End Function

    ''' <summary>
    ''' Access path of Insert: positional parameters, each bound in the order it is added.
    ''' </summary>
    Private Function InsertAccess() As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.InsertAccess "

        Try

            Dim conn As OleDbConnection = dbArbeit.getConnOleDB()

            If Not IsNothing(conn) Then

                Using (conn)

                    ' create command
                    Dim sql As String = "INSERT INTO " & TableName & " ([GUID], [ProjektID], [Belegart], [BelegNr], [TitelID], [TitelBez], [MitarbeiterNr], [Datum], [Arbeiten], [KzÜbernommen], [DMGesamt], [Basis], [Projektbez], [Kostenstelle], [LohnGrp], [LohnartNr], [LohnProStd], [EKLohn], [Stunden], [LohnProStdGes], [AuftragNr], [vonZeit], [bisZeit], [Pause], [PosID], [KzProduktiv], [KundenNr], [ObjID]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                    Using comm As New OleDbCommand(sql, conn)

                        ' String columns pass through c_left with fixed limits: 36 for GUID, 15
                        ' for Belegart, 255 for TitelBez, 50 for Projektbez, and 10 each for
                        ' Kostenstelle and LohnartNr.
                        comm.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)
                        comm.Parameters.Add("@ProjektID", OleDbType.Integer).Value = ProjektID
                        comm.Parameters.Add("@Belegart", OleDbType.VarChar).Value = c_left(Belegart, 15)
                        comm.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                        comm.Parameters.Add("@TitelID", OleDbType.Integer).Value = TitelID
                        comm.Parameters.Add("@TitelBez", OleDbType.VarChar).Value = c_left(TitelBez, 255)
                        comm.Parameters.Add("@MitarbeiterNr", OleDbType.Integer).Value = MitarbeiterNr
                        ' Datum, vonZeit, bisZeit and Pause go through helper calls placed at
                        ' their column positions, so any reordering must move these calls together
                        ' with the column list.
                        cmdPars_AddDate(comm, "Datum", Datum)
                        ' Arbeiten has no length cut, unlike the other strings, and is sent as
                        ' LongVarChar.
                        comm.Parameters.Add("@Arbeiten", OleDbType.LongVarChar).Value = Arbeiten
                        ' The parameter name differs from the umlaut column name, which does not
                        ' matter here because binding is by position.
                        comm.Parameters.Add("@Kzuebernommen", OleDbType.Boolean).Value = Kzuebernommen
                        comm.Parameters.Add("@DMGesamt", OleDbType.Double).Value = DMGesamt
                        comm.Parameters.Add("@Basis", OleDbType.Double).Value = Basis
                        comm.Parameters.Add("@Projektbez", OleDbType.VarChar).Value = c_left(Projektbez, 50)
                        comm.Parameters.Add("@Kostenstelle", OleDbType.VarChar).Value = c_left(Kostenstelle, 10)
                        comm.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = LohnGrp
                        comm.Parameters.Add("@LohnartNr", OleDbType.VarChar).Value = c_left(LohnartNr, 10)
                        comm.Parameters.Add("@LohnProStd", OleDbType.Double).Value = LohnProStd
                        comm.Parameters.Add("@EKLohn", OleDbType.Double).Value = EKLohn
                        comm.Parameters.Add("@Stunden", OleDbType.Double).Value = Stunden
                        comm.Parameters.Add("@LohnProStdGes", OleDbType.Double).Value = LohnProStdGes
                        comm.Parameters.Add("@AuftragNr", OleDbType.Integer).Value = AuftragNr
                        CmdPars_AddTime(comm, "vonZeit", vonZeit)
                        CmdPars_AddTime(comm, "bisZeit", bisZeit)
                        cmdPars_AddDate(comm, "Pause", Pause)
                        comm.Parameters.Add("@PosID", OleDbType.Integer).Value = PosID
                        comm.Parameters.Add("@KzProduktiv", OleDbType.Boolean).Value = KzProduktiv
                        comm.Parameters.Add("@KundenNr", OleDbType.Integer).Value = KundenNr
                        comm.Parameters.Add("@ObjID", OleDbType.Integer).Value = ObjID

                        Try
                            conn.Open()

                            ' ExecuteScalar runs the INSERT and its return value is discarded;
                            ' success is judged only by the absence of an exception.
                            comm.ExecuteScalar()

                            conn.Close()
                            ' Set only after the connection has closed normally, so any failure
                            ' above leaves the result False.
                            fRet = True

                        Catch ex As Exception

                            ' Closes an opened connection before reporting, so the error handling
                            ' does not leave it open while msgError runs.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")

                        End Try

                    End Using

                End Using

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet
    End Function
    ''' <summary>
    ''' MySQL path of Insert: named parameters, so each AddWithValue name must match an @
    ''' placeholder in the SQL, while the order of the calls does not matter.
    ''' </summary>
    Private Function InsertMySQL() As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.InsertMySQL "

        Try

            Dim conn As MySqlConnection = dbArbeit.getConnMySQL()

            If Not IsNothing(conn) Then

                Using (conn)

                    ' create command
                    Dim sql As String = "INSERT INTO " & TableName & " (`GUID`, `ProjektID`, `Belegart`, `BelegNr`, `TitelID`, `TitelBez`, `MitarbeiterNr`, `Datum`, `Arbeiten`, `KzÜbernommen`, `DMGesamt`, `Basis`, `Projektbez`, `Kostenstelle`, `LohnGrp`, `LohnartNr`, `LohnProStd`, `EKLohn`, `Stunden`, `LohnProStdGes`, `AuftragNr`, `vonZeit`, `bisZeit`, `Pause`, `PosID`, `KzProduktiv`, `KundenNr`, `ObjID`) VALUES (@GUID, @ProjektID, @Belegart, @BelegNr, @TitelID, @TitelBez, @MitarbeiterNr, @Datum, @Arbeiten, @Kzuebernommen, @DMGesamt, @Basis, @Projektbez, @Kostenstelle, @LohnGrp, @LohnartNr, @LohnProStd, @EKLohn, @Stunden, @LohnProStdGes, @AuftragNr, @vonZeit, @bisZeit, @Pause, @PosID, @KzProduktiv, @KundenNr, @ObjID)"

                    Using comm As New MySqlCommand(sql, conn)

                        ' AddWithValue lets the connector infer each database type from the .NET
                        ' value, and the same c_left limits as on the Access path apply.
                        comm.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                        comm.Parameters.AddWithValue("@ProjektID", ProjektID)
                        comm.Parameters.AddWithValue("@Belegart", c_left(Belegart, 15))
                        comm.Parameters.AddWithValue("@BelegNr", BelegNr)
                        comm.Parameters.AddWithValue("@TitelID", TitelID)
                        comm.Parameters.AddWithValue("@TitelBez", c_left(TitelBez, 255))
                        comm.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                        cmdPars_AddDate(comm, "Datum", Datum)
                        comm.Parameters.AddWithValue("@Arbeiten", Arbeiten)
                        comm.Parameters.AddWithValue("@Kzuebernommen", Kzuebernommen)
                        comm.Parameters.AddWithValue("@DMGesamt", DMGesamt)
                        comm.Parameters.AddWithValue("@Basis", Basis)
                        comm.Parameters.AddWithValue("@Projektbez", c_left(Projektbez, 50))
                        comm.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                        comm.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        comm.Parameters.AddWithValue("@LohnartNr", c_left(LohnartNr, 10))
                        comm.Parameters.AddWithValue("@LohnProStd", LohnProStd)
                        comm.Parameters.AddWithValue("@EKLohn", EKLohn)
                        comm.Parameters.AddWithValue("@Stunden", Stunden)
                        comm.Parameters.AddWithValue("@LohnProStdGes", LohnProStdGes)
                        comm.Parameters.AddWithValue("@AuftragNr", AuftragNr)
                        CmdPars_AddTime(comm, "vonZeit", vonZeit)
                        CmdPars_AddTime(comm, "bisZeit", bisZeit)
                        cmdPars_AddDate(comm, "Pause", Pause)
                        comm.Parameters.AddWithValue("@PosID", PosID)
                        comm.Parameters.AddWithValue("@KzProduktiv", KzProduktiv)
                        comm.Parameters.AddWithValue("@KundenNr", KundenNr)
                        comm.Parameters.AddWithValue("@ObjID", ObjID)

                        Try
                            conn.Open()

                            ' As in the Access path, only the absence of an exception counts as
                            ' success; the number of rows affected is not checked.
                            comm.ExecuteScalar()

                            conn.Close()
                            fRet = True

                        Catch ex As Exception

                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")

                        End Try

                    End Using

                End Using

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet
    End Function

    ''' <summary>
    ''' Overwrites the row whose key equals ID with all current property values. Fields never loaded
    ''' or set are written as their defaults, so the object is normally filled by Read before
    ''' Update.
    ''' </summary>
    Public Function Update() As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.Update "

        Try

            If dbArbeit.IsMySQL Then
                fRet = UpdateMySQL()
            Else    '  access
                fRet = UpdateAccess()
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet
    End Function
    ''' <summary>
    ''' Access path of Update. Unlike the other backend variants it is Public, so a direct call uses
    ''' OLE DB whatever dbArbeit.IsMySQL says.
    ''' </summary>
    Public Function UpdateAccess() As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.Update "

        Try

            Dim conn As OleDbConnection = dbArbeit.getConnOleDB()

            If Not IsNothing(conn) Then

                Using (conn)

                    ' create command
                    Dim sql As String = "UPDATE " & TableName & " SET  [GUID] = ?, [ProjektID] = ?, [Belegart] = ?, [BelegNr] = ?, [TitelID] = ?, [TitelBez] = ?, [MitarbeiterNr] = ?, [Datum] = ?, [Arbeiten] = ?, [KzÜbernommen] = ?, [DMGesamt] = ?, [Basis] = ?, [Projektbez] = ?, [Kostenstelle] = ?, [LohnGrp] = ?, [LohnartNr] = ?, [LohnProStd] = ?, [EKLohn] = ?, [Stunden] = ?, [LohnProStdGes] = ?, [AuftragNr] = ?, [vonZeit] = ?, [bisZeit] = ?, [Pause] = ?, [PosID] = ?, [KzProduktiv] = ?, [KundenNr] = ?, [ObjID] = ?  WHERE ID = " & ID

                    ' Binding is positional, so the parameter sequence below must mirror the SET
                    ' list column for column.
                    Using comm As New OleDbCommand(sql, conn)

                        comm.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)
                        comm.Parameters.Add("@ProjektID", OleDbType.Integer).Value = ProjektID
                        comm.Parameters.Add("@Belegart", OleDbType.VarChar).Value = c_left(Belegart, 15)
                        comm.Parameters.Add("@BelegNr", OleDbType.Integer).Value = BelegNr
                        comm.Parameters.Add("@TitelID", OleDbType.Integer).Value = TitelID
                        comm.Parameters.Add("@TitelBez", OleDbType.VarChar).Value = c_left(TitelBez, 255)
                        comm.Parameters.Add("@MitarbeiterNr", OleDbType.Integer).Value = MitarbeiterNr
                        cmdPars_AddDate(comm, "Datum", Datum)
                        comm.Parameters.Add("@Arbeiten", OleDbType.LongVarChar).Value = Arbeiten
                        comm.Parameters.Add("@Kzuebernommen", OleDbType.Boolean).Value = Kzuebernommen
                        comm.Parameters.Add("@DMGesamt", OleDbType.Double).Value = DMGesamt
                        comm.Parameters.Add("@Basis", OleDbType.Double).Value = Basis
                        comm.Parameters.Add("@Projektbez", OleDbType.VarChar).Value = c_left(Projektbez, 50)
                        comm.Parameters.Add("@Kostenstelle", OleDbType.VarChar).Value = c_left(Kostenstelle, 10)
                        comm.Parameters.Add("@LohnGrp", OleDbType.Integer).Value = LohnGrp
                        comm.Parameters.Add("@LohnartNr", OleDbType.VarChar).Value = c_left(LohnartNr, 10)
                        comm.Parameters.Add("@LohnProStd", OleDbType.Double).Value = LohnProStd
                        comm.Parameters.Add("@EKLohn", OleDbType.Double).Value = EKLohn
                        comm.Parameters.Add("@Stunden", OleDbType.Double).Value = Stunden
                        comm.Parameters.Add("@LohnProStdGes", OleDbType.Double).Value = LohnProStdGes
                        comm.Parameters.Add("@AuftragNr", OleDbType.Integer).Value = AuftragNr
                        CmdPars_AddTime(comm, "vonZeit", vonZeit)
                        CmdPars_AddTime(comm, "bisZeit", bisZeit)
                        cmdPars_AddDate(comm, "Pause", Pause)
                        comm.Parameters.Add("@PosID", OleDbType.Integer).Value = PosID
                        comm.Parameters.Add("@KzProduktiv", OleDbType.Boolean).Value = KzProduktiv
                        comm.Parameters.Add("@KundenNr", OleDbType.Integer).Value = KundenNr
                        comm.Parameters.Add("@ObjID", OleDbType.Integer).Value = ObjID

                        Try
                            conn.Open()

                            ' The number of changed rows is not inspected, so True means only that
                            ' the statement ran.
                            comm.ExecuteScalar()

                            conn.Close()
                            fRet = True

                        Catch ex As Exception

                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")

                        End Try

                    End Using

                End Using

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet
    End Function

    ''' <summary>
    ''' MySQL path of Update, using named parameters that must match the @ names in the SET list.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.Update "

        Try

            Dim conn As MySqlConnection = dbArbeit.getConnMySQL()

            If Not IsNothing(conn) Then

                Using (conn)

                    ' create command
                    Dim sql As String = "UPDATE " & TableName & " SET  `GUID`=@GUID, `ProjektID`=@ProjektID, `Belegart`=@Belegart, `BelegNr`=@BelegNr, `TitelID`=@TitelID, `TitelBez`=@TitelBez, `MitarbeiterNr`=@MitarbeiterNr, `Datum`=@Datum, `Arbeiten`=@Arbeiten, `KzÜbernommen`=@Kzuebernommen, `DMGesamt`=@DMGesamt, `Basis`=@Basis, `Projektbez`=@Projektbez, `Kostenstelle`=@Kostenstelle, `LohnGrp`=@LohnGrp, `LohnartNr`=@LohnartNr, `LohnProStd`=@LohnProStd, `EKLohn`=@EKLohn, `Stunden`=@Stunden, `LohnProStdGes`=@LohnProStdGes, `AuftragNr`=@AuftragNr, `vonZeit`=@vonZeit, `bisZeit`=@bisZeit, `Pause`=@Pause, `PosID`=@PosID, `KzProduktiv`=@KzProduktiv, `KundenNr`=@KundenNr, `ObjID`=@ObjID  WHERE ID = " & ID

                    Using comm As New MySqlCommand(sql, conn)

                        comm.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                        comm.Parameters.AddWithValue("@ProjektID", ProjektID)
                        comm.Parameters.AddWithValue("@Belegart", c_left(Belegart, 15))
                        comm.Parameters.AddWithValue("@BelegNr", BelegNr)
                        comm.Parameters.AddWithValue("@TitelID", TitelID)
                        comm.Parameters.AddWithValue("@TitelBez", c_left(TitelBez, 255))
                        comm.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                        cmdPars_AddDate(comm, "Datum", Datum)
                        comm.Parameters.AddWithValue("@Arbeiten", Arbeiten)
                        comm.Parameters.AddWithValue("@Kzuebernommen", Kzuebernommen)
                        comm.Parameters.AddWithValue("@DMGesamt", DMGesamt)
                        comm.Parameters.AddWithValue("@Basis", Basis)
                        comm.Parameters.AddWithValue("@Projektbez", c_left(Projektbez, 50))
                        comm.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                        comm.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        comm.Parameters.AddWithValue("@LohnartNr", c_left(LohnartNr, 10))
                        comm.Parameters.AddWithValue("@LohnProStd", LohnProStd)
                        comm.Parameters.AddWithValue("@EKLohn", EKLohn)
                        comm.Parameters.AddWithValue("@Stunden", Stunden)
                        comm.Parameters.AddWithValue("@LohnProStdGes", LohnProStdGes)
                        comm.Parameters.AddWithValue("@AuftragNr", AuftragNr)
                        CmdPars_AddTime(comm, "vonZeit", vonZeit)
                        CmdPars_AddTime(comm, "bisZeit", bisZeit)
                        cmdPars_AddDate(comm, "Pause", Pause)
                        comm.Parameters.AddWithValue("@PosID", PosID)
                        comm.Parameters.AddWithValue("@KzProduktiv", KzProduktiv)
                        comm.Parameters.AddWithValue("@KundenNr", KundenNr)
                        comm.Parameters.AddWithValue("@ObjID", ObjID)

                        Try
                            conn.Open()

                            ' As on the Access path, success means no exception, not that a row
                            ' was changed.
                            comm.ExecuteScalar()

                            conn.Close()
                            fRet = True

                        Catch ex As Exception

                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")

                        End Try

                    End Using

                End Using

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet
    End Function

    ''' <summary>
    ''' Deletes every row matching the raw WHERE text in sFilter. Unlike ReadByFilter, there is no
    ''' asterisk rewrite and no empty check, so an empty filter yields the incomplete statement "...
    ''' where " and fails into msgError, returning False.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.DeleteByFilter "

        Try

            If dbArbeit.IsMySQL Then
                fRet = DeleteByFilterMySQL(sFilter)
            Else    '  access
                fRet = DeleteByFilterAccess(sFilter)
            End If


        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet
    End Function
    ''' <summary>
    ''' Access path of DeleteByFilter; the filter is concatenated unchanged into the statement.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.DeleteByFilterMySQL "

        Try

            Dim conn As OleDbConnection = dbArbeit.getConnOleDB()

            If Not IsNothing(conn) Then

                Using (conn)
                    ' A filter such as "ProjektID = 12" removes all matching rows, not just one.
                    Dim sql As String = "Delete from " & TableName & " where " & sFilter

                    Using comm As New OleDbCommand(sql, conn)

                        Try
                            conn.Open()

                            ' ExecuteScalar runs the DELETE; the deleted-row count is not
                            ' returned, so zero matches still gives True.
                            comm.ExecuteScalar()

                            conn.Close()
                            fRet = True

                        Catch ex As Exception

                            ' Closes the connection if the failure happened after it was opened,
                            ' then reports the error.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")

                        End Try

                    End Using

                End Using

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet

    End Function

    ''' <summary>
    ''' MySQL path of DeleteByFilter, building the same statement as the Access variant from the raw
    ''' filter.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean

        Dim fRet As Boolean = False
        Dim sFktName As String = "Function Tab_Arbeitsbericht_Base.DeleteByFilterAccess "

        Try

            Dim conn As MySqlConnection = dbArbeit.getConnMySQL()

            If Not IsNothing(conn) Then

                Using (conn)
                    ' The filter must be valid MySQL syntax as given, since no wildcard
                    ' translation is applied here.
                    Dim sql As String = "Delete  from " & TableName & " where " & sFilter

                    Using comm As New MySqlCommand(sql, conn)

                        Try
                            conn.Open()

                            ' Success again means only that no exception occurred; the number of
                            ' removed rows is not checked.
                            comm.ExecuteScalar()

                            conn.Close()
                            fRet = True

                        Catch ex As Exception

                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            Call msgError(ex, "")
                        End Try

                    End Using

                End Using

            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return fRet
    End Function

End Class
