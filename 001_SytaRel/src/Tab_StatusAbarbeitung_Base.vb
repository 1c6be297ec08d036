' Loads, inserts, updates and deletes rows of the StatusAbarbeitung table through one object whose
' properties mirror the row's columns. It works against either an Access database over OleDb or
' MySQL, and checks dbProjekt.IsMySQL on each call to choose. Each public operation hands off to a
' matching private branch per database, which builds the SQL, gets a connection from dbProjekt,
' runs the statement and disposes the connection again. Reads copy the first returned row into the
' properties and report the outcome through NoMatch. Writes take the current property values, with
' Status as the key for Update. Exceptions are caught at each layer, passed to msgError and turned
' into a False result.
Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
''' <summary>
''' Class to access Table "StatusAbarbeitung"
''' </summary>
Public MustInherit Class Tab_StatusAbarbeitung_Base

    ''' <summary>
    ''' Group name that both constructors pass to DB_Check_Init. Property initializers run before
    ''' the constructor body, so it already holds "Projekt" at that point.
    ''' </summary>
    Public Property DBGrp As String = "Projekt"
    ''' <summary>
    ''' Table name for every statement the class builds. It is concatenated into the SQL text, so
    ''' changing it on an instance sends reads, writes and deletes to another table with the same
    ''' columns.
    ''' </summary>
    Public Property TableName As String = "StatusAbarbeitung"
    ''' <summary>
    ''' Outcome of the last read. Each read branch sets it True before querying and back to False
    ''' only after copying a row, so it stays True when no connection is available or the query
    ''' fails. The parameterless constructor does no read and leaves it False.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False

    ''' <summary>
    ''' Key of the row, and Update uses it in its WHERE clause. After a read with no hit, it still
    ''' holds the requested key while the other properties keep their earlier values, because
    ''' nothing clears them.
    ''' </summary>
    Public Property Status As String = ""
    Public Property Beschreibung As String = ""
    Public Property KzAuthFirma As Boolean = False
    Public Property KzAuthMitarbeiter As Boolean = False
    Public Property IconIsFile As Boolean = False
    Public Property IconName As String = ""
    ''' <summary>
    ''' Typed as Object: reads fill it from col_Str, while the Access writes send a string as
    ''' LongVarChar and any other value as LongVarBinary.
    ''' </summary>
    Public Property IconFileBase64 As Object
    Public Property MasterStatus As String = ""

    ''' <summary>
    ''' Only prepares the database group and reads no row, so all properties keep their defaults.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)
    End Sub

    ''' <summary>
    ''' Sets Status first, then reads that exact key. Callers test NoMatch to learn whether the row
    ''' exists.
    ''' </summary>
    Public Sub New(ByVal _Status As String)
        Dim Source As String = "Sub Tab_StatusAbarbeitung_Base.new "
        Try
            DB_Check_Init(DBGrp)
            Me.Status = _Status
            Dim sFilter As String = "Status = '" & SQL_Literal(Me.Status, dbProjekt) & "'"
            bExactKey = True
            ReadByFilter(sFilter, "")
            ' Resets the flag so that later outside calls to ReadByFilter turn * into % again.
            ' This line also runs after a failed read, because ReadByFilter catches its own
            ' exceptions.
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Does the same exact-key lookup as the key constructor, so an existing instance can be
    ''' reloaded. Returns True when a row with that Status was found.
    ''' </summary>
    Public Function Read(ByVal _Status As String) As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.Read "
        Try
            Me.Status = _Status
            Dim sFilter As String = "Status = '" & SQL_Literal(Me.Status, dbProjekt) & "'"
            bExactKey = True
            ReadByFilter(sFilter, "")
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' Public entry point for free WHERE text. sFilter and sOrderBy are pasted into the SQL as
    ''' given, so they must be valid for the active database. Example: ReadByFilter("Beschreibung
    ''' LIKE '*offen*'", "Status") runs SELECT * FROM StatusAbarbeitung WHERE Beschreibung LIKE
    ''' '%offen%' ORDER BY Status and loads the first row in that order.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.ReadByFilter " & sFilter
        Try
            ' IsMySQL is checked on each call rather than stored in the instance.
            If dbProjekt.IsMySQL Then
                ReadByFilterMySQL(sFilter, sOrderBy)
            Else
                ReadByFilterAccess(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not Me.NoMatch
    End Function

    Private Function ReadByFilterAccess(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before anything else, so a missing connection or a failing query both report no
            ' match.
            NoMatch = True
            Dim con_db As OleDbConnection = dbProjekt.getConnOleDB

            If Not IsNothing(con_db) Then
                ' The Using block disposes the connection from dbProjekt when it ends, so each
                ' call fetches a connection again.
                Using con_db

                    Dim strSQL As String = "SELECT * FROM " & Me.TableName
                    ' Len of an empty filter is 0, which converts to False. An empty filter
                    ' therefore reads the whole table without WHERE and keeps whichever row comes
                    ' first.
                    If Len(sFilter) Then
                        ' Every * becomes %, so Status LIKE 'A*' runs as Status LIKE 'A%'. This
                        ' applies to the whole text, including asterisks inside quoted values,
                        ' but not to the key of Read and New.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        strSQL &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        strSQL &= " ORDER BY " & sOrderBy
                    End If
                    Using com_db As New OleDbCommand(strSQL, con_db)
                        Try
                            con_db.Open()

                            Dim reader As OleDbDataReader = com_db.ExecuteReader
                            ' Only the first row is copied, because Exit While stops after it.
                            ' With several matches, sOrderBy decides which row is kept.
                            While reader.Read()
                                Me.Status = col_Str(reader, "Status", 0)
                                Me.Beschreibung = col_Str(reader, "Beschreibung", 0)
                                Me.KzAuthFirma = col_bool(reader, "KzAuthFirma")
                                Me.KzAuthMitarbeiter = col_bool(reader, "KzAuthMitarbeiter")
                                Me.IconIsFile = col_bool(reader, "IconIsFile")
                                Me.IconName = col_Str(reader, "IconName", 0)
                                Me.IconFileBase64 = col_Str(reader, "IconFileBase64", 0)
                                Me.MasterStatus = col_Str(reader, "MasterStatus", 0)
                                Me.NoMatch = False
                                Exit While
                            End While
                            ' Close is skipped when Open or the reader throws, but the enclosing
                            ' Using still disposes the connection.
                            con_db.Close()

                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not Me.NoMatch
    End Function

    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.Read "
        Try

            ' Follows the same flow as the Access branch, with the same * to % rule for the
            ' filter. Only the connection, command and reader types differ.
            NoMatch = True
            Dim con_db As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL

            If Not IsNothing(con_db) Then
                Using con_db

                    Dim strSQL As String = "SELECT * FROM " & Me.TableName
                    If Len(sFilter) Then
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        strSQL &= " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        strSQL &= " ORDER BY " & sOrderBy
                    End If
                    Using com_db As New MySqlCommand(strSQL, con_db)
                        Try
                            con_db.Open()

                            Dim reader As MySql.Data.MySqlClient.MySqlDataReader = com_db.ExecuteReader
                            ' Same first-row-only rule as in the Access branch.
                            While reader.Read()
                                Me.Status = col_Str(reader, "Status", 0)
                                Me.Beschreibung = col_Str(reader, "Beschreibung", 0)
                                Me.KzAuthFirma = col_bool(reader, "KzAuthFirma")
                                Me.KzAuthMitarbeiter = col_bool(reader, "KzAuthMitarbeiter")
                                Me.IconIsFile = col_bool(reader, "IconIsFile")
                                Me.IconName = col_Str(reader, "IconName", 0)
                                Me.IconFileBase64 = col_Str(reader, "IconFileBase64", 0)
                                Me.MasterStatus = col_Str(reader, "MasterStatus", 0)
                                Me.NoMatch = False
                                Exit While
                            End While
                            con_db.Close()

                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not Me.NoMatch
    End Function

    ''' <summary>
    ''' Writes a new row from the current properties. Returns True when the statement ran without an
    ''' exception; a rejected insert goes to msgError and gives False.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.Insert "
        Dim bRC As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRC = InsertMySQL()
            Else
                bRC = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    Private Function InsertAccess() As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.InsertAccess "
        Dim bRC As Boolean = False
        Try
            Dim con_db As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(con_db) Then
                Using con_db
                    ' OleDb placeholders are positional. The ? marks are filled in the order the
                    ' parameters are added below, and the @ names only label them, so reordering
                    ' either list swaps column values.
                    Dim strSQL As String = "INSERT INTO " & Me.TableName & " ([Status], [Beschreibung], [KzAuthFirma], [KzAuthMitarbeiter], [IconIsFile], [IconName], [IconFileBase64], [MasterStatus]) VALUES (?, ?, ?, ?, ?, ?, ?, ?)"
                    Using com_db As New OleDbCommand(strSQL, con_db)
                        ' Status, IconName and MasterStatus pass through c_left with 50.
                        ' Beschreibung is sent as LongVarChar without that call.
                        com_db.Parameters.Add("@Status", OleDbType.VarChar).Value = c_left(Me.Status, 50)
                        com_db.Parameters.Add("@Beschreibung", OleDbType.LongVarChar).Value = Me.Beschreibung
                        com_db.Parameters.Add("@KzAuthFirma", OleDbType.Boolean).Value = Me.KzAuthFirma
                        com_db.Parameters.Add("@KzAuthMitarbeiter", OleDbType.Boolean).Value = Me.KzAuthMitarbeiter
                        com_db.Parameters.Add("@IconIsFile", OleDbType.Boolean).Value = Me.IconIsFile
                        com_db.Parameters.Add("@IconName", OleDbType.VarChar).Value = c_left(Me.IconName, 50)
                        com_db.Parameters.Add("@IconFileBase64", If(TypeOf Me.IconFileBase64 Is String, OleDbType.LongVarChar, OleDbType.LongVarBinary)).Value = Me.IconFileBase64
                        com_db.Parameters.Add("@MasterStatus", OleDbType.VarChar).Value = c_left(Me.MasterStatus, 50)

                        Try
                            con_db.Open()
                            ' ExecuteScalar runs the INSERT and its result is ignored, so success
                            ' means only that no exception occurred.
                            com_db.ExecuteScalar()
                            con_db.Close()
                            bRC = True
                        Catch ex As Exception
                            ' The state check limits Close to the case where Open succeeded and
                            ' the command then failed.
                            If con_db.State <> ConnectionState.Closed Then
                                con_db.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    Private Function InsertMySQL() As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.InsertMySQL "
        Dim bRC As Boolean = False
        Try
            Dim con_db As MySqlConnection = dbProjekt.getConnMySQL
            If Not IsNothing(con_db) Then
                Using con_db
                    ' MySQL binds parameters by name, so the order of the AddWithValue calls does
                    ' not matter here. AddWithValue derives each parameter type from the .NET
                    ' value, including for IconFileBase64.
                    Dim strSQL As String = "INSERT INTO " & Me.TableName & " (`Status`, `Beschreibung`, `KzAuthFirma`, `KzAuthMitarbeiter`, `IconIsFile`, `IconName`, `IconFileBase64`, `MasterStatus`) VALUES (@Status, @Beschreibung, @KzAuthFirma, @KzAuthMitarbeiter, @IconIsFile, @IconName, @IconFileBase64, @MasterStatus)"
                    Using com_db As New MySqlCommand(strSQL, con_db)
                        com_db.Parameters.AddWithValue("@Status", c_left(Me.Status, 50))
                        com_db.Parameters.AddWithValue("@Beschreibung", Me.Beschreibung)
                        com_db.Parameters.AddWithValue("@KzAuthFirma", Me.KzAuthFirma)
                        com_db.Parameters.AddWithValue("@KzAuthMitarbeiter", Me.KzAuthMitarbeiter)
                        com_db.Parameters.AddWithValue("@IconIsFile", Me.IconIsFile)
                        com_db.Parameters.AddWithValue("@IconName", c_left(Me.IconName, 50))
                        com_db.Parameters.AddWithValue("@IconFileBase64", Me.IconFileBase64)
                        com_db.Parameters.AddWithValue("@MasterStatus", c_left(Me.MasterStatus, 50))
                        Try
                            con_db.Open()
                            com_db.ExecuteScalar()
                            con_db.Close()
                            bRC = True
                        Catch ex As Exception
                            If con_db.State <> ConnectionState.Closed Then
                                con_db.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    ''' <summary>
    ''' Overwrites every column except Status in the row whose Status equals the current property. A
    ''' Status that matches no row still returns True, because success only means the statement ran.
    ''' </summary>
    Public Function Update() As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.Update "
        Dim bRC As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRC = UpdateMySQL()
            Else
                bRC = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    Public Function UpdateAccess() As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.Update "
        Dim bRC As Boolean = False
        Try
            Dim con_db As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(con_db) Then
                Using con_db
                    ' WHERE Status = ? is the last placeholder, which is why the Status parameter
                    ' is added last below.
                    Dim strSQL As String = "UPDATE " & Me.TableName & " SET  [Beschreibung] = ?, [KzAuthFirma] = ?, [KzAuthMitarbeiter] = ?, [IconIsFile] = ?, [IconName] = ?, [IconFileBase64] = ?, [MasterStatus] = ? " &
                        " WHERE Status = ?"
                    Using com_db As New OleDbCommand(strSQL, con_db)
                        com_db.Parameters.Add("@Beschreibung", OleDbType.LongVarChar).Value = Me.Beschreibung
                        com_db.Parameters.Add("@KzAuthFirma", OleDbType.Boolean).Value = Me.KzAuthFirma
                        com_db.Parameters.Add("@KzAuthMitarbeiter", OleDbType.Boolean).Value = Me.KzAuthMitarbeiter
                        com_db.Parameters.Add("@IconIsFile", OleDbType.Boolean).Value = Me.IconIsFile
                        com_db.Parameters.Add("@IconName", OleDbType.VarChar).Value = c_left(Me.IconName, 50)
                        com_db.Parameters.Add("@IconFileBase64", If(TypeOf Me.IconFileBase64 Is String, OleDbType.LongVarChar, OleDbType.LongVarBinary)).Value = Me.IconFileBase64
                        com_db.Parameters.Add("@MasterStatus", OleDbType.VarChar).Value = c_left(Me.MasterStatus, 50)
                        com_db.Parameters.Add("@Status", OleDbType.VarChar).Value = c_left(Me.Status, 50)

                        Try
                            con_db.Open()
                            com_db.ExecuteScalar()
                            con_db.Close()
                            bRC = True
                        Catch ex As Exception
                            If con_db.State <> ConnectionState.Closed Then
                                con_db.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.Update "
        Dim bRC As Boolean = False
        Try
            Dim con_db As MySqlConnection = dbProjekt.getConnMySQL
            If Not IsNothing(con_db) Then
                Using con_db
                    Dim strSQL As String = "UPDATE " & Me.TableName & " SET  `Beschreibung`=@Beschreibung, `KzAuthFirma`=@KzAuthFirma, `KzAuthMitarbeiter`=@KzAuthMitarbeiter, `IconIsFile`=@IconIsFile, `IconName`=@IconName, `IconFileBase64`=@IconFileBase64, `MasterStatus`=@MasterStatus " &
                        " WHERE Status = @Status"
                    Using com_db As New MySqlCommand(strSQL, con_db)
                        com_db.Parameters.AddWithValue("@Beschreibung", Me.Beschreibung)
                        com_db.Parameters.AddWithValue("@KzAuthFirma", Me.KzAuthFirma)
                        com_db.Parameters.AddWithValue("@KzAuthMitarbeiter", Me.KzAuthMitarbeiter)
                        com_db.Parameters.AddWithValue("@IconIsFile", Me.IconIsFile)
                        com_db.Parameters.AddWithValue("@IconName", c_left(Me.IconName, 50))
                        com_db.Parameters.AddWithValue("@IconFileBase64", Me.IconFileBase64)
                        com_db.Parameters.AddWithValue("@MasterStatus", c_left(Me.MasterStatus, 50))
                        ' Bound by name, so this parameter does not have to come last, unlike in
                        ' the Access branch.
                        com_db.Parameters.AddWithValue("@Status", c_left(Me.Status, 50))
                        Try
                            con_db.Open()
                            com_db.ExecuteScalar()
                            con_db.Close()
                            bRC = True
                        Catch ex As Exception
                            If con_db.State <> ConnectionState.Closed Then
                                con_db.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    ''' <summary>
    ''' Removes every row matching sFilter. The text goes into the WHERE clause unchanged, without
    ''' the * to % rewrite the reads apply, so patterns must use the database's own wildcard. An
    ''' empty filter leaves a trailing "where", so the call ends in msgError and False.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.DeleteByFilter "
        Dim bRC As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                bRC = DeleteByFilterMySQL(sFilter)
            Else
                bRC = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.DeleteByFilterMySQL "
        Dim bRC As Boolean = False
        Try
            Dim con_db As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(con_db) Then
                Using con_db
                    Dim strSQL As String = "Delete from " & Me.TableName & " where " & sFilter
                    Using com_db As New OleDbCommand(strSQL, con_db)

                        Try
                            con_db.Open()
                            ' Success means the DELETE ran; deleting zero rows also returns True.
                            com_db.ExecuteScalar()
                            con_db.Close()
                            bRC = True
                        Catch ex As Exception
                            If con_db.State <> ConnectionState.Closed Then
                                con_db.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim Source As String = "Function Tab_StatusAbarbeitung_Base.DeleteByFilterAccess "
        Dim bRC As Boolean = False
        Try
            Dim con_db As MySqlConnection = dbProjekt.getConnMySQL
            If Not IsNothing(con_db) Then
                Using con_db
                    ' Builds the same statement as the Access branch; the doubled space has no
                    ' effect on the SQL.
                    Dim strSQL As String = "Delete  from " & Me.TableName & " where " & sFilter
                    Using com_db As New MySqlCommand(strSQL, con_db)

                        Try
                            con_db.Open()
                            com_db.ExecuteScalar()
                            con_db.Close()
                            bRC = True
                        Catch ex As Exception
                            If con_db.State <> ConnectionState.Closed Then
                                con_db.Close()
                            End If
                            msgError(ex, "")
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRC
    End Function

End Class
