Option Compare Text

''' <summary>
''' Holds one row of the ArtSet table as public properties and moves it between those properties and
''' the database, using either an OleDb (Access) connection or a MySQL connection. Each public
''' operation (Read, ReadByFilter, Insert, Update, DeleteByFilter) checks dbSet.IsMySQL on every
''' call and hands off to a private variant for that provider. The variants build the same column
''' list with different quoting and parameter styles. The properties are the shared state: reads
''' overwrite them from the first matching row, inserts and updates send them out, and TiteliD links
''' the steps, because Insert sets it to the new key and Update uses it in its WHERE clause. Both
''' constructors call DB_Check_Init(DBGrp) before any database access, and every error goes to
''' msgError, so callers learn of failure only through a False result or NoMatch.
''' </summary>
Public MustInherit Class Tab_ArtSet_Base

    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors. VB runs property initializers before the
    ''' constructor body, so the value is already "SET" when that call happens.
    ''' </summary>
    Public Property DBGrp As String = "SET"             ' required to get the right db-conn from pool
    ''' <summary>
    ''' Concatenated as the table name into every SELECT, INSERT, UPDATE and DELETE built below, so
    ''' changing it redirects all of them at once.
    ''' </summary>
    Public Property TableName As String = "ArtSet"
    ''' <summary>
    ''' Result flag of the last read. Both read variants set it to True first and back to False only
    ''' after a row's values have been copied. Read and ReadByFilter return its negation. Before any
    ''' read it keeps its initial False.
    ''' </summary>
    Public Property NoMatch As Boolean = False


    ' ***** Table fields
    Public Property TiteliD As Integer = 0
    ''' <summary>
    ''' Passed through c_left with 20 before it goes to the database on insert and update, in both
    ''' providers.
    ''' </summary>
    Public Property TitelNr As String = ""
    Public Property Nr As Integer = 0
    Public Property ParentID As Integer = 0
    Public Property TitelNrInt As Double = 0.0
    ''' <summary>
    ''' Passed through c_left with 255 on insert and update.
    ''' </summary>
    Public Property TitelBez As String = ""
    ''' <summary>
    ''' Unlike the other string fields it is sent without c_left. On Access it is bound as
    ''' LongVarChar rather than VarChar.
    ''' </summary>
    Public Property TitelText As String = ""
    ''' <summary>
    ''' The cost, markup and sale amounts from here on are stored and sent exactly as set. Nothing
    ''' in this class derives one from another, so a caller that changes one must keep the related
    ''' totals consistent itself.
    ''' </summary>
    Public Property TitelEKMat As Double = 0.0
    Public Property TitelEKLohn As Double = 0.0
    Public Property TitelEK As Double = 0.0
    Public Property TitelAufschlagMat As Double = 0.0
    Public Property TitelAufschlagLohn As Double = 0.0
    Public Property TitelAufschlag As Double = 0.0
    Public Property TitelVKMat As Double = 0.0
    Public Property TitelVKLohn As Double = 0.0
    Public Property TitelVK As Double = 0.0
    Public Property TitelLohnMin As Double = 0.0
    Public Property pME As String = ""
    ''' <summary>
    ''' Sent as an Integer parameter on Access.
    ''' </summary>
    Public Property PE As Integer = 0
    Public Property VPE As Double = 0.0
    ''' <summary>
    ''' Has no initializer, so until a read assigns it, it holds the Date default of 1/1/0001
    ''' 00:00:00. Both providers write it through cmdPars_AddDate instead of a plain parameter add.
    ''' </summary>
    Public Property Datum As Date
    ''' <summary>
    ''' Read through col_bool and bound as OleDbType.Boolean on Access.
    ''' </summary>
    Public Property KzFestpreis As Boolean = False
    Public Property CuNotierung As Double = 0.0
    Public Property TitelBildID As Integer = 0
    Public Property TitelBildSize As Double = 0.0
    Public Property TitelVKInclMwst As Double = 0.0
    ''' <summary>
    ''' Passed through c_left with 10 on insert and update.
    ''' </summary>
    Public Property Titelart As String = ""
    Public Property TitelCuGewicht As Double = 0.0
    Public Property LohnHptGrp As Integer = 0
    Public Property LohnGrp As Integer = 0
    ''' <summary>
    ''' Passed through c_left with 20 on insert and update.
    ''' </summary>
    Public Property Matchcode As String = ""
    Public Property ErloesGrp As Integer = 0
    Public Property TitelEKFremd As Double = 0.0
    Public Property TitelCuBasis As Integer = 0
    Public Property TitelEKMasch As Double = 0.0
    Public Property TitelAufschlagFremd As Double = 0.0
    Public Property TitelAufschlagMasch As Double = 0.0
    Public Property TitelVKFremd As Double = 0.0
    Public Property TitelVKMasch As Double = 0.0
    ''' <summary>
    ''' Passed through c_left with 20 on insert and update.
    ''' </summary>
    Public Property Grp As String = ""
    Public Property TitelBetrag35a As Double = 0.0


    ''' <summary>
    ''' Creates an empty record with all field defaults and no read. This is the starting point for
    ''' filling the properties and then calling Insert.
    ''' </summary>
    Public Sub New()
        ' *** initiale select of the static Variables (from DB)
        DB_Check_Init(DBGrp)            ' important order
    End Sub

    ''' <summary>
    ''' Loads a record by key. Errors are caught and passed to msgError, so construction never fails
    ''' outward; check NoMatch afterward to know whether a row was found.
    ''' </summary>
    Public Sub New(_TiteliD As Integer)
        Dim sFn As String = "Sub Tab_ArtSet_Base.new "
        Try
            ' *** initiate table class record
            DB_Check_Init(DBGrp)            ' important order

            ' *** read record
            TiteliD = _TiteliD
            ' For an id of 42 the filter is "TiteliD = 42", which ReadByFilter turns into "SELECT
            ' * FROM ArtSet WHERE TiteliD = 42".
            Dim sFilter As String = "TiteliD = " & TiteliD
            ' The Boolean result is ignored here; the outcome stays available in NoMatch.
            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' TiteliD is set before the read. When no row matches, the loop body never runs, so TiteliD
    ''' keeps the requested value while every other property keeps whatever it held before. Callers
    ''' must check the result before trusting the fields.
    ''' </summary>
    Public Function Read(_TiteliD As Integer) As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.Read "

        Try
            TiteliD = _TiteliD
            Dim sFilter As String = "TiteliD = " & TiteliD
            ReadByFilter(sFilter)

        Catch ex As Exception
            msgError(ex, "")
        End Try

        ' True only when a row was copied. A missing connection or a query error leaves NoMatch
        ' True, so this returns False in those cases too.
        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' sFilter is raw SQL placed after WHERE, and sOrderBy is raw SQL placed after ORDER BY,
    ''' neither including its keyword. Only the first returned row is copied, so when several rows
    ''' match, sOrderBy decides which one the properties receive.
    ''' </summary>
    Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.ReadByFilter " & sFilter

        Try
            ' The provider is checked on every call rather than once per object, so each operation
            ' follows the current setting of dbSet.
            If dbSet.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not (NoMatch)
    End Function


    ''' <summary>
    ''' Builds a SELECT on the OleDb connection, copies the first row into the properties, and
    ''' returns whether one was found.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.ReadByFilterAccess " & sFilter

        Try
            ' Reset before anything can fail, so an exception, a Nothing connection, or an empty
            ' result all report no match.
            NoMatch = True
            Using dbConnOL As OleDb.OleDbConnection = dbSet.getConnOleDB
                ' If getConnOleDB yields Nothing, the whole query is skipped and the function
                ' returns False with NoMatch still True.
                If IsNothing(dbConnOL) = False Then
                    Dim sqlstr As String = "SELECT * FROM " & TableName
                    ' An empty filter adds no WHERE clause, so the first row of the whole table,
                    ' in sOrderBy order if given, is loaded.
                    If Len(sFilter) <> 0 Then
                        ' Every asterisk in the filter becomes a percent sign. For example,
                        ' "TitelNr LIKE 'A1*'" becomes "TitelNr LIKE 'A1%'". The replacement
                        ' applies to the whole filter text, not only inside LIKE patterns.
                        sFilter = Replace(sFilter, "*", "%")    ' Replace der Wildcard
                        sqlstr = sqlstr & " WHERE " & sFilter
                    End If
                    ' Appended after the optional WHERE, giving for example "SELECT * FROM ArtSet
                    ' WHERE Grp = 'X' ORDER BY TitelNrInt".
                    If Len(sOrderBy) <> 0 Then sqlstr = sqlstr & " ORDER BY " & sOrderBy
                    Using oCmd As New OleDb.OleDbCommand(sqlstr, dbConnOL)
                        Try
                            dbConnOL.Open()
                            Dim drOL As OleDb.OleDbDataReader = oCmd.ExecuteReader
                            ' The loop is used as a single-row fetch; the Exit While after the
                            ' last assignment stops it after the first row.
                            While drOL.Read()
                                ' *** get values
                                TiteliD = col_int(drOL, "TiteliD")
                                TitelNr = col_Str(drOL, "TitelNr", 0)
                                Nr = col_int(drOL, "Nr")
                                ParentID = col_int(drOL, "ParentID")
                                TitelNrInt = col_dbl(drOL, "TitelNrInt")
                                TitelBez = col_Str(drOL, "TitelBez", 0)
                                TitelText = col_Str(drOL, "TitelText", 0)
                                TitelEKMat = col_dbl(drOL, "TitelEKMat")
                                TitelEKLohn = col_dbl(drOL, "TitelEKLohn")
                                TitelEK = col_dbl(drOL, "TitelEK")
                                TitelAufschlagMat = col_dbl(drOL, "TitelAufschlagMat")
                                TitelAufschlagLohn = col_dbl(drOL, "TitelAufschlagLohn")
                                TitelAufschlag = col_dbl(drOL, "TitelAufschlag")
                                TitelVKMat = col_dbl(drOL, "TitelVKMat")
                                TitelVKLohn = col_dbl(drOL, "TitelVKLohn")
                                TitelVK = col_dbl(drOL, "TitelVK")
                                TitelLohnMin = col_dbl(drOL, "TitelLohnMin")
                                ' Column ME is stored into pME. The write statements use the same
                                ' ME column, so a read followed by an update keeps the value in
                                ' place.
                                pME = col_Str(drOL, "ME", 0)
                                PE = col_int(drOL, "PE")
                                VPE = col_dbl(drOL, "VPE")
                                Datum = col_date(drOL, "Datum")
                                KzFestpreis = col_bool(drOL, "KzFestpreis")
                                CuNotierung = col_dbl(drOL, "CuNotierung")
                                TitelBildID = col_int(drOL, "TitelBildID")
                                TitelBildSize = col_dbl(drOL, "TitelBildSize")
                                TitelVKInclMwst = col_dbl(drOL, "TitelVKInclMwst")
                                Titelart = col_Str(drOL, "Titelart", 0)
                                TitelCuGewicht = col_dbl(drOL, "TitelCuGewicht")
                                LohnHptGrp = col_int(drOL, "LohnHptGrp")
                                LohnGrp = col_int(drOL, "LohnGrp")
                                Matchcode = col_Str(drOL, "Matchcode", 0)
                                ' The column name must keep the umlaut to match the table.
                                ErloesGrp = col_int(drOL, "ErlösGrp")
                                TitelEKFremd = col_dbl(drOL, "TitelEKFremd")
                                TitelCuBasis = col_int(drOL, "TitelCuBasis")
                                TitelEKMasch = col_dbl(drOL, "TitelEKMasch")
                                TitelAufschlagFremd = col_dbl(drOL, "TitelAufschlagFremd")
                                TitelAufschlagMasch = col_dbl(drOL, "TitelAufschlagMasch")
                                TitelVKFremd = col_dbl(drOL, "TitelVKFremd")
                                TitelVKMasch = col_dbl(drOL, "TitelVKMasch")
                                Grp = col_Str(drOL, "Grp", 0)
                                TitelBetrag35a = col_dbl(drOL, "TitelBetrag35a")
                                ' Set only after every field has been assigned. An exception
                                ' partway through leaves some properties already overwritten while
                                ' NoMatch stays True.
                                NoMatch = False
                                Exit While
                            End While
                            ' Reached only when no exception occurred. On an error the enclosing
                            ' Using disposes the connection.
                            dbConnOL.Close()
                        Catch ex As Exception
                            ' This inner handler covers opening, executing and reading. It reports
                            ' through msgError and lets the function fall through to return Not
                            ' NoMatch.
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' The MySQL counterpart of ReadByFilterAccess. It builds the same statement and field mapping
    ''' but uses MySqlClient connection, command and reader types.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.Read "

        Try
            NoMatch = True
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
                If IsNothing(dbConn) = False Then
                    Dim sqlstr As String = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Performs the same asterisk-to-percent replacement as the Access variant;
                        ' percent is the MySQL LIKE wildcard.
                        sFilter = Replace(sFilter, "*", "%")    ' Replace der Wildcard
                        sqlstr = sqlstr & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then sqlstr = sqlstr & " ORDER BY " & sOrderBy
                    Using oCmd As New MySql.Data.MySqlClient.MySqlCommand(sqlstr, dbConn)
                        Try
                            dbConn.Open()
                            Dim dr As MySql.Data.MySqlClient.MySqlDataReader = oCmd.ExecuteReader
                            ' Only the first row is copied, because Exit While leaves after it.
                            ' Further matching rows are ignored.
                            While dr.Read()
                                ' *** get values
                                TiteliD = col_int(dr, "TiteliD")
                                TitelNr = col_Str(dr, "TitelNr", 0)
                                Nr = col_int(dr, "Nr")
                                ParentID = col_int(dr, "ParentID")
                                TitelNrInt = col_dbl(dr, "TitelNrInt")
                                TitelBez = col_Str(dr, "TitelBez", 0)
                                TitelText = col_Str(dr, "TitelText", 0)
                                TitelEKMat = col_dbl(dr, "TitelEKMat")
                                TitelEKLohn = col_dbl(dr, "TitelEKLohn")
                                TitelEK = col_dbl(dr, "TitelEK")
                                TitelAufschlagMat = col_dbl(dr, "TitelAufschlagMat")
                                TitelAufschlagLohn = col_dbl(dr, "TitelAufschlagLohn")
                                TitelAufschlag = col_dbl(dr, "TitelAufschlag")
                                TitelVKMat = col_dbl(dr, "TitelVKMat")
                                TitelVKLohn = col_dbl(dr, "TitelVKLohn")
                                TitelVK = col_dbl(dr, "TitelVK")
                                TitelLohnMin = col_dbl(dr, "TitelLohnMin")
                                ' Column ME into pME, as in the Access variant.
                                pME = col_Str(dr, "ME", 0)
                                PE = col_int(dr, "PE")
                                VPE = col_dbl(dr, "VPE")
                                Datum = col_date(dr, "Datum")
                                KzFestpreis = col_bool(dr, "KzFestpreis")
                                CuNotierung = col_dbl(dr, "CuNotierung")
                                TitelBildID = col_int(dr, "TitelBildID")
                                TitelBildSize = col_dbl(dr, "TitelBildSize")
                                TitelVKInclMwst = col_dbl(dr, "TitelVKInclMwst")
                                Titelart = col_Str(dr, "Titelart", 0)
                                TitelCuGewicht = col_dbl(dr, "TitelCuGewicht")
                                LohnHptGrp = col_int(dr, "LohnHptGrp")
                                LohnGrp = col_int(dr, "LohnGrp")
                                Matchcode = col_Str(dr, "Matchcode", 0)
                                ' Column name with umlaut, as in the Access variant.
                                ErloesGrp = col_int(dr, "ErlösGrp")
                                TitelEKFremd = col_dbl(dr, "TitelEKFremd")
                                TitelCuBasis = col_int(dr, "TitelCuBasis")
                                TitelEKMasch = col_dbl(dr, "TitelEKMasch")
                                TitelAufschlagFremd = col_dbl(dr, "TitelAufschlagFremd")
                                TitelAufschlagMasch = col_dbl(dr, "TitelAufschlagMasch")
                                TitelVKFremd = col_dbl(dr, "TitelVKFremd")
                                TitelVKMasch = col_dbl(dr, "TitelVKMasch")
                                Grp = col_Str(dr, "Grp", 0)
                                TitelBetrag35a = col_dbl(dr, "TitelBetrag35a")
                                ' Cleared only after all assignments succeed, so a failure
                                ' mid-copy still reports no match.
                                NoMatch = False
                                Exit While
                            End While
                            dbConn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' Dispatches to the provider-specific insert. It returns True only when the statement ran
    ''' without an exception; in that case TiteliD has been replaced by the key of the new row.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.Insert "

        Dim bRet As Boolean = False
        Try

            If dbSet.IsMySQL Then
                bRet = InsertMySQL()
            Else
                bRet = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function


    ''' <summary>
    ''' Inserts all properties except TiteliD, then reads the generated key through OleDb_GetAutoID
    ''' into TiteliD.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.InsertAccess "

        Dim bRet As Boolean = False

        Try
            Using dbConnOL As OleDb.OleDbConnection = dbSet.getConnOleDB
                If IsNothing(dbConnOL) = False Then
                    ' TiteliD is absent from the column list, so its current value is not written;
                    ' the database assigns the key. The statement lists 40 columns with 40
                    ' positional placeholders.
                    Dim sqlstr As String = "INSERT INTO " & TableName & " ([TitelNr], [Nr], [ParentID], [TitelNrInt], [TitelBez], [TitelText], [TitelEKMat], [TitelEKLohn], [TitelEK], [TitelAufschlagMat], [TitelAufschlagLohn], [TitelAufschlag], [TitelVKMat], [TitelVKLohn], [TitelVK], [TitelLohnMin], [ME], [PE], [VPE], [Datum], [KzFestpreis], [CuNotierung], [TitelBildID], [TitelBildSize], [TitelVKInclMwst], [Titelart], [TitelCuGewicht], [LohnHptGrp], [LohnGrp], [Matchcode], [ErlösGrp], [TitelEKFremd], [TitelCuBasis], [TitelEKMasch], [TitelAufschlagFremd], [TitelAufschlagMasch], [TitelVKFremd], [TitelVKMasch], [Grp], [TitelBetrag35a]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using oCmd As New OleDb.OleDbCommand(sqlstr, dbConnOL)
                        ' OleDb binds "?" placeholders by position, not by name. The order of the
                        ' Parameters.Add calls below must follow the column order in the INSERT
                        ' exactly; the @ names serve only as labels.
                        oCmd.Parameters.Add("@TitelNr", OleDb.OleDbType.VarChar).Value = c_left(TitelNr, 20)
                        oCmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Nr
                        oCmd.Parameters.Add("@ParentID", OleDb.OleDbType.Integer).Value = ParentID
                        oCmd.Parameters.Add("@TitelNrInt", OleDb.OleDbType.Double).Value = TitelNrInt
                        oCmd.Parameters.Add("@TitelBez", OleDb.OleDbType.VarChar).Value = c_left(TitelBez, 255)
                        oCmd.Parameters.Add("@TitelText", OleDb.OleDbType.LongVarChar).Value = TitelText
                        oCmd.Parameters.Add("@TitelEKMat", OleDb.OleDbType.Double).Value = TitelEKMat
                        oCmd.Parameters.Add("@TitelEKLohn", OleDb.OleDbType.Double).Value = TitelEKLohn
                        oCmd.Parameters.Add("@TitelEK", OleDb.OleDbType.Double).Value = TitelEK
                        oCmd.Parameters.Add("@TitelAufschlagMat", OleDb.OleDbType.Double).Value = TitelAufschlagMat
                        oCmd.Parameters.Add("@TitelAufschlagLohn", OleDb.OleDbType.Double).Value = TitelAufschlagLohn
                        oCmd.Parameters.Add("@TitelAufschlag", OleDb.OleDbType.Double).Value = TitelAufschlag
                        oCmd.Parameters.Add("@TitelVKMat", OleDb.OleDbType.Double).Value = TitelVKMat
                        oCmd.Parameters.Add("@TitelVKLohn", OleDb.OleDbType.Double).Value = TitelVKLohn
                        oCmd.Parameters.Add("@TitelVK", OleDb.OleDbType.Double).Value = TitelVK
                        oCmd.Parameters.Add("@TitelLohnMin", OleDb.OleDbType.Double).Value = TitelLohnMin
                        oCmd.Parameters.Add("@pME", OleDb.OleDbType.VarChar).Value = c_left(pME, 4)
                        oCmd.Parameters.Add("@PE", OleDb.OleDbType.Integer).Value = PE
                        oCmd.Parameters.Add("@VPE", OleDb.OleDbType.Double).Value = VPE
                        ' cmdPars_AddDate must add exactly one parameter here, because Datum is
                        ' the 20th column and the 20th placeholder.
                        cmdPars_AddDate(oCmd, "Datum", Datum)
                        oCmd.Parameters.Add("@KzFestpreis", OleDb.OleDbType.Boolean).Value = KzFestpreis
                        oCmd.Parameters.Add("@CuNotierung", OleDb.OleDbType.Double).Value = CuNotierung
                        oCmd.Parameters.Add("@TitelBildID", OleDb.OleDbType.Integer).Value = TitelBildID
                        oCmd.Parameters.Add("@TitelBildSize", OleDb.OleDbType.Double).Value = TitelBildSize
                        oCmd.Parameters.Add("@TitelVKInclMwst", OleDb.OleDbType.Double).Value = TitelVKInclMwst
                        oCmd.Parameters.Add("@Titelart", OleDb.OleDbType.VarChar).Value = c_left(Titelart, 10)
                        oCmd.Parameters.Add("@TitelCuGewicht", OleDb.OleDbType.Double).Value = TitelCuGewicht
                        oCmd.Parameters.Add("@LohnHptGrp", OleDb.OleDbType.Integer).Value = LohnHptGrp
                        oCmd.Parameters.Add("@LohnGrp", OleDb.OleDbType.Integer).Value = LohnGrp
                        oCmd.Parameters.Add("@Matchcode", OleDb.OleDbType.VarChar).Value = c_left(Matchcode, 20)
                        oCmd.Parameters.Add("@ErloesGrp", OleDb.OleDbType.Integer).Value = ErloesGrp
                        oCmd.Parameters.Add("@TitelEKFremd", OleDb.OleDbType.Double).Value = TitelEKFremd
                        oCmd.Parameters.Add("@TitelCuBasis", OleDb.OleDbType.Integer).Value = TitelCuBasis
                        oCmd.Parameters.Add("@TitelEKMasch", OleDb.OleDbType.Double).Value = TitelEKMasch
                        oCmd.Parameters.Add("@TitelAufschlagFremd", OleDb.OleDbType.Double).Value = TitelAufschlagFremd
                        oCmd.Parameters.Add("@TitelAufschlagMasch", OleDb.OleDbType.Double).Value = TitelAufschlagMasch
                        oCmd.Parameters.Add("@TitelVKFremd", OleDb.OleDbType.Double).Value = TitelVKFremd
                        oCmd.Parameters.Add("@TitelVKMasch", OleDb.OleDbType.Double).Value = TitelVKMasch
                        oCmd.Parameters.Add("@Grp", OleDb.OleDbType.VarChar).Value = c_left(Grp, 20)
                        oCmd.Parameters.Add("@TitelBetrag35a", OleDb.OleDbType.Double).Value = TitelBetrag35a
                        Try
                            dbConnOL.Open()
                            ' ExecuteScalar is used only to run the INSERT; its return value is
                            ' discarded.
                            oCmd.ExecuteScalar()
                            ' OleDb_GetAutoID receives the still-open connection, so this call
                            ' must come before Close. The key it returns replaces TiteliD for
                            ' later Update calls.
                            TiteliD = OleDb_GetAutoID(dbConnOL) 'BGL028
                            dbConnOL.Close()
                            ' Set only after execution and key retrieval succeed. Any exception
                            ' leaves the result False.
                            bRet = True
                        Catch ex As Exception
                            ' State 0 is ConnectionState.Closed, so the connection is closed only
                            ' if Open had succeeded before the failure.
                            If dbConnOL.State <> 0 Then dbConnOL.Close()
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
    ''' Inserts all properties except TiteliD through MySqlClient and takes the generated key from
    ''' the same command.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.InsertMySQL "

        Dim bRet As Boolean = False

        Try
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
                If IsNothing(dbConn) = False Then
                    ' Uses named parameters, which MySqlClient binds by name. Their order does not
                    ' matter, but each name must match exactly, including @pME for ME and
                    ' @ErloesGrp for ErlösGrp.
                    Dim sqlstr As String = "INSERT INTO " & TableName & " (`TitelNr`, `Nr`, `ParentID`, `TitelNrInt`, `TitelBez`, `TitelText`, `TitelEKMat`, `TitelEKLohn`, `TitelEK`, `TitelAufschlagMat`, `TitelAufschlagLohn`, `TitelAufschlag`, `TitelVKMat`, `TitelVKLohn`, `TitelVK`, `TitelLohnMin`, `ME`, `PE`, `VPE`, `Datum`, `KzFestpreis`, `CuNotierung`, `TitelBildID`, `TitelBildSize`, `TitelVKInclMwst`, `Titelart`, `TitelCuGewicht`, `LohnHptGrp`, `LohnGrp`, `Matchcode`, `ErlösGrp`, `TitelEKFremd`, `TitelCuBasis`, `TitelEKMasch`, `TitelAufschlagFremd`, `TitelAufschlagMasch`, `TitelVKFremd`, `TitelVKMasch`, `Grp`, `TitelBetrag35a`) VALUES (@TitelNr, @Nr, @ParentID, @TitelNrInt, @TitelBez, @TitelText, @TitelEKMat, @TitelEKLohn, @TitelEK, @TitelAufschlagMat, @TitelAufschlagLohn, @TitelAufschlag, @TitelVKMat, @TitelVKLohn, @TitelVK, @TitelLohnMin, @pME, @PE, @VPE, @Datum, @KzFestpreis, @CuNotierung, @TitelBildID, @TitelBildSize, @TitelVKInclMwst, @Titelart, @TitelCuGewicht, @LohnHptGrp, @LohnGrp, @Matchcode, @ErloesGrp, @TitelEKFremd, @TitelCuBasis, @TitelEKMasch, @TitelAufschlagFremd, @TitelAufschlagMasch, @TitelVKFremd, @TitelVKMasch, @Grp, @TitelBetrag35a)"
                    sqlstr = sqlstr & ";SELECT LAST_INSERT_ID();"
                    Using oCmd As New MySql.Data.MySqlClient.MySqlCommand(sqlstr, dbConn)
                        ' Goes through c_left with 20 as in the Access variant. AddWithValue
                        ' infers the parameter type from the .NET value, so no types are given
                        ' explicitly.
                        oCmd.Parameters.AddWithValue("@TitelNr", c_left(TitelNr, 20))
                        oCmd.Parameters.AddWithValue("@Nr", Nr)
                        oCmd.Parameters.AddWithValue("@ParentID", ParentID)
                        oCmd.Parameters.AddWithValue("@TitelNrInt", TitelNrInt)
                        oCmd.Parameters.AddWithValue("@TitelBez", c_left(TitelBez, 255))
                        oCmd.Parameters.AddWithValue("@TitelText", TitelText)
                        oCmd.Parameters.AddWithValue("@TitelEKMat", TitelEKMat)
                        oCmd.Parameters.AddWithValue("@TitelEKLohn", TitelEKLohn)
                        oCmd.Parameters.AddWithValue("@TitelEK", TitelEK)
                        oCmd.Parameters.AddWithValue("@TitelAufschlagMat", TitelAufschlagMat)
                        oCmd.Parameters.AddWithValue("@TitelAufschlagLohn", TitelAufschlagLohn)
                        oCmd.Parameters.AddWithValue("@TitelAufschlag", TitelAufschlag)
                        oCmd.Parameters.AddWithValue("@TitelVKMat", TitelVKMat)
                        oCmd.Parameters.AddWithValue("@TitelVKLohn", TitelVKLohn)
                        oCmd.Parameters.AddWithValue("@TitelVK", TitelVK)
                        oCmd.Parameters.AddWithValue("@TitelLohnMin", TitelLohnMin)
                        oCmd.Parameters.AddWithValue("@pME", c_left(pME, 4))
                        oCmd.Parameters.AddWithValue("@PE", PE)
                        oCmd.Parameters.AddWithValue("@VPE", VPE)
                        ' Datum goes through cmdPars_AddDate here too. It must create a parameter
                        ' named @Datum to satisfy the placeholder in the VALUES list.
                        cmdPars_AddDate(oCmd, "Datum", Datum)
                        oCmd.Parameters.AddWithValue("@KzFestpreis", KzFestpreis)
                        oCmd.Parameters.AddWithValue("@CuNotierung", CuNotierung)
                        oCmd.Parameters.AddWithValue("@TitelBildID", TitelBildID)
                        oCmd.Parameters.AddWithValue("@TitelBildSize", TitelBildSize)
                        oCmd.Parameters.AddWithValue("@TitelVKInclMwst", TitelVKInclMwst)
                        oCmd.Parameters.AddWithValue("@Titelart", c_left(Titelart, 10))
                        oCmd.Parameters.AddWithValue("@TitelCuGewicht", TitelCuGewicht)
                        oCmd.Parameters.AddWithValue("@LohnHptGrp", LohnHptGrp)
                        oCmd.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        oCmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 20))
                        oCmd.Parameters.AddWithValue("@ErloesGrp", ErloesGrp)
                        oCmd.Parameters.AddWithValue("@TitelEKFremd", TitelEKFremd)
                        oCmd.Parameters.AddWithValue("@TitelCuBasis", TitelCuBasis)
                        oCmd.Parameters.AddWithValue("@TitelEKMasch", TitelEKMasch)
                        oCmd.Parameters.AddWithValue("@TitelAufschlagFremd", TitelAufschlagFremd)
                        oCmd.Parameters.AddWithValue("@TitelAufschlagMasch", TitelAufschlagMasch)
                        oCmd.Parameters.AddWithValue("@TitelVKFremd", TitelVKFremd)
                        oCmd.Parameters.AddWithValue("@TitelVKMasch", TitelVKMasch)
                        oCmd.Parameters.AddWithValue("@Grp", c_left(Grp, 20))
                        oCmd.Parameters.AddWithValue("@TitelBetrag35a", TitelBetrag35a)
                        Try
                            dbConn.Open()
                            ' c_int converts the scalar from the batch's SELECT into the Integer
                            ' key now held in TiteliD.
                            TiteliD = c_int(oCmd.ExecuteScalar)
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            ' Closes only if the connection had actually opened before the
                            ' failure.
                            If dbConn.State <> 0 Then dbConn.Close()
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
    ''' Dispatches to the provider-specific update. Both variants write every property to the row
    ''' whose key equals the current TiteliD, so TiteliD must come from a prior Read or Insert. With
    ''' TiteliD still 0, only a row keyed 0 could match.
    ''' </summary>
    Public Function Update() As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.Update "

        Dim bRet As Boolean = False
        Try

            If dbSet.IsMySQL Then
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
    ''' Declared without an access modifier, so unlike the MySQL variant it is Public and callable
    ''' directly.
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.Update "

        Dim bRet As Boolean = False

        Try
            Using dbConnOL As OleDb.OleDbConnection = dbSet.getConnOleDB
                If IsNothing(dbConnOL) = False Then
                    ' TiteliD appears both as the first SET target and in the WHERE clause, so the
                    ' key is written back onto itself. The WHERE part is concatenated from the
                    ' current value; for 42 it ends with "WHERE TiteliD = 42".
                    Dim sqlstr As String = "UPDATE " & TableName & " SET  [TiteliD] = ?, [TitelNr] = ?, [Nr] = ?, [ParentID] = ?, [TitelNrInt] = ?, [TitelBez] = ?, [TitelText] = ?, [TitelEKMat] = ?, [TitelEKLohn] = ?, [TitelEK] = ?, [TitelAufschlagMat] = ?, [TitelAufschlagLohn] = ?, [TitelAufschlag] = ?, [TitelVKMat] = ?, [TitelVKLohn] = ?, [TitelVK] = ?, [TitelLohnMin] = ?, [ME] = ?, [PE] = ?, [VPE] = ?, [Datum] = ?, [KzFestpreis] = ?, [CuNotierung] = ?, [TitelBildID] = ?, [TitelBildSize] = ?, [TitelVKInclMwst] = ?, [Titelart] = ?, [TitelCuGewicht] = ?, [LohnHptGrp] = ?, [LohnGrp] = ?, [Matchcode] = ?, [ErlösGrp] = ?, [TitelEKFremd] = ?, [TitelCuBasis] = ?, [TitelEKMasch] = ?, [TitelAufschlagFremd] = ?, [TitelAufschlagMasch] = ?, [TitelVKFremd] = ?, [TitelVKMasch] = ?, [Grp] = ?, [TitelBetrag35a] = ?  WHERE TiteliD = " & TiteliD
                    Using oCmd As New OleDb.OleDbCommand(sqlstr, dbConnOL)
                        ' Must be the first parameter because [TiteliD] = ? is the first
                        ' placeholder; OleDb matches these by position.
                        oCmd.Parameters.Add("@TiteliD", OleDb.OleDbType.Integer).Value = TiteliD
                        oCmd.Parameters.Add("@TitelNr", OleDb.OleDbType.VarChar).Value = c_left(TitelNr, 20)
                        oCmd.Parameters.Add("@Nr", OleDb.OleDbType.Integer).Value = Nr
                        oCmd.Parameters.Add("@ParentID", OleDb.OleDbType.Integer).Value = ParentID
                        oCmd.Parameters.Add("@TitelNrInt", OleDb.OleDbType.Double).Value = TitelNrInt
                        oCmd.Parameters.Add("@TitelBez", OleDb.OleDbType.VarChar).Value = c_left(TitelBez, 255)
                        oCmd.Parameters.Add("@TitelText", OleDb.OleDbType.LongVarChar).Value = TitelText
                        oCmd.Parameters.Add("@TitelEKMat", OleDb.OleDbType.Double).Value = TitelEKMat
                        oCmd.Parameters.Add("@TitelEKLohn", OleDb.OleDbType.Double).Value = TitelEKLohn
                        oCmd.Parameters.Add("@TitelEK", OleDb.OleDbType.Double).Value = TitelEK
                        oCmd.Parameters.Add("@TitelAufschlagMat", OleDb.OleDbType.Double).Value = TitelAufschlagMat
                        oCmd.Parameters.Add("@TitelAufschlagLohn", OleDb.OleDbType.Double).Value = TitelAufschlagLohn
                        oCmd.Parameters.Add("@TitelAufschlag", OleDb.OleDbType.Double).Value = TitelAufschlag
                        oCmd.Parameters.Add("@TitelVKMat", OleDb.OleDbType.Double).Value = TitelVKMat
                        oCmd.Parameters.Add("@TitelVKLohn", OleDb.OleDbType.Double).Value = TitelVKLohn
                        oCmd.Parameters.Add("@TitelVK", OleDb.OleDbType.Double).Value = TitelVK
                        oCmd.Parameters.Add("@TitelLohnMin", OleDb.OleDbType.Double).Value = TitelLohnMin
                        oCmd.Parameters.Add("@pME", OleDb.OleDbType.VarChar).Value = c_left(pME, 4)
                        oCmd.Parameters.Add("@PE", OleDb.OleDbType.Integer).Value = PE
                        oCmd.Parameters.Add("@VPE", OleDb.OleDbType.Double).Value = VPE
                        ' In this statement Datum is the 21st placeholder, one later than in the
                        ' INSERT because TiteliD leads the list.
                        cmdPars_AddDate(oCmd, "Datum", Datum)
                        oCmd.Parameters.Add("@KzFestpreis", OleDb.OleDbType.Boolean).Value = KzFestpreis
                        oCmd.Parameters.Add("@CuNotierung", OleDb.OleDbType.Double).Value = CuNotierung
                        oCmd.Parameters.Add("@TitelBildID", OleDb.OleDbType.Integer).Value = TitelBildID
                        oCmd.Parameters.Add("@TitelBildSize", OleDb.OleDbType.Double).Value = TitelBildSize
                        oCmd.Parameters.Add("@TitelVKInclMwst", OleDb.OleDbType.Double).Value = TitelVKInclMwst
                        oCmd.Parameters.Add("@Titelart", OleDb.OleDbType.VarChar).Value = c_left(Titelart, 10)
                        oCmd.Parameters.Add("@TitelCuGewicht", OleDb.OleDbType.Double).Value = TitelCuGewicht
                        oCmd.Parameters.Add("@LohnHptGrp", OleDb.OleDbType.Integer).Value = LohnHptGrp
                        oCmd.Parameters.Add("@LohnGrp", OleDb.OleDbType.Integer).Value = LohnGrp
                        oCmd.Parameters.Add("@Matchcode", OleDb.OleDbType.VarChar).Value = c_left(Matchcode, 20)
                        oCmd.Parameters.Add("@ErloesGrp", OleDb.OleDbType.Integer).Value = ErloesGrp
                        oCmd.Parameters.Add("@TitelEKFremd", OleDb.OleDbType.Double).Value = TitelEKFremd
                        oCmd.Parameters.Add("@TitelCuBasis", OleDb.OleDbType.Integer).Value = TitelCuBasis
                        oCmd.Parameters.Add("@TitelEKMasch", OleDb.OleDbType.Double).Value = TitelEKMasch
                        oCmd.Parameters.Add("@TitelAufschlagFremd", OleDb.OleDbType.Double).Value = TitelAufschlagFremd
                        oCmd.Parameters.Add("@TitelAufschlagMasch", OleDb.OleDbType.Double).Value = TitelAufschlagMasch
                        oCmd.Parameters.Add("@TitelVKFremd", OleDb.OleDbType.Double).Value = TitelVKFremd
                        oCmd.Parameters.Add("@TitelVKMasch", OleDb.OleDbType.Double).Value = TitelVKMasch
                        oCmd.Parameters.Add("@Grp", OleDb.OleDbType.VarChar).Value = c_left(Grp, 20)
                        oCmd.Parameters.Add("@TitelBetrag35a", OleDb.OleDbType.Double).Value = TitelBetrag35a
                        Try
                            dbConnOL.Open()
                            ' The number of affected rows is not checked. An update whose WHERE
                            ' matches no row still completes without an exception and returns
                            ' True.
                            oCmd.ExecuteScalar()
                            dbConnOL.Close()
                            bRet = True
                        Catch ex As Exception
                            ' Closes only a connection that was opened before the failure.
                            If dbConnOL.State <> 0 Then dbConnOL.Close()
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
    ''' The MySQL counterpart of UpdateAccess. It has the same SET list and the same concatenated
    ''' WHERE key, but uses named parameters.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.Update "

        Dim bRet As Boolean = False

        Try
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
                If IsNothing(dbConn) = False Then
                    ' Parameters here are matched by name, so the SET order does not need to
                    ' follow the AddWithValue order. Each @ name, including @pME and @ErloesGrp,
                    ' must appear in both places.
                    Dim sqlstr As String = "UPDATE " & TableName & " SET  `TiteliD`=@TiteliD, `TitelNr`=@TitelNr, `Nr`=@Nr, `ParentID`=@ParentID, `TitelNrInt`=@TitelNrInt, `TitelBez`=@TitelBez, `TitelText`=@TitelText, `TitelEKMat`=@TitelEKMat, `TitelEKLohn`=@TitelEKLohn, `TitelEK`=@TitelEK, `TitelAufschlagMat`=@TitelAufschlagMat, `TitelAufschlagLohn`=@TitelAufschlagLohn, `TitelAufschlag`=@TitelAufschlag, `TitelVKMat`=@TitelVKMat, `TitelVKLohn`=@TitelVKLohn, `TitelVK`=@TitelVK, `TitelLohnMin`=@TitelLohnMin, `ME`=@pME, `PE`=@PE, `VPE`=@VPE, `Datum`=@Datum, `KzFestpreis`=@KzFestpreis, `CuNotierung`=@CuNotierung, `TitelBildID`=@TitelBildID, `TitelBildSize`=@TitelBildSize, `TitelVKInclMwst`=@TitelVKInclMwst, `Titelart`=@Titelart, `TitelCuGewicht`=@TitelCuGewicht, `LohnHptGrp`=@LohnHptGrp, `LohnGrp`=@LohnGrp, `Matchcode`=@Matchcode, `ErlösGrp`=@ErloesGrp, `TitelEKFremd`=@TitelEKFremd, `TitelCuBasis`=@TitelCuBasis, `TitelEKMasch`=@TitelEKMasch, `TitelAufschlagFremd`=@TitelAufschlagFremd, `TitelAufschlagMasch`=@TitelAufschlagMasch, `TitelVKFremd`=@TitelVKFremd, `TitelVKMasch`=@TitelVKMasch, `Grp`=@Grp, `TitelBetrag35a`=@TitelBetrag35a  WHERE TiteliD = " & TiteliD
                    Using oCmd As New MySql.Data.MySqlClient.MySqlCommand(sqlstr, dbConn)
                        oCmd.Parameters.AddWithValue("@TiteliD", TiteliD)
                        oCmd.Parameters.AddWithValue("@TitelNr", c_left(TitelNr, 20))
                        oCmd.Parameters.AddWithValue("@Nr", Nr)
                        oCmd.Parameters.AddWithValue("@ParentID", ParentID)
                        oCmd.Parameters.AddWithValue("@TitelNrInt", TitelNrInt)
                        oCmd.Parameters.AddWithValue("@TitelBez", c_left(TitelBez, 255))
                        oCmd.Parameters.AddWithValue("@TitelText", TitelText)
                        oCmd.Parameters.AddWithValue("@TitelEKMat", TitelEKMat)
                        oCmd.Parameters.AddWithValue("@TitelEKLohn", TitelEKLohn)
                        oCmd.Parameters.AddWithValue("@TitelEK", TitelEK)
                        oCmd.Parameters.AddWithValue("@TitelAufschlagMat", TitelAufschlagMat)
                        oCmd.Parameters.AddWithValue("@TitelAufschlagLohn", TitelAufschlagLohn)
                        oCmd.Parameters.AddWithValue("@TitelAufschlag", TitelAufschlag)
                        oCmd.Parameters.AddWithValue("@TitelVKMat", TitelVKMat)
                        oCmd.Parameters.AddWithValue("@TitelVKLohn", TitelVKLohn)
                        oCmd.Parameters.AddWithValue("@TitelVK", TitelVK)
                        oCmd.Parameters.AddWithValue("@TitelLohnMin", TitelLohnMin)
                        oCmd.Parameters.AddWithValue("@pME", c_left(pME, 4))
                        oCmd.Parameters.AddWithValue("@PE", PE)
                        oCmd.Parameters.AddWithValue("@VPE", VPE)
                        ' cmdPars_AddDate must produce a parameter named @Datum for the SET clause
                        ' to bind.
                        cmdPars_AddDate(oCmd, "Datum", Datum)
                        oCmd.Parameters.AddWithValue("@KzFestpreis", KzFestpreis)
                        oCmd.Parameters.AddWithValue("@CuNotierung", CuNotierung)
                        oCmd.Parameters.AddWithValue("@TitelBildID", TitelBildID)
                        oCmd.Parameters.AddWithValue("@TitelBildSize", TitelBildSize)
                        oCmd.Parameters.AddWithValue("@TitelVKInclMwst", TitelVKInclMwst)
                        oCmd.Parameters.AddWithValue("@Titelart", c_left(Titelart, 10))
                        oCmd.Parameters.AddWithValue("@TitelCuGewicht", TitelCuGewicht)
                        oCmd.Parameters.AddWithValue("@LohnHptGrp", LohnHptGrp)
                        oCmd.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        oCmd.Parameters.AddWithValue("@Matchcode", c_left(Matchcode, 20))
                        oCmd.Parameters.AddWithValue("@ErloesGrp", ErloesGrp)
                        oCmd.Parameters.AddWithValue("@TitelEKFremd", TitelEKFremd)
                        oCmd.Parameters.AddWithValue("@TitelCuBasis", TitelCuBasis)
                        oCmd.Parameters.AddWithValue("@TitelEKMasch", TitelEKMasch)
                        oCmd.Parameters.AddWithValue("@TitelAufschlagFremd", TitelAufschlagFremd)
                        oCmd.Parameters.AddWithValue("@TitelAufschlagMasch", TitelAufschlagMasch)
                        oCmd.Parameters.AddWithValue("@TitelVKFremd", TitelVKFremd)
                        oCmd.Parameters.AddWithValue("@TitelVKMasch", TitelVKMasch)
                        oCmd.Parameters.AddWithValue("@Grp", c_left(Grp, 20))
                        oCmd.Parameters.AddWithValue("@TitelBetrag35a", TitelBetrag35a)
                        Try
                            dbConn.Open()
                            ' As in the Access variant, rows affected are not inspected, so a
                            ' missing key still yields True.
                            oCmd.ExecuteScalar()
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            If dbConn.State <> 0 Then dbConn.Close()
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
    ''' sFilter is raw SQL placed after WHERE and is required. An empty filter produces "... where "
    ''' with nothing after it, which fails in the provider and returns False through msgError.
    ''' Unlike the reads, asterisks are not converted here, so LIKE patterns must already use
    ''' percent.
    ''' </summary>
    Public Function DeleteByFilter(sFilter As String) As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.DeleteByFilter "

        Dim bRet As Boolean = False
        Try

            ' Provider chosen per call, as in the other dispatchers.
            If dbSet.IsMySQL Then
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
    ''' Runs a DELETE over the OleDb connection for every row matching sFilter.
    ''' </summary>
    Private Function DeleteByFilterAccess(sFilter As String) As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.DeleteByFilterMySQL "

        Dim bRet As Boolean = False

        Try
            Using dbConnOL As OleDb.OleDbConnection = dbSet.getConnOleDB
                If IsNothing(dbConnOL) = False Then
                    ' For sFilter "TiteliD = 42" the statement is "Delete from ArtSet where
                    ' TiteliD = 42". The filter is copied in as given.
                    Dim sqlstr As String = "Delete from " & TableName & " where " & sFilter
                    Using oCmd As New OleDb.OleDbCommand(sqlstr, dbConnOL)
                        Try
                            dbConnOL.Open()
                            ' The count of deleted rows is discarded. True means only that the
                            ' statement ran, even if nothing matched.
                            oCmd.ExecuteScalar()
                            dbConnOL.Close()
                            bRet = True
                        Catch ex As Exception
                            ' Closes only if Open had succeeded before the failure.
                            If dbConnOL.State <> 0 Then dbConnOL.Close()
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
    ''' The MySQL counterpart of DeleteByFilterAccess, with the same statement text and result
    ''' rules.
    ''' </summary>
    Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
        Dim sFn As String = "Function Tab_ArtSet_Base.DeleteByFilterAccess "

        Dim bRet As Boolean = False

        Try
            Using dbConn As MySql.Data.MySqlClient.MySqlConnection = dbSet.getConnMySQL
                If IsNothing(dbConn) = False Then

                    ' Builds the same statement as the Access variant. The doubled space after
                    ' Delete has no effect on the SQL.
                    Dim sqlstr As String = "Delete  from " & TableName & " where " & sFilter
                    Using oCmd As New MySql.Data.MySqlClient.MySqlCommand(sqlstr, dbConn)
                        Try
                            dbConn.Open()
                            ' As in the Access variant, the result ignores how many rows were
                            ' removed.
                            oCmd.ExecuteScalar()
                            dbConn.Close()
                            bRet = True
                        Catch ex As Exception
                            ' Closes only a connection that reached the open state.
                            If dbConn.State <> 0 Then dbConn.Close()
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
