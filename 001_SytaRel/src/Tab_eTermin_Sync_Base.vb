' Maps one row of the eTermin_Sync table, keyed by KalID, onto its properties, and reads, inserts,
' updates or deletes that row on either a MySQL or an OleDb (Access) database. Each public method
' checks dbAdressen.IsMySQL and hands off to a provider-specific twin that builds the SQL, opens a
' connection from dbAdressen and closes it again. The properties are the shared state: reads fill
' them from the first matching row and set NoMatch, while Insert and Update write them back, so
' callers set the properties before writing. Every method catches exceptions, passes them to
' msgError and reports its outcome as a Boolean.
Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_eTermin_Sync_Base
	''' <summary>
	''' DBGrp is passed to DB_Check_Init by both constructors, and TableName is concatenated into
	''' every SQL statement below.
	''' </summary>
	Public Property DBGrp As String = "ADRESSEN"
	Public Property TableName As String = "eTermin_Sync"
	''' <summary>
	''' Each read sets this to True first and to False only after a row is copied in, so it stays
	''' True when the connection is Nothing or the query throws.
	''' </summary>
	Public Property NoMatch As Boolean = False

	''' <summary>
	''' The row key: Read and the second constructor filter on it, and Update uses it in its WHERE
	''' clause.
	''' </summary>
	Public Property KalID As Integer = 0
	Public Property eTerminID As String = ""
	Public Property eTerminCalID As Integer = 0
	''' <summary>
	''' Has no initializer, so it holds the Date type's default value until it is set or read from
	''' the database.
	''' </summary>
	Public Property eTerminSyncTime As Date
	Public Property eTerminSyncMaster As String = ""
	Public Property eTerminExternalID As String = ""

	''' <summary>
	''' Only prepares the DB group; no row is read, so the properties keep their initial values and
	''' NoMatch stays False.
	''' </summary>
	Sub New()
		DB_Check_Init(Me.DBGrp)
	End Sub

	''' <summary>
	''' KalID is assigned before the read, so it keeps the requested value even when no row matches;
	''' New(17) runs SELECT * FROM eTermin_Sync WHERE KalID = 17, and callers check NoMatch for the
	''' outcome.
	''' </summary>
	Sub New(_KalID As Integer)
		Const csFunc As String = "Sub Tab_eTermin_Sync_Base.new "
		Try
			DB_Check_Init(Me.DBGrp)
			Me.KalID = _KalID
			Dim sFilter As String = "KalID = " & KalID
			ReadByFilter(sFilter)
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub

	''' <summary>
	''' Can be reused on an existing instance, but when no row matches, every property except KalID
	''' keeps its value from before the call.
	''' </summary>
	Public Function Read(_KalID As Integer) As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.Read "
		Try
			Me.KalID = _KalID
			Dim sFilter As String = "KalID = " & KalID
			ReadByFilter(sFilter)
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return Not NoMatch
	End Function

	''' <summary>
	''' sFilter is a raw SQL condition inserted after WHERE, and sOrderBy is inserted after ORDER
	''' BY.
	''' </summary>
	Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.ReadByFilter "
		Dim sFunc As String = csFunc & sFilter
		Try
			If dbAdressen.IsMySQL Then
				ReadByFilterMySQL(sFilter, sOrderBy)
			Else
				ReadByFilterAccess(sFilter, sOrderBy)
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return Not NoMatch
	End Function
	''' <summary>
	''' Copies at most one row into the properties and returns True when one was found.
	''' </summary>
	Private Function ReadByFilterAccess(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.ReadByFilterAccess "
		Dim sFunc As String = csFunc & sFilter
		Try
			NoMatch = True
			Dim conn As OleDbConnection = dbAdressen.getConnOleDB
			If Not IsNothing(conn) Then
				' The connection from getConnOleDB is disposed when this block ends, whether or
				' not the query succeeds.
				Using conn

					Dim sSQL As String = "SELECT * FROM " & TableName
					' Len is used as a truth value here, so an empty filter adds no WHERE and the
					' first row of the whole table is loaded.
					If Len(sFilter) Then
						' Every '*' becomes '%', so a filter such as eTerminID LIKE 'ab*' runs as
						' eTerminID LIKE 'ab%'; this also changes any '*' inside quoted literals.
						sFilter = Replace(sFilter, "*", "%")
						sSQL &= " WHERE " & sFilter
					End If
					If Len(sOrderBy) Then
						sSQL &= " ORDER BY " & sOrderBy
					End If

					Using cmd As New OleDbCommand(sSQL, conn)
						Try
							conn.Open()
							Dim reader As OleDbDataReader = cmd.ExecuteReader()
							' Exit Do stops after the first row, so when several rows match,
							' sOrderBy decides which one is loaded.
							Do While reader.Read()
								Me.KalID = col_int(reader, "KalID")
								Me.eTerminID = col_Str(reader, "eTerminID")
								Me.eTerminCalID = col_int(reader, "eTerminCalID")
								Me.eTerminSyncTime = col_date(reader, "eTerminSyncTime")
								Me.eTerminSyncMaster = col_Str(reader, "eTerminSyncMaster")
								Me.eTerminExternalID = col_Str(reader, "eTerminExternalID")
								NoMatch = False
								Exit Do
							Loop
							' Skipped if reading throws; the enclosing Using still disposes the
							' connection in that case.
							conn.Close()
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
	''' Does the same job as ReadByFilterAccess through MySqlClient, with the same '*' to '%'
	''' rewrite and first-row-only copy.
	''' </summary>
	Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.Read "
		Dim sFunc As String = csFunc
		Try

			NoMatch = True
			Dim conn As MySqlConnection = dbAdressen.getConnMySQL
			If Not IsNothing(conn) Then
				Using conn

					Dim sSQL As String = "SELECT * FROM " & TableName
					If Len(sFilter) Then
						sFilter = Replace(sFilter, "*", "%")
						sSQL &= " WHERE " & sFilter
					End If
					If Len(sOrderBy) Then
						sSQL &= " ORDER BY " & sOrderBy
					End If

					Using cmd As New MySqlCommand(sSQL, conn)
						Try
							conn.Open()
							Dim myReader As MySqlDataReader = cmd.ExecuteReader()
							Do While myReader.Read()
								Me.KalID = col_int(myReader, "KalID")
								Me.eTerminID = col_Str(myReader, "eTerminID")
								Me.eTerminCalID = col_int(myReader, "eTerminCalID")
								Me.eTerminSyncTime = col_date(myReader, "eTerminSyncTime")
								Me.eTerminSyncMaster = col_Str(myReader, "eTerminSyncMaster")
								Me.eTerminExternalID = col_Str(myReader, "eTerminExternalID")
								NoMatch = False
								Exit Do
							Loop
							conn.Close()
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
	''' Returns True only when the statement ran without an exception.
	''' </summary>
	Public Function Insert() As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.Insert "
		Dim bOK As Boolean = False
		Try
			If dbAdressen.IsMySQL Then
				bOK = InsertMySQL
			Else
				bOK = InsertAccess()
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function
	Private Function InsertAccess() As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.InsertAccess "
		Dim bOK As Boolean = False
		Try
			Dim conn As OleDbConnection = dbAdressen.getConnOleDB
			If Not IsNothing(conn) Then
				Using conn

					' OleDb binds '?' placeholders by position, so the parameters below must be
					' added in the same order as this column list; their @ names are only labels.
					Dim sSQL As String = "INSERT INTO " & TableName _
					& " ([KalID], [eTerminID], [eTerminCalID], [eTerminSyncTime], [eTerminSyncMaster], [eTerminExternalID]) " _
					& "VALUES (?, ?, ?, ?, ?, ?)"

					Using cmd As New OleDbCommand(sSQL, conn)
						cmd.Parameters.Add("@KalID", OleDbType.Integer).Value = Me.KalID
						' The text values go through c_left with limits of 50, 10 and 50, and the
						' same limits appear in all four write methods, so a change to a column
						' width has to be repeated in each of them.
						cmd.Parameters.Add("@eTerminID", OleDbType.VarChar).Value = c_left(Me.eTerminID, 50)
						cmd.Parameters.Add("@eTerminCalID", OleDbType.Integer).Value = Me.eTerminCalID
						' Called between eTerminCalID and eTerminSyncMaster so that, under
						' positional binding, whatever it adds takes the fourth slot.
						cmdPars_AddDate(cmd, "eTerminSyncTime", Me.eTerminSyncTime)
						cmd.Parameters.Add("@eTerminSyncMaster", OleDbType.VarChar).Value = c_left(Me.eTerminSyncMaster, 10)
						cmd.Parameters.Add("@eTerminExternalID", OleDbType.VarChar).Value = c_left(Me.eTerminExternalID, 50)
						Try
							conn.Open()
							' Its return value is ignored, so bOK only records that no exception
							' occurred.
							cmd.ExecuteScalar()
							conn.Close()
							bOK = True
						Catch ex As Exception
							' A State of 0 is ConnectionState.Closed, so only a connection that
							' was actually opened gets closed here.
							If conn.State <> 0 Then
								conn.Close()
							End If
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function
	Private Function InsertMySQL() As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.InsertMySQL "
		Dim bOK As Boolean = False
		Try
			Dim conn As MySqlConnection = dbAdressen.getConnMySQL
			If Not IsNothing(conn) Then
				Using conn

					' MySqlClient binds parameters by name, so unlike the OleDb version, the order
					' of the AddWithValue calls does not matter; the backticks quote the column
					' names.
					Dim sSQL As String = "INSERT INTO " & TableName _
					& " (`KalID`, `eTerminID`, `eTerminCalID`, `eTerminSyncTime`, `eTerminSyncMaster`, `eTerminExternalID`) " _
					& "VALUES (@KalID, @eTerminID, @eTerminCalID, @eTerminSyncTime, @eTerminSyncMaster, @eTerminExternalID)"

					Using cmd As New MySqlCommand(sSQL, conn)
						cmd.Parameters.AddWithValue("@KalID", Me.KalID)
						cmd.Parameters.AddWithValue("@eTerminID", c_left(Me.eTerminID, 50))
						cmd.Parameters.AddWithValue("@eTerminCalID", Me.eTerminCalID)
						' The same helper also receives a MySqlCommand here, so it serves both
						' providers.
						cmdPars_AddDate(cmd, "eTerminSyncTime", Me.eTerminSyncTime)
						cmd.Parameters.AddWithValue("@eTerminSyncMaster", c_left(Me.eTerminSyncMaster, 10))
						cmd.Parameters.AddWithValue("@eTerminExternalID", c_left(Me.eTerminExternalID, 50))
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							bOK = True
						Catch ex As Exception
							If conn.State <> 0 Then
								conn.Close()
							End If
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function

	''' <summary>
	''' Writes every property except KalID to the row whose KalID equals Me.KalID; the affected-row
	''' count is not checked, so a missing row still gives True.
	''' </summary>
	Public Function Update() As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.Update "
		Dim bOK As Boolean = False
		Try
			If dbAdressen.IsMySQL Then
				bOK = UpdateMySQL()
			Else
				bOK = UpdateAccess()
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function
	''' <summary>
	''' Unlike its MySQL twin, this is Public, so a direct call skips the IsMySQL check in Update.
	''' </summary>
	Public Function UpdateAccess() As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.Update "
		Dim bOK As Boolean = False
		Try
			Dim conn As OleDbConnection = dbAdressen.getConnOleDB
			If Not IsNothing(conn) Then
				Using conn

					' KalID is appended as a literal rather than bound (KalID 17 gives WHERE KalID
					' = 17), so only the five SET placeholders are bound, in this order.
					Dim sSQL As String = "UPDATE " & TableName _
					& " SET " _
					& " [eTerminID] = ?" _
					& ", [eTerminCalID] = ?" _
					& ", [eTerminSyncTime] = ?" _
					& ", [eTerminSyncMaster] = ?" _
					& ", [eTerminExternalID] = ? " _
					& " WHERE KalID = " & Me.KalID

					Using cmd As New OleDbCommand(sSQL, conn)
						cmd.Parameters.Add("@eTerminID", OleDbType.VarChar).Value = c_left(Me.eTerminID, 50)
						cmd.Parameters.Add("@eTerminCalID", OleDbType.Integer).Value = Me.eTerminCalID
						cmdPars_AddDate(cmd, "eTerminSyncTime", Me.eTerminSyncTime)
						cmd.Parameters.Add("@eTerminSyncMaster", OleDbType.VarChar).Value = c_left(Me.eTerminSyncMaster, 10)
						cmd.Parameters.Add("@eTerminExternalID", OleDbType.VarChar).Value = c_left(Me.eTerminExternalID, 50)
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							bOK = True
						Catch ex As Exception
							If conn.State <> 0 Then
								conn.Close()
							End If
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function
	Private Function UpdateMySQL() As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.Update "
		Dim bOK As Boolean = False
		Try
			Dim conn As MySqlConnection = dbAdressen.getConnMySQL
			If Not IsNothing(conn) Then
				Using conn

					' As in UpdateAccess, KalID goes into the WHERE clause as a literal, while the
					' SET values are bound by name.
					Dim sSQL As String = "UPDATE " & TableName _
					& " SET " _
					& " `eTerminID`=@eTerminID" _
					& ", `eTerminCalID`=@eTerminCalID" _
					& ", `eTerminSyncTime`=@eTerminSyncTime" _
					& ", `eTerminSyncMaster`=@eTerminSyncMaster" _
					& ", `eTerminExternalID`=@eTerminExternalID " _
					& " WHERE KalID = " & Me.KalID

					Using cmd As New MySqlCommand(sSQL, conn)
						cmd.Parameters.AddWithValue("@eTerminID", c_left(Me.eTerminID, 50))
						cmd.Parameters.AddWithValue("@eTerminCalID", Me.eTerminCalID)
						cmdPars_AddDate(cmd, "eTerminSyncTime", Me.eTerminSyncTime)
						cmd.Parameters.AddWithValue("@eTerminSyncMaster", c_left(Me.eTerminSyncMaster, 10))
						cmd.Parameters.AddWithValue("@eTerminExternalID", c_left(Me.eTerminExternalID, 50))
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							bOK = True
						Catch ex As Exception
							If conn.State <> 0 Then
								conn.Close()
							End If
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function


	''' <summary>
	''' The filter is appended after WHERE without the '*' rewrite used by reads, so an empty
	''' sFilter yields a statement ending in where, which the database rejects, and the method
	''' returns False.
	''' </summary>
	Public Function DeleteByFilter(sFilter As String) As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.DeleteByFilter "
		Dim bOK As Boolean = False
		Try
			If dbAdressen.IsMySQL Then
				bOK = DeleteByFilterMySQL(sFilter)
			Else
				bOK = DeleteByFilterAccess(sFilter)
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function
	''' <summary>
	''' Runs the DELETE through OleDb and returns True when no exception occurred, however many rows
	''' were removed.
	''' </summary>
	Private Function DeleteByFilterAccess(sFilter As String) As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.DeleteByFilterMySQL "
		Dim bOK As Boolean = False
		Try
			Dim conn As OleDbConnection = dbAdressen.getConnOleDB
			If Not IsNothing(conn) Then
				Using conn

					Dim sSQL As String = "Delete from " & TableName & " where " & sFilter

					Using cmd As New OleDbCommand(sSQL, conn)
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							bOK = True
						Catch ex As Exception
							If conn.State <> 0 Then
								conn.Close()
							End If
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function
	''' <summary>
	''' Does the same job as DeleteByFilterAccess through MySqlClient, with the same raw filter and
	''' Boolean result.
	''' </summary>
	Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
		Const csFunc As String = "Function Tab_eTermin_Sync_Base.DeleteByFilterAccess "
		Dim bOK As Boolean = False
		Try
			Dim conn As MySqlConnection = dbAdressen.getConnMySQL
			If Not IsNothing(conn) Then
				Using conn

					Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter

					Using cmd As New MySqlCommand(sSQL, conn)
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							bOK = True
						Catch ex As Exception
							If conn.State <> 0 Then
								conn.Close()
							End If
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return bOK
	End Function

End Class
