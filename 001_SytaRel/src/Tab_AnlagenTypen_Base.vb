Option Compare Text
''' <summary>
''' Abstract record class for one row of the table named by TableName. Every column is held as a
''' public property. Each public data method (ReadByFilter, Insert, Update, DeleteByFilter) checks
''' dbAdressen.IsMySQL on every call and hands off to an Access (OleDb) or a MySQL variant. The two
''' variants build the same statements and differ only in identifier quoting and parameter syntax.
''' When changing a column, edit both variants of the read, insert and update code.
''' </summary>
Public MustInherit Class Tab_AnlagenTypen_Base

    ''' <summary>
    ''' Group name passed to DB_Check_Init by both constructors. The data methods do not repeat that
    ''' call, so they rely on it having happened when the object was built.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Every SELECT, INSERT, UPDATE and DELETE in this class concatenates this value directly into
    ''' the SQL text. Changing it, including from a derived class, redirects all statements to
    ''' another table, which must have the same column names.
    ''' </summary>
    Public Property TableName As String = "AnlagenTypen"
    ''' <summary>
    ''' Set to True at the start of each read and cleared only when a row has been copied into the
    ''' properties. Read and ReadByFilter return Not NoMatch. A failed or empty read therefore
    ''' reports False, while the properties keep whatever they held before.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Assigning Nothing to an Integer yields 0, so an object that was never read has ID 0. Update
    ''' builds its WHERE clause from this value, so on such an object it targets rows whose
    ''' AnlTypeID is 0.
    ''' </summary>
    Public Property AnlTypeID As Integer = Nothing
    ''' <summary>
    ''' Text columns default to an empty string rather than Nothing. Insert and Update can therefore
    ''' bind every property as a string without a null check, and a fresh object writes empty
    ''' strings into all columns.
    ''' </summary>
    Public Property AnlTypeBez As String = ""
    ''' <summary>
    ''' First of sixty numbered AnlFld columns, AnlFld01 to AnlFld60. Each is filled from the column
    ''' of the same name on read and written back through the same name on insert and update.
    ''' </summary>
    Public Property AnlFld01 As String = ""
    Public Property AnlFld02 As String = ""
    Public Property AnlFld03 As String = ""
    Public Property AnlFld04 As String = ""
    Public Property AnlFld05 As String = ""
    Public Property AnlFld06 As String = ""
    Public Property AnlFld07 As String = ""
    Public Property AnlFld08 As String = ""
    Public Property AnlFld09 As String = ""
    Public Property AnlFld10 As String = ""
    Public Property AnlFld11 As String = ""
    Public Property AnlFld12 As String = ""
    Public Property AnlFld13 As String = ""
    Public Property AnlFld14 As String = ""
    Public Property AnlFld15 As String = ""
    Public Property AnlFld16 As String = ""
    Public Property AnlFld17 As String = ""
    Public Property AnlFld18 As String = ""
    Public Property AnlFld19 As String = ""
    Public Property AnlFld20 As String = ""
    Public Property AnlFld21 As String = ""
    Public Property AnlFld22 As String = ""
    Public Property AnlFld23 As String = ""
    Public Property AnlFld24 As String = ""
    Public Property AnlFld25 As String = ""
    Public Property AnlFld26 As String = ""
    Public Property AnlFld27 As String = ""
    Public Property AnlFld28 As String = ""
    Public Property AnlFld29 As String = ""
    Public Property AnlFld30 As String = ""
    Public Property AnlFld31 As String = ""
    Public Property AnlFld32 As String = ""
    Public Property AnlFld33 As String = ""
    Public Property AnlFld34 As String = ""
    Public Property AnlFld35 As String = ""
    Public Property AnlFld36 As String = ""
    Public Property AnlFld37 As String = ""
    Public Property AnlFld38 As String = ""
    Public Property AnlFld39 As String = ""
    Public Property AnlFld40 As String = ""
    Public Property AnlFld41 As String = ""
    Public Property AnlFld42 As String = ""
    Public Property AnlFld43 As String = ""
    Public Property AnlFld44 As String = ""
    Public Property AnlFld45 As String = ""
    Public Property AnlFld46 As String = ""
    Public Property AnlFld47 As String = ""
    Public Property AnlFld48 As String = ""
    Public Property AnlFld49 As String = ""
    Public Property AnlFld50 As String = ""
    Public Property AnlFld51 As String = ""
    Public Property AnlFld52 As String = ""
    Public Property AnlFld53 As String = ""
    Public Property AnlFld54 As String = ""
    Public Property AnlFld55 As String = ""
    Public Property AnlFld56 As String = ""
    Public Property AnlFld57 As String = ""
    Public Property AnlFld58 As String = ""
    Public Property AnlFld59 As String = ""
    Public Property AnlFld60 As String = ""
    ''' <summary>
    ''' The sixty MesswFld columns follow the AnlFld block in every column list, parameter list and
    ''' reader mapping. That position matters for the OleDb statements, which bind parameters by
    ''' order.
    ''' </summary>
    Public Property MesswFld01 As String = ""
    Public Property MesswFld02 As String = ""
    Public Property MesswFld03 As String = ""
    Public Property MesswFld04 As String = ""
    Public Property MesswFld05 As String = ""
    Public Property MesswFld06 As String = ""
    Public Property MesswFld07 As String = ""
    Public Property MesswFld08 As String = ""
    Public Property MesswFld09 As String = ""
    Public Property MesswFld10 As String = ""
    Public Property MesswFld11 As String = ""
    Public Property MesswFld12 As String = ""
    Public Property MesswFld13 As String = ""
    Public Property MesswFld14 As String = ""
    Public Property MesswFld15 As String = ""
    Public Property MesswFld16 As String = ""
    Public Property MesswFld17 As String = ""
    Public Property MesswFld18 As String = ""
    Public Property MesswFld19 As String = ""
    Public Property MesswFld20 As String = ""
    Public Property MesswFld21 As String = ""
    Public Property MesswFld22 As String = ""
    Public Property MesswFld23 As String = ""
    Public Property MesswFld24 As String = ""
    Public Property MesswFld25 As String = ""
    Public Property MesswFld26 As String = ""
    Public Property MesswFld27 As String = ""
    Public Property MesswFld28 As String = ""
    Public Property MesswFld29 As String = ""
    Public Property MesswFld30 As String = ""
    Public Property MesswFld31 As String = ""
    Public Property MesswFld32 As String = ""
    Public Property MesswFld33 As String = ""
    Public Property MesswFld34 As String = ""
    Public Property MesswFld35 As String = ""
    Public Property MesswFld36 As String = ""
    Public Property MesswFld37 As String = ""
    Public Property MesswFld38 As String = ""
    Public Property MesswFld39 As String = ""
    Public Property MesswFld40 As String = ""
    Public Property MesswFld41 As String = ""
    Public Property MesswFld42 As String = ""
    Public Property MesswFld43 As String = ""
    Public Property MesswFld44 As String = ""
    Public Property MesswFld45 As String = ""
    Public Property MesswFld46 As String = ""
    Public Property MesswFld47 As String = ""
    Public Property MesswFld48 As String = ""
    Public Property MesswFld49 As String = ""
    Public Property MesswFld50 As String = ""
    Public Property MesswFld51 As String = ""
    Public Property MesswFld52 As String = ""
    Public Property MesswFld53 As String = ""
    Public Property MesswFld54 As String = ""
    Public Property MesswFld55 As String = ""
    Public Property MesswFld56 As String = ""
    Public Property MesswFld57 As String = ""
    Public Property MesswFld58 As String = ""
    Public Property MesswFld59 As String = ""
    Public Property MesswFld60 As String = ""

    ''' <summary>
    ''' Parameterless constructor: it only passes DBGrp to DB_Check_Init and leaves all properties
    ''' at their defaults (ID 0, empty strings, NoMatch False). The object is then ready to be
    ''' filled and passed to Insert.
    ''' </summary>
    Public Sub New()
        ' Runs after the property initialisers, so DBGrp already holds its default group name
        ' here.
        DB_Check_Init(DBGrp)


    End Sub
    ''' <summary>
    ''' Constructor that immediately loads the row with the given ID. It produces the same filter as
    ''' Read, so New(7) leaves the object in the same state as a parameterless construction followed
    ''' by Read(7). Check NoMatch afterwards, because a constructor cannot return the success flag.
    ''' </summary>
    Public Sub New(ByVal _AnlTypeID As Integer)
        Dim Tag As String = "Sub Tab_AnlagenTypen_Base.new "
        Try
            ' Must precede ReadByFilter below, since the read obtains its connection from
            ' dbAdressen and no other step in this constructor sets anything up.
            DB_Check_Init(DBGrp)
            ' Stored before the read so that AnlTypeID holds the requested value even when no row
            ' matches. In that case the read does not overwrite it.
            AnlTypeID = _AnlTypeID
            ' The integer is concatenated into the SQL text. Example: an ID of 42 gives the filter
            ' "AnlTypeID = 42", and later the statement "SELECT * FROM AnlagenTypen WHERE
            ' AnlTypeID = 42".
            Dim sFilter As String = "AnlTypeID = " & AnlTypeID
            ' The Boolean result is discarded here; the outcome survives in NoMatch for the caller
            ' to inspect.
            Call ReadByFilter(sFilter)
        Catch ex As Exception
            ' Any exception is handed to msgError and not rethrown, so construction always
            ' completes and the caller gets an object either way.
            msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the row with the given ID into this object and returns True when one was found. Unlike
    ''' the second constructor, it does not call DB_Check_Init first.
    ''' </summary>
    Public Function Read(ByVal _AnlTypeID As Integer) As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.Read "
        Try
            ' Overwrites the current ID before reading. If the read finds nothing, AnlTypeID shows
            ' the requested value while the other properties may still belong to a previously
            ' loaded row.
            AnlTypeID = _AnlTypeID
            Dim sFilter As String = "AnlTypeID = " & AnlTypeID
            ' The filter is a plain equality with no '*', so the wildcard replacement inside the
            ' read changes nothing here.
            Call ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex)
        End Try
        ' Reads NoMatch instead of ReadByFilter's return value. If the read path threw before
        ' resetting NoMatch, the returned value reflects the previous read's state.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Loads the first row matching a raw SQL WHERE expression, optionally sorted by a raw ORDER BY
    ''' expression. Both strings are pasted into the statement unchanged, apart from '*' becoming
    ''' '%'. They must therefore be valid SQL for whichever backend IsMySQL selects, using that
    ''' backend's quoting and functions.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.ReadByFilter " & sFilter
        Try
            ' The backend is chosen on every call rather than once per object. If IsMySQL changes
            ' between calls, this object reads from and writes to a different database.
            If dbAdressen.IsMySQL Then
                ' The private function's Boolean result is ignored; both variants leave the
                ' outcome in NoMatch, which the Return below reads.
                Call ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                Call ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' Returns True only when a row was copied. An empty filter reads the whole table and
        ' returns its first row, and with no ORDER BY that row is whichever one the database
        ' delivers first.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' OleDb read path. It builds "SELECT * FROM &lt;TableName&gt; [WHERE filter] [ORDER BY
    ''' order]", opens the connection, and copies only the first returned row into the properties.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.ReadByFilterAccess " & sFilter
        Try
            ' NoMatch is raised before anything else, so every early exit (no connection, a failed
            ' Open, an empty result, an exception) ends with the read reporting no match.
            NoMatch = True
            ' The connection comes from dbAdressen each time. The Using block below disposes it at
            ' the end of this method, so this object never keeps a connection between calls.
            Dim conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB()
            ' When no connection is available, the method skips everything and returns False with
            ' NoMatch still True. No error is reported in that case.
            If Not IsNothing(conn) Then
                ' Using on an existing variable disposes that connection on every exit path,
                ' including the exception path inside the inner Try, which does not close it
                ' explicitly.
                Using conn
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    ' Len returns 0 for both an empty string and Nothing. The implicit
                    ' Integer-to-Boolean conversion treats 0 as False, so either input omits the
                    ' WHERE clause entirely.
                    If Len(sFilter) Then
                        ' Every '*' in the filter becomes '%', including one inside a quoted
                        ' literal. Example: "AnlTypeBez LIKE 'Pu*'" becomes "AnlTypeBez LIKE
                        ' 'Pu%'". The filter "AnlTypeBez = 'A*B'" would likewise search for the
                        ' literal text A%B.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL &= " WHERE " & sFilter
                    End If
                    ' Same Len test as for the filter: with an empty order string no ORDER BY is
                    ' appended, and the row order is left to the database.
                    If Len(sOrderBy) Then
                        sSQL &= " ORDER BY " & sOrderBy
                    End If
                    ' The command carries no parameters. All variable parts of the query are
                    ' already in sSQL, so quoting inside the filter is the caller's
                    ' responsibility.
                    Using cmd As New System.Data.OleDb.OleDbCommand(sSQL, conn)
                        Try
                            ' Open sits inside the inner Try, so a connection failure is reported
                            ' through msgError. NoMatch stays True and the method returns False.
                            conn.Open()
                            Dim reader As System.Data.OleDb.OleDbDataReader
                            ' The reader is not disposed separately; it stays open until the
                            ' surrounding Using disposes the connection.
                            reader = cmd.ExecuteReader()
                            ' Loop used as a single-row fetch: the body ends with Exit While, so
                            ' at most one row is consumed no matter how many match. With an ORDER
                            ' BY, that is the first row in the requested order.
                            While reader.Read()
                                ' col_int and col_Str read the value of the named column from the
                                ' current row. Each column is addressed by name, so the table's
                                ' column order does not matter for reading.
                                Me.AnlTypeID = col_int(reader, "AnlTypeID")
                                ' The name column is mapped to AnlTypeBez, the same property
                                ' Insert and Update bind first.
                                Me.AnlTypeBez = col_Str(reader, "AnlTypeBez")
                                ' AnlFld01 to AnlFld60 follow, each copied from the column of
                                ' identical name. A column missing from the table makes that call
                                ' fail. The remaining assignments are then skipped, NoMatch stays
                                ' True, and the properties hold a mix of new and old values.
                                Me.AnlFld01 = col_Str(reader, "AnlFld01")
                                Me.AnlFld02 = col_Str(reader, "AnlFld02")
                                Me.AnlFld03 = col_Str(reader, "AnlFld03")
                                Me.AnlFld04 = col_Str(reader, "AnlFld04")
                                Me.AnlFld05 = col_Str(reader, "AnlFld05")
                                Me.AnlFld06 = col_Str(reader, "AnlFld06")
                                Me.AnlFld07 = col_Str(reader, "AnlFld07")
                                Me.AnlFld08 = col_Str(reader, "AnlFld08")
                                Me.AnlFld09 = col_Str(reader, "AnlFld09")
                                Me.AnlFld10 = col_Str(reader, "AnlFld10")
                                Me.AnlFld11 = col_Str(reader, "AnlFld11")
                                Me.AnlFld12 = col_Str(reader, "AnlFld12")
                                Me.AnlFld13 = col_Str(reader, "AnlFld13")
                                Me.AnlFld14 = col_Str(reader, "AnlFld14")
                                Me.AnlFld15 = col_Str(reader, "AnlFld15")
                                Me.AnlFld16 = col_Str(reader, "AnlFld16")
                                Me.AnlFld17 = col_Str(reader, "AnlFld17")
                                Me.AnlFld18 = col_Str(reader, "AnlFld18")
                                Me.AnlFld19 = col_Str(reader, "AnlFld19")
                                Me.AnlFld20 = col_Str(reader, "AnlFld20")
                                Me.AnlFld21 = col_Str(reader, "AnlFld21")
                                Me.AnlFld22 = col_Str(reader, "AnlFld22")
                                Me.AnlFld23 = col_Str(reader, "AnlFld23")
                                Me.AnlFld24 = col_Str(reader, "AnlFld24")
                                Me.AnlFld25 = col_Str(reader, "AnlFld25")
                                Me.AnlFld26 = col_Str(reader, "AnlFld26")
                                Me.AnlFld27 = col_Str(reader, "AnlFld27")
                                Me.AnlFld28 = col_Str(reader, "AnlFld28")
                                Me.AnlFld29 = col_Str(reader, "AnlFld29")
                                Me.AnlFld30 = col_Str(reader, "AnlFld30")
                                Me.AnlFld31 = col_Str(reader, "AnlFld31")
                                Me.AnlFld32 = col_Str(reader, "AnlFld32")
                                Me.AnlFld33 = col_Str(reader, "AnlFld33")
                                Me.AnlFld34 = col_Str(reader, "AnlFld34")
                                Me.AnlFld35 = col_Str(reader, "AnlFld35")
                                Me.AnlFld36 = col_Str(reader, "AnlFld36")
                                Me.AnlFld37 = col_Str(reader, "AnlFld37")
                                Me.AnlFld38 = col_Str(reader, "AnlFld38")
                                Me.AnlFld39 = col_Str(reader, "AnlFld39")
                                Me.AnlFld40 = col_Str(reader, "AnlFld40")
                                Me.AnlFld41 = col_Str(reader, "AnlFld41")
                                Me.AnlFld42 = col_Str(reader, "AnlFld42")
                                Me.AnlFld43 = col_Str(reader, "AnlFld43")
                                Me.AnlFld44 = col_Str(reader, "AnlFld44")
                                Me.AnlFld45 = col_Str(reader, "AnlFld45")
                                Me.AnlFld46 = col_Str(reader, "AnlFld46")
                                Me.AnlFld47 = col_Str(reader, "AnlFld47")
                                Me.AnlFld48 = col_Str(reader, "AnlFld48")
                                Me.AnlFld49 = col_Str(reader, "AnlFld49")
                                Me.AnlFld50 = col_Str(reader, "AnlFld50")
                                Me.AnlFld51 = col_Str(reader, "AnlFld51")
                                Me.AnlFld52 = col_Str(reader, "AnlFld52")
                                Me.AnlFld53 = col_Str(reader, "AnlFld53")
                                Me.AnlFld54 = col_Str(reader, "AnlFld54")
                                Me.AnlFld55 = col_Str(reader, "AnlFld55")
                                Me.AnlFld56 = col_Str(reader, "AnlFld56")
                                Me.AnlFld57 = col_Str(reader, "AnlFld57")
                                Me.AnlFld58 = col_Str(reader, "AnlFld58")
                                Me.AnlFld59 = col_Str(reader, "AnlFld59")
                                Me.AnlFld60 = col_Str(reader, "AnlFld60")
                                ' MesswFld01 to MesswFld60 are read the same way, after the AnlFld
                                ' block. A renamed column must be changed here, in the MySQL read
                                ' path and in all four write statements.
                                Me.MesswFld01 = col_Str(reader, "MesswFld01")
                                Me.MesswFld02 = col_Str(reader, "MesswFld02")
                                Me.MesswFld03 = col_Str(reader, "MesswFld03")
                                Me.MesswFld04 = col_Str(reader, "MesswFld04")
                                Me.MesswFld05 = col_Str(reader, "MesswFld05")
                                Me.MesswFld06 = col_Str(reader, "MesswFld06")
                                Me.MesswFld07 = col_Str(reader, "MesswFld07")
                                Me.MesswFld08 = col_Str(reader, "MesswFld08")
                                Me.MesswFld09 = col_Str(reader, "MesswFld09")
                                Me.MesswFld10 = col_Str(reader, "MesswFld10")
                                Me.MesswFld11 = col_Str(reader, "MesswFld11")
                                Me.MesswFld12 = col_Str(reader, "MesswFld12")
                                Me.MesswFld13 = col_Str(reader, "MesswFld13")
                                Me.MesswFld14 = col_Str(reader, "MesswFld14")
                                Me.MesswFld15 = col_Str(reader, "MesswFld15")
                                Me.MesswFld16 = col_Str(reader, "MesswFld16")
                                Me.MesswFld17 = col_Str(reader, "MesswFld17")
                                Me.MesswFld18 = col_Str(reader, "MesswFld18")
                                Me.MesswFld19 = col_Str(reader, "MesswFld19")
                                Me.MesswFld20 = col_Str(reader, "MesswFld20")
                                Me.MesswFld21 = col_Str(reader, "MesswFld21")
                                Me.MesswFld22 = col_Str(reader, "MesswFld22")
                                Me.MesswFld23 = col_Str(reader, "MesswFld23")
                                Me.MesswFld24 = col_Str(reader, "MesswFld24")
                                Me.MesswFld25 = col_Str(reader, "MesswFld25")
                                Me.MesswFld26 = col_Str(reader, "MesswFld26")
                                Me.MesswFld27 = col_Str(reader, "MesswFld27")
                                Me.MesswFld28 = col_Str(reader, "MesswFld28")
                                Me.MesswFld29 = col_Str(reader, "MesswFld29")
                                Me.MesswFld30 = col_Str(reader, "MesswFld30")
                                Me.MesswFld31 = col_Str(reader, "MesswFld31")
                                Me.MesswFld32 = col_Str(reader, "MesswFld32")
                                Me.MesswFld33 = col_Str(reader, "MesswFld33")
                                Me.MesswFld34 = col_Str(reader, "MesswFld34")
                                Me.MesswFld35 = col_Str(reader, "MesswFld35")
                                Me.MesswFld36 = col_Str(reader, "MesswFld36")
                                Me.MesswFld37 = col_Str(reader, "MesswFld37")
                                Me.MesswFld38 = col_Str(reader, "MesswFld38")
                                Me.MesswFld39 = col_Str(reader, "MesswFld39")
                                Me.MesswFld40 = col_Str(reader, "MesswFld40")
                                Me.MesswFld41 = col_Str(reader, "MesswFld41")
                                Me.MesswFld42 = col_Str(reader, "MesswFld42")
                                Me.MesswFld43 = col_Str(reader, "MesswFld43")
                                Me.MesswFld44 = col_Str(reader, "MesswFld44")
                                Me.MesswFld45 = col_Str(reader, "MesswFld45")
                                Me.MesswFld46 = col_Str(reader, "MesswFld46")
                                Me.MesswFld47 = col_Str(reader, "MesswFld47")
                                Me.MesswFld48 = col_Str(reader, "MesswFld48")
                                Me.MesswFld49 = col_Str(reader, "MesswFld49")
                                Me.MesswFld50 = col_Str(reader, "MesswFld50")
                                Me.MesswFld51 = col_Str(reader, "MesswFld51")
                                Me.MesswFld52 = col_Str(reader, "MesswFld52")
                                Me.MesswFld53 = col_Str(reader, "MesswFld53")
                                Me.MesswFld54 = col_Str(reader, "MesswFld54")
                                Me.MesswFld55 = col_Str(reader, "MesswFld55")
                                Me.MesswFld56 = col_Str(reader, "MesswFld56")
                                Me.MesswFld57 = col_Str(reader, "MesswFld57")
                                Me.MesswFld58 = col_Str(reader, "MesswFld58")
                                Me.MesswFld59 = col_Str(reader, "MesswFld59")
                                Me.MesswFld60 = col_Str(reader, "MesswFld60")
                                ' Cleared only after all 122 assignments (the ID, the name, 60
                                ' AnlFld and 60 MesswFld) have succeeded, so NoMatch False means
                                ' the whole row was copied.
                                NoMatch = False
                                ' Leaves after the first row; any further matching rows are never
                                ' read.
                                Exit While
                            End While
                            ' Reached both after an empty result and after one copied row. The
                            ' Using blocks still dispose the connection afterwards.
                            conn.Close()
                        Catch ex As Exception
                            ' Errors from Open, ExecuteReader or the column mapping end here. They
                            ' are reported, not rethrown, and the method continues to the return
                            ' with NoMatch still True.
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            ' The outer handler catches failures raised before the command block, for example from
            ' getConnOleDB itself.
            msgError(ex)
        End Try
        ' Return value equals ReadByFilter's, so callers of either function see the same flag.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' MySQL read path. It mirrors ReadByFilterAccess step by step: the same SQL shape, the same
    ''' '*' to '%' substitution and the same first-row-only copy, but it uses MySqlClient types and
    ''' the connection from getConnMySQL.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.Read "
        Try
            ' As in the OleDb path, failure is assumed until a row has been copied.
            NoMatch = True
            ' Returns Nothing when no MySQL connection is available. The If below then skips the
            ' read silently and the method returns False.
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
            If Not IsNothing(conn) Then
                Using conn
                    ' No identifier quoting is added around TableName here, so the table name must
                    ' be usable unquoted in MySQL.
                    Dim sSQL As String = "SELECT * FROM " & TableName
                    If Len(sFilter) Then
                        ' The substitution suits MySQL's LIKE, where '%' matches any sequence of
                        ' characters. Filters written with '*' work unchanged on either backend.
                        sFilter = Replace(sFilter, "*", "%")
                        sSQL &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL &= " ORDER BY " & sOrderBy
                    End If
                    ' The command uses the connection captured by the Using block, so disposing it
                    ' ends the command's connection as well.
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            ' Opening inside the inner Try routes connection errors to msgError,
                            ' with NoMatch left True.
                            conn.Open()
                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader
                            reader = cmd.ExecuteReader()
                            ' Same single-row pattern as in the OleDb path: Exit While at the end
                            ' of the body stops after the first row.
                            While reader.Read()
                                ' The MySqlDataReader is handed to the same col_int and col_Str
                                ' helpers used with the OleDb reader, so both backends map columns
                                ' identically.
                                Me.AnlTypeID = col_int(reader, "AnlTypeID")
                                Me.AnlTypeBez = col_Str(reader, "AnlTypeBez")
                                Me.AnlFld01 = col_Str(reader, "AnlFld01")
                                Me.AnlFld02 = col_Str(reader, "AnlFld02")
                                Me.AnlFld03 = col_Str(reader, "AnlFld03")
                                Me.AnlFld04 = col_Str(reader, "AnlFld04")
                                Me.AnlFld05 = col_Str(reader, "AnlFld05")
                                Me.AnlFld06 = col_Str(reader, "AnlFld06")
                                Me.AnlFld07 = col_Str(reader, "AnlFld07")
                                Me.AnlFld08 = col_Str(reader, "AnlFld08")
                                Me.AnlFld09 = col_Str(reader, "AnlFld09")
                                Me.AnlFld10 = col_Str(reader, "AnlFld10")
                                Me.AnlFld11 = col_Str(reader, "AnlFld11")
                                Me.AnlFld12 = col_Str(reader, "AnlFld12")
                                Me.AnlFld13 = col_Str(reader, "AnlFld13")
                                Me.AnlFld14 = col_Str(reader, "AnlFld14")
                                Me.AnlFld15 = col_Str(reader, "AnlFld15")
                                Me.AnlFld16 = col_Str(reader, "AnlFld16")
                                Me.AnlFld17 = col_Str(reader, "AnlFld17")
                                Me.AnlFld18 = col_Str(reader, "AnlFld18")
                                Me.AnlFld19 = col_Str(reader, "AnlFld19")
                                Me.AnlFld20 = col_Str(reader, "AnlFld20")
                                Me.AnlFld21 = col_Str(reader, "AnlFld21")
                                Me.AnlFld22 = col_Str(reader, "AnlFld22")
                                Me.AnlFld23 = col_Str(reader, "AnlFld23")
                                Me.AnlFld24 = col_Str(reader, "AnlFld24")
                                Me.AnlFld25 = col_Str(reader, "AnlFld25")
                                Me.AnlFld26 = col_Str(reader, "AnlFld26")
                                Me.AnlFld27 = col_Str(reader, "AnlFld27")
                                Me.AnlFld28 = col_Str(reader, "AnlFld28")
                                Me.AnlFld29 = col_Str(reader, "AnlFld29")
                                Me.AnlFld30 = col_Str(reader, "AnlFld30")
                                Me.AnlFld31 = col_Str(reader, "AnlFld31")
                                Me.AnlFld32 = col_Str(reader, "AnlFld32")
                                Me.AnlFld33 = col_Str(reader, "AnlFld33")
                                Me.AnlFld34 = col_Str(reader, "AnlFld34")
                                Me.AnlFld35 = col_Str(reader, "AnlFld35")
                                Me.AnlFld36 = col_Str(reader, "AnlFld36")
                                Me.AnlFld37 = col_Str(reader, "AnlFld37")
                                Me.AnlFld38 = col_Str(reader, "AnlFld38")
                                Me.AnlFld39 = col_Str(reader, "AnlFld39")
                                Me.AnlFld40 = col_Str(reader, "AnlFld40")
                                Me.AnlFld41 = col_Str(reader, "AnlFld41")
                                Me.AnlFld42 = col_Str(reader, "AnlFld42")
                                Me.AnlFld43 = col_Str(reader, "AnlFld43")
                                Me.AnlFld44 = col_Str(reader, "AnlFld44")
                                Me.AnlFld45 = col_Str(reader, "AnlFld45")
                                Me.AnlFld46 = col_Str(reader, "AnlFld46")
                                Me.AnlFld47 = col_Str(reader, "AnlFld47")
                                Me.AnlFld48 = col_Str(reader, "AnlFld48")
                                Me.AnlFld49 = col_Str(reader, "AnlFld49")
                                Me.AnlFld50 = col_Str(reader, "AnlFld50")
                                Me.AnlFld51 = col_Str(reader, "AnlFld51")
                                Me.AnlFld52 = col_Str(reader, "AnlFld52")
                                Me.AnlFld53 = col_Str(reader, "AnlFld53")
                                Me.AnlFld54 = col_Str(reader, "AnlFld54")
                                Me.AnlFld55 = col_Str(reader, "AnlFld55")
                                Me.AnlFld56 = col_Str(reader, "AnlFld56")
                                Me.AnlFld57 = col_Str(reader, "AnlFld57")
                                Me.AnlFld58 = col_Str(reader, "AnlFld58")
                                Me.AnlFld59 = col_Str(reader, "AnlFld59")
                                Me.AnlFld60 = col_Str(reader, "AnlFld60")
                                ' Measurement-field block, copied in the same order as in the
                                ' OleDb path. Keep the two lists identical when adding or removing
                                ' columns.
                                Me.MesswFld01 = col_Str(reader, "MesswFld01")
                                Me.MesswFld02 = col_Str(reader, "MesswFld02")
                                Me.MesswFld03 = col_Str(reader, "MesswFld03")
                                Me.MesswFld04 = col_Str(reader, "MesswFld04")
                                Me.MesswFld05 = col_Str(reader, "MesswFld05")
                                Me.MesswFld06 = col_Str(reader, "MesswFld06")
                                Me.MesswFld07 = col_Str(reader, "MesswFld07")
                                Me.MesswFld08 = col_Str(reader, "MesswFld08")
                                Me.MesswFld09 = col_Str(reader, "MesswFld09")
                                Me.MesswFld10 = col_Str(reader, "MesswFld10")
                                Me.MesswFld11 = col_Str(reader, "MesswFld11")
                                Me.MesswFld12 = col_Str(reader, "MesswFld12")
                                Me.MesswFld13 = col_Str(reader, "MesswFld13")
                                Me.MesswFld14 = col_Str(reader, "MesswFld14")
                                Me.MesswFld15 = col_Str(reader, "MesswFld15")
                                Me.MesswFld16 = col_Str(reader, "MesswFld16")
                                Me.MesswFld17 = col_Str(reader, "MesswFld17")
                                Me.MesswFld18 = col_Str(reader, "MesswFld18")
                                Me.MesswFld19 = col_Str(reader, "MesswFld19")
                                Me.MesswFld20 = col_Str(reader, "MesswFld20")
                                Me.MesswFld21 = col_Str(reader, "MesswFld21")
                                Me.MesswFld22 = col_Str(reader, "MesswFld22")
                                Me.MesswFld23 = col_Str(reader, "MesswFld23")
                                Me.MesswFld24 = col_Str(reader, "MesswFld24")
                                Me.MesswFld25 = col_Str(reader, "MesswFld25")
                                Me.MesswFld26 = col_Str(reader, "MesswFld26")
                                Me.MesswFld27 = col_Str(reader, "MesswFld27")
                                Me.MesswFld28 = col_Str(reader, "MesswFld28")
                                Me.MesswFld29 = col_Str(reader, "MesswFld29")
                                Me.MesswFld30 = col_Str(reader, "MesswFld30")
                                Me.MesswFld31 = col_Str(reader, "MesswFld31")
                                Me.MesswFld32 = col_Str(reader, "MesswFld32")
                                Me.MesswFld33 = col_Str(reader, "MesswFld33")
                                Me.MesswFld34 = col_Str(reader, "MesswFld34")
                                Me.MesswFld35 = col_Str(reader, "MesswFld35")
                                Me.MesswFld36 = col_Str(reader, "MesswFld36")
                                Me.MesswFld37 = col_Str(reader, "MesswFld37")
                                Me.MesswFld38 = col_Str(reader, "MesswFld38")
                                Me.MesswFld39 = col_Str(reader, "MesswFld39")
                                Me.MesswFld40 = col_Str(reader, "MesswFld40")
                                Me.MesswFld41 = col_Str(reader, "MesswFld41")
                                Me.MesswFld42 = col_Str(reader, "MesswFld42")
                                Me.MesswFld43 = col_Str(reader, "MesswFld43")
                                Me.MesswFld44 = col_Str(reader, "MesswFld44")
                                Me.MesswFld45 = col_Str(reader, "MesswFld45")
                                Me.MesswFld46 = col_Str(reader, "MesswFld46")
                                Me.MesswFld47 = col_Str(reader, "MesswFld47")
                                Me.MesswFld48 = col_Str(reader, "MesswFld48")
                                Me.MesswFld49 = col_Str(reader, "MesswFld49")
                                Me.MesswFld50 = col_Str(reader, "MesswFld50")
                                Me.MesswFld51 = col_Str(reader, "MesswFld51")
                                Me.MesswFld52 = col_Str(reader, "MesswFld52")
                                Me.MesswFld53 = col_Str(reader, "MesswFld53")
                                Me.MesswFld54 = col_Str(reader, "MesswFld54")
                                Me.MesswFld55 = col_Str(reader, "MesswFld55")
                                Me.MesswFld56 = col_Str(reader, "MesswFld56")
                                Me.MesswFld57 = col_Str(reader, "MesswFld57")
                                Me.MesswFld58 = col_Str(reader, "MesswFld58")
                                Me.MesswFld59 = col_Str(reader, "MesswFld59")
                                Me.MesswFld60 = col_Str(reader, "MesswFld60")
                                ' Reached only after every column was copied, so a partially
                                ' mapped row never counts as a match.
                                NoMatch = False
                                ' Stops after one row, so callers never see how many rows matched
                                ' the filter.
                                Exit While
                            End While
                            ' Closes explicitly after reading; the Using blocks still dispose the
                            ' command and the connection afterwards.
                            conn.Close()
                        Catch ex As Exception
                            ' Query or mapping errors are reported here, and the method still
                            ' returns normally with False.
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' Returns Not NoMatch, True only when a full row was copied.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Writes the current property values as a new row and returns True when the statement ran
    ''' without an exception. It does not call ReadByFilter afterwards, so AnlTypeID on this object
    ''' is not updated from the new row.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.Insert "
        ' Starts False, so an exception in the dispatch itself or a skipped write yields False.
        Dim ret As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                ' Both variants leave ret False when no connection is available or any step
                ' throws.
                ret = InsertMySQL()
            Else
                ret = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' The result only reflects whether the INSERT executed; the number of affected rows is not
        ' checked.
        Return ret
    End Function
    ''' <summary>
    ''' OleDb insert. It writes AnlTypeBez and all 120 field columns with positional '?'
    ''' placeholders and never names AnlTypeID, so the new row's ID comes from the database side.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.InsertAccess "
        Dim ret As Boolean = False
        Try
            ' A fresh connection per insert, disposed by the Using block below.
            Dim conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB()
            If Not IsNothing(conn) Then
                Using conn
                    ' Column names are bracket-quoted for Access. The list holds 121 columns:
                    ' AnlTypeBez, AnlFld01 to AnlFld60, MesswFld01 to MesswFld60. The VALUES list
                    ' needs exactly one '?' for each, in the same order.
                    Dim sSQL As String = "INSERT INTO " & TableName & " ([AnlTypeBez], [AnlFld01], [AnlFld02], [AnlFld03], [AnlFld04], [AnlFld05], [AnlFld06], [AnlFld07], [AnlFld08], [AnlFld09], [AnlFld10], [AnlFld11], [AnlFld12], [AnlFld13], [AnlFld14], [AnlFld15], [AnlFld16], [AnlFld17], [AnlFld18], [AnlFld19], [AnlFld20], [AnlFld21], [AnlFld22], [AnlFld23], [AnlFld24], [AnlFld25], [AnlFld26], [AnlFld27], [AnlFld28], [AnlFld29], [AnlFld30], [AnlFld31], [AnlFld32], [AnlFld33], [AnlFld34], [AnlFld35], [AnlFld36], [AnlFld37], [AnlFld38], [AnlFld39], [AnlFld40], [AnlFld41], [AnlFld42], [AnlFld43], [AnlFld44], [AnlFld45], [AnlFld46], [AnlFld47], [AnlFld48], [AnlFld49], [AnlFld50], [AnlFld51], [AnlFld52], [AnlFld53], [AnlFld54], [AnlFld55], [AnlFld56], [AnlFld57], [AnlFld58], [AnlFld59], [AnlFld60], [MesswFld01], [MesswFld02], [MesswFld03], [MesswFld04], [MesswFld05], [MesswFld06], [MesswFld07], [MesswFld08], [MesswFld09], [MesswFld10], [MesswFld11], [MesswFld12], [MesswFld13], [MesswFld14], [MesswFld15], [MesswFld16], [MesswFld17], [MesswFld18], [MesswFld19], [MesswFld20], [MesswFld21], [MesswFld22], [MesswFld23], [MesswFld24], [MesswFld25], [MesswFld26], [MesswFld27], [MesswFld28], [MesswFld29], [MesswFld30], [MesswFld31], [MesswFld32], [MesswFld33], [MesswFld34], [MesswFld35], [MesswFld36], [MesswFld37], [MesswFld38], [MesswFld39], [MesswFld40], [MesswFld41], [MesswFld42], [MesswFld43], [MesswFld44], [MesswFld45], [MesswFld46], [MesswFld47], [MesswFld48], [MesswFld49], [MesswFld50], [MesswFld51], [MesswFld52], [MesswFld53], [MesswFld54], [MesswFld55], [MesswFld56], [MesswFld57], [MesswFld58], [MesswFld59], [MesswFld60]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    ' The parameters are added below in exactly the order of the column list
                    ' above. OleDb binds '?' placeholders by position and ignores the "@" names,
                    ' so reordering an Add call would write a value into a different column.
                    Using cmd As New System.Data.OleDb.OleDbCommand(sSQL, conn)
                        ' Each value is bound as VarChar after passing through c_left with the
                        ' limit 50. The property itself is left unchanged, so after an insert this
                        ' object may differ from what was written.
                        cmd.Parameters.Add("@AnlTypeBez", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlTypeBez, 50)
                        ' AnlFld01 is the second placeholder, matching its position directly after
                        ' AnlTypeBez in the column list.
                        cmd.Parameters.Add("@AnlFld01", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld01, 50)
                        cmd.Parameters.Add("@AnlFld02", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld02, 50)
                        cmd.Parameters.Add("@AnlFld03", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld03, 50)
                        cmd.Parameters.Add("@AnlFld04", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld04, 50)
                        cmd.Parameters.Add("@AnlFld05", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld05, 50)
                        cmd.Parameters.Add("@AnlFld06", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld06, 50)
                        cmd.Parameters.Add("@AnlFld07", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld07, 50)
                        cmd.Parameters.Add("@AnlFld08", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld08, 50)
                        cmd.Parameters.Add("@AnlFld09", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld09, 50)
                        cmd.Parameters.Add("@AnlFld10", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld10, 50)
                        cmd.Parameters.Add("@AnlFld11", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld11, 50)
                        cmd.Parameters.Add("@AnlFld12", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld12, 50)
                        cmd.Parameters.Add("@AnlFld13", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld13, 50)
                        cmd.Parameters.Add("@AnlFld14", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld14, 50)
                        cmd.Parameters.Add("@AnlFld15", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld15, 50)
                        cmd.Parameters.Add("@AnlFld16", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld16, 50)
                        cmd.Parameters.Add("@AnlFld17", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld17, 50)
                        cmd.Parameters.Add("@AnlFld18", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld18, 50)
                        cmd.Parameters.Add("@AnlFld19", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld19, 50)
                        cmd.Parameters.Add("@AnlFld20", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld20, 50)
                        cmd.Parameters.Add("@AnlFld21", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld21, 50)
                        cmd.Parameters.Add("@AnlFld22", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld22, 50)
                        cmd.Parameters.Add("@AnlFld23", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld23, 50)
                        cmd.Parameters.Add("@AnlFld24", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld24, 50)
                        cmd.Parameters.Add("@AnlFld25", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld25, 50)
                        cmd.Parameters.Add("@AnlFld26", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld26, 50)
                        cmd.Parameters.Add("@AnlFld27", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld27, 50)
                        cmd.Parameters.Add("@AnlFld28", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld28, 50)
                        cmd.Parameters.Add("@AnlFld29", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld29, 50)
                        cmd.Parameters.Add("@AnlFld30", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld30, 50)
                        cmd.Parameters.Add("@AnlFld31", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld31, 50)
                        cmd.Parameters.Add("@AnlFld32", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld32, 50)
                        cmd.Parameters.Add("@AnlFld33", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld33, 50)
                        cmd.Parameters.Add("@AnlFld34", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld34, 50)
                        cmd.Parameters.Add("@AnlFld35", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld35, 50)
                        cmd.Parameters.Add("@AnlFld36", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld36, 50)
                        cmd.Parameters.Add("@AnlFld37", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld37, 50)
                        cmd.Parameters.Add("@AnlFld38", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld38, 50)
                        cmd.Parameters.Add("@AnlFld39", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld39, 50)
                        cmd.Parameters.Add("@AnlFld40", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld40, 50)
                        cmd.Parameters.Add("@AnlFld41", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld41, 50)
                        cmd.Parameters.Add("@AnlFld42", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld42, 50)
                        cmd.Parameters.Add("@AnlFld43", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld43, 50)
                        cmd.Parameters.Add("@AnlFld44", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld44, 50)
                        cmd.Parameters.Add("@AnlFld45", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld45, 50)
                        cmd.Parameters.Add("@AnlFld46", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld46, 50)
                        cmd.Parameters.Add("@AnlFld47", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld47, 50)
                        cmd.Parameters.Add("@AnlFld48", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld48, 50)
                        cmd.Parameters.Add("@AnlFld49", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld49, 50)
                        cmd.Parameters.Add("@AnlFld50", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld50, 50)
                        cmd.Parameters.Add("@AnlFld51", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld51, 50)
                        cmd.Parameters.Add("@AnlFld52", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld52, 50)
                        cmd.Parameters.Add("@AnlFld53", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld53, 50)
                        cmd.Parameters.Add("@AnlFld54", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld54, 50)
                        cmd.Parameters.Add("@AnlFld55", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld55, 50)
                        cmd.Parameters.Add("@AnlFld56", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld56, 50)
                        cmd.Parameters.Add("@AnlFld57", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld57, 50)
                        cmd.Parameters.Add("@AnlFld58", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld58, 50)
                        cmd.Parameters.Add("@AnlFld59", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld59, 50)
                        ' Last AnlFld parameter, which must stay the 61st Add call so that it
                        ' lines up with the 61st '?'.
                        cmd.Parameters.Add("@AnlFld60", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld60, 50)
                        ' MesswFld01 is the 62nd positional parameter, starting the
                        ' measurement-field block that fills the remaining placeholders.
                        cmd.Parameters.Add("@MesswFld01", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld01, 50)
                        cmd.Parameters.Add("@MesswFld02", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld02, 50)
                        cmd.Parameters.Add("@MesswFld03", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld03, 50)
                        cmd.Parameters.Add("@MesswFld04", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld04, 50)
                        cmd.Parameters.Add("@MesswFld05", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld05, 50)
                        cmd.Parameters.Add("@MesswFld06", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld06, 50)
                        cmd.Parameters.Add("@MesswFld07", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld07, 50)
                        cmd.Parameters.Add("@MesswFld08", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld08, 50)
                        cmd.Parameters.Add("@MesswFld09", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld09, 50)
                        cmd.Parameters.Add("@MesswFld10", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld10, 50)
                        cmd.Parameters.Add("@MesswFld11", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld11, 50)
                        cmd.Parameters.Add("@MesswFld12", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld12, 50)
                        cmd.Parameters.Add("@MesswFld13", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld13, 50)
                        cmd.Parameters.Add("@MesswFld14", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld14, 50)
                        cmd.Parameters.Add("@MesswFld15", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld15, 50)
                        cmd.Parameters.Add("@MesswFld16", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld16, 50)
                        cmd.Parameters.Add("@MesswFld17", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld17, 50)
                        cmd.Parameters.Add("@MesswFld18", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld18, 50)
                        cmd.Parameters.Add("@MesswFld19", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld19, 50)
                        cmd.Parameters.Add("@MesswFld20", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld20, 50)
                        cmd.Parameters.Add("@MesswFld21", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld21, 50)
                        cmd.Parameters.Add("@MesswFld22", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld22, 50)
                        cmd.Parameters.Add("@MesswFld23", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld23, 50)
                        cmd.Parameters.Add("@MesswFld24", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld24, 50)
                        cmd.Parameters.Add("@MesswFld25", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld25, 50)
                        cmd.Parameters.Add("@MesswFld26", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld26, 50)
                        cmd.Parameters.Add("@MesswFld27", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld27, 50)
                        cmd.Parameters.Add("@MesswFld28", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld28, 50)
                        cmd.Parameters.Add("@MesswFld29", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld29, 50)
                        cmd.Parameters.Add("@MesswFld30", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld30, 50)
                        cmd.Parameters.Add("@MesswFld31", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld31, 50)
                        cmd.Parameters.Add("@MesswFld32", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld32, 50)
                        cmd.Parameters.Add("@MesswFld33", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld33, 50)
                        cmd.Parameters.Add("@MesswFld34", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld34, 50)
                        cmd.Parameters.Add("@MesswFld35", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld35, 50)
                        cmd.Parameters.Add("@MesswFld36", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld36, 50)
                        cmd.Parameters.Add("@MesswFld37", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld37, 50)
                        cmd.Parameters.Add("@MesswFld38", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld38, 50)
                        cmd.Parameters.Add("@MesswFld39", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld39, 50)
                        cmd.Parameters.Add("@MesswFld40", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld40, 50)
                        cmd.Parameters.Add("@MesswFld41", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld41, 50)
                        cmd.Parameters.Add("@MesswFld42", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld42, 50)
                        cmd.Parameters.Add("@MesswFld43", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld43, 50)
                        cmd.Parameters.Add("@MesswFld44", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld44, 50)
                        cmd.Parameters.Add("@MesswFld45", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld45, 50)
                        cmd.Parameters.Add("@MesswFld46", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld46, 50)
                        cmd.Parameters.Add("@MesswFld47", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld47, 50)
                        cmd.Parameters.Add("@MesswFld48", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld48, 50)
                        cmd.Parameters.Add("@MesswFld49", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld49, 50)
                        cmd.Parameters.Add("@MesswFld50", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld50, 50)
                        cmd.Parameters.Add("@MesswFld51", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld51, 50)
                        cmd.Parameters.Add("@MesswFld52", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld52, 50)
                        cmd.Parameters.Add("@MesswFld53", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld53, 50)
                        cmd.Parameters.Add("@MesswFld54", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld54, 50)
                        cmd.Parameters.Add("@MesswFld55", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld55, 50)
                        cmd.Parameters.Add("@MesswFld56", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld56, 50)
                        cmd.Parameters.Add("@MesswFld57", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld57, 50)
                        cmd.Parameters.Add("@MesswFld58", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld58, 50)
                        cmd.Parameters.Add("@MesswFld59", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld59, 50)
                        ' Final parameter. With 121 Add calls, the 121 placeholders are all bound;
                        ' an extra or missing Add would make the statement fail at execution.
                        cmd.Parameters.Add("@MesswFld60", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld60, 50)
                        Try
                            ' Opening happens only after all parameters are bound, so the
                            ' connection is held just for the single execution.
                            conn.Open()
                            ' ExecuteScalar runs the INSERT. Its result is not used, and the
                            ' statement returns no rows for it to hold.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' Set only after Execute and Close both succeed, so True means the
                            ' insert ran without an exception.
                            ret = True
                        Catch ex As Exception
                            ' The ConnectionState enum converts to Boolean: Closed is 0 and counts
                            ' as False, while Open (1) or any other nonzero state closes the
                            ' connection before the error is reported.
                            If conn.State Then conn.Close()
                            ' The exception goes to msgError and is not rethrown; the caller only
                            ' sees ret, still False.
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' ret stays False when no connection was available, because the If above skipped the whole
        ' insert.
        Return ret
    End Function
    Private Function InsertMySQL() As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.InsertMySQL "
        Dim ret As Boolean = False
        Try
            ' MySQL connection from dbAdressen; Nothing skips the insert and leaves ret False.
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
            If Not IsNothing(conn) Then
                Using conn
                    ' Identifiers are quoted with backticks for MySQL, and values use named "@"
                    ' parameters. Here the names, not the order, tie each value to its column.
                    Dim sSQL As String = "INSERT INTO " & TableName & " (`AnlTypeBez`, `AnlFld01`, `AnlFld02`, `AnlFld03`, `AnlFld04`, `AnlFld05`, `AnlFld06`, `AnlFld07`, `AnlFld08`, `AnlFld09`, `AnlFld10`, `AnlFld11`, `AnlFld12`, `AnlFld13`, `AnlFld14`, `AnlFld15`, `AnlFld16`, `AnlFld17`, `AnlFld18`, `AnlFld19`, `AnlFld20`, `AnlFld21`, `AnlFld22`, `AnlFld23`, `AnlFld24`, `AnlFld25`, `AnlFld26`, `AnlFld27`, `AnlFld28`, `AnlFld29`, `AnlFld30`, `AnlFld31`, `AnlFld32`, `AnlFld33`, `AnlFld34`, `AnlFld35`, `AnlFld36`, `AnlFld37`, `AnlFld38`, `AnlFld39`, `AnlFld40`, `AnlFld41`, `AnlFld42`, `AnlFld43`, `AnlFld44`, `AnlFld45`, `AnlFld46`, `AnlFld47`, `AnlFld48`, `AnlFld49`, `AnlFld50`, `AnlFld51`, `AnlFld52`, `AnlFld53`, `AnlFld54`, `AnlFld55`, `AnlFld56`, `AnlFld57`, `AnlFld58`, `AnlFld59`, `AnlFld60`, `MesswFld01`, `MesswFld02`, `MesswFld03`, `MesswFld04`, `MesswFld05`, `MesswFld06`, `MesswFld07`, `MesswFld08`, `MesswFld09`, `MesswFld10`, `MesswFld11`, `MesswFld12`, `MesswFld13`, `MesswFld14`, `MesswFld15`, `MesswFld16`, `MesswFld17`, `MesswFld18`, `MesswFld19`, `MesswFld20`, `MesswFld21`, `MesswFld22`, `MesswFld23`, `MesswFld24`, `MesswFld25`, `MesswFld26`, `MesswFld27`, `MesswFld28`, `MesswFld29`, `MesswFld30`, `MesswFld31`, `MesswFld32`, `MesswFld33`, `MesswFld34`, `MesswFld35`, `MesswFld36`, `MesswFld37`, `MesswFld38`, `MesswFld39`, `MesswFld40`, `MesswFld41`, `MesswFld42`, `MesswFld43`, `MesswFld44`, `MesswFld45`, `MesswFld46`, `MesswFld47`, `MesswFld48`, `MesswFld49`, `MesswFld50`, `MesswFld51`, `MesswFld52`, `MesswFld53`, `MesswFld54`, `MesswFld55`, `MesswFld56`, `MesswFld57`, `MesswFld58`, `MesswFld59`, `MesswFld60`) VALUES (@AnlTypeBez, @AnlFld01, @AnlFld02, @AnlFld03, @AnlFld04, @AnlFld05, @AnlFld06, @AnlFld07, @AnlFld08, @AnlFld09, @AnlFld10, @AnlFld11, @AnlFld12, @AnlFld13, @AnlFld14, @AnlFld15, @AnlFld16, @AnlFld17, @AnlFld18, @AnlFld19, @AnlFld20, @AnlFld21, @AnlFld22, @AnlFld23, @AnlFld24, @AnlFld25, @AnlFld26, @AnlFld27, @AnlFld28, @AnlFld29, @AnlFld30, @AnlFld31, @AnlFld32, @AnlFld33, @AnlFld34, @AnlFld35, @AnlFld36, @AnlFld37, @AnlFld38, @AnlFld39, @AnlFld40, @AnlFld41, @AnlFld42, @AnlFld43, @AnlFld44, @AnlFld45, @AnlFld46, @AnlFld47, @AnlFld48, @AnlFld49, @AnlFld50, @AnlFld51, @AnlFld52, @AnlFld53, @AnlFld54, @AnlFld55, @AnlFld56, @AnlFld57, @AnlFld58, @AnlFld59, @AnlFld60, @MesswFld01, @MesswFld02, @MesswFld03, @MesswFld04, @MesswFld05, @MesswFld06, @MesswFld07, @MesswFld08, @MesswFld09, @MesswFld10, @MesswFld11, @MesswFld12, @MesswFld13, @MesswFld14, @MesswFld15, @MesswFld16, @MesswFld17, @MesswFld18, @MesswFld19, @MesswFld20, @MesswFld21, @MesswFld22, @MesswFld23, @MesswFld24, @MesswFld25, @MesswFld26, @MesswFld27, @MesswFld28, @MesswFld29, @MesswFld30, @MesswFld31, @MesswFld32, @MesswFld33, @MesswFld34, @MesswFld35, @MesswFld36, @MesswFld37, @MesswFld38, @MesswFld39, @MesswFld40, @MesswFld41, @MesswFld42, @MesswFld43, @MesswFld44, @MesswFld45, @MesswFld46, @MesswFld47, @MesswFld48, @MesswFld49, @MesswFld50, @MesswFld51, @MesswFld52, @MesswFld53, @MesswFld54, @MesswFld55, @MesswFld56, @MesswFld57, @MesswFld58, @MesswFld59, @MesswFld60)"
                    ' Unlike the OleDb variant, the Add order below does not have to follow the
                    ' column list, but every "@" name in the SQL needs a parameter of the same
                    ' name.
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        ' AddWithValue infers the parameter type from the value passed, which is
                        ' the String that c_left returns.
                        cmd.Parameters.AddWithValue("@AnlTypeBez", c_left(Me.AnlTypeBez, 50))
                        cmd.Parameters.AddWithValue("@AnlFld01", c_left(Me.AnlFld01, 50))
                        cmd.Parameters.AddWithValue("@AnlFld02", c_left(Me.AnlFld02, 50))
                        cmd.Parameters.AddWithValue("@AnlFld03", c_left(Me.AnlFld03, 50))
                        cmd.Parameters.AddWithValue("@AnlFld04", c_left(Me.AnlFld04, 50))
                        cmd.Parameters.AddWithValue("@AnlFld05", c_left(Me.AnlFld05, 50))
                        cmd.Parameters.AddWithValue("@AnlFld06", c_left(Me.AnlFld06, 50))
                        cmd.Parameters.AddWithValue("@AnlFld07", c_left(Me.AnlFld07, 50))
                        cmd.Parameters.AddWithValue("@AnlFld08", c_left(Me.AnlFld08, 50))
                        cmd.Parameters.AddWithValue("@AnlFld09", c_left(Me.AnlFld09, 50))
                        cmd.Parameters.AddWithValue("@AnlFld10", c_left(Me.AnlFld10, 50))
                        cmd.Parameters.AddWithValue("@AnlFld11", c_left(Me.AnlFld11, 50))
                        cmd.Parameters.AddWithValue("@AnlFld12", c_left(Me.AnlFld12, 50))
                        cmd.Parameters.AddWithValue("@AnlFld13", c_left(Me.AnlFld13, 50))
                        cmd.Parameters.AddWithValue("@AnlFld14", c_left(Me.AnlFld14, 50))
                        cmd.Parameters.AddWithValue("@AnlFld15", c_left(Me.AnlFld15, 50))
                        cmd.Parameters.AddWithValue("@AnlFld16", c_left(Me.AnlFld16, 50))
                        cmd.Parameters.AddWithValue("@AnlFld17", c_left(Me.AnlFld17, 50))
                        cmd.Parameters.AddWithValue("@AnlFld18", c_left(Me.AnlFld18, 50))
                        cmd.Parameters.AddWithValue("@AnlFld19", c_left(Me.AnlFld19, 50))
                        cmd.Parameters.AddWithValue("@AnlFld20", c_left(Me.AnlFld20, 50))
                        cmd.Parameters.AddWithValue("@AnlFld21", c_left(Me.AnlFld21, 50))
                        cmd.Parameters.AddWithValue("@AnlFld22", c_left(Me.AnlFld22, 50))
                        cmd.Parameters.AddWithValue("@AnlFld23", c_left(Me.AnlFld23, 50))
                        cmd.Parameters.AddWithValue("@AnlFld24", c_left(Me.AnlFld24, 50))
                        cmd.Parameters.AddWithValue("@AnlFld25", c_left(Me.AnlFld25, 50))
                        cmd.Parameters.AddWithValue("@AnlFld26", c_left(Me.AnlFld26, 50))
                        cmd.Parameters.AddWithValue("@AnlFld27", c_left(Me.AnlFld27, 50))
                        cmd.Parameters.AddWithValue("@AnlFld28", c_left(Me.AnlFld28, 50))
                        cmd.Parameters.AddWithValue("@AnlFld29", c_left(Me.AnlFld29, 50))
                        cmd.Parameters.AddWithValue("@AnlFld30", c_left(Me.AnlFld30, 50))
                        cmd.Parameters.AddWithValue("@AnlFld31", c_left(Me.AnlFld31, 50))
                        cmd.Parameters.AddWithValue("@AnlFld32", c_left(Me.AnlFld32, 50))
                        cmd.Parameters.AddWithValue("@AnlFld33", c_left(Me.AnlFld33, 50))
                        cmd.Parameters.AddWithValue("@AnlFld34", c_left(Me.AnlFld34, 50))
                        cmd.Parameters.AddWithValue("@AnlFld35", c_left(Me.AnlFld35, 50))
                        cmd.Parameters.AddWithValue("@AnlFld36", c_left(Me.AnlFld36, 50))
                        cmd.Parameters.AddWithValue("@AnlFld37", c_left(Me.AnlFld37, 50))
                        cmd.Parameters.AddWithValue("@AnlFld38", c_left(Me.AnlFld38, 50))
                        cmd.Parameters.AddWithValue("@AnlFld39", c_left(Me.AnlFld39, 50))
                        cmd.Parameters.AddWithValue("@AnlFld40", c_left(Me.AnlFld40, 50))
                        cmd.Parameters.AddWithValue("@AnlFld41", c_left(Me.AnlFld41, 50))
                        cmd.Parameters.AddWithValue("@AnlFld42", c_left(Me.AnlFld42, 50))
                        cmd.Parameters.AddWithValue("@AnlFld43", c_left(Me.AnlFld43, 50))
                        cmd.Parameters.AddWithValue("@AnlFld44", c_left(Me.AnlFld44, 50))
                        cmd.Parameters.AddWithValue("@AnlFld45", c_left(Me.AnlFld45, 50))
                        cmd.Parameters.AddWithValue("@AnlFld46", c_left(Me.AnlFld46, 50))
                        cmd.Parameters.AddWithValue("@AnlFld47", c_left(Me.AnlFld47, 50))
                        cmd.Parameters.AddWithValue("@AnlFld48", c_left(Me.AnlFld48, 50))
                        cmd.Parameters.AddWithValue("@AnlFld49", c_left(Me.AnlFld49, 50))
                        cmd.Parameters.AddWithValue("@AnlFld50", c_left(Me.AnlFld50, 50))
                        cmd.Parameters.AddWithValue("@AnlFld51", c_left(Me.AnlFld51, 50))
                        cmd.Parameters.AddWithValue("@AnlFld52", c_left(Me.AnlFld52, 50))
                        cmd.Parameters.AddWithValue("@AnlFld53", c_left(Me.AnlFld53, 50))
                        cmd.Parameters.AddWithValue("@AnlFld54", c_left(Me.AnlFld54, 50))
                        cmd.Parameters.AddWithValue("@AnlFld55", c_left(Me.AnlFld55, 50))
                        cmd.Parameters.AddWithValue("@AnlFld56", c_left(Me.AnlFld56, 50))
                        cmd.Parameters.AddWithValue("@AnlFld57", c_left(Me.AnlFld57, 50))
                        cmd.Parameters.AddWithValue("@AnlFld58", c_left(Me.AnlFld58, 50))
                        cmd.Parameters.AddWithValue("@AnlFld59", c_left(Me.AnlFld59, 50))
                        cmd.Parameters.AddWithValue("@AnlFld60", c_left(Me.AnlFld60, 50))
                        ' Measurement fields are bound under the names used in the VALUES list,
                        ' with the same limit of 50 as the other columns.
                        cmd.Parameters.AddWithValue("@MesswFld01", c_left(Me.MesswFld01, 50))
                        cmd.Parameters.AddWithValue("@MesswFld02", c_left(Me.MesswFld02, 50))
                        cmd.Parameters.AddWithValue("@MesswFld03", c_left(Me.MesswFld03, 50))
                        cmd.Parameters.AddWithValue("@MesswFld04", c_left(Me.MesswFld04, 50))
                        cmd.Parameters.AddWithValue("@MesswFld05", c_left(Me.MesswFld05, 50))
                        cmd.Parameters.AddWithValue("@MesswFld06", c_left(Me.MesswFld06, 50))
                        cmd.Parameters.AddWithValue("@MesswFld07", c_left(Me.MesswFld07, 50))
                        cmd.Parameters.AddWithValue("@MesswFld08", c_left(Me.MesswFld08, 50))
                        cmd.Parameters.AddWithValue("@MesswFld09", c_left(Me.MesswFld09, 50))
                        cmd.Parameters.AddWithValue("@MesswFld10", c_left(Me.MesswFld10, 50))
                        cmd.Parameters.AddWithValue("@MesswFld11", c_left(Me.MesswFld11, 50))
                        cmd.Parameters.AddWithValue("@MesswFld12", c_left(Me.MesswFld12, 50))
                        cmd.Parameters.AddWithValue("@MesswFld13", c_left(Me.MesswFld13, 50))
                        cmd.Parameters.AddWithValue("@MesswFld14", c_left(Me.MesswFld14, 50))
                        cmd.Parameters.AddWithValue("@MesswFld15", c_left(Me.MesswFld15, 50))
                        cmd.Parameters.AddWithValue("@MesswFld16", c_left(Me.MesswFld16, 50))
                        cmd.Parameters.AddWithValue("@MesswFld17", c_left(Me.MesswFld17, 50))
                        cmd.Parameters.AddWithValue("@MesswFld18", c_left(Me.MesswFld18, 50))
                        cmd.Parameters.AddWithValue("@MesswFld19", c_left(Me.MesswFld19, 50))
                        cmd.Parameters.AddWithValue("@MesswFld20", c_left(Me.MesswFld20, 50))
                        cmd.Parameters.AddWithValue("@MesswFld21", c_left(Me.MesswFld21, 50))
                        cmd.Parameters.AddWithValue("@MesswFld22", c_left(Me.MesswFld22, 50))
                        cmd.Parameters.AddWithValue("@MesswFld23", c_left(Me.MesswFld23, 50))
                        cmd.Parameters.AddWithValue("@MesswFld24", c_left(Me.MesswFld24, 50))
                        cmd.Parameters.AddWithValue("@MesswFld25", c_left(Me.MesswFld25, 50))
                        cmd.Parameters.AddWithValue("@MesswFld26", c_left(Me.MesswFld26, 50))
                        cmd.Parameters.AddWithValue("@MesswFld27", c_left(Me.MesswFld27, 50))
                        cmd.Parameters.AddWithValue("@MesswFld28", c_left(Me.MesswFld28, 50))
                        cmd.Parameters.AddWithValue("@MesswFld29", c_left(Me.MesswFld29, 50))
                        cmd.Parameters.AddWithValue("@MesswFld30", c_left(Me.MesswFld30, 50))
                        cmd.Parameters.AddWithValue("@MesswFld31", c_left(Me.MesswFld31, 50))
                        cmd.Parameters.AddWithValue("@MesswFld32", c_left(Me.MesswFld32, 50))
                        cmd.Parameters.AddWithValue("@MesswFld33", c_left(Me.MesswFld33, 50))
                        cmd.Parameters.AddWithValue("@MesswFld34", c_left(Me.MesswFld34, 50))
                        cmd.Parameters.AddWithValue("@MesswFld35", c_left(Me.MesswFld35, 50))
                        cmd.Parameters.AddWithValue("@MesswFld36", c_left(Me.MesswFld36, 50))
                        cmd.Parameters.AddWithValue("@MesswFld37", c_left(Me.MesswFld37, 50))
                        cmd.Parameters.AddWithValue("@MesswFld38", c_left(Me.MesswFld38, 50))
                        cmd.Parameters.AddWithValue("@MesswFld39", c_left(Me.MesswFld39, 50))
                        cmd.Parameters.AddWithValue("@MesswFld40", c_left(Me.MesswFld40, 50))
                        cmd.Parameters.AddWithValue("@MesswFld41", c_left(Me.MesswFld41, 50))
                        cmd.Parameters.AddWithValue("@MesswFld42", c_left(Me.MesswFld42, 50))
                        cmd.Parameters.AddWithValue("@MesswFld43", c_left(Me.MesswFld43, 50))
                        cmd.Parameters.AddWithValue("@MesswFld44", c_left(Me.MesswFld44, 50))
                        cmd.Parameters.AddWithValue("@MesswFld45", c_left(Me.MesswFld45, 50))
                        cmd.Parameters.AddWithValue("@MesswFld46", c_left(Me.MesswFld46, 50))
                        cmd.Parameters.AddWithValue("@MesswFld47", c_left(Me.MesswFld47, 50))
                        cmd.Parameters.AddWithValue("@MesswFld48", c_left(Me.MesswFld48, 50))
                        cmd.Parameters.AddWithValue("@MesswFld49", c_left(Me.MesswFld49, 50))
                        cmd.Parameters.AddWithValue("@MesswFld50", c_left(Me.MesswFld50, 50))
                        cmd.Parameters.AddWithValue("@MesswFld51", c_left(Me.MesswFld51, 50))
                        cmd.Parameters.AddWithValue("@MesswFld52", c_left(Me.MesswFld52, 50))
                        cmd.Parameters.AddWithValue("@MesswFld53", c_left(Me.MesswFld53, 50))
                        cmd.Parameters.AddWithValue("@MesswFld54", c_left(Me.MesswFld54, 50))
                        cmd.Parameters.AddWithValue("@MesswFld55", c_left(Me.MesswFld55, 50))
                        cmd.Parameters.AddWithValue("@MesswFld56", c_left(Me.MesswFld56, 50))
                        cmd.Parameters.AddWithValue("@MesswFld57", c_left(Me.MesswFld57, 50))
                        cmd.Parameters.AddWithValue("@MesswFld58", c_left(Me.MesswFld58, 50))
                        cmd.Parameters.AddWithValue("@MesswFld59", c_left(Me.MesswFld59, 50))
                        ' Last of the 121 named parameters. A name that is added here but missing
                        ' from the SQL, or the reverse, would make the execution fail.
                        cmd.Parameters.AddWithValue("@MesswFld60", c_left(Me.MesswFld60, 50))
                        Try
                            conn.Open()
                            ' Runs the INSERT; the scalar result is discarded.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception

                            ' The same nonzero-state test as in the OleDb insert: any state other
                            ' than Closed leads to a Close before the error is reported.
                            If conn.State Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' True only after a successful execution; each failure path leaves ret False.
        Return ret
    End Function
    ''' <summary>
    ''' Writes all current property values over the row whose AnlTypeID equals this object's
    ''' AnlTypeID. It returns True when the statement ran without an exception, even if no row
    ''' matched.
    ''' </summary>
    Public Function Update() As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.Update "
        ' False unless the chosen variant reports success.
        Dim ret As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                ' Both variants build the WHERE clause from AnlTypeID, so read or set the ID
                ' before calling Update.
                ret = UpdateMySQL()
            Else
                ret = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' The result does not distinguish "row updated" from "no row with this ID"; both return
        ' True.
        Return ret
    End Function

    ''' <summary>
    ''' OleDb update. Without an access modifier, this Function is Public in a class, so it can be
    ''' called directly, bypassing the IsMySQL check in Update.
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.Update "
        Dim ret As Boolean = False
        Try
            Dim conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB()
            If Not IsNothing(conn) Then
                Using conn
                    ' The SET list assigns AnlTypeBez, the 60 AnlFld and the 60 MesswFld columns,
                    ' each as a positional '?'. The ID is concatenated into the WHERE clause, not
                    ' bound. Example: AnlTypeID 12 ends the statement with "WHERE AnlTypeID = 12".
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & " [AnlTypeBez] = ?, [AnlFld01] = ?, [AnlFld02] = ?, [AnlFld03] = ?, [AnlFld04] = ?, [AnlFld05] = ?, [AnlFld06] = ?, [AnlFld07] = ?, [AnlFld08] = ?, [AnlFld09] = ?, [AnlFld10] = ?, [AnlFld11] = ?, [AnlFld12] = ?, [AnlFld13] = ?, [AnlFld14] = ?, [AnlFld15] = ?, [AnlFld16] = ?, [AnlFld17] = ?, [AnlFld18] = ?, [AnlFld19] = ?, [AnlFld20] = ?, [AnlFld21] = ?, [AnlFld22] = ?, [AnlFld23] = ?, [AnlFld24] = ?, [AnlFld25] = ?, [AnlFld26] = ?, [AnlFld27] = ?, [AnlFld28] = ?, [AnlFld29] = ?, [AnlFld30] = ?, [AnlFld31] = ?, [AnlFld32] = ?, [AnlFld33] = ?, [AnlFld34] = ?, [AnlFld35] = ?, [AnlFld36] = ?, [AnlFld37] = ?, [AnlFld38] = ?, [AnlFld39] = ?, [AnlFld40] = ?, [AnlFld41] = ?, [AnlFld42] = ?, [AnlFld43] = ?, [AnlFld44] = ?, [AnlFld45] = ?, [AnlFld46] = ?, [AnlFld47] = ?, [AnlFld48] = ?, [AnlFld49] = ?, [AnlFld50] = ?, [AnlFld51] = ?, [AnlFld52] = ?, [AnlFld53] = ?, [AnlFld54] = ?, [AnlFld55] = ?, [AnlFld56] = ?, [AnlFld57] = ?, [AnlFld58] = ?, [AnlFld59] = ?, [AnlFld60] = ?, [MesswFld01] = ?, [MesswFld02] = ?, [MesswFld03] = ?, [MesswFld04] = ?, [MesswFld05] = ?, [MesswFld06] = ?, [MesswFld07] = ?, [MesswFld08] = ?, [MesswFld09] = ?, [MesswFld10] = ?, [MesswFld11] = ?, [MesswFld12] = ?, [MesswFld13] = ?, [MesswFld14] = ?, [MesswFld15] = ?, [MesswFld16] = ?, [MesswFld17] = ?, [MesswFld18] = ?, [MesswFld19] = ?, [MesswFld20] = ?, [MesswFld21] = ?, [MesswFld22] = ?, [MesswFld23] = ?, [MesswFld24] = ?, [MesswFld25] = ?, [MesswFld26] = ?, [MesswFld27] = ?, [MesswFld28] = ?, [MesswFld29] = ?, [MesswFld30] = ?, [MesswFld31] = ?, [MesswFld32] = ?, [MesswFld33] = ?, [MesswFld34] = ?, [MesswFld35] = ?, [MesswFld36] = ?, [MesswFld37] = ?, [MesswFld38] = ?, [MesswFld39] = ?, [MesswFld40] = ?, [MesswFld41] = ?, [MesswFld42] = ?, [MesswFld43] = ?, [MesswFld44] = ?, [MesswFld45] = ?, [MesswFld46] = ?, [MesswFld47] = ?, [MesswFld48] = ?, [MesswFld49] = ?, [MesswFld50] = ?, [MesswFld51] = ?, [MesswFld52] = ?, [MesswFld53] = ?, [MesswFld54] = ?, [MesswFld55] = ?, [MesswFld56] = ?, [MesswFld57] = ?, [MesswFld58] = ?, [MesswFld59] = ?, [MesswFld60] = ? " & " WHERE AnlTypeID = " & AnlTypeID
                    ' Parameters must be added in the same order as the SET list, because OleDb
                    ' binds '?' by position.
                    Using cmd As New System.Data.OleDb.OleDbCommand(sSQL, conn)
                        ' First placeholder, bound to AnlTypeBez with the limit 50 applied by
                        ' c_left.
                        cmd.Parameters.Add("@AnlTypeBez", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlTypeBez, 50)
                        cmd.Parameters.Add("@AnlFld01", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld01, 50)
                        cmd.Parameters.Add("@AnlFld02", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld02, 50)
                        cmd.Parameters.Add("@AnlFld03", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld03, 50)
                        cmd.Parameters.Add("@AnlFld04", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld04, 50)
                        cmd.Parameters.Add("@AnlFld05", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld05, 50)
                        cmd.Parameters.Add("@AnlFld06", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld06, 50)
                        cmd.Parameters.Add("@AnlFld07", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld07, 50)
                        cmd.Parameters.Add("@AnlFld08", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld08, 50)
                        cmd.Parameters.Add("@AnlFld09", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld09, 50)
                        cmd.Parameters.Add("@AnlFld10", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld10, 50)
                        cmd.Parameters.Add("@AnlFld11", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld11, 50)
                        cmd.Parameters.Add("@AnlFld12", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld12, 50)
                        cmd.Parameters.Add("@AnlFld13", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld13, 50)
                        cmd.Parameters.Add("@AnlFld14", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld14, 50)
                        cmd.Parameters.Add("@AnlFld15", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld15, 50)
                        cmd.Parameters.Add("@AnlFld16", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld16, 50)
                        cmd.Parameters.Add("@AnlFld17", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld17, 50)
                        cmd.Parameters.Add("@AnlFld18", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld18, 50)
                        cmd.Parameters.Add("@AnlFld19", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld19, 50)
                        cmd.Parameters.Add("@AnlFld20", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld20, 50)
                        cmd.Parameters.Add("@AnlFld21", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld21, 50)
                        cmd.Parameters.Add("@AnlFld22", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld22, 50)
                        cmd.Parameters.Add("@AnlFld23", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld23, 50)
                        cmd.Parameters.Add("@AnlFld24", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld24, 50)
                        cmd.Parameters.Add("@AnlFld25", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld25, 50)
                        cmd.Parameters.Add("@AnlFld26", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld26, 50)
                        cmd.Parameters.Add("@AnlFld27", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld27, 50)
                        cmd.Parameters.Add("@AnlFld28", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld28, 50)
                        cmd.Parameters.Add("@AnlFld29", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld29, 50)
                        cmd.Parameters.Add("@AnlFld30", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld30, 50)
                        cmd.Parameters.Add("@AnlFld31", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld31, 50)
                        cmd.Parameters.Add("@AnlFld32", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld32, 50)
                        cmd.Parameters.Add("@AnlFld33", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld33, 50)
                        cmd.Parameters.Add("@AnlFld34", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld34, 50)
                        cmd.Parameters.Add("@AnlFld35", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld35, 50)
                        cmd.Parameters.Add("@AnlFld36", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld36, 50)
                        cmd.Parameters.Add("@AnlFld37", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld37, 50)
                        cmd.Parameters.Add("@AnlFld38", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld38, 50)
                        cmd.Parameters.Add("@AnlFld39", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld39, 50)
                        cmd.Parameters.Add("@AnlFld40", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld40, 50)
                        cmd.Parameters.Add("@AnlFld41", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld41, 50)
                        cmd.Parameters.Add("@AnlFld42", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld42, 50)
                        cmd.Parameters.Add("@AnlFld43", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld43, 50)
                        cmd.Parameters.Add("@AnlFld44", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld44, 50)
                        cmd.Parameters.Add("@AnlFld45", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld45, 50)
                        cmd.Parameters.Add("@AnlFld46", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld46, 50)
                        cmd.Parameters.Add("@AnlFld47", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld47, 50)
                        cmd.Parameters.Add("@AnlFld48", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld48, 50)
                        cmd.Parameters.Add("@AnlFld49", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld49, 50)
                        cmd.Parameters.Add("@AnlFld50", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld50, 50)
                        cmd.Parameters.Add("@AnlFld51", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld51, 50)
                        cmd.Parameters.Add("@AnlFld52", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld52, 50)
                        cmd.Parameters.Add("@AnlFld53", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld53, 50)
                        cmd.Parameters.Add("@AnlFld54", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld54, 50)
                        cmd.Parameters.Add("@AnlFld55", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld55, 50)
                        cmd.Parameters.Add("@AnlFld56", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld56, 50)
                        cmd.Parameters.Add("@AnlFld57", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld57, 50)
                        cmd.Parameters.Add("@AnlFld58", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld58, 50)
                        cmd.Parameters.Add("@AnlFld59", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld59, 50)
                        ' AnlFld60 is the 61st positional value and must stay directly before the
                        ' MesswFld block.
                        cmd.Parameters.Add("@AnlFld60", OleDb.OleDbType.VarChar).Value = c_left(Me.AnlFld60, 50)
                        ' MesswFld01 begins the second block of 60, in the same order as the SET
                        ' list.
                        cmd.Parameters.Add("@MesswFld01", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld01, 50)
                        cmd.Parameters.Add("@MesswFld02", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld02, 50)
                        cmd.Parameters.Add("@MesswFld03", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld03, 50)
                        cmd.Parameters.Add("@MesswFld04", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld04, 50)
                        cmd.Parameters.Add("@MesswFld05", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld05, 50)
                        cmd.Parameters.Add("@MesswFld06", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld06, 50)
                        cmd.Parameters.Add("@MesswFld07", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld07, 50)
                        cmd.Parameters.Add("@MesswFld08", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld08, 50)
                        cmd.Parameters.Add("@MesswFld09", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld09, 50)
                        cmd.Parameters.Add("@MesswFld10", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld10, 50)
                        cmd.Parameters.Add("@MesswFld11", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld11, 50)
                        cmd.Parameters.Add("@MesswFld12", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld12, 50)
                        cmd.Parameters.Add("@MesswFld13", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld13, 50)
                        cmd.Parameters.Add("@MesswFld14", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld14, 50)
                        cmd.Parameters.Add("@MesswFld15", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld15, 50)
                        cmd.Parameters.Add("@MesswFld16", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld16, 50)
                        cmd.Parameters.Add("@MesswFld17", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld17, 50)
                        cmd.Parameters.Add("@MesswFld18", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld18, 50)
                        cmd.Parameters.Add("@MesswFld19", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld19, 50)
                        cmd.Parameters.Add("@MesswFld20", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld20, 50)
                        cmd.Parameters.Add("@MesswFld21", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld21, 50)
                        cmd.Parameters.Add("@MesswFld22", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld22, 50)
                        cmd.Parameters.Add("@MesswFld23", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld23, 50)
                        cmd.Parameters.Add("@MesswFld24", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld24, 50)
                        cmd.Parameters.Add("@MesswFld25", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld25, 50)
                        cmd.Parameters.Add("@MesswFld26", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld26, 50)
                        cmd.Parameters.Add("@MesswFld27", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld27, 50)
                        cmd.Parameters.Add("@MesswFld28", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld28, 50)
                        cmd.Parameters.Add("@MesswFld29", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld29, 50)
                        cmd.Parameters.Add("@MesswFld30", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld30, 50)
                        cmd.Parameters.Add("@MesswFld31", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld31, 50)
                        cmd.Parameters.Add("@MesswFld32", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld32, 50)
                        cmd.Parameters.Add("@MesswFld33", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld33, 50)
                        cmd.Parameters.Add("@MesswFld34", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld34, 50)
                        cmd.Parameters.Add("@MesswFld35", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld35, 50)
                        cmd.Parameters.Add("@MesswFld36", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld36, 50)
                        cmd.Parameters.Add("@MesswFld37", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld37, 50)
                        cmd.Parameters.Add("@MesswFld38", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld38, 50)
                        cmd.Parameters.Add("@MesswFld39", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld39, 50)
                        cmd.Parameters.Add("@MesswFld40", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld40, 50)
                        cmd.Parameters.Add("@MesswFld41", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld41, 50)
                        cmd.Parameters.Add("@MesswFld42", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld42, 50)
                        cmd.Parameters.Add("@MesswFld43", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld43, 50)
                        cmd.Parameters.Add("@MesswFld44", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld44, 50)
                        cmd.Parameters.Add("@MesswFld45", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld45, 50)
                        cmd.Parameters.Add("@MesswFld46", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld46, 50)
                        cmd.Parameters.Add("@MesswFld47", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld47, 50)
                        cmd.Parameters.Add("@MesswFld48", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld48, 50)
                        cmd.Parameters.Add("@MesswFld49", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld49, 50)
                        cmd.Parameters.Add("@MesswFld50", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld50, 50)
                        cmd.Parameters.Add("@MesswFld51", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld51, 50)
                        cmd.Parameters.Add("@MesswFld52", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld52, 50)
                        cmd.Parameters.Add("@MesswFld53", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld53, 50)
                        cmd.Parameters.Add("@MesswFld54", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld54, 50)
                        cmd.Parameters.Add("@MesswFld55", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld55, 50)
                        cmd.Parameters.Add("@MesswFld56", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld56, 50)
                        cmd.Parameters.Add("@MesswFld57", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld57, 50)
                        cmd.Parameters.Add("@MesswFld58", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld58, 50)
                        cmd.Parameters.Add("@MesswFld59", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld59, 50)
                        ' Last of the 121 positional values; the WHERE clause needs no parameter
                        ' because the ID is part of the SQL text.
                        cmd.Parameters.Add("@MesswFld60", OleDb.OleDbType.VarChar).Value = c_left(Me.MesswFld60, 50)
                        Try
                            conn.Open()
                            ' Runs the UPDATE. The number of affected rows is not read, so zero
                            ' updated rows still counts as success.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' Set after a successful execution and close, whatever the number of
                            ' affected rows.
                            ret = True
                        Catch ex As Exception
                            ' Any nonzero ConnectionState closes the connection before the error
                            ' goes to msgError.
                            If conn.State Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' MySQL update with backtick-quoted columns and named parameters. Like the OleDb variant, it
    ''' matches the row only by the AnlTypeID concatenated into the SQL.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.Update "
        Dim ret As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
            If Not IsNothing(conn) Then
                Using conn
                    ' Each column is assigned its like-named "@" parameter. Example: AnlTypeID 12
                    ' makes the statement end with "WHERE AnlTypeID = 12", and with the default ID
                    ' 0 it targets "WHERE AnlTypeID = 0".
                    Dim sSQL As String = "UPDATE " & TableName & " SET " & " `AnlTypeBez`=@AnlTypeBez, `AnlFld01`=@AnlFld01, `AnlFld02`=@AnlFld02, `AnlFld03`=@AnlFld03, `AnlFld04`=@AnlFld04, `AnlFld05`=@AnlFld05, `AnlFld06`=@AnlFld06, `AnlFld07`=@AnlFld07, `AnlFld08`=@AnlFld08, `AnlFld09`=@AnlFld09, `AnlFld10`=@AnlFld10, `AnlFld11`=@AnlFld11, `AnlFld12`=@AnlFld12, `AnlFld13`=@AnlFld13, `AnlFld14`=@AnlFld14, `AnlFld15`=@AnlFld15, `AnlFld16`=@AnlFld16, `AnlFld17`=@AnlFld17, `AnlFld18`=@AnlFld18, `AnlFld19`=@AnlFld19, `AnlFld20`=@AnlFld20, `AnlFld21`=@AnlFld21, `AnlFld22`=@AnlFld22, `AnlFld23`=@AnlFld23, `AnlFld24`=@AnlFld24, `AnlFld25`=@AnlFld25, `AnlFld26`=@AnlFld26, `AnlFld27`=@AnlFld27, `AnlFld28`=@AnlFld28, `AnlFld29`=@AnlFld29, `AnlFld30`=@AnlFld30, `AnlFld31`=@AnlFld31, `AnlFld32`=@AnlFld32, `AnlFld33`=@AnlFld33, `AnlFld34`=@AnlFld34, `AnlFld35`=@AnlFld35, `AnlFld36`=@AnlFld36, `AnlFld37`=@AnlFld37, `AnlFld38`=@AnlFld38, `AnlFld39`=@AnlFld39, `AnlFld40`=@AnlFld40, `AnlFld41`=@AnlFld41, `AnlFld42`=@AnlFld42, `AnlFld43`=@AnlFld43, `AnlFld44`=@AnlFld44, `AnlFld45`=@AnlFld45, `AnlFld46`=@AnlFld46, `AnlFld47`=@AnlFld47, `AnlFld48`=@AnlFld48, `AnlFld49`=@AnlFld49, `AnlFld50`=@AnlFld50, `AnlFld51`=@AnlFld51, `AnlFld52`=@AnlFld52, `AnlFld53`=@AnlFld53, `AnlFld54`=@AnlFld54, `AnlFld55`=@AnlFld55, `AnlFld56`=@AnlFld56, `AnlFld57`=@AnlFld57, `AnlFld58`=@AnlFld58, `AnlFld59`=@AnlFld59, `AnlFld60`=@AnlFld60, `MesswFld01`=@MesswFld01, `MesswFld02`=@MesswFld02, `MesswFld03`=@MesswFld03, `MesswFld04`=@MesswFld04, `MesswFld05`=@MesswFld05, `MesswFld06`=@MesswFld06, `MesswFld07`=@MesswFld07, `MesswFld08`=@MesswFld08, `MesswFld09`=@MesswFld09, `MesswFld10`=@MesswFld10, `MesswFld11`=@MesswFld11, `MesswFld12`=@MesswFld12, `MesswFld13`=@MesswFld13, `MesswFld14`=@MesswFld14, `MesswFld15`=@MesswFld15, `MesswFld16`=@MesswFld16, `MesswFld17`=@MesswFld17, `MesswFld18`=@MesswFld18, `MesswFld19`=@MesswFld19, `MesswFld20`=@MesswFld20, `MesswFld21`=@MesswFld21, `MesswFld22`=@MesswFld22, `MesswFld23`=@MesswFld23, `MesswFld24`=@MesswFld24, `MesswFld25`=@MesswFld25, `MesswFld26`=@MesswFld26, `MesswFld27`=@MesswFld27, `MesswFld28`=@MesswFld28, `MesswFld29`=@MesswFld29, `MesswFld30`=@MesswFld30, `MesswFld31`=@MesswFld31, `MesswFld32`=@MesswFld32, `MesswFld33`=@MesswFld33, `MesswFld34`=@MesswFld34, `MesswFld35`=@MesswFld35, `MesswFld36`=@MesswFld36, `MesswFld37`=@MesswFld37, `MesswFld38`=@MesswFld38, `MesswFld39`=@MesswFld39, `MesswFld40`=@MesswFld40, `MesswFld41`=@MesswFld41, `MesswFld42`=@MesswFld42, `MesswFld43`=@MesswFld43, `MesswFld44`=@MesswFld44, `MesswFld45`=@MesswFld45, `MesswFld46`=@MesswFld46, `MesswFld47`=@MesswFld47, `MesswFld48`=@MesswFld48, `MesswFld49`=@MesswFld49, `MesswFld50`=@MesswFld50, `MesswFld51`=@MesswFld51, `MesswFld52`=@MesswFld52, `MesswFld53`=@MesswFld53, `MesswFld54`=@MesswFld54, `MesswFld55`=@MesswFld55, `MesswFld56`=@MesswFld56, `MesswFld57`=@MesswFld57, `MesswFld58`=@MesswFld58, `MesswFld59`=@MesswFld59, `MesswFld60`=@MesswFld60 " & " WHERE AnlTypeID = " & AnlTypeID
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        ' Named binding: AddWithValue ties "@AnlTypeBez" to the placeholder of the
                        ' same name, regardless of where the call sits in this list.
                        cmd.Parameters.AddWithValue("@AnlTypeBez", c_left(Me.AnlTypeBez, 50))
                        cmd.Parameters.AddWithValue("@AnlFld01", c_left(Me.AnlFld01, 50))
                        cmd.Parameters.AddWithValue("@AnlFld02", c_left(Me.AnlFld02, 50))
                        cmd.Parameters.AddWithValue("@AnlFld03", c_left(Me.AnlFld03, 50))
                        cmd.Parameters.AddWithValue("@AnlFld04", c_left(Me.AnlFld04, 50))
                        cmd.Parameters.AddWithValue("@AnlFld05", c_left(Me.AnlFld05, 50))
                        cmd.Parameters.AddWithValue("@AnlFld06", c_left(Me.AnlFld06, 50))
                        cmd.Parameters.AddWithValue("@AnlFld07", c_left(Me.AnlFld07, 50))
                        cmd.Parameters.AddWithValue("@AnlFld08", c_left(Me.AnlFld08, 50))
                        cmd.Parameters.AddWithValue("@AnlFld09", c_left(Me.AnlFld09, 50))
                        cmd.Parameters.AddWithValue("@AnlFld10", c_left(Me.AnlFld10, 50))
                        cmd.Parameters.AddWithValue("@AnlFld11", c_left(Me.AnlFld11, 50))
                        cmd.Parameters.AddWithValue("@AnlFld12", c_left(Me.AnlFld12, 50))
                        cmd.Parameters.AddWithValue("@AnlFld13", c_left(Me.AnlFld13, 50))
                        cmd.Parameters.AddWithValue("@AnlFld14", c_left(Me.AnlFld14, 50))
                        cmd.Parameters.AddWithValue("@AnlFld15", c_left(Me.AnlFld15, 50))
                        cmd.Parameters.AddWithValue("@AnlFld16", c_left(Me.AnlFld16, 50))
                        cmd.Parameters.AddWithValue("@AnlFld17", c_left(Me.AnlFld17, 50))
                        cmd.Parameters.AddWithValue("@AnlFld18", c_left(Me.AnlFld18, 50))
                        cmd.Parameters.AddWithValue("@AnlFld19", c_left(Me.AnlFld19, 50))
                        cmd.Parameters.AddWithValue("@AnlFld20", c_left(Me.AnlFld20, 50))
                        cmd.Parameters.AddWithValue("@AnlFld21", c_left(Me.AnlFld21, 50))
                        cmd.Parameters.AddWithValue("@AnlFld22", c_left(Me.AnlFld22, 50))
                        cmd.Parameters.AddWithValue("@AnlFld23", c_left(Me.AnlFld23, 50))
                        cmd.Parameters.AddWithValue("@AnlFld24", c_left(Me.AnlFld24, 50))
                        cmd.Parameters.AddWithValue("@AnlFld25", c_left(Me.AnlFld25, 50))
                        cmd.Parameters.AddWithValue("@AnlFld26", c_left(Me.AnlFld26, 50))
                        cmd.Parameters.AddWithValue("@AnlFld27", c_left(Me.AnlFld27, 50))
                        cmd.Parameters.AddWithValue("@AnlFld28", c_left(Me.AnlFld28, 50))
                        cmd.Parameters.AddWithValue("@AnlFld29", c_left(Me.AnlFld29, 50))
                        cmd.Parameters.AddWithValue("@AnlFld30", c_left(Me.AnlFld30, 50))
                        cmd.Parameters.AddWithValue("@AnlFld31", c_left(Me.AnlFld31, 50))
                        cmd.Parameters.AddWithValue("@AnlFld32", c_left(Me.AnlFld32, 50))
                        cmd.Parameters.AddWithValue("@AnlFld33", c_left(Me.AnlFld33, 50))
                        cmd.Parameters.AddWithValue("@AnlFld34", c_left(Me.AnlFld34, 50))
                        cmd.Parameters.AddWithValue("@AnlFld35", c_left(Me.AnlFld35, 50))
                        cmd.Parameters.AddWithValue("@AnlFld36", c_left(Me.AnlFld36, 50))
                        cmd.Parameters.AddWithValue("@AnlFld37", c_left(Me.AnlFld37, 50))
                        cmd.Parameters.AddWithValue("@AnlFld38", c_left(Me.AnlFld38, 50))
                        cmd.Parameters.AddWithValue("@AnlFld39", c_left(Me.AnlFld39, 50))
                        cmd.Parameters.AddWithValue("@AnlFld40", c_left(Me.AnlFld40, 50))
                        cmd.Parameters.AddWithValue("@AnlFld41", c_left(Me.AnlFld41, 50))
                        cmd.Parameters.AddWithValue("@AnlFld42", c_left(Me.AnlFld42, 50))
                        cmd.Parameters.AddWithValue("@AnlFld43", c_left(Me.AnlFld43, 50))
                        cmd.Parameters.AddWithValue("@AnlFld44", c_left(Me.AnlFld44, 50))
                        cmd.Parameters.AddWithValue("@AnlFld45", c_left(Me.AnlFld45, 50))
                        cmd.Parameters.AddWithValue("@AnlFld46", c_left(Me.AnlFld46, 50))
                        cmd.Parameters.AddWithValue("@AnlFld47", c_left(Me.AnlFld47, 50))
                        cmd.Parameters.AddWithValue("@AnlFld48", c_left(Me.AnlFld48, 50))
                        cmd.Parameters.AddWithValue("@AnlFld49", c_left(Me.AnlFld49, 50))
                        cmd.Parameters.AddWithValue("@AnlFld50", c_left(Me.AnlFld50, 50))
                        cmd.Parameters.AddWithValue("@AnlFld51", c_left(Me.AnlFld51, 50))
                        cmd.Parameters.AddWithValue("@AnlFld52", c_left(Me.AnlFld52, 50))
                        cmd.Parameters.AddWithValue("@AnlFld53", c_left(Me.AnlFld53, 50))
                        cmd.Parameters.AddWithValue("@AnlFld54", c_left(Me.AnlFld54, 50))
                        cmd.Parameters.AddWithValue("@AnlFld55", c_left(Me.AnlFld55, 50))
                        cmd.Parameters.AddWithValue("@AnlFld56", c_left(Me.AnlFld56, 50))
                        cmd.Parameters.AddWithValue("@AnlFld57", c_left(Me.AnlFld57, 50))
                        cmd.Parameters.AddWithValue("@AnlFld58", c_left(Me.AnlFld58, 50))
                        cmd.Parameters.AddWithValue("@AnlFld59", c_left(Me.AnlFld59, 50))
                        cmd.Parameters.AddWithValue("@AnlFld60", c_left(Me.AnlFld60, 50))
                        cmd.Parameters.AddWithValue("@MesswFld01", c_left(Me.MesswFld01, 50))
                        cmd.Parameters.AddWithValue("@MesswFld02", c_left(Me.MesswFld02, 50))
                        cmd.Parameters.AddWithValue("@MesswFld03", c_left(Me.MesswFld03, 50))
                        cmd.Parameters.AddWithValue("@MesswFld04", c_left(Me.MesswFld04, 50))
                        cmd.Parameters.AddWithValue("@MesswFld05", c_left(Me.MesswFld05, 50))
                        cmd.Parameters.AddWithValue("@MesswFld06", c_left(Me.MesswFld06, 50))
                        cmd.Parameters.AddWithValue("@MesswFld07", c_left(Me.MesswFld07, 50))
                        cmd.Parameters.AddWithValue("@MesswFld08", c_left(Me.MesswFld08, 50))
                        cmd.Parameters.AddWithValue("@MesswFld09", c_left(Me.MesswFld09, 50))
                        cmd.Parameters.AddWithValue("@MesswFld10", c_left(Me.MesswFld10, 50))
                        cmd.Parameters.AddWithValue("@MesswFld11", c_left(Me.MesswFld11, 50))
                        cmd.Parameters.AddWithValue("@MesswFld12", c_left(Me.MesswFld12, 50))
                        cmd.Parameters.AddWithValue("@MesswFld13", c_left(Me.MesswFld13, 50))
                        cmd.Parameters.AddWithValue("@MesswFld14", c_left(Me.MesswFld14, 50))
                        cmd.Parameters.AddWithValue("@MesswFld15", c_left(Me.MesswFld15, 50))
                        cmd.Parameters.AddWithValue("@MesswFld16", c_left(Me.MesswFld16, 50))
                        cmd.Parameters.AddWithValue("@MesswFld17", c_left(Me.MesswFld17, 50))
                        cmd.Parameters.AddWithValue("@MesswFld18", c_left(Me.MesswFld18, 50))
                        cmd.Parameters.AddWithValue("@MesswFld19", c_left(Me.MesswFld19, 50))
                        cmd.Parameters.AddWithValue("@MesswFld20", c_left(Me.MesswFld20, 50))
                        cmd.Parameters.AddWithValue("@MesswFld21", c_left(Me.MesswFld21, 50))
                        cmd.Parameters.AddWithValue("@MesswFld22", c_left(Me.MesswFld22, 50))
                        cmd.Parameters.AddWithValue("@MesswFld23", c_left(Me.MesswFld23, 50))
                        cmd.Parameters.AddWithValue("@MesswFld24", c_left(Me.MesswFld24, 50))
                        cmd.Parameters.AddWithValue("@MesswFld25", c_left(Me.MesswFld25, 50))
                        cmd.Parameters.AddWithValue("@MesswFld26", c_left(Me.MesswFld26, 50))
                        cmd.Parameters.AddWithValue("@MesswFld27", c_left(Me.MesswFld27, 50))
                        cmd.Parameters.AddWithValue("@MesswFld28", c_left(Me.MesswFld28, 50))
                        cmd.Parameters.AddWithValue("@MesswFld29", c_left(Me.MesswFld29, 50))
                        cmd.Parameters.AddWithValue("@MesswFld30", c_left(Me.MesswFld30, 50))
                        cmd.Parameters.AddWithValue("@MesswFld31", c_left(Me.MesswFld31, 50))
                        cmd.Parameters.AddWithValue("@MesswFld32", c_left(Me.MesswFld32, 50))
                        cmd.Parameters.AddWithValue("@MesswFld33", c_left(Me.MesswFld33, 50))
                        cmd.Parameters.AddWithValue("@MesswFld34", c_left(Me.MesswFld34, 50))
                        cmd.Parameters.AddWithValue("@MesswFld35", c_left(Me.MesswFld35, 50))
                        cmd.Parameters.AddWithValue("@MesswFld36", c_left(Me.MesswFld36, 50))
                        cmd.Parameters.AddWithValue("@MesswFld37", c_left(Me.MesswFld37, 50))
                        cmd.Parameters.AddWithValue("@MesswFld38", c_left(Me.MesswFld38, 50))
                        cmd.Parameters.AddWithValue("@MesswFld39", c_left(Me.MesswFld39, 50))
                        cmd.Parameters.AddWithValue("@MesswFld40", c_left(Me.MesswFld40, 50))
                        cmd.Parameters.AddWithValue("@MesswFld41", c_left(Me.MesswFld41, 50))
                        cmd.Parameters.AddWithValue("@MesswFld42", c_left(Me.MesswFld42, 50))
                        cmd.Parameters.AddWithValue("@MesswFld43", c_left(Me.MesswFld43, 50))
                        cmd.Parameters.AddWithValue("@MesswFld44", c_left(Me.MesswFld44, 50))
                        cmd.Parameters.AddWithValue("@MesswFld45", c_left(Me.MesswFld45, 50))
                        cmd.Parameters.AddWithValue("@MesswFld46", c_left(Me.MesswFld46, 50))
                        cmd.Parameters.AddWithValue("@MesswFld47", c_left(Me.MesswFld47, 50))
                        cmd.Parameters.AddWithValue("@MesswFld48", c_left(Me.MesswFld48, 50))
                        cmd.Parameters.AddWithValue("@MesswFld49", c_left(Me.MesswFld49, 50))
                        cmd.Parameters.AddWithValue("@MesswFld50", c_left(Me.MesswFld50, 50))
                        cmd.Parameters.AddWithValue("@MesswFld51", c_left(Me.MesswFld51, 50))
                        cmd.Parameters.AddWithValue("@MesswFld52", c_left(Me.MesswFld52, 50))
                        cmd.Parameters.AddWithValue("@MesswFld53", c_left(Me.MesswFld53, 50))
                        cmd.Parameters.AddWithValue("@MesswFld54", c_left(Me.MesswFld54, 50))
                        cmd.Parameters.AddWithValue("@MesswFld55", c_left(Me.MesswFld55, 50))
                        cmd.Parameters.AddWithValue("@MesswFld56", c_left(Me.MesswFld56, 50))
                        cmd.Parameters.AddWithValue("@MesswFld57", c_left(Me.MesswFld57, 50))
                        cmd.Parameters.AddWithValue("@MesswFld58", c_left(Me.MesswFld58, 50))
                        cmd.Parameters.AddWithValue("@MesswFld59", c_left(Me.MesswFld59, 50))
                        cmd.Parameters.AddWithValue("@MesswFld60", c_left(Me.MesswFld60, 50))
                        Try
                            conn.Open()
                            ' Executes the UPDATE; the scalar result and the affected-row count
                            ' are both ignored.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' True means the statement executed, not that a row was changed.
                            ret = True
                        Catch ex As Exception

                            If conn.State Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Deletes every row matching a raw SQL WHERE expression and returns True when the statement
    ''' ran without an exception. The filter is used exactly as given: unlike ReadByFilter, no '*'
    ''' is turned into '%'.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.DeleteByFilter "
        ' Remains False when the chosen variant fails or finds no connection.
        Dim ret As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                ' The filter goes to the MySQL variant unchanged, so it must use MySQL syntax.
                ret = DeleteByFilterMySQL(sFilter)
            Else
                ' The same filter string in Access syntax for the OleDb path.
                ret = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' The success flag says nothing about how many rows were removed; a filter that matches
        ' nothing still returns True.
        Return ret
    End Function
    ''' <summary>
    ''' OleDb delete: it concatenates the filter after " where " and executes the statement once.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.DeleteByFilterMySQL "
        Dim ret As Boolean = False
        Try
            Dim conn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB()
            If Not IsNothing(conn) Then
                Using conn
                    ' The WHERE keyword is always present. An empty filter yields the incomplete
                    ' statement "Delete from AnlagenTypen where ", which fails, goes to msgError
                    ' and returns False, so no rows are deleted in that case.
                    Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
                    Using cmd As New System.Data.OleDb.OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            ' The DELETE runs through ExecuteScalar; its return value and the
                            ' affected-row count are not used.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' Reached only when Open, Execute and Close all succeeded.
                            ret = True
                        Catch ex As Exception
                            ' Closes the connection first if its state is nonzero, then reports
                            ' the error.
                            If conn.State Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' False when the connection was missing or any step threw.
        Return ret
    End Function
    ''' <summary>
    ''' MySQL delete, identical in structure to the OleDb version but using a MySqlConnection and a
    ''' MySqlCommand.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim Tag As String = "Function Tab_AnlagenTypen_Base.DeleteByFilterAccess "
        Dim ret As Boolean = False
        Try
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL()
            If Not IsNothing(conn) Then
                Using conn
                    ' As in the OleDb variant, " where " is always appended, so an empty filter
                    ' produces an invalid statement and the method returns False without deleting
                    ' anything.
                    Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            ' Executes the DELETE; the number of deleted rows is not inspected.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            ' Any nonzero ConnectionState triggers Close before msgError receives
                            ' the exception.
                            If conn.State Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        ' Returns True only after a successful execution, and False on every failure path or when
        ' no connection was available.
        Return ret
    End Function
End Class
