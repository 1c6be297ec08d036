' Maps one row of the mobAndroidEinst table, keyed by Name, onto the properties Name, Wert and
' DateiType, and reads, inserts, updates and deletes it on MySQL or through OleDb as
' dbProjekt.IsMySQL decides on each call. Each public operation dispatches to an engine-specific
' method that opens its own connection, runs one statement and closes it. Reads load the first row
' of a filtered SELECT and set NoMatch. Insert and Update send the current property values as
' parameters. Errors are passed to msgError and surface as a False result.
Option Compare Text
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_mobAndroidEinst_Base
    'Modifikationen werden in Tab_mobAndroidEinst.vb gemacht 

    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Concatenated into every statement, so changing it redirects all reads and writes of this
    ''' object.
    ''' </summary>
    Public Property TableName As String = "mobAndroidEinst"

    ''' <summary>
    ''' Set to True at the start of every read and cleared only when a row is loaded. Read and
    ''' ReadByFilter return its negation.
    ''' </summary>
    Public Property NoMatch As Boolean = False
    ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
    Private bExactKey As Boolean = False
    ''' <summary>
    ''' The key used by the constructor, Read, and the WHERE clause of Update.
    ''' </summary>
    Public Property Name As String = ""
    Public Property Wert As String = ""
    Public Property DateiType As String = ""


    ''' <summary>
    ''' Only prepares the database group and leaves all fields empty. The list class uses this
    ''' constructor for each row it maps.
    ''' </summary>
    Public Sub New()
        DB_Check_Init(DBGrp)

    End Sub

    ''' <summary>
    ''' Stores the key, then loads the row. Afterwards, NoMatch tells the caller whether the row
    ''' exists, for example before deciding between Insert and Update.
    ''' </summary>
    Public Sub New(ByVal _Name As String)
        Dim Met As String = "Sub Tab_mobAndroidEinst_Base.new "
        Try

            DB_Check_Init(DBGrp)

            Name = _Name
            ' The key passes through SQL_Literal with dbProjekt and is then placed between single
            ' quotes, giving a filter of the form Name = '...'.
            Dim sFilter As String = "Name = '" & SQL_Literal(Name, dbProjekt) & "'"
            bExactKey = True
            ReadByFilter(sFilter, "")
            ' ReadByFilter catches its own errors, so this reset is reached and later filter reads
            ' again turn * into %.
            bExactKey = False

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Overwrites Name before reading. On no match, Wert and DateiType keep their previous values,
    ''' and the result is False.
    ''' </summary>
    Public Function Read(ByVal _Name As String) As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.Read "
        Try
            Name = _Name
            Dim sFilter As String = "Name = '" & SQL_Literal(Name, dbProjekt) & "'"
            bExactKey = True
            ReadByFilter(sFilter, "")
            bExactKey = False
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Not NoMatch
    End Function

    ''' <summary>
    ''' Accepts any WHERE text. Only the first row returned is loaded, so sOrderBy decides which row
    ''' wins when several match.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.ReadByFilter " & sFilter
        Try
            If dbProjekt.IsMySQL Then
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
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.ReadByFilterAccess " & sFilter
        Try
            ' Set before connecting, so a missing connection or a failed query counts as no match.
            NoMatch = True
            Using conn As OleDbConnection = dbProjekt.getConnOleDB()
                If Not IsNothing(conn) Then
                    ' SELECT * is used, and fields are read by column name, so extra table columns
                    ' are ignored.
                    Dim sSQL As String = "SELECT * FROM " & Me.TableName
                    If Len(sFilter) Then
                        ' Callers may use * as the wildcard; it becomes %. This replaces every
                        ' asterisk in the filter, including ones inside quoted values, but not
                        ' in the key of Read and New.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As OleDbCommand = New OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim dr As OleDbDataReader = cmd.ExecuteReader()
                            ' Exit While stops after the first row, and any further matches are
                            ' never read.
                            While (dr.Read)
                                Name = col_Str(dr, "Name", 0)
                                Wert = col_Str(dr, "Wert", 0)
                                DateiType = col_Str(dr, "DateiType", 0)
                                NoMatch = False
                                Exit While
                            End While

                            ' If reading throws, this Close is skipped, and the Using block on
                            ' conn disposes the connection instead.
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function
    Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.Read "
        Try
            NoMatch = True
            Using conn As MySqlConnection = dbProjekt.getConnMySQL()
                If Not IsNothing(conn) Then
                    Dim sSQL As String = "SELECT * FROM " & Me.TableName
                    If Len(sFilter) Then
                        ' Same wildcard rule as the Access path, with MySQL's % as the target.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        sSQL = sSQL & " WHERE " & sFilter
                    End If
                    If Len(sOrderBy) Then
                        sSQL = sSQL & " ORDER BY " & sOrderBy
                    End If
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            Dim dr As MySqlDataReader = cmd.ExecuteReader()
                            While (dr.Read)
                                Name = col_Str(dr, "Name", 0)
                                Wert = col_Str(dr, "Wert", 0)
                                DateiType = col_Str(dr, "DateiType", 0)
                                NoMatch = False
                                Exit While
                            End While

                            conn.Close()
                        Catch ex As Exception
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Adds the current properties as a new row without checking whether the key already exists. Ok
    ''' only reports that the statement ran without an exception.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.Insert "
        Dim Ok As Boolean = False
        Try

            If dbProjekt.IsMySQL Then
                Ok = InsertMySQL()
            Else
                Ok = InsertAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")

        End Try

        Return Ok
    End Function
    Private Function InsertAccess() As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.InsertAccess "
        Dim Ok As Boolean = False
        Try

            Using conn As OleDbConnection = dbProjekt.getConnOleDB
                If Not IsNothing(conn) Then
                    ' OleDb binds ? placeholders by position, so parameters must be added in
                    ' column order, and the @ names are only labels.
                    Dim sSQL As String = "INSERT INTO " & Me.TableName & " ([Name], [Wert], [DateiType]) VALUES (?, ?, ?)"
                    Using cmd As OleDbCommand = New OleDbCommand(sSQL, conn)

                        ' Name and DateiType pass through c_left with limits of 50 and 10, while
                        ' Wert is written as it is.
                        cmd.Parameters.Add("@Name", OleDbType.VarChar).Value = c_left(Me.Name, 50)
                        cmd.Parameters.Add("@Wert", OleDbType.VarChar).Value = Me.Wert
                        cmd.Parameters.Add("@DateiType", OleDbType.VarChar).Value = c_left(Me.DateiType, 10)

                        Try
                            conn.Open()
                            ' The value returned by ExecuteScalar is not used, so a successful
                            ' call only means no exception was raised.
                            cmd.ExecuteScalar()
                            conn.Close()
                            Ok = True
                        Catch ex As Exception
                            ' ConnectionState.Closed is 0, so any other state means the connection
                            ' must be closed before the error is reported.
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")

        End Try

        Return Ok
    End Function
    Private Function InsertMySQL() As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.InsertMySQL "
        Dim Ok As Boolean = False
        Try

            Using conn As MySqlConnection = dbProjekt.getConnMySQL
                If Not IsNothing(conn) Then
                    ' MySQL binds the parameters by their @ names, so the order of the
                    ' AddWithValue calls does not matter here.
                    Dim sSQL As String = "INSERT INTO " & Me.TableName & " (`Name`, `Wert`, `DateiType`) VALUES (@Name, @Wert, @DateiType)"
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)

                        cmd.Parameters.AddWithValue("@Name", c_left(Me.Name, 50))
                        cmd.Parameters.AddWithValue("@Wert", Me.Wert)
                        cmd.Parameters.AddWithValue("@DateiType", c_left(Me.DateiType, 10))

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            Ok = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")

        End Try

        Return Ok
    End Function
    ''' <summary>
    ''' Writes Wert and DateiType to the row whose Name matches, so Name itself cannot be changed
    ''' this way. The affected row count is not checked, so a missing row still gives True.
    ''' </summary>
    Public Function Update() As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.Update "
        Dim Ok As Boolean = False
        Try
            If dbProjekt.IsMySQL Then
                Ok = UpdateMySQL()
            Else
                Ok = UpdateAccess()
            End If

        Catch ex As Exception
            msgError(ex, "")

        End Try

        Return Ok
    End Function
    ''' <summary>
    ''' Public, unlike the other engine-specific methods, so a direct call skips the IsMySQL choice
    ''' and always uses OleDb.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.Update "
        Dim Ok As Boolean = False
        Try
            Using conn As OleDbConnection = dbProjekt.getConnOleDB
                If Not IsNothing(conn) Then
                    ' The parameters below must follow the order of the ? marks: Wert, then
                    ' DateiType, then Name.
                    Dim sSQL As String = "UPDATE " & Me.TableName & " SET  [Wert] = ?, [DateiType] = ?  WHERE Name = ?"
                    Using cmd As OleDbCommand = New OleDbCommand(sSQL, conn)
                        cmd.Parameters.Add("@Wert", OleDbType.VarChar).Value = Me.Wert
                        cmd.Parameters.Add("@DateiType", OleDbType.VarChar).Value = c_left(Me.DateiType, 10)
                        ' If(Me.Name, "") turns Nothing into an empty string before c_left, so the
                        ' parameter value is never Nothing.
                        cmd.Parameters.Add("@Name", OleDbType.VarChar).Value = c_left(If(Me.Name, ""), 50)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            Ok = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")

        End Try

        Return Ok
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.Update "
        Dim Ok As Boolean = False
        Try
            Using conn As MySqlConnection = dbProjekt.getConnMySQL
                If Not IsNothing(conn) Then
                    Dim sSQL As String = "UPDATE " & Me.TableName & " SET  `Wert`=@Wert, `DateiType`=@DateiType  WHERE Name = @Name"
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)

                        cmd.Parameters.AddWithValue("@Wert", Me.Wert)
                        cmd.Parameters.AddWithValue("@DateiType", c_left(Me.DateiType, 10))
                        cmd.Parameters.AddWithValue("@Name", c_left(If(Me.Name, ""), 50))

                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            Ok = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")

        End Try

        Return Ok
    End Function


    ''' <summary>
    ''' The filter is appended after WHERE unchanged, with no * replacement. An empty filter leaves
    ''' a bare WHERE, the statement fails, and the result is False.
    ''' </summary>
    Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.DeleteByFilter "
        Dim Ok As Boolean = False
        Try

            If dbProjekt.IsMySQL Then
                Ok = DeleteByFilterMySQL(sFilter)
            Else
                Ok = DeleteByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok
    End Function
    Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.DeleteByFilterMySQL "
        Dim Ok As Boolean = False
        Try

            Using conn As OleDbConnection = dbProjekt.getConnOleDB
                If Not IsNothing(conn) Then
                    ' Every row matching the filter is removed, for example Name = 'x' deletes all
                    ' rows with that name.
                    Dim sSQL As String = "Delete from " & Me.TableName & " where " & sFilter
                    Using cmd As OleDbCommand = New OleDbCommand(sSQL, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            Ok = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok
    End Function
    Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
        Dim Met As String = "Function Tab_mobAndroidEinst_Base.DeleteByFilterAccess "
        Dim Ok As Boolean = False
        Try

            Using conn As MySqlConnection = dbProjekt.getConnMySQL
                If Not IsNothing(conn) Then
                    ' Same statement shape as the Access path, so the filter text must suit MySQL.
                    Dim sSQL As String = "Delete  from " & Me.TableName & " where " & sFilter
                    Using cmd As MySqlCommand = New MySqlCommand(sSQL, conn)
                        Try
                            conn.Open()
                            cmd.ExecuteScalar()
                            conn.Close()
                            Ok = True
                        Catch ex As Exception
                            If conn.State <> 0 Then conn.Close()
                            msgError(ex, "")
                        End Try
                    End Using
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Ok
    End Function

End Class
