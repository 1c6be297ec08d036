Imports MySql.Data.MySqlClient

''' <summary>
''' Base class that holds one row of the LohnGrp table as public properties and reads, inserts,
''' updates and deletes that row in either an Access database over OleDb or a MySQL database. The
''' backend is chosen on each call from dbBlgEinst.IsMySQL. As a MustInherit class it is used only
''' through a derived class. Every public operation hands off to a backend-specific private method
''' that builds its SQL from TableName and takes its own connection. Errors go to msgError and are
''' swallowed, so callers learn of failure only from the Boolean results and NoMatch.
''' </summary>
Public MustInherit Class Tab_LohnGrp_Base

    ''' <summary>
    ''' Property initializers run before a constructor body, so both constructors pass this value to
    ''' DB_Check_Init; setting it later does not affect that call.
    ''' </summary>
    Public Property DBGrp As String = "BLGEINST"
    ''' <summary>
    ''' Every SELECT, INSERT, UPDATE and DELETE below is built from this name, so a derived class
    ''' can point the code at another table only if that table has the same columns.
    ''' </summary>
    Public Property TableName As String = "LohnGrp"
    ''' <summary>
    ''' Each backend read sets this flag True before querying and False only once a row has been
    ''' copied into the properties. It starts False, so a fresh object that has never read reports a
    ''' match; check it, or the read's return value, before trusting the fields.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' LohnHptGrp and LohnGrp together select the row for the keyed constructor, Read and both
    ''' Update variants. Update only uses them in its WHERE clause and never writes them.
    ''' </summary>
    Public Property LohnHptGrp As Integer = 0
    Public Property LohnGrp As Integer = 0
    ''' <summary>
    ''' These Double and String fields are filled by the reads and written by Insert and Update.
    ''' PosZusText, Bez and Kostenstelle always go out through c_left with 40, 80 and 10.
    ''' </summary>
    Public Property EK1 As Double = 0R
    Public Property Aufschlag1 As Double = 0R
    Public Property EK2 As Double = 0R
    Public Property Aufschlag2 As Double = 0R
    Public Property EKLohnProStd As Double = 0R
    Public Property AufschlagLohnProStd As Double = 0R
    Public Property VKLohnProStd As Double = 0R
    Public Property LohnProStd As Double = 0R
    Public Property PosZusText As String = ""
    Public Property Bez As String = ""
    Public Property LohnGrpVK As Integer = 0
    Public Property Kostenstelle As String = ""

    ' ===============================================================================================================
    '   Function       :    New
    '   Beschreibung   :    Funktion Konstruktor
    ' ===============================================================================================================
    Public Sub New()
        ' Only DB_Check_Init runs here and no row is read, so every field keeps its default and
        ' NoMatch stays False.
        Call DB_Check_Init(DBGrp)
    End Sub

    ' ===============================================================================================================
    '   Function       :    New(xyx)
    '   Beschreibung   :    Funktion Konstruktor
    ' ===============================================================================================================
    Public Sub New(ByVal _LohnHptGrp As Integer, _LohnGrp As Integer)
        Const sFNAME As String = "Sub Tab_LohnGrp_Base.new "
        Try
            Call DB_Check_Init(DBGrp)
            ' The keys are assigned before the query, so even when no row matches, the object
            ' carries the requested key pair that Insert would write.
            LohnHptGrp = _LohnHptGrp
            LohnGrp = _LohnGrp
            ' The keys are Integers and are concatenated without quotes; for keys 3 and 12 the
            ' filter reads "LohnHptGrp = 3 and LohnGrp = 12".
            Dim sFilter As String = "LohnHptGrp = " & LohnHptGrp & " and LohnGrp = " & LohnGrp
            ' A constructor cannot return the read result, so the caller checks NoMatch afterwards
            ' to learn whether the row exists.
            ReadByFilter(sFilter)
        Catch ex As Exception
            ' Any exception is reported and swallowed, so the object is still created, possibly
            ' half loaded.
            Call msgError(ex, "")
        End Try
    End Sub


    ' ===============================================================================================================
    '   Function       :    Read
    '   Beschreibung   :    Datensatz
    ' ===============================================================================================================
    Public Function Read(ByVal _LohnHptGrp As Integer, _LohnGrp As Integer) As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.Read "
        Try
            ' The same object can be moved to another record by calling Read again. If the new key
            ' has no row, the two keys hold the requested values while all other fields still hold
            ' the previous record's values.
            LohnHptGrp = _LohnHptGrp
            LohnGrp = _LohnGrp
            Dim sFilter As String = "LohnHptGrp = " & LohnHptGrp & " and LohnGrp = " & LohnGrp
            ReadByFilter(sFilter)
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        ' The result mirrors NoMatch as left by the backend read: True only when a row was copied
        ' in.
        Return Not NoMatch
    End Function


    ' ===============================================================================================================
    '   Function       :    ReadByFilter
    '   Beschreibung   :    Function ReadByFilter(eigener filter z.B Allgschl < 'xyzv')
    ' ===============================================================================================================
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        ' sFilter is raw SQL placed after WHERE, and sOrderBy is raw SQL placed after ORDER BY.
        ' With an empty filter the whole table is queried and only the first row is loaded, so
        ' sOrderBy decides which row that is.
        Dim sFNAME As String = "Function Tab_LohnGrp_Base.ReadByFilter " & sFilter
        Try
            ' The backend is chosen on every call, not once per object, so one instance follows
            ' whatever dbBlgEinst reports at the time of the call.
            If dbBlgEinst.IsMySQL = True Then
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        ' After a backend read NoMatch is always set, so this is False when there is no
        ' connection, no row or a failed query.
        Return Not NoMatch
    End Function

    ' ===============================================================================================================
    '   Function       :    ReadByFilterAccess
    '   Beschreibung   :    Function ReadByFilter(eigener filter z.B Allgschl < 'xyzv')
    '                       für accessDb
    '                       für alle Satzarten z.B:
    '                           Tablename =
    '                           Filter = "NrKey = " & nrKey ansonsten werden alle Datensätze gelsen
    '                           SortNr = 
    ' ===============================================================================================================
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Dim sFNAME As String = "Function Tab_LohnGrp_Base.ReadByFilterAccess " & sFilter

        Try
            ' The flag is reset before anything else, so a missing connection or a failing query
            ' leaves the method reporting no match.
            NoMatch = True
            ' A connection is fetched on each call and disposed by the Using block below, so no
            ' connection object carries over to a later call.
            Dim dbConn As OleDb.OleDbConnection = dbBlgEinst.getConnOleDB
            ' If no connection is returned, nothing is queried and the method returns False.
            If Not IsNothing(dbConn) Then
                Using (dbConn)
                    Dim sSelect As String = "SELECT * FROM " & TableName
                    ' An empty filter skips WHERE and selects the whole table.
                    If Len(sFilter) <> 0 Then
                        ' Every asterisk becomes a percent sign, so callers can write wildcards as
                        ' *; for example "Bez like 'Mon*'" becomes "Bez like 'Mon%'". Start 1 and
                        ' count -1 replace all occurrences, including any asterisk inside a quoted
                        ' value.
                        sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sSelect = sSelect & " WHERE " & sFilter
                    End If
                    ' ORDER BY is appended after WHERE, so the order picks which matching row the
                    ' loop below loads.
                    If Len(sOrderBy) <> 0 Then sSelect = sSelect & " ORDER BY " & sOrderBy

                    Using command As New OleDb.OleDbCommand(sSelect, dbConn)
                        Try
                            ' If opening or querying throws, the inner Catch reports it without
                            ' closing; the enclosing Using disposes the connection.
                            dbConn.Open()
                            Dim reader As OleDb.OleDbDataReader = command.ExecuteReader()
                            ' Call the Read method to get the next row in the result set.
                            While reader.Read()

                                ' Fields are assigned only inside the loop, so when no row comes
                                ' back they keep whatever the object held before.
                                LohnHptGrp = col_int(reader, "LohnHptGrp")
                                LohnGrp = col_int(reader, "LohnGrp")
                                EK1 = col_dbl(reader, "EK1")
                                Aufschlag1 = col_dbl(reader, "Aufschlag1")
                                EK2 = col_dbl(reader, "EK2")
                                Aufschlag2 = col_dbl(reader, "Aufschlag2")
                                EKLohnProStd = col_dbl(reader, "EKLohnProStd")
                                AufschlagLohnProStd = col_dbl(reader, "AufschlagLohnProStd")
                                VKLohnProStd = col_dbl(reader, "VKLohnProStd")
                                LohnProStd = col_dbl(reader, "LohnProStd")
                                PosZusText = col_Str(reader, "PosZusText", 0)
                                Bez = col_Str(reader, "Bez", 0)
                                LohnGrpVK = col_int(reader, "LohnGrpVK")
                                Kostenstelle = col_Str(reader, "Kostenstelle", 0)

                                ' The match is marked only after every field is assigned. If a
                                ' column read throws midway, NoMatch stays True, yet the fields
                                ' assigned so far already hold values from the new row.
                                NoMatch = False
                                ' The loop leaves after the first row, so a filter that matches
                                ' several rows loads only the first one returned.
                                Exit While
                            End While
                            ' This is reached only on success; the reader is not closed separately
                            ' before the connection.
                            dbConn.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        ' The result is True exactly when a row was loaded.
        Return Not NoMatch
    End Function

    ' ===============================================================================================================
    '   Function       :    ReadByFilterMySQL
    '   Beschreibung   :    Function ReadByFilter(eigener filter z.B Allgschl < 'xyzv')
    '                       für MySql
    '                       für alle Satzarten z.B:
    '                           Tablename =
    '                           Filter = "NrKey = " & nrKey ansonsten werden alle Datensätze gelsen
    '                           SortNr = 
    ' ===============================================================================================================
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean

        Const sFNAME As String = "Function Tab_LohnGrp_Base.Read "

        Try
            ' Same contract as the Access read: reset to no match, copy only the first row, and
            ' leave the fields untouched when nothing is found.
            NoMatch = True
            ' A fresh MySQL connection is taken per call and disposed by the Using block, just as
            ' in the Access read.
            Dim dbConn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(dbConn) Then
                Using (dbConn)
                    ' The filter reaches whichever engine is active, so a caller that must work
                    ' with both backends writes filters in syntax both accept.
                    Dim sSelect As String = "SELECT * FROM " & TableName

                    If Len(sFilter) <> 0 Then
                        ' Same replacement as in the Access read; % is the LIKE wildcard in MySQL
                        ' as well.
                        sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        sSelect = sSelect & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) <> 0 Then sSelect = sSelect & " ORDER BY " & sOrderBy

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSelect, dbConn)
                        Try
                            ' A failure while opening or reading lands in the inner Catch, and the
                            ' connection is released by the enclosing Using.
                            dbConn.Open()
                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = command.ExecuteReader()
                            'Call the Read method to get the next row in the result set.
                            While reader.Read()

                                LohnHptGrp = col_int(reader, "LohnHptGrp")
                                LohnGrp = col_int(reader, "LohnGrp")
                                EK1 = col_dbl(reader, "EK1")
                                Aufschlag1 = col_dbl(reader, "Aufschlag1")
                                EK2 = col_dbl(reader, "EK2")
                                Aufschlag2 = col_dbl(reader, "Aufschlag2")
                                EKLohnProStd = col_dbl(reader, "EKLohnProStd")
                                AufschlagLohnProStd = col_dbl(reader, "AufschlagLohnProStd")
                                VKLohnProStd = col_dbl(reader, "VKLohnProStd")
                                LohnProStd = col_dbl(reader, "LohnProStd")
                                PosZusText = col_Str(reader, "PosZusText", 0)
                                Bez = col_Str(reader, "Bez", 0)
                                LohnGrpVK = col_int(reader, "LohnGrpVK")
                                Kostenstelle = col_Str(reader, "Kostenstelle", 0)

                                ' Set only after all fourteen fields are copied, matching the
                                ' Access variant.
                                NoMatch = False
                                ' Only the first row is loaded; sOrderBy controls which one that
                                ' is.
                                Exit While
                            End While
                            dbConn.Close()
                        Catch ex As Exception
                            Call msgError(ex, "")
                        End Try
                    End Using

                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        ' The result is True exactly when a row was copied in.
        Return Not NoMatch
    End Function


    ' ===============================================================================================================
    '   Function       :    Insert()
    '   Beschreibung   :    Insert in die Orginaldatenbank
    ' ===============================================================================================================
    Public Function Insert() As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.Insert "
        ' This stays False when the backend insert fails or throws, so the caller sees False
        ' without any exception.
        Dim bRC As Boolean = False
        Try
            ' Dispatch is made per call on dbBlgEinst.IsMySQL, as in ReadByFilter.
            If dbBlgEinst.IsMySQL = True Then
                bRC = InsertMySQL()
            Else
                bRC = InsertAccess()
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bRC
    End Function


    ' ===============================================================================================================
    '   Function       :    InsertAccess()
    '   Beschreibung   :    Insert in die LiveDatenbank
    '                       bei access
    ' ===============================================================================================================
    Private Function InsertAccess() As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.InsertAccess "
        Dim bRC As Boolean = False
        Try
            Dim dbConn As OleDb.OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(dbConn) Then
                Using (dbConn)
                    ' Every property is written as a new row, keys included. The method does not
                    ' look for an existing row with the same key pair, so a caller that must avoid
                    ' one calls Read first.
                    Dim sSave As String = "INSERT INTO " & TableName & " "
                    sSave = sSave & "([LohnHptGrp], [LohnGrp], [EK1], [Aufschlag1], [EK2],"
                    sSave = sSave & " [Aufschlag2], [EKLohnProStd], [AufschlagLohnProStd], [VKLohnProStd], [LohnProStd],"
                    sSave = sSave & " [PosZusText], [Bez], [LohnGrpVK], [Kostenstelle]"

                    ' With ? placeholders OleDb binds parameters by position and ignores their
                    ' names, so the Add calls below must stay in the order of this fourteen-column
                    ' list.
                    sSave = sSave & ") VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                    Using command As New OleDb.OleDbCommand(sSave, dbConn)
                        ' Fourteen parameters in column order, typed explicitly: Integer for the
                        ' keys and LohnGrpVK, Double for the amounts, VarChar for the text.
                        command.Parameters.Add("@LohnHptGrp", OleDb.OleDbType.Integer).Value = LohnHptGrp
                        command.Parameters.Add("@LohnGrp", OleDb.OleDbType.Integer).Value = LohnGrp
                        command.Parameters.Add("@EK1", OleDb.OleDbType.Double).Value = EK1
                        command.Parameters.Add("@Aufschlag1", OleDb.OleDbType.Double).Value = Aufschlag1
                        command.Parameters.Add("@EK2", OleDb.OleDbType.Double).Value = EK2
                        command.Parameters.Add("@Aufschlag2", OleDb.OleDbType.Double).Value = Aufschlag2
                        command.Parameters.Add("@EKLohnProStd", OleDb.OleDbType.Double).Value = EKLohnProStd
                        command.Parameters.Add("@AufschlagLohnProStd", OleDb.OleDbType.Double).Value = AufschlagLohnProStd
                        command.Parameters.Add("@VKLohnProStd", OleDb.OleDbType.Double).Value = VKLohnProStd
                        command.Parameters.Add("@LohnProStd", OleDb.OleDbType.Double).Value = LohnProStd
                        ' The three text values pass through c_left with 40, 80 and 10, the same
                        ' widths that both Update variants use.
                        command.Parameters.Add("@PosZusText", OleDb.OleDbType.VarChar).Value = c_left(PosZusText, 40)
                        command.Parameters.Add("@Bez", OleDb.OleDbType.VarChar).Value = c_left(Bez, 80)
                        command.Parameters.Add("@LohnGrpVK", OleDb.OleDbType.Integer).Value = LohnGrpVK
                        command.Parameters.Add("@Kostenstelle", OleDb.OleDbType.VarChar).Value = c_left(Kostenstelle, 10)
                        Try
                            dbConn.Open()
                            ' ExecuteScalar runs the statement and its return value is ignored;
                            ' success is judged only by the absence of an exception.
                            command.ExecuteScalar()
                            dbConn.Close()
                            ' bRC becomes True only after the statement has run and the connection
                            ' has closed without error.
                            bRC = True
                        Catch ex As Exception
                            ' A failure may leave the connection open, so it is closed here before
                            ' reporting; bRC stays False.
                            If Not dbConn.State = ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            ' Catches errors raised while getting the connection or building the command; the
            ' method then returns False.
            Call msgError(ex, "")
        End Try

        Return bRC

    End Function

    ' ===============================================================================================================
    '   Function       :    InsertMySQL()
    '   Beschreibung   :    Insert in die LiveDatenbank
    '                       bei MySql
    ' ===============================================================================================================
    Private Function InsertMySQL() As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.InsertMySQL "
        Dim bRC As Boolean = False
        Try
            Dim dbConn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(dbConn) Then
                Using (dbConn)
                    Dim sSave As String = "INSERT INTO " & TableName & " "
                    ' Backticks quote the column names for MySQL, where the Access variant uses
                    ' square brackets.
                    sSave = sSave & "(`LohnHptGrp`, `LohnGrp`, `EK1`, `Aufschlag1`, `EK2`,"
                    sSave = sSave & " `Aufschlag2`, `EKLohnProStd`, `AufschlagLohnProStd`, `VKLohnProStd`, `LohnProStd`,"
                    sSave = sSave & " `PosZusText`, `Bez`, `LohnGrpVK`, `Kostenstelle`"

                    ' MySqlClient matches @ parameters by name, so unlike the Access variant the
                    ' order of the AddWithValue calls does not matter, though each name must match
                    ' the SQL text.
                    sSave = sSave & ") VALUES (@LohnHptGrp, @LohnGrp, @EK1, @Aufschlag1, @EK2,"
                    sSave = sSave & " @Aufschlag2, @EKLohnProStd, @AufschlagLohnProStd, @VKLohnProStd, @LohnProStd,"
                    sSave = sSave & " @PosZusText, @Bez, @LohnGrpVK, @Kostenstelle)"
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSave, dbConn)
                        ' AddWithValue takes each parameter's type from the .NET value: Integer
                        ' for the keys and LohnGrpVK, Double for the amounts, String for the text.
                        command.Parameters.AddWithValue("@LohnHptGrp", LohnHptGrp)
                        command.Parameters.AddWithValue("@LohnGrp", LohnGrp)
                        command.Parameters.AddWithValue("@EK1", EK1)
                        command.Parameters.AddWithValue("@Aufschlag1", Aufschlag1)
                        command.Parameters.AddWithValue("@EK2", EK2)
                        command.Parameters.AddWithValue("@Aufschlag2", Aufschlag2)
                        command.Parameters.AddWithValue("@EKLohnProStd", EKLohnProStd)
                        command.Parameters.AddWithValue("@AufschlagLohnProStd", AufschlagLohnProStd)
                        command.Parameters.AddWithValue("@VKLohnProStd", VKLohnProStd)
                        command.Parameters.AddWithValue("@LohnProStd", LohnProStd)
                        ' Same text widths as the Access insert: 40, 80 and 10.
                        command.Parameters.AddWithValue("@PosZusText", c_left(PosZusText, 40))
                        command.Parameters.AddWithValue("@Bez", c_left(Bez, 80))
                        command.Parameters.AddWithValue("@LohnGrpVK", LohnGrpVK)
                        command.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                        Try
                            dbConn.Open()
                            command.ExecuteScalar()
                            dbConn.Close()
                            ' True means the statement ran; the result of ExecuteScalar is not
                            ' inspected.
                            bRC = True
                        Catch ex As Exception
                            ' The connection is closed before reporting so a failed insert does
                            ' not hold it open; bRC stays False.
                            If Not dbConn.State = ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bRC
    End Function

    ' ===============================================================================================================
    '   Function       :    Update()
    '   Beschreibung   :    Update in die Orginaldatenbank
    ' ===============================================================================================================
    Public Function Update() As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.Update "
        Dim bRC As Boolean = False
        Try

            ' The backend is picked per call, as for Insert and ReadByFilter.
            If dbBlgEinst.IsMySQL = True Then
                bRC = UpdateMySQL()
            Else
                bRC = UpdateAccess()
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bRC

    End Function


    ' ===============================================================================================================
    '   Function       :    UpdateAccess()
    '   Beschreibung   :    Update in die LiveDatenbank
    '                       bei Access
    ' ===============================================================================================================
    Public Function UpdateAccess() As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.Update "
        Dim bRC As Boolean = False
        Try

            Dim dbConn As OleDb.OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(dbConn) Then
                Using (dbConn)
                    ' The key columns are not in SET. They come from the current LohnHptGrp and
                    ' LohnGrp and only select the row, so an Update cannot move a row to another
                    ' key; that takes DeleteByFilter followed by Insert.
                    Dim sSave As String = "UPDATE " & TableName & " SET "
                    sSave = sSave & " [EK1] = ?, [Aufschlag1] = ?, [EK2] = ?, [Aufschlag2] = ?, [EKLohnProStd] = ?,"
                    sSave = sSave & " [AufschlagLohnProStd] = ?, [VKLohnProStd] = ?, [LohnProStd] = ?, [PosZusText] = ?, [Bez] = ?,"
                    sSave = sSave & " [LohnGrpVK] = ?, [Kostenstelle] = ? "
                    ' The keys are concatenated as Integers: with LohnHptGrp 2 and LohnGrp 5 the
                    ' clause is "WHERE LohnHptGrp = 2 and LohnGrp = 5". Only the values in SET are
                    ' parameters.
                    sSave = sSave & " WHERE LohnHptGrp = " & LohnHptGrp & " and LohnGrp = " & LohnGrp

                    Using command As New OleDb.OleDbCommand(sSave, dbConn)
                        ' Twelve ? markers are bound by position in this order, matching the SET
                        ' list; reordering either side shifts values into the wrong columns.
                        command.Parameters.Add("@EK1", OleDb.OleDbType.Double).Value = EK1
                        command.Parameters.Add("@Aufschlag1", OleDb.OleDbType.Double).Value = Aufschlag1
                        command.Parameters.Add("@EK2", OleDb.OleDbType.Double).Value = EK2
                        command.Parameters.Add("@Aufschlag2", OleDb.OleDbType.Double).Value = Aufschlag2
                        command.Parameters.Add("@EKLohnProStd", OleDb.OleDbType.Double).Value = EKLohnProStd
                        command.Parameters.Add("@AufschlagLohnProStd", OleDb.OleDbType.Double).Value = AufschlagLohnProStd
                        command.Parameters.Add("@VKLohnProStd", OleDb.OleDbType.Double).Value = VKLohnProStd
                        command.Parameters.Add("@LohnProStd", OleDb.OleDbType.Double).Value = LohnProStd
                        ' Same text widths as both Insert variants: 40, 80 and 10.
                        command.Parameters.Add("@PosZusText", OleDb.OleDbType.VarChar).Value = c_left(PosZusText, 40)
                        command.Parameters.Add("@Bez", OleDb.OleDbType.VarChar).Value = c_left(Bez, 80)
                        command.Parameters.Add("@LohnGrpVK", OleDb.OleDbType.Integer).Value = LohnGrpVK
                        command.Parameters.Add("@Kostenstelle", OleDb.OleDbType.VarChar).Value = c_left(Kostenstelle, 10)
                        Try
                            dbConn.Open()
                            command.ExecuteScalar()
                            dbConn.Close()
                            ' bRC turns True whenever the statement ran, even if no row had these
                            ' keys, because the affected-row count is not read.
                            bRC = True
                        Catch ex As Exception
                            ' The connection is closed here when the failure left it open; the
                            ' method then returns False.
                            If Not dbConn.State = ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bRC

    End Function


    ' ===============================================================================================================
    '   Function       :    UpdateMySQL()
    '   Beschreibung   :    Update in die LiveDatenbank
    '                       bei MySQL
    ' ===============================================================================================================
    Private Function UpdateMySQL() As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.Update "
        Dim bRC As Boolean = False
        Try

            Dim dbConn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(dbConn) Then
                Using (dbConn)
                    Dim sSave As String = "UPDATE " & TableName & " SET "
                    ' Each column is bound to a named parameter, so the AddWithValue order below
                    ' does not have to follow this list.
                    sSave = sSave & " `EK1`=@EK1, `Aufschlag1`=@Aufschlag1, `EK2`=@EK2, `Aufschlag2`=@Aufschlag2, `EKLohnProStd`=@EKLohnProStd,"
                    sSave = sSave & " `AufschlagLohnProStd`=@AufschlagLohnProStd, `VKLohnProStd`=@VKLohnProStd, `LohnProStd`=@LohnProStd, `PosZusText`=@PosZusText, `Bez`=@Bez,"
                    sSave = sSave & " `LohnGrpVK`=@LohnGrpVK, `Kostenstelle`=@Kostenstelle "
                    ' Same key condition as the Access update, built from the current key
                    ' properties; for keys 2 and 5 it selects the row "LohnHptGrp = 2 and LohnGrp
                    ' = 5".
                    sSave = sSave & " WHERE LohnHptGrp = " & LohnHptGrp & " and LohnGrp = " & LohnGrp

                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSave, dbConn)
                        ' Twelve named values with types taken from the properties; the keys are
                        ' not parameters because they are already in the WHERE text.
                        command.Parameters.AddWithValue("@EK1", EK1)
                        command.Parameters.AddWithValue("@Aufschlag1", Aufschlag1)
                        command.Parameters.AddWithValue("@EK2", EK2)
                        command.Parameters.AddWithValue("@Aufschlag2", Aufschlag2)
                        command.Parameters.AddWithValue("@EKLohnProStd", EKLohnProStd)
                        command.Parameters.AddWithValue("@AufschlagLohnProStd", AufschlagLohnProStd)
                        command.Parameters.AddWithValue("@VKLohnProStd", VKLohnProStd)
                        command.Parameters.AddWithValue("@LohnProStd", LohnProStd)
                        command.Parameters.AddWithValue("@PosZusText", c_left(PosZusText, 40))
                        command.Parameters.AddWithValue("@Bez", c_left(Bez, 80))
                        command.Parameters.AddWithValue("@LohnGrpVK", LohnGrpVK)
                        command.Parameters.AddWithValue("@Kostenstelle", c_left(Kostenstelle, 10))
                        Try
                            dbConn.Open()
                            command.ExecuteScalar()
                            dbConn.Close()
                            ' As in the Access update, True does not mean a row was changed, only
                            ' that the statement ran.
                            bRC = True
                        Catch ex As Exception
                            If Not dbConn.State = ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bRC
    End Function

    ' ===============================================================================================================
    '   Function       :    DeleteByFilter(Filter)
    '   Beschreibung   :    Delete aller passenden Sätze
    ' ===============================================================================================================
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        ' sFilter is raw SQL placed after WHERE, and every matching row is removed, not just the
        ' record loaded in this object.
        Const sFNAME As String = "Function Tab_LohnGrp_Base.DeleteByFilter "
        Dim bRC As Boolean = False
        Try
            ' The backend is chosen per call; a False result means the statement failed or could
            ' not be sent.
            If dbBlgEinst.IsMySQL = True Then
                bRC = DeleteByFilterMySQL(sFilter)
            Else
                bRC = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try
        Return bRC
    End Function

    ' ===============================================================================================================
    '   Function       :    DeleteByFilterAccess
    '   Beschreibung   :    Delete aller passenden Sätze
    '                       bei accessDb
    ' ===============================================================================================================
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.DeleteByFilterMySQL "
        Dim bRC As Boolean = False
        Try
            Dim dbConn As OleDb.OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(dbConn) Then
                Using (dbConn)
                    ' Unlike the reads, the filter is used as given: asterisks are not turned into
                    ' %. An empty filter leaves a bare WHERE, so the statement fails and the
                    ' method returns False. For example, "LohnHptGrp = 2" deletes every row whose
                    ' LohnHptGrp is 2, whatever its LohnGrp.
                    Dim sSave As String = "Delete from " & TableName & " where " & sFilter

                    Using command As New OleDb.OleDbCommand(sSave, dbConn)
                        Try
                            dbConn.Open()
                            ' The statement runs through ExecuteScalar; the number of deleted rows
                            ' is never read.
                            command.ExecuteScalar()
                            dbConn.Close()
                            ' True means only that the statement ran, whether or not any row
                            ' matched.
                            bRC = True
                        Catch ex As Exception
                            ' The connection is closed if the failure left it open, then the error
                            ' is reported and bRC stays False.
                            If Not dbConn.State = ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using

                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bRC
    End Function

    ' ===============================================================================================================
    '   Function       :    DeleteByFilterMySQL
    '   Beschreibung   :    Delete aller passenden Sätze
    '                       bei mysqlDb
    ' ===============================================================================================================
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Const sFNAME As String = "Function Tab_LohnGrp_Base.DeleteByFilterAccess "
        Dim bRC As Boolean = False
        Try
            Dim dbConn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(dbConn) Then
                Using (dbConn)
                    ' Same statement as the Access variant, so the same rules apply: no wildcard
                    ' replacement, and an empty filter makes the statement fail.
                    Dim sSave As String = "Delete  from " & TableName & " where " & sFilter
                    Using command As New MySql.Data.MySqlClient.MySqlCommand(sSave, dbConn)
                        Try
                            dbConn.Open()
                            command.ExecuteScalar()
                            dbConn.Close()
                            ' True whenever the delete executed without an exception, even if it
                            ' removed nothing.
                            bRC = True
                        Catch ex As Exception
                            ' The connection is closed when still open, then the failure is
                            ' reported and False is returned.
                            If Not dbConn.State = ConnectionState.Closed Then dbConn.Close()
                            Call msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return bRC
    End Function

End Class
