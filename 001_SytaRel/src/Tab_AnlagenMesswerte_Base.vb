Option Compare Text

''' <summary>
''' Holds one row of the AnlagenMesswerte table in its properties and moves it between those
''' properties and the database. The read methods fill the properties from the first matching row,
''' Insert and Update write the properties back, and DeleteByFilter removes rows by a raw condition.
''' Each public operation checks dbAdressen.IsMySQL and hands the work to an OleDb twin or a MySQL
''' twin. The twins build the same statement in their own dialect. As a MustInherit class it is only
''' used through a derived class, whose constructor runs one of the two constructors below.
''' </summary>
Public MustInherit Class Tab_AnlagenMesswerte_Base
    ''' <summary>
    ''' Passed to DB_Check_Init by both constructors. Property initializers run before the
    ''' constructor body, so that call always sees "ADRESSEN". Changing the value later does not run
    ''' the check again. Every query in this class takes its connection from dbAdressen, whatever
    ''' this property holds.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"

    ''' <summary>
    ''' Spliced unquoted into every SELECT, INSERT, UPDATE and DELETE built below. It must therefore
    ''' be a bare table name that both Access and MySQL accept.
    ''' </summary>
    Public Property TableName As String = "AnlagenMesswerte"

    ''' <summary>
    ''' Result flag of the last read. Each ReadByFilterAccess or ReadByFilterMySQL run sets it True
    ''' at its start and clears it only once a row has been copied. Read and ReadByFilter return its
    ''' negation. Insert, Update and DeleteByFilter never touch it.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False


    ''' <summary>
    ''' Filled from the MessID column but never written back. Insert leaves it out of its column
    ''' list, and Update neither sets it nor uses it as the key. After an Insert this property still
    ''' holds whatever value it had before.
    ''' </summary>
    Public Property MessID As Integer = 0


    ''' <summary>
    ''' Sent as an OleDb Integer on Access. On MySQL, AddWithValue takes its type from this Integer
    ''' value.
    ''' </summary>
    Public Property AnlID As Integer = 0

    ''' <summary>
    ''' Key for Read, for the GUID constructor and for the WHERE clause of Update. INSERT and the
    ''' SET part of UPDATE pass it through c_left with 36, which is the length of a GUID in its
    ''' usual hyphenated text form.
    ''' </summary>
    Public Property GUID As String = ""

    ''' <summary>
    ''' Written as an Integer parameter in both dialects, in third place after AnlID and GUID.
    ''' </summary>
    Public Property BerichtNr As Integer = 0

    ''' <summary>
    ''' Passed through c_left with 50 on every write, like the Messw values.
    ''' </summary>
    Public Property Belegart As String = ""

    ''' <summary>
    ''' Has no initializer, so until a row is read it holds the default Date value, 1 January of
    ''' year 1. Insert and Update hand it to cmdPars_AddDate rather than adding it as a plain
    ''' parameter.
    ''' </summary>
    Public Property Datum As Date

    ''' <summary>
    ''' Written as an Integer parameter in sixth position, right after the Datum parameter.
    ''' </summary>
    Public Property MitarbeiterNr As Integer = 0

    ''' <summary>
    ''' Passed through c_left with 40, while the other short text fields use 50.
    ''' </summary>
    Public Property KurzBemerkung As String = ""

    ''' <summary>
    ''' The only text value that Insert and Update send without passing it through c_left.
    ''' </summary>
    Public Property Bemerkung As String = ""

    ''' <summary>
    ''' Messw01 to Messw60 are sixty text columns handled identically. Each is read with col_Str
    ''' under its own name and written through c_left with 50. Adding or removing one means changing
    ''' both read loops, both column lists, the ? list, the @ list and all four parameter blocks.
    ''' </summary>
    Public Property Messw01 As String = ""

    Public Property Messw02 As String = ""

    Public Property Messw03 As String = ""

    Public Property Messw04 As String = ""

    Public Property Messw05 As String = ""

    Public Property Messw06 As String = ""

    Public Property Messw07 As String = ""

    Public Property Messw08 As String = ""

    Public Property Messw09 As String = ""

    Public Property Messw10 As String = ""

    Public Property Messw11 As String = ""

    Public Property Messw12 As String = ""

    Public Property Messw13 As String = ""

    Public Property Messw14 As String = ""

    Public Property Messw15 As String = ""

    Public Property Messw16 As String = ""

    Public Property Messw17 As String = ""

    Public Property Messw18 As String = ""

    Public Property Messw19 As String = ""

    Public Property Messw20 As String = ""

    Public Property Messw21 As String = ""

    Public Property Messw22 As String = ""

    Public Property Messw23 As String = ""

    Public Property Messw24 As String = ""

    Public Property Messw25 As String = ""

    Public Property Messw26 As String = ""

    Public Property Messw27 As String = ""

    Public Property Messw28 As String = ""

    Public Property Messw29 As String = ""

    Public Property Messw30 As String = ""

    Public Property Messw31 As String = ""

    Public Property Messw32 As String = ""

    Public Property Messw33 As String = ""

    Public Property Messw34 As String = ""

    Public Property Messw35 As String = ""

    Public Property Messw36 As String = ""

    Public Property Messw37 As String = ""

    Public Property Messw38 As String = ""

    Public Property Messw39 As String = ""

    Public Property Messw40 As String = ""

    Public Property Messw41 As String = ""

    Public Property Messw42 As String = ""

    Public Property Messw43 As String = ""

    Public Property Messw44 As String = ""

    Public Property Messw45 As String = ""

    Public Property Messw46 As String = ""

    Public Property Messw47 As String = ""

    Public Property Messw48 As String = ""

    Public Property Messw49 As String = ""

    Public Property Messw50 As String = ""

    Public Property Messw51 As String = ""

    Public Property Messw52 As String = ""

    Public Property Messw53 As String = ""

    Public Property Messw54 As String = ""

    Public Property Messw55 As String = ""

    Public Property Messw56 As String = ""

    Public Property Messw57 As String = ""

    Public Property Messw58 As String = ""

    Public Property Messw59 As String = ""

    Public Property Messw60 As String = ""


    ''' <summary>
    ''' Only prepares the database group and reads no row. Every property keeps its initializer
    ''' value, and NoMatch stays False until a read runs.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Runs the same exact-key lookup as Read. A constructor cannot return the result, so callers
    ''' check NoMatch afterwards. The requested key is stored in GUID before the query. On a miss,
    ''' GUID holds the requested value while the other properties keep their initial values.
    ''' </summary>
    Public Sub New(_GUID As String)
        Dim ModulName As String = "Sub Tab_AnlagenMesswerte_Base.new "
        Try
            DB_Check_Init(DBGrp)

            GUID = _GUID
            ' SqlText escapes the key so it fits inside the single-quoted literal. For example, a
            ' key O'x gives the filter GUID = 'O''x'.
            Dim S As String = "GUID = '" & SqlText(GUID) & "'"

            ' ReadByFilter catches its own exceptions, so the reset on the next line is reached
            ' even when the query fails. Later filtered reads therefore get the * to % conversion
            ' again.
            bExactKey = True
            ReadByFilter(S)
            bExactKey = False

        Catch ex As Exception
            ' Catches a failure of DB_Check_Init or of building the filter. The object is still
            ' constructed. If the failure came before ReadByFilter ran, NoMatch is still False
            ' from its initializer.
            Call msgError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the row whose GUID equals the argument and returns True when one was found. Unlike the
    ''' GUID constructor, it does not call DB_Check_Init. It relies on the initialisation done when
    ''' the object was built.
    ''' </summary>
    Public Function Read(ByVal _GUID As String) As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.Read "

        Try
            ' GUID is set before the query, so after a miss it holds the requested key rather than
            ' the key of the row loaded earlier.
            GUID = _GUID
            Dim S As String = "GUID = '" & SqlText(GUID) & "'"

            ' Without the flag, a key containing * would be sent with % in its place. For example,
            ' a stored key A*1 would be searched as 'A%1', and the = comparison would not find it.
            bExactKey = True
            ReadByFilter(S)
            bExactKey = False

        Catch ex As Exception
            Call msgError(ex)
        End Try

        ' Reports through NoMatch rather than through ReadByFilter's return value. The two always
        ' agree, because ReadByFilter also returns Not NoMatch.
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Public entry for arbitrary conditions. sFilter is SQL text for the WHERE clause and sOrderBy
    ''' for ORDER BY, and both are inserted as given. Only the first returned row is loaded, so
    ''' sOrderBy decides which row wins when several match. An empty filter reads the first row of
    ''' the whole table. Returns True when a row was loaded.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.ReadByFilter " & sFilter

        Try
            ' dbAdressen.IsMySQL is checked on every call. The twins differ only in connection
            ' type, command type and dialect details, so the same filter text must suit whichever
            ' database is active.
            If dbAdressen.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            ' The twins catch their own exceptions, so this mainly covers the IsMySQL check
            ' itself. After any failure, the result falls back to the current NoMatch.
            Call msgError(ex)

        End Try

        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Builds a SELECT * with the filter and order appended, opens an OleDb connection from
    ''' dbAdressen, and copies the first row's columns into the properties. Each column is fetched
    ''' under the property's own name through NameOf, so renaming a property changes the column it
    ''' reads. ReadByFilter ignores this function's return value and reads NoMatch instead.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.ReadByFilterAccess " & sFilter

        Try
            ' Set before the connection is requested. A missing connection, an empty result and an
            ' exception all leave the object reporting no match.
            NoMatch = True

            ' Using disposes the connection when the block ends, including when an exception
            ' leaves it early.
            Using conn = dbAdressen.getConnOleDB

                    ' getConnOleDB may return Nothing. In that case no query runs, and the method
                    ' returns False with NoMatch True.
                    If Not IsNothing(conn) Then

                        Dim sql As String = "SELECT * FROM " & TableName

                        ' Len returns 0 for an empty string or Nothing, and VB treats 0 as False.
                        ' An empty filter therefore yields SELECT * FROM AnlagenMesswerte with no
                        ' WHERE clause.
                        If Len(sFilter) Then
                            ' Lets callers write * patterns. For example, Belegart LIKE 'Mess*' is
                            ' sent as Belegart LIKE 'Mess%'. The replacement covers the whole
                            ' text, values included. sFilter is passed ByVal, so only this local
                            ' copy changes.
                            If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                            sql = sql + " WHERE " + sFilter
                        End If
                        ' sOrderBy is appended as given. For example, "Datum DESC" ends the
                        ' statement with ORDER BY Datum DESC, and the newest matching row is the
                        ' one loaded.
                        If Len(sOrderBy) Then sql = sql + " ORDER BY " + sOrderBy

                        ' The command is bound to the connection opened on the next lines and is
                        ' disposed with its Using block.
                        Using cmd As New OleDb.OleDbCommand(sql, conn)
                            Try
                                conn.Open()
                                Dim DbReader = cmd.ExecuteReader()
                                ' The body runs at most once: either the reader has no row and the
                                ' loop is skipped, or the first row is copied and Exit While ends
                                ' the loop.
                                While DbReader.Read

                                    ' NameOf yields the identifier as text, so NameOf(MessID) is
                                    ' "MessID". Every column name in the table must equal the
                                    ' matching property name exactly.
                                    MessID = col_int(DbReader, NameOf(MessID))
                                    AnlID = col_int(DbReader, NameOf(AnlID))
                                    GUID = col_Str(DbReader, NameOf(GUID))
                                    BerichtNr = col_int(DbReader, NameOf(BerichtNr))
                                    Belegart = col_Str(DbReader, NameOf(Belegart))
                                    Datum = col_date(DbReader, NameOf(Datum))
                                    MitarbeiterNr = col_int(DbReader, NameOf(MitarbeiterNr))
                                    KurzBemerkung = col_Str(DbReader, NameOf(KurzBemerkung))
                                    Bemerkung = col_Str(DbReader, NameOf(Bemerkung))
                                    Messw01 = col_Str(DbReader, NameOf(Messw01))
                                    Messw02 = col_Str(DbReader, NameOf(Messw02))
                                    Messw03 = col_Str(DbReader, NameOf(Messw03))
                                    Messw04 = col_Str(DbReader, NameOf(Messw04))
                                    Messw05 = col_Str(DbReader, NameOf(Messw05))
                                    Messw06 = col_Str(DbReader, NameOf(Messw06))
                                    Messw07 = col_Str(DbReader, NameOf(Messw07))
                                    Messw08 = col_Str(DbReader, NameOf(Messw08))
                                    Messw09 = col_Str(DbReader, NameOf(Messw09))
                                    Messw10 = col_Str(DbReader, NameOf(Messw10))
                                    Messw11 = col_Str(DbReader, NameOf(Messw11))
                                    Messw12 = col_Str(DbReader, NameOf(Messw12))
                                    Messw13 = col_Str(DbReader, NameOf(Messw13))
                                    Messw14 = col_Str(DbReader, NameOf(Messw14))
                                    Messw15 = col_Str(DbReader, NameOf(Messw15))
                                    Messw16 = col_Str(DbReader, NameOf(Messw16))
                                    Messw17 = col_Str(DbReader, NameOf(Messw17))
                                    Messw18 = col_Str(DbReader, NameOf(Messw18))
                                    Messw19 = col_Str(DbReader, NameOf(Messw19))
                                    Messw20 = col_Str(DbReader, NameOf(Messw20))
                                    Messw21 = col_Str(DbReader, NameOf(Messw21))
                                    Messw22 = col_Str(DbReader, NameOf(Messw22))
                                    Messw23 = col_Str(DbReader, NameOf(Messw23))
                                    Messw24 = col_Str(DbReader, NameOf(Messw24))
                                    Messw25 = col_Str(DbReader, NameOf(Messw25))
                                    Messw26 = col_Str(DbReader, NameOf(Messw26))
                                    Messw27 = col_Str(DbReader, NameOf(Messw27))
                                    Messw28 = col_Str(DbReader, NameOf(Messw28))
                                    Messw29 = col_Str(DbReader, NameOf(Messw29))
                                    Messw30 = col_Str(DbReader, NameOf(Messw30))
                                    Messw31 = col_Str(DbReader, NameOf(Messw31))
                                    Messw32 = col_Str(DbReader, NameOf(Messw32))
                                    Messw33 = col_Str(DbReader, NameOf(Messw33))
                                    Messw34 = col_Str(DbReader, NameOf(Messw34))
                                    Messw35 = col_Str(DbReader, NameOf(Messw35))
                                    Messw36 = col_Str(DbReader, NameOf(Messw36))
                                    Messw37 = col_Str(DbReader, NameOf(Messw37))
                                    Messw38 = col_Str(DbReader, NameOf(Messw38))
                                    Messw39 = col_Str(DbReader, NameOf(Messw39))
                                    Messw40 = col_Str(DbReader, NameOf(Messw40))
                                    Messw41 = col_Str(DbReader, NameOf(Messw41))
                                    Messw42 = col_Str(DbReader, NameOf(Messw42))
                                    Messw43 = col_Str(DbReader, NameOf(Messw43))
                                    Messw44 = col_Str(DbReader, NameOf(Messw44))
                                    Messw45 = col_Str(DbReader, NameOf(Messw45))
                                    Messw46 = col_Str(DbReader, NameOf(Messw46))
                                    Messw47 = col_Str(DbReader, NameOf(Messw47))
                                    Messw48 = col_Str(DbReader, NameOf(Messw48))
                                    Messw49 = col_Str(DbReader, NameOf(Messw49))
                                    Messw50 = col_Str(DbReader, NameOf(Messw50))
                                    Messw51 = col_Str(DbReader, NameOf(Messw51))
                                    Messw52 = col_Str(DbReader, NameOf(Messw52))
                                    Messw53 = col_Str(DbReader, NameOf(Messw53))
                                    Messw54 = col_Str(DbReader, NameOf(Messw54))
                                    Messw55 = col_Str(DbReader, NameOf(Messw55))
                                    Messw56 = col_Str(DbReader, NameOf(Messw56))
                                    Messw57 = col_Str(DbReader, NameOf(Messw57))
                                    Messw58 = col_Str(DbReader, NameOf(Messw58))
                                    Messw59 = col_Str(DbReader, NameOf(Messw59))
                                    Messw60 = col_Str(DbReader, NameOf(Messw60))

                                    ' Marks success only after every column has been copied. If a
                                    ' col_ call throws midway, NoMatch stays True even though the
                                    ' earlier properties already hold values from the row.
                                    NoMatch = False
                                    ' Leaves after the first row, so further matches are ignored.
                                    ' For example, a filter matching three rows loads only the
                                    ' first, in the order the query returns them.
                                    Exit While
                                End While

                                ' Reached only on success. If Open or a read throws, the inner
                                ' Catch reports the error and the Using block disposes the
                                ' connection.
                                conn.Close()
                            Catch ex As Exception
                                ' Errors from Open, ExecuteReader or a column read are reported
                                ' here and not passed on. The caller sees only NoMatch True.
                                Call msgError(ex)
                            End Try
                        End Using
                    End If
                End Using

        Catch ex As Exception
            ' Catches errors from getConnOleDB or from building the statement. NoMatch is already
            ' True at this point, so the method returns False.
            Call msgError(ex)
        End Try

        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Same steps as ReadByFilterAccess, but through the MySQL connector, so the filter and order
    ''' text must be valid MySQL. The same * to % rule and the same first-row-only rule apply, and
    ''' columns are again looked up by property name.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.Read "

        Try
            NoMatch = True

            ' The connection comes from dbAdressen.getConnMySQL and is disposed by Using. A
            ' Nothing result is handled on the next check, just as on the OleDb path.
            Using conn = dbAdressen.getConnMySQL

                    If Not IsNothing(conn) Then

                        Dim sql As String = "SELECT * FROM " & TableName

                        If Len(sFilter) Then
                            ' In MySQL, % is the LIKE wildcard, so the converted filter works
                            ' directly. For example, GUID LIKE 'ab*' becomes GUID LIKE 'ab%'.
                            If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                            sql = sql + " WHERE " + sFilter
                        End If
                        ' Appended unchanged, like the OleDb path. An empty sOrderBy leaves the
                        ' row order to the database.
                        If Len(sOrderBy) Then sql = sql + " ORDER BY " + sOrderBy

                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                            Try
                                conn.Open()
                                Dim DbReader = cmd.ExecuteReader()
                                ' Runs at most once for the same reason as in ReadByFilterAccess.
                                While DbReader.Read

                                    ' The column lookup uses the same NameOf strings as the OleDb
                                    ' path, so the MySQL table must use the same column names as
                                    ' the Access table.
                                    MessID = col_int(DbReader, NameOf(MessID))
                                    AnlID = col_int(DbReader, NameOf(AnlID))
                                    GUID = col_Str(DbReader, NameOf(GUID))
                                    BerichtNr = col_int(DbReader, NameOf(BerichtNr))
                                    Belegart = col_Str(DbReader, NameOf(Belegart))
                                    Datum = col_date(DbReader, NameOf(Datum))
                                    MitarbeiterNr = col_int(DbReader, NameOf(MitarbeiterNr))
                                    KurzBemerkung = col_Str(DbReader, NameOf(KurzBemerkung))
                                    Bemerkung = col_Str(DbReader, NameOf(Bemerkung))
                                    Messw01 = col_Str(DbReader, NameOf(Messw01))
                                    Messw02 = col_Str(DbReader, NameOf(Messw02))
                                    Messw03 = col_Str(DbReader, NameOf(Messw03))
                                    Messw04 = col_Str(DbReader, NameOf(Messw04))
                                    Messw05 = col_Str(DbReader, NameOf(Messw05))
                                    Messw06 = col_Str(DbReader, NameOf(Messw06))
                                    Messw07 = col_Str(DbReader, NameOf(Messw07))
                                    Messw08 = col_Str(DbReader, NameOf(Messw08))
                                    Messw09 = col_Str(DbReader, NameOf(Messw09))
                                    Messw10 = col_Str(DbReader, NameOf(Messw10))
                                    Messw11 = col_Str(DbReader, NameOf(Messw11))
                                    Messw12 = col_Str(DbReader, NameOf(Messw12))
                                    Messw13 = col_Str(DbReader, NameOf(Messw13))
                                    Messw14 = col_Str(DbReader, NameOf(Messw14))
                                    Messw15 = col_Str(DbReader, NameOf(Messw15))
                                    Messw16 = col_Str(DbReader, NameOf(Messw16))
                                    Messw17 = col_Str(DbReader, NameOf(Messw17))
                                    Messw18 = col_Str(DbReader, NameOf(Messw18))
                                    Messw19 = col_Str(DbReader, NameOf(Messw19))
                                    Messw20 = col_Str(DbReader, NameOf(Messw20))
                                    Messw21 = col_Str(DbReader, NameOf(Messw21))
                                    Messw22 = col_Str(DbReader, NameOf(Messw22))
                                    Messw23 = col_Str(DbReader, NameOf(Messw23))
                                    Messw24 = col_Str(DbReader, NameOf(Messw24))
                                    Messw25 = col_Str(DbReader, NameOf(Messw25))
                                    Messw26 = col_Str(DbReader, NameOf(Messw26))
                                    Messw27 = col_Str(DbReader, NameOf(Messw27))
                                    Messw28 = col_Str(DbReader, NameOf(Messw28))
                                    Messw29 = col_Str(DbReader, NameOf(Messw29))
                                    Messw30 = col_Str(DbReader, NameOf(Messw30))
                                    Messw31 = col_Str(DbReader, NameOf(Messw31))
                                    Messw32 = col_Str(DbReader, NameOf(Messw32))
                                    Messw33 = col_Str(DbReader, NameOf(Messw33))
                                    Messw34 = col_Str(DbReader, NameOf(Messw34))
                                    Messw35 = col_Str(DbReader, NameOf(Messw35))
                                    Messw36 = col_Str(DbReader, NameOf(Messw36))
                                    Messw37 = col_Str(DbReader, NameOf(Messw37))
                                    Messw38 = col_Str(DbReader, NameOf(Messw38))
                                    Messw39 = col_Str(DbReader, NameOf(Messw39))
                                    Messw40 = col_Str(DbReader, NameOf(Messw40))
                                    Messw41 = col_Str(DbReader, NameOf(Messw41))
                                    Messw42 = col_Str(DbReader, NameOf(Messw42))
                                    Messw43 = col_Str(DbReader, NameOf(Messw43))
                                    Messw44 = col_Str(DbReader, NameOf(Messw44))
                                    Messw45 = col_Str(DbReader, NameOf(Messw45))
                                    Messw46 = col_Str(DbReader, NameOf(Messw46))
                                    Messw47 = col_Str(DbReader, NameOf(Messw47))
                                    Messw48 = col_Str(DbReader, NameOf(Messw48))
                                    Messw49 = col_Str(DbReader, NameOf(Messw49))
                                    Messw50 = col_Str(DbReader, NameOf(Messw50))
                                    Messw51 = col_Str(DbReader, NameOf(Messw51))
                                    Messw52 = col_Str(DbReader, NameOf(Messw52))
                                    Messw53 = col_Str(DbReader, NameOf(Messw53))
                                    Messw54 = col_Str(DbReader, NameOf(Messw54))
                                    Messw55 = col_Str(DbReader, NameOf(Messw55))
                                    Messw56 = col_Str(DbReader, NameOf(Messw56))
                                    Messw57 = col_Str(DbReader, NameOf(Messw57))
                                    Messw58 = col_Str(DbReader, NameOf(Messw58))
                                    Messw59 = col_Str(DbReader, NameOf(Messw59))
                                    Messw60 = col_Str(DbReader, NameOf(Messw60))

                                    ' Set only after all 69 properties have been copied from the
                                    ' row.
                                    NoMatch = False
                                    Exit While
                                End While

                                ' Reached only when the whole read succeeded. Failures go to the
                                ' inner Catch and leave NoMatch True.
                                conn.Close()
                            Catch ex As Exception
                                Call msgError(ex)
                            End Try
                        End Using
                    End If
                End Using

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Adds the current property values as a new row and returns True when the statement ran
    ''' without an exception. It does not read the row back, so MessID and NoMatch are unchanged
    ''' afterwards.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.Insert "
        Dim Ret As Boolean = False

        Try
            ' Chooses the dialect on each call, like ReadByFilter does.
            If dbAdressen.IsMySQL Then
                Ret = InsertMySQL()
            Else
                Ret = InsertAccess()
            End If
        Catch ex As Exception
            Call msgError(ex)
        End Try

        ' False unless the chosen twin reached its own Ret = True.
        Return Ret
    End Function

    ''' <summary>
    ''' Uses ? placeholders. The OleDb provider binds them by position, not by the @ names given to
    ''' Parameters.Add. The Add calls below must follow the column list exactly, from AnlID first to
    ''' Messw60 last.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.InsertAccess "
        Dim Ret As Boolean = False

        Try


            ' The connection is disposed by Using. If getConnOleDB returns Nothing, no statement
            ' runs and Ret stays False.
            Using conn = dbAdressen.getConnOleDB

                    If Not IsNothing(conn) Then

                        ' MessID is absent from the column list. The statement names the 8 header
                        ' columns plus Messw01 to Messw60, 68 in all, and supplies 68 question
                        ' marks to match.
                        Dim sql As String = "INSERT INTO " & TableName & " ([AnlID], [GUID], [BerichtNr], [Belegart], [Datum], [MitarbeiterNr], [KurzBemerkung], [Bemerkung], [Messw01], [Messw02], [Messw03], [Messw04], [Messw05], [Messw06], [Messw07], [Messw08], [Messw09], [Messw10], [Messw11], [Messw12], [Messw13], [Messw14], [Messw15], [Messw16], [Messw17], [Messw18], [Messw19], [Messw20], [Messw21], [Messw22], [Messw23], [Messw24], [Messw25], [Messw26], [Messw27], [Messw28], [Messw29], [Messw30], [Messw31], [Messw32], [Messw33], [Messw34], [Messw35], [Messw36], [Messw37], [Messw38], [Messw39], [Messw40], [Messw41], [Messw42], [Messw43], [Messw44], [Messw45], [Messw46], [Messw47], [Messw48], [Messw49], [Messw50], [Messw51], [Messw52], [Messw53], [Messw54], [Messw55], [Messw56], [Messw57], [Messw58], [Messw59], [Messw60]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                        ' All 68 parameters are added before the connection is opened. A mismatch
                        ' in count or order shows up only when the statement runs.
                        Using cmd As New OleDb.OleDbCommand(sql, conn)
                            cmd.Parameters.Add("@AnlID", OleDb.OleDbType.Integer).Value = AnlID
                            cmd.Parameters.Add("@GUID", OleDb.OleDbType.VarChar).Value = c_left(GUID, 36)
                            cmd.Parameters.Add("@BerichtNr", OleDb.OleDbType.Integer).Value = BerichtNr
                            cmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Belegart, 50)
                            ' Fifth in the list, matching [Datum]. Whatever parameter
                            ' cmdPars_AddDate adds must land in this position, because OleDb binds
                            ' by order.
                            cmdPars_AddDate(cmd, NameOf(Datum), Datum)
                            cmd.Parameters.Add("@MitarbeiterNr", OleDb.OleDbType.Integer).Value = MitarbeiterNr
                            cmd.Parameters.Add("@KurzBemerkung", OleDb.OleDbType.VarChar).Value = c_left(KurzBemerkung, 40)
                            cmd.Parameters.Add("@Bemerkung", OleDb.OleDbType.VarChar).Value = Bemerkung
                            ' Messw01 to Messw60 follow in numeric order, matching their order in
                            ' the column list.
                            cmd.Parameters.Add("@Messw01", OleDb.OleDbType.VarChar).Value = c_left(Messw01, 50)
                            cmd.Parameters.Add("@Messw02", OleDb.OleDbType.VarChar).Value = c_left(Messw02, 50)
                            cmd.Parameters.Add("@Messw03", OleDb.OleDbType.VarChar).Value = c_left(Messw03, 50)
                            cmd.Parameters.Add("@Messw04", OleDb.OleDbType.VarChar).Value = c_left(Messw04, 50)
                            cmd.Parameters.Add("@Messw05", OleDb.OleDbType.VarChar).Value = c_left(Messw05, 50)
                            cmd.Parameters.Add("@Messw06", OleDb.OleDbType.VarChar).Value = c_left(Messw06, 50)
                            cmd.Parameters.Add("@Messw07", OleDb.OleDbType.VarChar).Value = c_left(Messw07, 50)
                            cmd.Parameters.Add("@Messw08", OleDb.OleDbType.VarChar).Value = c_left(Messw08, 50)
                            cmd.Parameters.Add("@Messw09", OleDb.OleDbType.VarChar).Value = c_left(Messw09, 50)
                            cmd.Parameters.Add("@Messw10", OleDb.OleDbType.VarChar).Value = c_left(Messw10, 50)
                            cmd.Parameters.Add("@Messw11", OleDb.OleDbType.VarChar).Value = c_left(Messw11, 50)
                            cmd.Parameters.Add("@Messw12", OleDb.OleDbType.VarChar).Value = c_left(Messw12, 50)
                            cmd.Parameters.Add("@Messw13", OleDb.OleDbType.VarChar).Value = c_left(Messw13, 50)
                            cmd.Parameters.Add("@Messw14", OleDb.OleDbType.VarChar).Value = c_left(Messw14, 50)
                            cmd.Parameters.Add("@Messw15", OleDb.OleDbType.VarChar).Value = c_left(Messw15, 50)
                            cmd.Parameters.Add("@Messw16", OleDb.OleDbType.VarChar).Value = c_left(Messw16, 50)
                            cmd.Parameters.Add("@Messw17", OleDb.OleDbType.VarChar).Value = c_left(Messw17, 50)
                            cmd.Parameters.Add("@Messw18", OleDb.OleDbType.VarChar).Value = c_left(Messw18, 50)
                            cmd.Parameters.Add("@Messw19", OleDb.OleDbType.VarChar).Value = c_left(Messw19, 50)
                            cmd.Parameters.Add("@Messw20", OleDb.OleDbType.VarChar).Value = c_left(Messw20, 50)
                            cmd.Parameters.Add("@Messw21", OleDb.OleDbType.VarChar).Value = c_left(Messw21, 50)
                            cmd.Parameters.Add("@Messw22", OleDb.OleDbType.VarChar).Value = c_left(Messw22, 50)
                            cmd.Parameters.Add("@Messw23", OleDb.OleDbType.VarChar).Value = c_left(Messw23, 50)
                            cmd.Parameters.Add("@Messw24", OleDb.OleDbType.VarChar).Value = c_left(Messw24, 50)
                            cmd.Parameters.Add("@Messw25", OleDb.OleDbType.VarChar).Value = c_left(Messw25, 50)
                            cmd.Parameters.Add("@Messw26", OleDb.OleDbType.VarChar).Value = c_left(Messw26, 50)
                            cmd.Parameters.Add("@Messw27", OleDb.OleDbType.VarChar).Value = c_left(Messw27, 50)
                            cmd.Parameters.Add("@Messw28", OleDb.OleDbType.VarChar).Value = c_left(Messw28, 50)
                            cmd.Parameters.Add("@Messw29", OleDb.OleDbType.VarChar).Value = c_left(Messw29, 50)
                            cmd.Parameters.Add("@Messw30", OleDb.OleDbType.VarChar).Value = c_left(Messw30, 50)
                            cmd.Parameters.Add("@Messw31", OleDb.OleDbType.VarChar).Value = c_left(Messw31, 50)
                            cmd.Parameters.Add("@Messw32", OleDb.OleDbType.VarChar).Value = c_left(Messw32, 50)
                            cmd.Parameters.Add("@Messw33", OleDb.OleDbType.VarChar).Value = c_left(Messw33, 50)
                            cmd.Parameters.Add("@Messw34", OleDb.OleDbType.VarChar).Value = c_left(Messw34, 50)
                            cmd.Parameters.Add("@Messw35", OleDb.OleDbType.VarChar).Value = c_left(Messw35, 50)
                            cmd.Parameters.Add("@Messw36", OleDb.OleDbType.VarChar).Value = c_left(Messw36, 50)
                            cmd.Parameters.Add("@Messw37", OleDb.OleDbType.VarChar).Value = c_left(Messw37, 50)
                            cmd.Parameters.Add("@Messw38", OleDb.OleDbType.VarChar).Value = c_left(Messw38, 50)
                            cmd.Parameters.Add("@Messw39", OleDb.OleDbType.VarChar).Value = c_left(Messw39, 50)
                            cmd.Parameters.Add("@Messw40", OleDb.OleDbType.VarChar).Value = c_left(Messw40, 50)
                            cmd.Parameters.Add("@Messw41", OleDb.OleDbType.VarChar).Value = c_left(Messw41, 50)
                            cmd.Parameters.Add("@Messw42", OleDb.OleDbType.VarChar).Value = c_left(Messw42, 50)
                            cmd.Parameters.Add("@Messw43", OleDb.OleDbType.VarChar).Value = c_left(Messw43, 50)
                            cmd.Parameters.Add("@Messw44", OleDb.OleDbType.VarChar).Value = c_left(Messw44, 50)
                            cmd.Parameters.Add("@Messw45", OleDb.OleDbType.VarChar).Value = c_left(Messw45, 50)
                            cmd.Parameters.Add("@Messw46", OleDb.OleDbType.VarChar).Value = c_left(Messw46, 50)
                            cmd.Parameters.Add("@Messw47", OleDb.OleDbType.VarChar).Value = c_left(Messw47, 50)
                            cmd.Parameters.Add("@Messw48", OleDb.OleDbType.VarChar).Value = c_left(Messw48, 50)
                            cmd.Parameters.Add("@Messw49", OleDb.OleDbType.VarChar).Value = c_left(Messw49, 50)
                            cmd.Parameters.Add("@Messw50", OleDb.OleDbType.VarChar).Value = c_left(Messw50, 50)
                            cmd.Parameters.Add("@Messw51", OleDb.OleDbType.VarChar).Value = c_left(Messw51, 50)
                            cmd.Parameters.Add("@Messw52", OleDb.OleDbType.VarChar).Value = c_left(Messw52, 50)
                            cmd.Parameters.Add("@Messw53", OleDb.OleDbType.VarChar).Value = c_left(Messw53, 50)
                            cmd.Parameters.Add("@Messw54", OleDb.OleDbType.VarChar).Value = c_left(Messw54, 50)
                            cmd.Parameters.Add("@Messw55", OleDb.OleDbType.VarChar).Value = c_left(Messw55, 50)
                            cmd.Parameters.Add("@Messw56", OleDb.OleDbType.VarChar).Value = c_left(Messw56, 50)
                            cmd.Parameters.Add("@Messw57", OleDb.OleDbType.VarChar).Value = c_left(Messw57, 50)
                            cmd.Parameters.Add("@Messw58", OleDb.OleDbType.VarChar).Value = c_left(Messw58, 50)
                            cmd.Parameters.Add("@Messw59", OleDb.OleDbType.VarChar).Value = c_left(Messw59, 50)
                            cmd.Parameters.Add("@Messw60", OleDb.OleDbType.VarChar).Value = c_left(Messw60, 50)
                            ' The inner Try keeps a failed statement from escaping. The outer Try
                            ' covers connection and command creation.
                            Try
                                conn.Open()
                                ' ExecuteScalar runs the INSERT. Its result is discarded, and
                                ' success is judged only by the absence of an exception.
                                cmd.ExecuteScalar()
                                conn.Close()
                                ' Set only after both the statement and Close have succeeded.
                                Ret = True
                            Catch ex As Exception
                                ' ConnectionState.Closed has the value 0, so this closes the
                                ' connection only if Open had actually opened it before the
                                ' failure.
                                If conn.State <> 0 Then conn.Close()
                                Call msgError(ex)
                            End Try
                        End Using
                    End If
                End Using

        Catch ex As Exception
            ' Reports failures outside the inner Try, such as getConnOleDB or command creation
            ' throwing. Ret is still False.
            Call msgError(ex)
        End Try

        Return Ret
    End Function

    ''' <summary>
    ''' Same row and value rules as InsertAccess, but the MySQL connector binds @ names. Here the
    ''' parameter names must match the placeholders, while their order does not matter. AddWithValue
    ''' takes each value's type from the .NET value: Integer for the numbers and String for the
    ''' texts.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.InsertMySQL "
        Dim Ret As Boolean = False

        Try


            ' Disposed by Using. A Nothing connection skips the insert and leaves Ret False.
            Using conn = dbAdressen.getConnMySQL

                    If Not IsNothing(conn) Then

                        ' Backticks quote the column names in MySQL, where the Access path uses
                        ' square brackets. The @ placeholders carry the same names as the
                        ' parameters added below.
                        Dim sql As String = "INSERT INTO " & TableName & " (`AnlID`, `GUID`, `BerichtNr`, `Belegart`, `Datum`, `MitarbeiterNr`, `KurzBemerkung`, `Bemerkung`, `Messw01`, `Messw02`, `Messw03`, `Messw04`, `Messw05`, `Messw06`, `Messw07`, `Messw08`, `Messw09`, `Messw10`, `Messw11`, `Messw12`, `Messw13`, `Messw14`, `Messw15`, `Messw16`, `Messw17`, `Messw18`, `Messw19`, `Messw20`, `Messw21`, `Messw22`, `Messw23`, `Messw24`, `Messw25`, `Messw26`, `Messw27`, `Messw28`, `Messw29`, `Messw30`, `Messw31`, `Messw32`, `Messw33`, `Messw34`, `Messw35`, `Messw36`, `Messw37`, `Messw38`, `Messw39`, `Messw40`, `Messw41`, `Messw42`, `Messw43`, `Messw44`, `Messw45`, `Messw46`, `Messw47`, `Messw48`, `Messw49`, `Messw50`, `Messw51`, `Messw52`, `Messw53`, `Messw54`, `Messw55`, `Messw56`, `Messw57`, `Messw58`, `Messw59`, `Messw60`) VALUES (@AnlID, @GUID, @BerichtNr, @Belegart, @Datum, @MitarbeiterNr, @KurzBemerkung, @Bemerkung, @Messw01, @Messw02, @Messw03, @Messw04, @Messw05, @Messw06, @Messw07, @Messw08, @Messw09, @Messw10, @Messw11, @Messw12, @Messw13, @Messw14, @Messw15, @Messw16, @Messw17, @Messw18, @Messw19, @Messw20, @Messw21, @Messw22, @Messw23, @Messw24, @Messw25, @Messw26, @Messw27, @Messw28, @Messw29, @Messw30, @Messw31, @Messw32, @Messw33, @Messw34, @Messw35, @Messw36, @Messw37, @Messw38, @Messw39, @Messw40, @Messw41, @Messw42, @Messw43, @Messw44, @Messw45, @Messw46, @Messw47, @Messw48, @Messw49, @Messw50, @Messw51, @Messw52, @Messw53, @Messw54, @Messw55, @Messw56, @Messw57, @Messw58, @Messw59, @Messw60)"

                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                            cmd.Parameters.AddWithValue("@AnlID", AnlID)
                            ' Passed through c_left with 36, as on the Access path, so both
                            ' dialects store the same GUID text.
                            cmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                            cmd.Parameters.AddWithValue("@BerichtNr", BerichtNr)
                            cmd.Parameters.AddWithValue("@Belegart", c_left(Belegart, 50))
                            ' The statement expects @Datum. It is filled by cmdPars_AddDate, which
                            ' is given the name Datum and the date value.
                            cmdPars_AddDate(cmd, NameOf(Datum), Datum)
                            cmd.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                            cmd.Parameters.AddWithValue("@KurzBemerkung", c_left(KurzBemerkung, 40))
                            ' Like the Access path, Bemerkung goes in without c_left.
                            cmd.Parameters.AddWithValue("@Bemerkung", Bemerkung)
                            cmd.Parameters.AddWithValue("@Messw01", c_left(Messw01, 50))
                            cmd.Parameters.AddWithValue("@Messw02", c_left(Messw02, 50))
                            cmd.Parameters.AddWithValue("@Messw03", c_left(Messw03, 50))
                            cmd.Parameters.AddWithValue("@Messw04", c_left(Messw04, 50))
                            cmd.Parameters.AddWithValue("@Messw05", c_left(Messw05, 50))
                            cmd.Parameters.AddWithValue("@Messw06", c_left(Messw06, 50))
                            cmd.Parameters.AddWithValue("@Messw07", c_left(Messw07, 50))
                            cmd.Parameters.AddWithValue("@Messw08", c_left(Messw08, 50))
                            cmd.Parameters.AddWithValue("@Messw09", c_left(Messw09, 50))
                            cmd.Parameters.AddWithValue("@Messw10", c_left(Messw10, 50))
                            cmd.Parameters.AddWithValue("@Messw11", c_left(Messw11, 50))
                            cmd.Parameters.AddWithValue("@Messw12", c_left(Messw12, 50))
                            cmd.Parameters.AddWithValue("@Messw13", c_left(Messw13, 50))
                            cmd.Parameters.AddWithValue("@Messw14", c_left(Messw14, 50))
                            cmd.Parameters.AddWithValue("@Messw15", c_left(Messw15, 50))
                            cmd.Parameters.AddWithValue("@Messw16", c_left(Messw16, 50))
                            cmd.Parameters.AddWithValue("@Messw17", c_left(Messw17, 50))
                            cmd.Parameters.AddWithValue("@Messw18", c_left(Messw18, 50))
                            cmd.Parameters.AddWithValue("@Messw19", c_left(Messw19, 50))
                            cmd.Parameters.AddWithValue("@Messw20", c_left(Messw20, 50))
                            cmd.Parameters.AddWithValue("@Messw21", c_left(Messw21, 50))
                            cmd.Parameters.AddWithValue("@Messw22", c_left(Messw22, 50))
                            cmd.Parameters.AddWithValue("@Messw23", c_left(Messw23, 50))
                            cmd.Parameters.AddWithValue("@Messw24", c_left(Messw24, 50))
                            cmd.Parameters.AddWithValue("@Messw25", c_left(Messw25, 50))
                            cmd.Parameters.AddWithValue("@Messw26", c_left(Messw26, 50))
                            cmd.Parameters.AddWithValue("@Messw27", c_left(Messw27, 50))
                            cmd.Parameters.AddWithValue("@Messw28", c_left(Messw28, 50))
                            cmd.Parameters.AddWithValue("@Messw29", c_left(Messw29, 50))
                            cmd.Parameters.AddWithValue("@Messw30", c_left(Messw30, 50))
                            cmd.Parameters.AddWithValue("@Messw31", c_left(Messw31, 50))
                            cmd.Parameters.AddWithValue("@Messw32", c_left(Messw32, 50))
                            cmd.Parameters.AddWithValue("@Messw33", c_left(Messw33, 50))
                            cmd.Parameters.AddWithValue("@Messw34", c_left(Messw34, 50))
                            cmd.Parameters.AddWithValue("@Messw35", c_left(Messw35, 50))
                            cmd.Parameters.AddWithValue("@Messw36", c_left(Messw36, 50))
                            cmd.Parameters.AddWithValue("@Messw37", c_left(Messw37, 50))
                            cmd.Parameters.AddWithValue("@Messw38", c_left(Messw38, 50))
                            cmd.Parameters.AddWithValue("@Messw39", c_left(Messw39, 50))
                            cmd.Parameters.AddWithValue("@Messw40", c_left(Messw40, 50))
                            cmd.Parameters.AddWithValue("@Messw41", c_left(Messw41, 50))
                            cmd.Parameters.AddWithValue("@Messw42", c_left(Messw42, 50))
                            cmd.Parameters.AddWithValue("@Messw43", c_left(Messw43, 50))
                            cmd.Parameters.AddWithValue("@Messw44", c_left(Messw44, 50))
                            cmd.Parameters.AddWithValue("@Messw45", c_left(Messw45, 50))
                            cmd.Parameters.AddWithValue("@Messw46", c_left(Messw46, 50))
                            cmd.Parameters.AddWithValue("@Messw47", c_left(Messw47, 50))
                            cmd.Parameters.AddWithValue("@Messw48", c_left(Messw48, 50))
                            cmd.Parameters.AddWithValue("@Messw49", c_left(Messw49, 50))
                            cmd.Parameters.AddWithValue("@Messw50", c_left(Messw50, 50))
                            cmd.Parameters.AddWithValue("@Messw51", c_left(Messw51, 50))
                            cmd.Parameters.AddWithValue("@Messw52", c_left(Messw52, 50))
                            cmd.Parameters.AddWithValue("@Messw53", c_left(Messw53, 50))
                            cmd.Parameters.AddWithValue("@Messw54", c_left(Messw54, 50))
                            cmd.Parameters.AddWithValue("@Messw55", c_left(Messw55, 50))
                            cmd.Parameters.AddWithValue("@Messw56", c_left(Messw56, 50))
                            cmd.Parameters.AddWithValue("@Messw57", c_left(Messw57, 50))
                            cmd.Parameters.AddWithValue("@Messw58", c_left(Messw58, 50))
                            cmd.Parameters.AddWithValue("@Messw59", c_left(Messw59, 50))
                            cmd.Parameters.AddWithValue("@Messw60", c_left(Messw60, 50))
                            Try
                                conn.Open()
                                ' The INSERT runs through ExecuteScalar. The returned value is not
                                ' used, so no id of the new row is picked up.
                                cmd.ExecuteScalar()
                                conn.Close()
                                Ret = True
                            Catch ex As Exception
                                ' Same closed-state check as in InsertAccess before the error is
                                ' reported.
                                If conn.State <> 0 Then conn.Close()
                                Call msgError(ex)
                            End Try
                        End Using
                    End If
                End Using

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return Ret
    End Function

    ''' <summary>
    ''' Writes every property except MessID back to the rows whose GUID equals the current GUID
    ''' property. Returns True when the statement ran without an exception. The number of rows
    ''' changed is not checked, so a GUID that matches no row also returns True.
    ''' </summary>
    Public Function Update() As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.Update "
        Dim Ret As Boolean = False

        Try
            ' Dispatches to UpdateMySQL or UpdateAccess by the active dialect.
            If dbAdressen.IsMySQL Then
                Ret = UpdateMySQL()
            Else
                Ret = UpdateAccess()
            End If
        Catch ex As Exception
            Call msgError(ex)
        End Try

        ' False when the chosen twin reported an error or had no connection.
        Return Ret
    End Function

    ''' <summary>
    ''' Binds 69 positional values: the 68 SET values in the same order as InsertAccess, then the
    ''' WHERE key last. Reordering any Add call shifts every later value into the wrong column.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.Update "
        Dim Ret As Boolean = False

        Try


            ' The connection is disposed by Using. A Nothing connection leaves Ret False without
            ' running the update.
            Using conn = dbAdressen.getConnOleDB

                    If Not IsNothing(conn) Then

                        ' GUID is both set and used as the key. A row is written back under the
                        ' same GUID it was found by, so this statement cannot move a row to
                        ' another key.
                        Dim sql As String = "UPDATE " & TableName & " SET " & _
 " [AnlID] = ?, [GUID] = ?, [BerichtNr] = ?, [Belegart] = ?, [Datum] = ?, [MitarbeiterNr] = ?, [KurzBemerkung] = ?, [Bemerkung] = ?, [Messw01] = ?, [Messw02] = ?, [Messw03] = ?, [Messw04] = ?, [Messw05] = ?, [Messw06] = ?, [Messw07] = ?, [Messw08] = ?, [Messw09] = ?, [Messw10] = ?, [Messw11] = ?, [Messw12] = ?, [Messw13] = ?, [Messw14] = ?, [Messw15] = ?, [Messw16] = ?, [Messw17] = ?, [Messw18] = ?, [Messw19] = ?, [Messw20] = ?, [Messw21] = ?, [Messw22] = ?, [Messw23] = ?, [Messw24] = ?, [Messw25] = ?, [Messw26] = ?, [Messw27] = ?, [Messw28] = ?, [Messw29] = ?, [Messw30] = ?, [Messw31] = ?, [Messw32] = ?, [Messw33] = ?, [Messw34] = ?, [Messw35] = ?, [Messw36] = ?, [Messw37] = ?, [Messw38] = ?, [Messw39] = ?, [Messw40] = ?, [Messw41] = ?, [Messw42] = ?, [Messw43] = ?, [Messw44] = ?, [Messw45] = ?, [Messw46] = ?, [Messw47] = ?, [Messw48] = ?, [Messw49] = ?, [Messw50] = ?, [Messw51] = ?, [Messw52] = ?, [Messw53] = ?, [Messw54] = ?, [Messw55] = ?, [Messw56] = ?, [Messw57] = ?, [Messw58] = ?, [Messw59] = ?, [Messw60] = ? " & _
 " WHERE GUID = ?"

                        ' The command is built with its 69 parameters before the connection opens.
                        Using cmd As New OleDb.OleDbCommand(sql, conn)
                            cmd.Parameters.Add("@AnlID", OleDb.OleDbType.Integer).Value = AnlID
                            ' This value feeds [GUID] = ?, the second placeholder in the SET list.
                            cmd.Parameters.Add("@GUID", OleDb.OleDbType.VarChar).Value = c_left(GUID, 36)
                            cmd.Parameters.Add("@BerichtNr", OleDb.OleDbType.Integer).Value = BerichtNr
                            cmd.Parameters.Add("@Belegart", OleDb.OleDbType.VarChar).Value = c_left(Belegart, 50)
                            ' Fifth again, matching [Datum] = ? in the SET list. The helper's
                            ' parameter must take this position for the positional binding to line
                            ' up.
                            cmdPars_AddDate(cmd, NameOf(Datum), Datum)
                            cmd.Parameters.Add("@MitarbeiterNr", OleDb.OleDbType.Integer).Value = MitarbeiterNr
                            cmd.Parameters.Add("@KurzBemerkung", OleDb.OleDbType.VarChar).Value = c_left(KurzBemerkung, 40)
                            cmd.Parameters.Add("@Bemerkung", OleDb.OleDbType.VarChar).Value = Bemerkung
                            cmd.Parameters.Add("@Messw01", OleDb.OleDbType.VarChar).Value = c_left(Messw01, 50)
                            cmd.Parameters.Add("@Messw02", OleDb.OleDbType.VarChar).Value = c_left(Messw02, 50)
                            cmd.Parameters.Add("@Messw03", OleDb.OleDbType.VarChar).Value = c_left(Messw03, 50)
                            cmd.Parameters.Add("@Messw04", OleDb.OleDbType.VarChar).Value = c_left(Messw04, 50)
                            cmd.Parameters.Add("@Messw05", OleDb.OleDbType.VarChar).Value = c_left(Messw05, 50)
                            cmd.Parameters.Add("@Messw06", OleDb.OleDbType.VarChar).Value = c_left(Messw06, 50)
                            cmd.Parameters.Add("@Messw07", OleDb.OleDbType.VarChar).Value = c_left(Messw07, 50)
                            cmd.Parameters.Add("@Messw08", OleDb.OleDbType.VarChar).Value = c_left(Messw08, 50)
                            cmd.Parameters.Add("@Messw09", OleDb.OleDbType.VarChar).Value = c_left(Messw09, 50)
                            cmd.Parameters.Add("@Messw10", OleDb.OleDbType.VarChar).Value = c_left(Messw10, 50)
                            cmd.Parameters.Add("@Messw11", OleDb.OleDbType.VarChar).Value = c_left(Messw11, 50)
                            cmd.Parameters.Add("@Messw12", OleDb.OleDbType.VarChar).Value = c_left(Messw12, 50)
                            cmd.Parameters.Add("@Messw13", OleDb.OleDbType.VarChar).Value = c_left(Messw13, 50)
                            cmd.Parameters.Add("@Messw14", OleDb.OleDbType.VarChar).Value = c_left(Messw14, 50)
                            cmd.Parameters.Add("@Messw15", OleDb.OleDbType.VarChar).Value = c_left(Messw15, 50)
                            cmd.Parameters.Add("@Messw16", OleDb.OleDbType.VarChar).Value = c_left(Messw16, 50)
                            cmd.Parameters.Add("@Messw17", OleDb.OleDbType.VarChar).Value = c_left(Messw17, 50)
                            cmd.Parameters.Add("@Messw18", OleDb.OleDbType.VarChar).Value = c_left(Messw18, 50)
                            cmd.Parameters.Add("@Messw19", OleDb.OleDbType.VarChar).Value = c_left(Messw19, 50)
                            cmd.Parameters.Add("@Messw20", OleDb.OleDbType.VarChar).Value = c_left(Messw20, 50)
                            cmd.Parameters.Add("@Messw21", OleDb.OleDbType.VarChar).Value = c_left(Messw21, 50)
                            cmd.Parameters.Add("@Messw22", OleDb.OleDbType.VarChar).Value = c_left(Messw22, 50)
                            cmd.Parameters.Add("@Messw23", OleDb.OleDbType.VarChar).Value = c_left(Messw23, 50)
                            cmd.Parameters.Add("@Messw24", OleDb.OleDbType.VarChar).Value = c_left(Messw24, 50)
                            cmd.Parameters.Add("@Messw25", OleDb.OleDbType.VarChar).Value = c_left(Messw25, 50)
                            cmd.Parameters.Add("@Messw26", OleDb.OleDbType.VarChar).Value = c_left(Messw26, 50)
                            cmd.Parameters.Add("@Messw27", OleDb.OleDbType.VarChar).Value = c_left(Messw27, 50)
                            cmd.Parameters.Add("@Messw28", OleDb.OleDbType.VarChar).Value = c_left(Messw28, 50)
                            cmd.Parameters.Add("@Messw29", OleDb.OleDbType.VarChar).Value = c_left(Messw29, 50)
                            cmd.Parameters.Add("@Messw30", OleDb.OleDbType.VarChar).Value = c_left(Messw30, 50)
                            cmd.Parameters.Add("@Messw31", OleDb.OleDbType.VarChar).Value = c_left(Messw31, 50)
                            cmd.Parameters.Add("@Messw32", OleDb.OleDbType.VarChar).Value = c_left(Messw32, 50)
                            cmd.Parameters.Add("@Messw33", OleDb.OleDbType.VarChar).Value = c_left(Messw33, 50)
                            cmd.Parameters.Add("@Messw34", OleDb.OleDbType.VarChar).Value = c_left(Messw34, 50)
                            cmd.Parameters.Add("@Messw35", OleDb.OleDbType.VarChar).Value = c_left(Messw35, 50)
                            cmd.Parameters.Add("@Messw36", OleDb.OleDbType.VarChar).Value = c_left(Messw36, 50)
                            cmd.Parameters.Add("@Messw37", OleDb.OleDbType.VarChar).Value = c_left(Messw37, 50)
                            cmd.Parameters.Add("@Messw38", OleDb.OleDbType.VarChar).Value = c_left(Messw38, 50)
                            cmd.Parameters.Add("@Messw39", OleDb.OleDbType.VarChar).Value = c_left(Messw39, 50)
                            cmd.Parameters.Add("@Messw40", OleDb.OleDbType.VarChar).Value = c_left(Messw40, 50)
                            cmd.Parameters.Add("@Messw41", OleDb.OleDbType.VarChar).Value = c_left(Messw41, 50)
                            cmd.Parameters.Add("@Messw42", OleDb.OleDbType.VarChar).Value = c_left(Messw42, 50)
                            cmd.Parameters.Add("@Messw43", OleDb.OleDbType.VarChar).Value = c_left(Messw43, 50)
                            cmd.Parameters.Add("@Messw44", OleDb.OleDbType.VarChar).Value = c_left(Messw44, 50)
                            cmd.Parameters.Add("@Messw45", OleDb.OleDbType.VarChar).Value = c_left(Messw45, 50)
                            cmd.Parameters.Add("@Messw46", OleDb.OleDbType.VarChar).Value = c_left(Messw46, 50)
                            cmd.Parameters.Add("@Messw47", OleDb.OleDbType.VarChar).Value = c_left(Messw47, 50)
                            cmd.Parameters.Add("@Messw48", OleDb.OleDbType.VarChar).Value = c_left(Messw48, 50)
                            cmd.Parameters.Add("@Messw49", OleDb.OleDbType.VarChar).Value = c_left(Messw49, 50)
                            cmd.Parameters.Add("@Messw50", OleDb.OleDbType.VarChar).Value = c_left(Messw50, 50)
                            cmd.Parameters.Add("@Messw51", OleDb.OleDbType.VarChar).Value = c_left(Messw51, 50)
                            cmd.Parameters.Add("@Messw52", OleDb.OleDbType.VarChar).Value = c_left(Messw52, 50)
                            cmd.Parameters.Add("@Messw53", OleDb.OleDbType.VarChar).Value = c_left(Messw53, 50)
                            cmd.Parameters.Add("@Messw54", OleDb.OleDbType.VarChar).Value = c_left(Messw54, 50)
                            cmd.Parameters.Add("@Messw55", OleDb.OleDbType.VarChar).Value = c_left(Messw55, 50)
                            cmd.Parameters.Add("@Messw56", OleDb.OleDbType.VarChar).Value = c_left(Messw56, 50)
                            cmd.Parameters.Add("@Messw57", OleDb.OleDbType.VarChar).Value = c_left(Messw57, 50)
                            cmd.Parameters.Add("@Messw58", OleDb.OleDbType.VarChar).Value = c_left(Messw58, 50)
                            cmd.Parameters.Add("@Messw59", OleDb.OleDbType.VarChar).Value = c_left(Messw59, 50)
                            cmd.Parameters.Add("@Messw60", OleDb.OleDbType.VarChar).Value = c_left(Messw60, 50)
                            ' Must stay the last Add, because its ? is the last one in the
                            ' statement. Unlike @GUID above, it is the property itself, without
                            ' c_left.
                            cmd.Parameters.Add("@WhereGUID", OleDb.OleDbType.VarChar).Value = GUID
                            Try
                                conn.Open()
                                ' ExecuteScalar runs the UPDATE. Its result is discarded, and rows
                                ' affected are not examined.
                                cmd.ExecuteScalar()
                                conn.Close()
                                ' Set only when the statement and Close succeed. A statement that
                                ' matched no row still reaches this line.
                                Ret = True
                            Catch ex As Exception
                                ' Closes only a connection that reached a non-Closed state, then
                                ' reports the error.
                                If conn.State <> 0 Then conn.Close()
                                Call msgError(ex)
                            End Try
                        End Using
                    End If
                End Using

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return Ret
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.Update "
        Dim Ret As Boolean = False

        Try


            ' Disposed by Using. A Nothing connection means no update runs and Ret stays False.
            Using conn = dbAdressen.getConnMySQL

                    If Not IsNothing(conn) Then

                        ' Every column appears as `name`=@name, so each placeholder needs a
                        ' parameter of exactly that name below. The WHERE clause uses the extra
                        ' name @WhereGUID.
                        Dim sql As String = "UPDATE " & TableName & " SET " & _
 " `AnlID`=@AnlID, `GUID`=@GUID, `BerichtNr`=@BerichtNr, `Belegart`=@Belegart, `Datum`=@Datum, `MitarbeiterNr`=@MitarbeiterNr, `KurzBemerkung`=@KurzBemerkung, `Bemerkung`=@Bemerkung, `Messw01`=@Messw01, `Messw02`=@Messw02, `Messw03`=@Messw03, `Messw04`=@Messw04, `Messw05`=@Messw05, `Messw06`=@Messw06, `Messw07`=@Messw07, `Messw08`=@Messw08, `Messw09`=@Messw09, `Messw10`=@Messw10, `Messw11`=@Messw11, `Messw12`=@Messw12, `Messw13`=@Messw13, `Messw14`=@Messw14, `Messw15`=@Messw15, `Messw16`=@Messw16, `Messw17`=@Messw17, `Messw18`=@Messw18, `Messw19`=@Messw19, `Messw20`=@Messw20, `Messw21`=@Messw21, `Messw22`=@Messw22, `Messw23`=@Messw23, `Messw24`=@Messw24, `Messw25`=@Messw25, `Messw26`=@Messw26, `Messw27`=@Messw27, `Messw28`=@Messw28, `Messw29`=@Messw29, `Messw30`=@Messw30, `Messw31`=@Messw31, `Messw32`=@Messw32, `Messw33`=@Messw33, `Messw34`=@Messw34, `Messw35`=@Messw35, `Messw36`=@Messw36, `Messw37`=@Messw37, `Messw38`=@Messw38, `Messw39`=@Messw39, `Messw40`=@Messw40, `Messw41`=@Messw41, `Messw42`=@Messw42, `Messw43`=@Messw43, `Messw44`=@Messw44, `Messw45`=@Messw45, `Messw46`=@Messw46, `Messw47`=@Messw47, `Messw48`=@Messw48, `Messw49`=@Messw49, `Messw50`=@Messw50, `Messw51`=@Messw51, `Messw52`=@Messw52, `Messw53`=@Messw53, `Messw54`=@Messw54, `Messw55`=@Messw55, `Messw56`=@Messw56, `Messw57`=@Messw57, `Messw58`=@Messw58, `Messw59`=@Messw59, `Messw60`=@Messw60 " & _
 " WHERE GUID = @WhereGUID"

                        Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                            cmd.Parameters.AddWithValue("@AnlID", AnlID)
                            ' c_left with 36 applies to the SET value only. The key on the WHERE
                            ' side is added separately at the end.
                            cmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
                            cmd.Parameters.AddWithValue("@BerichtNr", BerichtNr)
                            cmd.Parameters.AddWithValue("@Belegart", c_left(Belegart, 50))
                            ' Supplies @Datum through cmdPars_AddDate, as on the Insert path.
                            cmdPars_AddDate(cmd, NameOf(Datum), Datum)
                            cmd.Parameters.AddWithValue("@MitarbeiterNr", MitarbeiterNr)
                            cmd.Parameters.AddWithValue("@KurzBemerkung", c_left(KurzBemerkung, 40))
                            cmd.Parameters.AddWithValue("@Bemerkung", Bemerkung)
                            cmd.Parameters.AddWithValue("@Messw01", c_left(Messw01, 50))
                            cmd.Parameters.AddWithValue("@Messw02", c_left(Messw02, 50))
                            cmd.Parameters.AddWithValue("@Messw03", c_left(Messw03, 50))
                            cmd.Parameters.AddWithValue("@Messw04", c_left(Messw04, 50))
                            cmd.Parameters.AddWithValue("@Messw05", c_left(Messw05, 50))
                            cmd.Parameters.AddWithValue("@Messw06", c_left(Messw06, 50))
                            cmd.Parameters.AddWithValue("@Messw07", c_left(Messw07, 50))
                            cmd.Parameters.AddWithValue("@Messw08", c_left(Messw08, 50))
                            cmd.Parameters.AddWithValue("@Messw09", c_left(Messw09, 50))
                            cmd.Parameters.AddWithValue("@Messw10", c_left(Messw10, 50))
                            cmd.Parameters.AddWithValue("@Messw11", c_left(Messw11, 50))
                            cmd.Parameters.AddWithValue("@Messw12", c_left(Messw12, 50))
                            cmd.Parameters.AddWithValue("@Messw13", c_left(Messw13, 50))
                            cmd.Parameters.AddWithValue("@Messw14", c_left(Messw14, 50))
                            cmd.Parameters.AddWithValue("@Messw15", c_left(Messw15, 50))
                            cmd.Parameters.AddWithValue("@Messw16", c_left(Messw16, 50))
                            cmd.Parameters.AddWithValue("@Messw17", c_left(Messw17, 50))
                            cmd.Parameters.AddWithValue("@Messw18", c_left(Messw18, 50))
                            cmd.Parameters.AddWithValue("@Messw19", c_left(Messw19, 50))
                            cmd.Parameters.AddWithValue("@Messw20", c_left(Messw20, 50))
                            cmd.Parameters.AddWithValue("@Messw21", c_left(Messw21, 50))
                            cmd.Parameters.AddWithValue("@Messw22", c_left(Messw22, 50))
                            cmd.Parameters.AddWithValue("@Messw23", c_left(Messw23, 50))
                            cmd.Parameters.AddWithValue("@Messw24", c_left(Messw24, 50))
                            cmd.Parameters.AddWithValue("@Messw25", c_left(Messw25, 50))
                            cmd.Parameters.AddWithValue("@Messw26", c_left(Messw26, 50))
                            cmd.Parameters.AddWithValue("@Messw27", c_left(Messw27, 50))
                            cmd.Parameters.AddWithValue("@Messw28", c_left(Messw28, 50))
                            cmd.Parameters.AddWithValue("@Messw29", c_left(Messw29, 50))
                            cmd.Parameters.AddWithValue("@Messw30", c_left(Messw30, 50))
                            cmd.Parameters.AddWithValue("@Messw31", c_left(Messw31, 50))
                            cmd.Parameters.AddWithValue("@Messw32", c_left(Messw32, 50))
                            cmd.Parameters.AddWithValue("@Messw33", c_left(Messw33, 50))
                            cmd.Parameters.AddWithValue("@Messw34", c_left(Messw34, 50))
                            cmd.Parameters.AddWithValue("@Messw35", c_left(Messw35, 50))
                            cmd.Parameters.AddWithValue("@Messw36", c_left(Messw36, 50))
                            cmd.Parameters.AddWithValue("@Messw37", c_left(Messw37, 50))
                            cmd.Parameters.AddWithValue("@Messw38", c_left(Messw38, 50))
                            cmd.Parameters.AddWithValue("@Messw39", c_left(Messw39, 50))
                            cmd.Parameters.AddWithValue("@Messw40", c_left(Messw40, 50))
                            cmd.Parameters.AddWithValue("@Messw41", c_left(Messw41, 50))
                            cmd.Parameters.AddWithValue("@Messw42", c_left(Messw42, 50))
                            cmd.Parameters.AddWithValue("@Messw43", c_left(Messw43, 50))
                            cmd.Parameters.AddWithValue("@Messw44", c_left(Messw44, 50))
                            cmd.Parameters.AddWithValue("@Messw45", c_left(Messw45, 50))
                            cmd.Parameters.AddWithValue("@Messw46", c_left(Messw46, 50))
                            cmd.Parameters.AddWithValue("@Messw47", c_left(Messw47, 50))
                            cmd.Parameters.AddWithValue("@Messw48", c_left(Messw48, 50))
                            cmd.Parameters.AddWithValue("@Messw49", c_left(Messw49, 50))
                            cmd.Parameters.AddWithValue("@Messw50", c_left(Messw50, 50))
                            cmd.Parameters.AddWithValue("@Messw51", c_left(Messw51, 50))
                            cmd.Parameters.AddWithValue("@Messw52", c_left(Messw52, 50))
                            cmd.Parameters.AddWithValue("@Messw53", c_left(Messw53, 50))
                            cmd.Parameters.AddWithValue("@Messw54", c_left(Messw54, 50))
                            cmd.Parameters.AddWithValue("@Messw55", c_left(Messw55, 50))
                            cmd.Parameters.AddWithValue("@Messw56", c_left(Messw56, 50))
                            cmd.Parameters.AddWithValue("@Messw57", c_left(Messw57, 50))
                            cmd.Parameters.AddWithValue("@Messw58", c_left(Messw58, 50))
                            cmd.Parameters.AddWithValue("@Messw59", c_left(Messw59, 50))
                            cmd.Parameters.AddWithValue("@Messw60", c_left(Messw60, 50))
                            ' The key used to find the row. Named binding means its position in
                            ' the list does not matter here.
                            cmd.Parameters.AddWithValue("@WhereGUID", GUID)
                            Try
                                conn.Open()
                                ' The UPDATE runs through ExecuteScalar, and success is judged
                                ' only by the absence of an exception.
                                cmd.ExecuteScalar()
                                conn.Close()
                                Ret = True
                            Catch ex As Exception
                                ' Same closed-state check as the other write methods.
                                If conn.State <> 0 Then conn.Close()
                                Call msgError(ex)
                            End Try
                        End Using
                    End If
                End Using

        Catch ex As Exception
            Call msgError(ex)
        End Try

        Return Ret
    End Function

    ''' <summary>
    ''' Deletes every row matching sFilter, which is inserted after WHERE as given. Unlike
    ''' ReadByFilter, it does not turn * into %, so patterns must be written for the target dialect.
    ''' Returns True when the statement ran without an exception, whether or not any row was
    ''' removed.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.DeleteByFilter "
        Dim Ret As Boolean = False

        Try
            ' Chooses DeleteByFilterMySQL or DeleteByFilterAccess by the active dialect.
            If dbAdressen.IsMySQL Then
                Ret = DeleteByFilterMySQL(sFilter)
            Else
                Ret = DeleteByFilterAccess(sFilter)
            End If
        Catch ex As Exception
            Call msgError(ex)
        End Try

        ' False if the chosen twin caught an error or found no connection.
        Return Ret
    End Function

    ''' <summary>
    ''' Builds a DELETE with the filter appended and runs it over OleDb.
    ''' </summary>
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.DeleteByFilterMySQL "
        Dim Ret As Boolean = False

        Try

            ' Disposed by Using. If the connection is Nothing, nothing is deleted and the result
            ' is False.
            Using conn = dbAdressen.getConnOleDB

                If Not IsNothing(conn) Then

                    ' WHERE is always written, so an empty sFilter produces "Delete from
                    ' AnlagenMesswerte where ", which the database rejects. The error goes to
                    ' msgError, the method returns False and no row is removed.
                    Dim sql As String = "Delete from " & TableName & " where " & sFilter

                    Using cmd As New OleDb.OleDbCommand(sql, conn)
                        Try
                            conn.Open()
                            ' ExecuteScalar runs the DELETE. The count of removed rows is not
                            ' read.
                            cmd.ExecuteScalar()
                            conn.Close()
                            Ret = True
                        Catch ex As Exception
                            ' Closes the connection only if it left the Closed state before the
                            ' failure, then reports the error.
                            If conn.State <> 0 Then conn.Close()
                              Call msgError(ex)
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            ' Catches failures while getting the connection or building the command. Ret stays
            ' False.
            Call msgError(ex)
        End Try

        Return Ret

    End Function

    ''' <summary>
    ''' MySQL twin of DeleteByFilterAccess, following the same steps. The filter must be MySQL
    ''' syntax, and an empty filter fails the same way.
    ''' </summary>
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim ModulName As String = "Function Tab_AnlagenMesswerte_Base.DeleteByFilterAccess "
        Dim Ret As Boolean = False

        Try

            Using conn = dbAdressen.getConnMySQL

                If Not IsNothing(conn) Then

                    ' Same shape as the OleDb statement, with the filter appended after where and
                    ' no wildcard conversion.
                    Dim sql As String = "Delete  from " & TableName & " where " & sFilter

                    Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, conn)
                        Try
                            conn.Open()
                            ' Any exception from Open or the DELETE leaves Ret False.
                            cmd.ExecuteScalar()
                            conn.Close()
                            Ret = True
                        Catch ex As Exception
                            ' Same closed-state check before the error is reported.
                            If conn.State <> 0 Then conn.Close()
                              Call msgError(ex)
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            ' Reports connection or command creation failures. The method then returns False.
            Call msgError(ex)
        End Try

        Return Ret

    End Function

    ''' <summary>
    ''' Escapes a value for use inside a single-quoted SQL literal in the current dialect. It is
    ''' used only for the GUID filter in the constructor and in Read. Quotes are doubled in both
    ''' dialects, so ab'c becomes ab''c. On MySQL, where backslash is an escape character inside
    ''' string literals by default, backslashes are also doubled, so a\b is sent as a\\b and matched
    ''' as a\b.
    ''' </summary>
    Private Function SqlText(ByVal sValue As String) As String
        If dbAdressen.IsMySQL Then sValue = Replace(sValue, "\", "\\")
        Return Replace(sValue, "'", "''")
    End Function

End Class
