' Holds one row of ArtSetTreeArtSet, keyed by NodeID together with TitelNr, with Sort as the only
' other column. Read and the keyed constructor build an exact-key filter and go through
' ReadByFilter. ReadByFilter dispatches on modGlobals.dbSet.IsMySQL to a provider reader, which
' copies the first matching row into the properties and clears NoMatch. Insert writes all three
' columns, Update rewrites Sort for the current key, and DeleteByFilter removes whatever rows a
' raw filter matches. Each provider method takes a connection from modGlobals.dbSet, opens and
' closes it around one command, reports exceptions through modSonst.msgError, and returns False
' instead of throwing.
Option Compare Text

Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_ArtSetTreeArtSet_Base
	Public Property DBGrp As String = "SET"
	''' <summary>
	''' Every SQL statement in the class is built from this name, so changing it redirects all
	''' reads, inserts, updates and deletes.
	''' </summary>
	Public Property TableName As String = "ArtSetTreeArtSet"
	''' <summary>
	''' Each provider reader sets this to True before querying and to False only after copying a
	''' row. Read and ReadByFilter return its negation.
	''' </summary>
	Public Property NoMatch As Boolean = False
	' True while Read or New looks up its exact key, so a * in the key is not turned into %.
	Private bExactKey As Boolean = False

	''' <summary>
	''' NodeID and TitelNr together form the key used by Read, the keyed constructor and the WHERE
	''' clause of Update.
	''' </summary>
	Public Property NodeID As Integer = 0
	Public Property TitelNr As String = ""
	Public Property Sort As Integer = 0


    'Initialisierung
    Public Sub New()
        ' No lookup happens here, so the properties keep their defaults until Read or ReadByFilter
        ' runs.
        modDB.DB_Check_Init(DBGrp)
    End Sub
    Public Sub New(_NodeID As Integer, _TitelNr As String)
        Dim sFunc As String = "Sub Tab_ArtSetTreeArtSet_Base.new "

        Try
            modDB.DB_Check_Init(DBGrp)
            Me.NodeID = _NodeID
            Me.TitelNr = _TitelNr

            ' Single quotes are doubled so the value stays one literal. For example, NodeID 7 and
            ' TitelNr "A'B" give "NodeID = 7 and TitelNr = 'A''B'".
            Dim sFilter As String = "NodeID = " & Me.NodeID & " and TitelNr = '" & Replace(Me.TitelNr, "'", "''") & "'"
            bExactKey = True
            ' ReadByFilter catches its own exceptions, so the reset of bExactKey on the next line
            ' is always reached.
            ReadByFilter(sFilter, "")
            bExactKey = False
        Catch ex As Exception
            Call modSonst.msgError(ex, "")
        End Try
    End Sub
	
	
	''' <summary>
	''' The key properties are set before the lookup. On no match they keep the requested key while
	''' Sort keeps whatever it held before. Returns True when a row was found.
	''' </summary>
	Public Function Read(_NodeID As Integer, _TitelNr As String) As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.Read "

		Try
			Me.NodeID = _NodeID
			Me.TitelNr = _TitelNr
		
            Dim sFilter As String = "NodeID = " & Me.NodeID & " and TitelNr = '" & Replace(Me.TitelNr, "'", "''") & "'"
			bExactKey = True
			ReadByFilter(sFilter, "")
			bExactKey = False

		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		Read = Not Me.NoMatch
	End Function

	''' <summary>
	''' Public lookup by raw SQL filter. The properties receive the first row in sOrderBy order, and
	''' every * is sent as % unless bExactKey is set. Returns True when at least one row matched.
	''' </summary>
	Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.ReadByFilter " & sFilter

		Try
			If modGlobals.dbSet.IsMySQL Then
				Call Me.ReadByFilterMySQL(sFilter, sOrderBy)
			Else
				Call Me.ReadByFilterAccess(sFilter, sOrderBy)
			End If
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		ReadByFilter = Not Me.NoMatch
	End Function

	Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.ReadByFilterAccess " & sFilter

		Try
			' Setting NoMatch first means any failure below reports the lookup as not found.
			Me.NoMatch = True

			Using cnAcc As System.Data.OleDb.OleDbConnection = modGlobals.dbSet.getConnOleDB()
				If Not IsNothing(cnAcc) Then		' Connection O.K.?
                    Dim SQL As String = "SELECT * FROM " + TableName
					If Len(sFilter) Then
						' Every * in the filter becomes %, so TitelNr LIKE 'AB*' is sent as
						' TitelNr LIKE 'AB%'. This also changes any * inside literals, but not in
						' the key of Read and New.
						If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
						SQL = SQL & " WHERE " & sFilter
					End If

					' ORDER BY decides which row counts as first, since only that one is copied.
					If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

                    Using cmd As New System.Data.OleDb.OleDbCommand(SQL, cnAcc)
                        Try
                            cnAcc.Open()
                            Dim rd As System.Data.OleDb.OleDbDataReader = cmd.ExecuteReader()
                            ' The loop body runs at most once. Without ORDER BY, the database
                            ' decides which matching row arrives first.
                            Do While rd.Read()
                                Me.NodeID = modDB.col_int(rd, "NodeID")
                                Me.TitelNr = modDB.col_Str(rd, "TitelNr", 0)
                                Me.Sort = modDB.col_int(rd, "Sort")


                                Me.NoMatch = False
                                Exit Do
                            Loop

                            ' On an exception this Close is skipped, and the enclosing Using
                            ' disposes the connection.
                            cnAcc.Close()

                        Catch ex As Exception
                            Call modSonst.msgError(ex, "")
                        End Try
                    End Using

                End If
            End Using
        Catch ex As Exception
            Call modSonst.msgError(ex, "")
        End Try

		ReadByFilterAccess = Not Me.NoMatch
	End Function

	Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.Read "

		Try
			Me.NoMatch = True

            Using cnMySQL As MySqlConnection = modGlobals.dbSet.getConnMySQL()
                If Not IsNothing(cnMySQL) Then      ' Connection O.K.?
                    Dim SQL As String = "SELECT * FROM " + TableName
                    If Len(sFilter) Then
                        ' Same * to % rule as the Access reader.
                        If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
                        SQL = SQL & " WHERE " & sFilter
                    End If

                    If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy
                    Using cmd As New MySqlCommand(SQL, cnMySQL)
                        Try
                            cnMySQL.Open()
                            Dim rd As MySqlDataReader = cmd.ExecuteReader()
                            ' Same single-row rule as the Access reader: only the first row is
                            ' copied, then Exit While.
                            While rd.Read()
                                Me.NodeID = modDB.col_int(rd, "NodeID")
                                Me.TitelNr = modDB.col_Str(rd, "TitelNr", 0)
                                Me.Sort = modDB.col_int(rd, "Sort")


                                Me.NoMatch = False
                                Exit While
                            End While

                            cnMySQL.Close()

                        Catch ex As Exception
                            Call modSonst.msgError(ex, "")
                        End Try
                    End Using

                End If
            End Using
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		ReadByFilterMySQL = Not Me.NoMatch
	End Function

	''' <summary>
	''' Returns True only when the provider statement ran without an exception.
	''' </summary>
	Public Function Insert() As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.Insert "
		Dim bResult As Boolean = False
		Try
			If modGlobals.dbSet.IsMySQL Then
				bResult = Me.InsertMySQL()
			Else
				bResult = Me.InsertAccess()
			End If
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try
		Insert = bResult
	End Function
	
	Private Function InsertAccess() As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.InsertAccess "

		Dim bResult As Boolean = False
		Try
			Using cnAcc As System.Data.OleDb.OleDbConnection = modGlobals.dbSet.getConnOleDB()
				If Not IsNothing(cnAcc) Then		' Connection O.K.?
                    ' OleDb binds ? placeholders by position, not by name, so the Add calls below
                    ' must stay in column order.
                    Dim SQL As String = "INSERT INTO " + TableName + " ([NodeID], [TitelNr], [Sort]) VALUES (?, ?, ?)"
					
                    Using cmd As New System.Data.OleDb.OleDbCommand(SQL, cnAcc)
                        cmd.Parameters.Add("@NodeID", System.Data.OleDb.OleDbType.Integer).Value = Me.NodeID
                        ' Only Insert passes TitelNr through modAf.c_left with 20. Update and the
                        ' key filters use the property as it stands.
                        cmd.Parameters.Add("@TitelNr", System.Data.OleDb.OleDbType.VarChar).Value = modAf.c_left(Me.TitelNr, 20)
                        cmd.Parameters.Add("@Sort", System.Data.OleDb.OleDbType.Integer).Value = Me.Sort

						Try
							cnAcc.Open()
							' ExecuteScalar just runs the INSERT, and its return value is ignored.
							' A statement the database rejects raises an exception, which is
							' reported and yields False.
							cmd.ExecuteScalar()
							cnAcc.Close()

							bResult = True
						Catch ex As Exception
							' State is a ConnectionState converted to Boolean. Closed is 0, so
							' Close is called only when the connection is in another state, such
							' as Open.
							If cnAcc.State Then cnAcc.Close()
							Call modSonst.msgError(ex, "")
						End Try
					End Using

				End If
			End Using
			
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		InsertAccess = bResult
	End Function

	Private Function InsertMySQL() As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.InsertMySQL "

        Dim bResult As Boolean = False
		Try

            Using cnMySQL As MySqlConnection = modGlobals.dbSet.getConnMySQL()
                If Not IsNothing(cnMySQL) Then      ' Connection O.K.?
                    ' Named @ parameters make the order of the AddWithValue calls irrelevant here.
                    ' AddWithValue takes each parameter type from the value given.
                    Dim SQL As String = "INSERT INTO " + TableName + " (`NodeID`, `TitelNr`, `Sort`) VALUES (@NodeID, @TitelNr, @Sort)"
                    Using cmd As New MySqlCommand(SQL, cnMySQL)
                        cmd.Parameters.AddWithValue("@NodeID", Me.NodeID)
                        cmd.Parameters.AddWithValue("@TitelNr", modAf.c_left(Me.TitelNr, 20))
                        cmd.Parameters.AddWithValue("@Sort", Me.Sort)

                        Try
                            cnMySQL.Open()
                            cmd.ExecuteScalar()
                            cnMySQL.Close()

                            bResult = True
                        Catch ex As Exception
                            If cnMySQL.State Then cnMySQL.Close()
                            Call modSonst.msgError(ex, "")
                        End Try
                    End Using

                End If
            End Using

		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		InsertMySQL = bResult
	End Function

	''' <summary>
	''' Rewrites only Sort for the row matching the current NodeID and TitelNr. The affected row
	''' count is not checked, so a missing row still returns True.
	''' </summary>
	Public Function Update() As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.Update "
		Dim bResult As Boolean = False
		
		Try
			If modGlobals.dbSet.IsMySQL Then
				bResult = Me.UpdateMySQL()
			Else
				bResult = Me.UpdateAccess()
			End If
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try
		Update = bResult
	End Function
	
	''' <summary>
	''' Public, so callers can invoke it directly. It always uses the OleDb connection, whatever
	''' IsMySQL says.
	''' </summary>
	Public Function UpdateAccess() As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.Update "

		Dim bResult As Boolean = False
		Try
			Using cnAcc As System.Data.OleDb.OleDbConnection = modGlobals.dbSet.getConnOleDB()
				If Not IsNothing(cnAcc) Then		' Connection O.K.?
                    Dim SQL As String = "UPDATE " + TableName + " SET " _
                    & " [Sort] = ? " _
                    & " WHERE NodeID = ? and TitelNr = ?"

                    Using cmd As New System.Data.OleDb.OleDbCommand(SQL, cnAcc)
                        ' Sort is added first and NodeID second to match the positions of the
                        ' three ? in the statement. Swapping the Add calls would bind the wrong
                        ' values.
                        cmd.Parameters.Add("@Sort", System.Data.OleDb.OleDbType.Integer).Value = Me.Sort
                        cmd.Parameters.Add("@NodeID", System.Data.OleDb.OleDbType.Integer).Value = Me.NodeID
                        ' A TitelNr of Nothing is sent as an empty string, so the WHERE then
                        ' matches rows whose TitelNr is empty.
                        cmd.Parameters.Add("@TitelNr", System.Data.OleDb.OleDbType.VarChar).Value = If(Me.TitelNr, "")

						Try
							cnAcc.Open()
							cmd.ExecuteScalar()
							cnAcc.Close()

							bResult = True
						Catch ex As Exception
							If cnAcc.State Then cnAcc.Close()
							Call modSonst.msgError(ex, "")
						End Try
					End Using

				End If
			End Using
			
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		UpdateAccess = bResult
	End Function
	
	Private Function UpdateMySQL() As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.Update "

        Dim bResult As Boolean = False
		Try
            Using cnMySQL As MySqlConnection = modGlobals.dbSet.getConnMySQL()
                If Not IsNothing(cnMySQL) Then      ' Connection O.K.?
                    Dim SQL As String = "UPDATE " + TableName + " SET " _
                    & " `Sort`=@Sort " _
                    & " WHERE NodeID = @NodeID and TitelNr = @TitelNr"

                    Using cmd As New MySqlCommand(SQL, cnMySQL)
                        cmd.Parameters.AddWithValue("@Sort", Me.Sort)
                        cmd.Parameters.AddWithValue("@NodeID", Me.NodeID)
                        cmd.Parameters.AddWithValue("@TitelNr", If(Me.TitelNr, ""))

                        Try
                            cnMySQL.Open()
                            cmd.ExecuteScalar()
                            cnMySQL.Close()

                            bResult = True
                        Catch ex As Exception
                            If cnMySQL.State Then cnMySQL.Close()
                            Call modSonst.msgError(ex, "")
                        End Try
                    End Using

                End If
            End Using

		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		UpdateMySQL = bResult
	End Function

	''' <summary>
	''' The filter is raw SQL placed after WHERE, with no * to % conversion. An empty filter leaves
	''' nothing after where, so the statement fails, is reported and returns False rather than
	''' deleting every row.
	''' </summary>
	Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.DeleteByFilter "

		Dim bResult As Boolean = False
		Try
			If modGlobals.dbSet.IsMySQL Then
				bResult = Me.DeleteByFilterMySQL(sFilter)
			Else
				bResult = Me.DeleteByFilterAccess(sFilter)
			End If
			
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try
		DeleteByFilter = bResult
	End Function
	
	Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.DeleteByFilterMySQL "

		Dim bResult As Boolean = False
		Try
			Using cnAcc As System.Data.OleDb.OleDbConnection = modGlobals.dbSet.getConnOleDB()
				If Not IsNothing(cnAcc) Then		' Connection O.K.?
                    ' The object's own NodeID and TitelNr play no part here. For example, "NodeID
                    ' = 7" removes every row of node 7.
                    Dim SQL As String = "Delete from " + TableName + " where " & sFilter
					
                    Using cmd As New System.Data.OleDb.OleDbCommand(SQL, cnAcc)
						Try
							cnAcc.Open()
							cmd.ExecuteScalar()
							cnAcc.Close()

							bResult = True
						Catch ex As Exception
							If cnAcc.State Then cnAcc.Close()
							Call modSonst.msgError(ex, "")
						End Try
					End Using

				End If
			End Using
			
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		DeleteByFilterAccess = bResult
	End Function
	
	Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSet_Base.DeleteByFilterAccess "

        Dim bResult As Boolean = False
		Try

            Using cnMySQL As MySqlConnection = modGlobals.dbSet.getConnMySQL()
                If Not IsNothing(cnMySQL) Then      ' Connection O.K.?
                    ' Same rules as the Access delete: raw filter text, any number of rows, and
                    ' True whenever no exception occurs.
                    Dim SQL As String = "Delete  from " + TableName + " where " & sFilter
                    Using cmd As New MySqlCommand(SQL, cnMySQL)
                        Try
                            cnMySQL.Open()
                            cmd.ExecuteScalar()
                            cnMySQL.Close()

                            bResult = True
                        Catch ex As Exception
                            If cnMySQL.State Then cnMySQL.Close()
                            Call modSonst.msgError(ex, "")
                        End Try
                    End Using

                End If
            End Using

		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		DeleteByFilterMySQL = bResult
	End Function

End Class
