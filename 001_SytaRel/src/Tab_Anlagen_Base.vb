Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Base class that holds one row of the Anlagen table in its properties and moves it to and from
''' the database. Every public read, insert, update and delete checks dbAdressen.IsMySQL and then
''' runs either an OleDb variant or a MySQL variant with the same logic. Errors are passed to
''' msgError instead of being thrown, so callers learn about failure only through the Boolean
''' results and NoMatch.
''' </summary>
Public MustInherit Class Tab_Anlagen_Base
	''' <summary>
	''' Group name handed to DB_Check_Init by both constructors; property initializers run before a
	''' constructor body, so the call always sees "ADRESSEN" unless a derived class sets it earlier.
	''' </summary>
	Public Property DBGrp As String = "ADRESSEN"
	''' <summary>
	''' Concatenated unquoted into every SELECT, INSERT, UPDATE and DELETE statement, so changing it
	''' redirects all four operations to another table with the same columns.
	''' </summary>
	Public Property TableName As String = "Anlagen"
	''' <summary>
	''' Read result flag: each read sets it True before querying and False only after a row has been
	''' copied. A new object starts with False, so it reports a match until the first read runs.
	''' </summary>
	Public Property NoMatch As Boolean = False
	''' <summary>
	''' Key of the row. Reads overwrite it from the database, Update uses it in its WHERE clause,
	''' and Insert neither sends it nor reads back a new value.
	''' </summary>
	Public Property AnlID As Integer = 0
	''' <summary>
	''' Written only by Insert. The UPDATE statements leave ObjID and AnlTypeID out, so changing
	''' them on a loaded row and calling Update has no effect in the database.
	''' </summary>
	Public Property ObjID As Integer = 0
	''' <summary>
	''' Sent through c_left with 36 on both insert and update.
	''' </summary>
	Public Property GUID As String = ""
	Public Property AnlTypeID As Integer = 0
	Public Property Hinweis As String = ""
	''' <summary>
	''' Has no initializer, so it holds the Date default until a read fills it. Both writers pass it
	''' through cmdPars_AddDate rather than adding the parameter directly.
	''' </summary>
	Public Property LetzteWartung As Date
	''' <summary>
	''' Hinweis and Spezielles are written as they are, without the c_left call that GUID and the
	''' Anl fields go through.
	''' </summary>
	Public Property Spezielles As String = ""
	''' <summary>
	''' Anl01 to Anl60 are sixty string columns handled identically. Each is read with col_Str and
	''' written through c_left with 50, in numeric order, in every statement below.
	''' </summary>
	Public Property Anl01 As String = ""
	Public Property Anl02 As String = ""
	Public Property Anl03 As String = ""
	Public Property Anl04 As String = ""
	Public Property Anl05 As String = ""
	Public Property Anl06 As String = ""
	Public Property Anl07 As String = ""
	Public Property Anl08 As String = ""
	Public Property Anl09 As String = ""
	Public Property Anl10 As String = ""
	Public Property Anl11 As String = ""
	Public Property Anl12 As String = ""
	Public Property Anl13 As String = ""
	Public Property Anl14 As String = ""
	Public Property Anl15 As String = ""
	Public Property Anl16 As String = ""
	Public Property Anl17 As String = ""
	Public Property Anl18 As String = ""
	Public Property Anl19 As String = ""
	Public Property Anl20 As String = ""
	Public Property Anl21 As String = ""
	Public Property Anl22 As String = ""
	Public Property Anl23 As String = ""
	Public Property Anl24 As String = ""
	Public Property Anl25 As String = ""
	Public Property Anl26 As String = ""
	Public Property Anl27 As String = ""
	Public Property Anl28 As String = ""
	Public Property Anl29 As String = ""
	Public Property Anl30 As String = ""
	Public Property Anl31 As String = ""
	Public Property Anl32 As String = ""
	Public Property Anl33 As String = ""
	Public Property Anl34 As String = ""
	Public Property Anl35 As String = ""
	Public Property Anl36 As String = ""
	Public Property Anl37 As String = ""
	Public Property Anl38 As String = ""
	Public Property Anl39 As String = ""
	Public Property Anl40 As String = ""
	Public Property Anl41 As String = ""
	Public Property Anl42 As String = ""
	Public Property Anl43 As String = ""
	Public Property Anl44 As String = ""
	Public Property Anl45 As String = ""
	Public Property Anl46 As String = ""
	Public Property Anl47 As String = ""
	Public Property Anl48 As String = ""
	Public Property Anl49 As String = ""
	Public Property Anl50 As String = ""
	Public Property Anl51 As String = ""
	Public Property Anl52 As String = ""
	Public Property Anl53 As String = ""
	Public Property Anl54 As String = ""
	Public Property Anl55 As String = ""
	Public Property Anl56 As String = ""
	Public Property Anl57 As String = ""
	Public Property Anl58 As String = ""
	Public Property Anl59 As String = ""
	Public Property Anl60 As String = ""
	''' <summary>
	''' Only prepares the database group; every property keeps its initializer value until Read or
	''' ReadByFilter is called.
	''' </summary>
	Public Sub New()
		Call DB_Check_Init(DBGrp)
	End Sub
	''' <summary>
	''' Loads the row whose AnlID equals the argument. The constructor never throws for a database
	''' error: msgError reports it and the caller must check NoMatch to know whether a row was
	''' found.
	''' </summary>
	Public Sub New(ByVal _AnlID As Integer)
		Dim jobname As String = "Sub Tab_Anlagen_Base.new "

		Try
			Call DB_Check_Init(DBGrp)
			AnlID = _AnlID
			' Builds a plain numeric filter, for example _AnlID = 42 gives "AnlID = 42", which
			' ReadByFilter places after WHERE.
			Dim sFilter As String = "AnlID = " & AnlID
			Call ReadByFilter(sFilter)
		Catch ex As Exception
			Call msgError(ex, "")
		End Try
	End Sub
	''' <summary>
	''' Same lookup as the key constructor but without DB_Check_Init, so the database group must
	''' already be set up. If no row exists, AnlID keeps the requested value while all other
	''' properties keep whatever an earlier read left in them.
	''' </summary>
	Public Function Read(ByVal _AnlID As Integer) As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.Read "
		Try
			AnlID = _AnlID
			Dim sFilter As String = "AnlID = " & AnlID
			Call ReadByFilter(sFilter)
		Catch ex As Exception
			Call msgError(ex, "")
		End Try
		' Reads NoMatch after the call instead of using ReadByFilter's return value; both give the
		' same answer because ReadByFilter also returns Not NoMatch.
		Return (Not NoMatch)
	End Function
	''' <summary>
	''' sFilter is raw SQL text for the WHERE clause and sOrderBy raw text for ORDER BY, both
	''' inserted without quoting. Only the first row returned is loaded, so sOrderBy decides which
	''' row that is when the filter matches several.
	''' </summary>
	Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.ReadByFilter " & sFilter
		Try
			' If IsMySQL itself throws, neither variant runs, NoMatch is not reset, and the result
			' reflects the previous read.
			If dbAdressen.IsMySQL Then
				Call ReadByFilterMySQL(sFilter, sOrderBy)
			Else
				Call ReadByFilterAccess(sFilter, sOrderBy)
			End If
		Catch ex As Exception
			Call msgError(ex, "")
		End Try
		Return (Not NoMatch)
	End Function
	''' <summary>
	''' OleDb read path. It builds the SELECT, opens the connection, copies the first row into the
	''' properties and returns Not NoMatch.
	''' </summary>
	Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.ReadByFilterAccess " & sFilter
		Try
			Dim conn As OleDbConnection
			Dim sSql As String

			' Set before anything can fail, so every early exit or caught exception below leaves
			' the method returning False.
			NoMatch = True
			' When no connection object is available the whole block is skipped and the method
			' returns False without reporting an error.
			conn = dbAdressen.getConnOleDB()
			If Not IsNothing(conn) Then
				' Using on the existing connection disposes it when the block ends, including
				' after an exception caught inside.
				Using (conn)
					sSql = "SELECT * FROM " & TableName
					' An empty filter adds no WHERE clause, so the first row of the whole table
					' (in sOrderBy order if given) is loaded.
					If Len(sFilter) <> 0 Then
						' Every asterisk in the filter becomes a percent sign, so a caller can
						' write "Hinweis LIKE 'Pump*'" and the database receives "Hinweis LIKE
						' 'Pump%'". This also changes asterisks inside quoted literals.
						sFilter = Replace(sFilter, "*", "%", Compare:=vbTextCompare)
						sSql = sSql & " WHERE " & sFilter
					End If
					If Len(sOrderBy) <> 0 Then
						sSql = sSql & " ORDER BY " & sOrderBy
					End If

					Using cmd As OleDbCommand = New OleDbCommand(sSql, conn)
						Try
							conn.Open()
							Dim rdr As OleDbDataReader = cmd.ExecuteReader()
							' The loop body runs at most once because of Exit While. With no
							' matching row nothing is assigned and the properties keep their
							' previous values.
							While rdr.Read
								' Columns are fetched by name through the col_int, col_Str and
								' col_date helpers, so the order of these assignments does not
								' depend on the column order of SELECT *.
								AnlID = col_int(rdr, "AnlID")
								ObjID = col_int(rdr, "ObjID")
								GUID = col_Str(rdr, "GUID")
								AnlTypeID = col_int(rdr, "AnlTypeID")
								Hinweis = col_Str(rdr, "Hinweis")
								LetzteWartung = col_date(rdr, "LetzteWartung")
								Spezielles = col_Str(rdr, "Spezielles")
								Anl01 = col_Str(rdr, "Anl01")
								Anl02 = col_Str(rdr, "Anl02")
								Anl03 = col_Str(rdr, "Anl03")
								Anl04 = col_Str(rdr, "Anl04")
								Anl05 = col_Str(rdr, "Anl05")
								Anl06 = col_Str(rdr, "Anl06")
								Anl07 = col_Str(rdr, "Anl07")
								Anl08 = col_Str(rdr, "Anl08")
								Anl09 = col_Str(rdr, "Anl09")
								Anl10 = col_Str(rdr, "Anl10")
								Anl11 = col_Str(rdr, "Anl11")
								Anl12 = col_Str(rdr, "Anl12")
								Anl13 = col_Str(rdr, "Anl13")
								Anl14 = col_Str(rdr, "Anl14")
								Anl15 = col_Str(rdr, "Anl15")
								Anl16 = col_Str(rdr, "Anl16")
								Anl17 = col_Str(rdr, "Anl17")
								Anl18 = col_Str(rdr, "Anl18")
								Anl19 = col_Str(rdr, "Anl19")
								Anl20 = col_Str(rdr, "Anl20")
								Anl21 = col_Str(rdr, "Anl21")
								Anl22 = col_Str(rdr, "Anl22")
								Anl23 = col_Str(rdr, "Anl23")
								Anl24 = col_Str(rdr, "Anl24")
								Anl25 = col_Str(rdr, "Anl25")
								Anl26 = col_Str(rdr, "Anl26")
								Anl27 = col_Str(rdr, "Anl27")
								Anl28 = col_Str(rdr, "Anl28")
								Anl29 = col_Str(rdr, "Anl29")
								Anl30 = col_Str(rdr, "Anl30")
								Anl31 = col_Str(rdr, "Anl31")
								Anl32 = col_Str(rdr, "Anl32")
								Anl33 = col_Str(rdr, "Anl33")
								Anl34 = col_Str(rdr, "Anl34")
								Anl35 = col_Str(rdr, "Anl35")
								Anl36 = col_Str(rdr, "Anl36")
								Anl37 = col_Str(rdr, "Anl37")
								Anl38 = col_Str(rdr, "Anl38")
								Anl39 = col_Str(rdr, "Anl39")
								Anl40 = col_Str(rdr, "Anl40")
								Anl41 = col_Str(rdr, "Anl41")
								Anl42 = col_Str(rdr, "Anl42")
								Anl43 = col_Str(rdr, "Anl43")
								Anl44 = col_Str(rdr, "Anl44")
								Anl45 = col_Str(rdr, "Anl45")
								Anl46 = col_Str(rdr, "Anl46")
								Anl47 = col_Str(rdr, "Anl47")
								Anl48 = col_Str(rdr, "Anl48")
								Anl49 = col_Str(rdr, "Anl49")
								Anl50 = col_Str(rdr, "Anl50")
								Anl51 = col_Str(rdr, "Anl51")
								Anl52 = col_Str(rdr, "Anl52")
								Anl53 = col_Str(rdr, "Anl53")
								Anl54 = col_Str(rdr, "Anl54")
								Anl55 = col_Str(rdr, "Anl55")
								Anl56 = col_Str(rdr, "Anl56")
								Anl57 = col_Str(rdr, "Anl57")
								Anl58 = col_Str(rdr, "Anl58")
								Anl59 = col_Str(rdr, "Anl59")
								Anl60 = col_Str(rdr, "Anl60")
								' Set only after all sixty-seven columns have been copied. If a
								' column read throws partway, the earlier properties hold new
								' values, the later ones hold old values, and NoMatch stays True.
								NoMatch = False
								Exit While
							End While
							' Closed explicitly on success; on failure the catch below reports the
							' error and the enclosing Using disposes the connection.
							conn.Close()
						Catch ex As Exception
							' Errors from Open, ExecuteReader or a column read end up here; unless
							' the failure came after the NoMatch assignment, the method returns
							' False.
							Call msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			' Catches failures outside the inner block, such as one from getConnOleDB itself.
			Call msgError(ex, "")
		End Try
		Return (Not NoMatch)
	End Function
	''' <summary>
	''' MySQL read path. It mirrors ReadByFilterAccess step for step, including the asterisk
	''' replacement, the single-row copy and the NoMatch handling, and uses the MySqlClient types
	''' instead.
	''' </summary>
	Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.Read "
		Try
			Dim conn As MySqlConnection
			Dim sSql As String

			' Same early reset as the OleDb path, so a missing connection or any error gives
			' False.
			NoMatch = True
			conn = dbAdressen.getConnMySQL()
			If Not IsNothing(conn) Then
				Using (conn)
					sSql = "SELECT * FROM " & TableName
					If Len(sFilter) <> 0 Then
						' Identical wildcard rewrite, so a filter written once behaves the same on
						' both engines.
						sFilter = Replace(sFilter, "*", "%", Compare:=vbTextCompare)
						sSql = sSql & " WHERE " & sFilter
					End If
					If Len(sOrderBy) <> 0 Then
						sSql = sSql & " ORDER BY " & sOrderBy
					End If

					Using cmd As MySqlCommand = New MySqlCommand(sSql, conn)
						Try
							conn.Open()
							Dim rdr As MySqlDataReader = cmd.ExecuteReader()
							' Only the first row is copied, as in the OleDb path, and NoMatch
							' becomes False after the last column.
							While rdr.Read
								AnlID = col_int(rdr, "AnlID")
								ObjID = col_int(rdr, "ObjID")
								GUID = col_Str(rdr, "GUID")
								AnlTypeID = col_int(rdr, "AnlTypeID")
								Hinweis = col_Str(rdr, "Hinweis")
								LetzteWartung = col_date(rdr, "LetzteWartung")
								Spezielles = col_Str(rdr, "Spezielles")
								Anl01 = col_Str(rdr, "Anl01")
								Anl02 = col_Str(rdr, "Anl02")
								Anl03 = col_Str(rdr, "Anl03")
								Anl04 = col_Str(rdr, "Anl04")
								Anl05 = col_Str(rdr, "Anl05")
								Anl06 = col_Str(rdr, "Anl06")
								Anl07 = col_Str(rdr, "Anl07")
								Anl08 = col_Str(rdr, "Anl08")
								Anl09 = col_Str(rdr, "Anl09")
								Anl10 = col_Str(rdr, "Anl10")
								Anl11 = col_Str(rdr, "Anl11")
								Anl12 = col_Str(rdr, "Anl12")
								Anl13 = col_Str(rdr, "Anl13")
								Anl14 = col_Str(rdr, "Anl14")
								Anl15 = col_Str(rdr, "Anl15")
								Anl16 = col_Str(rdr, "Anl16")
								Anl17 = col_Str(rdr, "Anl17")
								Anl18 = col_Str(rdr, "Anl18")
								Anl19 = col_Str(rdr, "Anl19")
								Anl20 = col_Str(rdr, "Anl20")
								Anl21 = col_Str(rdr, "Anl21")
								Anl22 = col_Str(rdr, "Anl22")
								Anl23 = col_Str(rdr, "Anl23")
								Anl24 = col_Str(rdr, "Anl24")
								Anl25 = col_Str(rdr, "Anl25")
								Anl26 = col_Str(rdr, "Anl26")
								Anl27 = col_Str(rdr, "Anl27")
								Anl28 = col_Str(rdr, "Anl28")
								Anl29 = col_Str(rdr, "Anl29")
								Anl30 = col_Str(rdr, "Anl30")
								Anl31 = col_Str(rdr, "Anl31")
								Anl32 = col_Str(rdr, "Anl32")
								Anl33 = col_Str(rdr, "Anl33")
								Anl34 = col_Str(rdr, "Anl34")
								Anl35 = col_Str(rdr, "Anl35")
								Anl36 = col_Str(rdr, "Anl36")
								Anl37 = col_Str(rdr, "Anl37")
								Anl38 = col_Str(rdr, "Anl38")
								Anl39 = col_Str(rdr, "Anl39")
								Anl40 = col_Str(rdr, "Anl40")
								Anl41 = col_Str(rdr, "Anl41")
								Anl42 = col_Str(rdr, "Anl42")
								Anl43 = col_Str(rdr, "Anl43")
								Anl44 = col_Str(rdr, "Anl44")
								Anl45 = col_Str(rdr, "Anl45")
								Anl46 = col_Str(rdr, "Anl46")
								Anl47 = col_Str(rdr, "Anl47")
								Anl48 = col_Str(rdr, "Anl48")
								Anl49 = col_Str(rdr, "Anl49")
								Anl50 = col_Str(rdr, "Anl50")
								Anl51 = col_Str(rdr, "Anl51")
								Anl52 = col_Str(rdr, "Anl52")
								Anl53 = col_Str(rdr, "Anl53")
								Anl54 = col_Str(rdr, "Anl54")
								Anl55 = col_Str(rdr, "Anl55")
								Anl56 = col_Str(rdr, "Anl56")
								Anl57 = col_Str(rdr, "Anl57")
								Anl58 = col_Str(rdr, "Anl58")
								Anl59 = col_Str(rdr, "Anl59")
								Anl60 = col_Str(rdr, "Anl60")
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
		Return (Not NoMatch)
	End Function
	''' <summary>
	''' Returns True only when the chosen engine method executed the INSERT without an exception.
	''' The new row's key is not read back, so AnlID on this object does not change.
	''' </summary>
	Public Function Insert() As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.Insert "
		Dim result As Boolean = False

		Try
			If dbAdressen.IsMySQL Then
				result = InsertMySQL()
			Else
				' The engine methods catch their own errors, so this outer catch only sees
				' failures from the IsMySQL check.
				result = InsertAccess()
			End If
		Catch ex As Exception
			Call msgError(ex, "")
		End Try
		Return result
	End Function
	''' <summary>
	''' OleDb insert path: it builds a positional INSERT, binds all sixty-six values and executes it
	''' on a freshly opened connection.
	''' </summary>
	Private Function InsertAccess() As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.InsertAccess "
		Dim result As Boolean = False

		Try
			Dim conn As OleDbConnection
			Dim sSql As String

			conn = dbAdressen.getConnOleDB()
			If Not IsNothing(conn) Then
				Using (conn)
					' AnlID is absent from the column list. The statement has sixty-six columns
					' (six fixed ones plus Anl01 to Anl60) and sixty-six question marks, and
					' brackets quote the names for OleDb.
					sSql = "INSERT INTO " & TableName & " ([ObjID], [GUID], [AnlTypeID], [Hinweis], [LetzteWartung], [Spezielles], [Anl01], [Anl02], [Anl03], [Anl04], [Anl05], [Anl06], [Anl07], [Anl08], [Anl09], [Anl10], [Anl11], [Anl12], [Anl13], [Anl14], [Anl15], [Anl16], [Anl17], [Anl18], [Anl19], [Anl20], [Anl21], [Anl22], [Anl23], [Anl24], [Anl25], [Anl26], [Anl27], [Anl28], [Anl29], [Anl30], [Anl31], [Anl32], [Anl33], [Anl34], [Anl35], [Anl36], [Anl37], [Anl38], [Anl39], [Anl40], [Anl41], [Anl42], [Anl43], [Anl44], [Anl45], [Anl46], [Anl47], [Anl48], [Anl49], [Anl50], [Anl51], [Anl52], [Anl53], [Anl54], [Anl55], [Anl56], [Anl57], [Anl58], [Anl59], [Anl60]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
					Using cmd As OleDbCommand = New OleDbCommand(sSql, conn)
						' OleDb binds ? placeholders strictly by position, not by name. The
						' parameters must therefore be added in exactly the column order above,
						' and inserting or moving one line shifts every later value into the wrong
						' column.
						cmd.Parameters.Add("@ObjID", OleDbType.Integer).Value = ObjID
						' GUID goes through c_left with 36, and each Anl field below with 50.
						cmd.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)
						cmd.Parameters.Add("@AnlTypeID", OleDbType.Integer).Value = AnlTypeID
						cmd.Parameters.Add("@Hinweis", OleDbType.VarChar).Value = Hinweis
						' Must stay between Hinweis and Spezielles, because on OleDb the date
						' parameter fills the fifth placeholder.
						cmdPars_AddDate(cmd, "LetzteWartung", LetzteWartung)
						cmd.Parameters.Add("@Spezielles", OleDbType.VarChar).Value = Spezielles
						cmd.Parameters.Add("@Anl01", OleDbType.VarChar).Value = c_left(Anl01, 50)
						cmd.Parameters.Add("@Anl02", OleDbType.VarChar).Value = c_left(Anl02, 50)
						cmd.Parameters.Add("@Anl03", OleDbType.VarChar).Value = c_left(Anl03, 50)
						cmd.Parameters.Add("@Anl04", OleDbType.VarChar).Value = c_left(Anl04, 50)
						cmd.Parameters.Add("@Anl05", OleDbType.VarChar).Value = c_left(Anl05, 50)
						cmd.Parameters.Add("@Anl06", OleDbType.VarChar).Value = c_left(Anl06, 50)
						cmd.Parameters.Add("@Anl07", OleDbType.VarChar).Value = c_left(Anl07, 50)
						cmd.Parameters.Add("@Anl08", OleDbType.VarChar).Value = c_left(Anl08, 50)
						cmd.Parameters.Add("@Anl09", OleDbType.VarChar).Value = c_left(Anl09, 50)
						cmd.Parameters.Add("@Anl10", OleDbType.VarChar).Value = c_left(Anl10, 50)
						cmd.Parameters.Add("@Anl11", OleDbType.VarChar).Value = c_left(Anl11, 50)
						cmd.Parameters.Add("@Anl12", OleDbType.VarChar).Value = c_left(Anl12, 50)
						cmd.Parameters.Add("@Anl13", OleDbType.VarChar).Value = c_left(Anl13, 50)
						cmd.Parameters.Add("@Anl14", OleDbType.VarChar).Value = c_left(Anl14, 50)
						cmd.Parameters.Add("@Anl15", OleDbType.VarChar).Value = c_left(Anl15, 50)
						cmd.Parameters.Add("@Anl16", OleDbType.VarChar).Value = c_left(Anl16, 50)
						cmd.Parameters.Add("@Anl17", OleDbType.VarChar).Value = c_left(Anl17, 50)
						cmd.Parameters.Add("@Anl18", OleDbType.VarChar).Value = c_left(Anl18, 50)
						cmd.Parameters.Add("@Anl19", OleDbType.VarChar).Value = c_left(Anl19, 50)
						cmd.Parameters.Add("@Anl20", OleDbType.VarChar).Value = c_left(Anl20, 50)
						cmd.Parameters.Add("@Anl21", OleDbType.VarChar).Value = c_left(Anl21, 50)
						cmd.Parameters.Add("@Anl22", OleDbType.VarChar).Value = c_left(Anl22, 50)
						cmd.Parameters.Add("@Anl23", OleDbType.VarChar).Value = c_left(Anl23, 50)
						cmd.Parameters.Add("@Anl24", OleDbType.VarChar).Value = c_left(Anl24, 50)
						cmd.Parameters.Add("@Anl25", OleDbType.VarChar).Value = c_left(Anl25, 50)
						cmd.Parameters.Add("@Anl26", OleDbType.VarChar).Value = c_left(Anl26, 50)
						cmd.Parameters.Add("@Anl27", OleDbType.VarChar).Value = c_left(Anl27, 50)
						cmd.Parameters.Add("@Anl28", OleDbType.VarChar).Value = c_left(Anl28, 50)
						cmd.Parameters.Add("@Anl29", OleDbType.VarChar).Value = c_left(Anl29, 50)
						cmd.Parameters.Add("@Anl30", OleDbType.VarChar).Value = c_left(Anl30, 50)
						cmd.Parameters.Add("@Anl31", OleDbType.VarChar).Value = c_left(Anl31, 50)
						cmd.Parameters.Add("@Anl32", OleDbType.VarChar).Value = c_left(Anl32, 50)
						cmd.Parameters.Add("@Anl33", OleDbType.VarChar).Value = c_left(Anl33, 50)
						cmd.Parameters.Add("@Anl34", OleDbType.VarChar).Value = c_left(Anl34, 50)
						cmd.Parameters.Add("@Anl35", OleDbType.VarChar).Value = c_left(Anl35, 50)
						cmd.Parameters.Add("@Anl36", OleDbType.VarChar).Value = c_left(Anl36, 50)
						cmd.Parameters.Add("@Anl37", OleDbType.VarChar).Value = c_left(Anl37, 50)
						cmd.Parameters.Add("@Anl38", OleDbType.VarChar).Value = c_left(Anl38, 50)
						cmd.Parameters.Add("@Anl39", OleDbType.VarChar).Value = c_left(Anl39, 50)
						cmd.Parameters.Add("@Anl40", OleDbType.VarChar).Value = c_left(Anl40, 50)
						cmd.Parameters.Add("@Anl41", OleDbType.VarChar).Value = c_left(Anl41, 50)
						cmd.Parameters.Add("@Anl42", OleDbType.VarChar).Value = c_left(Anl42, 50)
						cmd.Parameters.Add("@Anl43", OleDbType.VarChar).Value = c_left(Anl43, 50)
						cmd.Parameters.Add("@Anl44", OleDbType.VarChar).Value = c_left(Anl44, 50)
						cmd.Parameters.Add("@Anl45", OleDbType.VarChar).Value = c_left(Anl45, 50)
						cmd.Parameters.Add("@Anl46", OleDbType.VarChar).Value = c_left(Anl46, 50)
						cmd.Parameters.Add("@Anl47", OleDbType.VarChar).Value = c_left(Anl47, 50)
						cmd.Parameters.Add("@Anl48", OleDbType.VarChar).Value = c_left(Anl48, 50)
						cmd.Parameters.Add("@Anl49", OleDbType.VarChar).Value = c_left(Anl49, 50)
						cmd.Parameters.Add("@Anl50", OleDbType.VarChar).Value = c_left(Anl50, 50)
						cmd.Parameters.Add("@Anl51", OleDbType.VarChar).Value = c_left(Anl51, 50)
						cmd.Parameters.Add("@Anl52", OleDbType.VarChar).Value = c_left(Anl52, 50)
						cmd.Parameters.Add("@Anl53", OleDbType.VarChar).Value = c_left(Anl53, 50)
						cmd.Parameters.Add("@Anl54", OleDbType.VarChar).Value = c_left(Anl54, 50)
						cmd.Parameters.Add("@Anl55", OleDbType.VarChar).Value = c_left(Anl55, 50)
						cmd.Parameters.Add("@Anl56", OleDbType.VarChar).Value = c_left(Anl56, 50)
						cmd.Parameters.Add("@Anl57", OleDbType.VarChar).Value = c_left(Anl57, 50)
						cmd.Parameters.Add("@Anl58", OleDbType.VarChar).Value = c_left(Anl58, 50)
						cmd.Parameters.Add("@Anl59", OleDbType.VarChar).Value = c_left(Anl59, 50)
						cmd.Parameters.Add("@Anl60", OleDbType.VarChar).Value = c_left(Anl60, 50)
						Try
							' Open, execute and close happen inside this inner Try so that a
							' database error is reported and result stays False. ExecuteScalar's
							' return value is not used.
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							' Reached only when the statement ran without an exception.
							result = True
						Catch ex As Exception
							' Closes the connection if the failure happened after Open, before the
							' enclosing Using disposes it.
							If conn.State <> ConnectionState.Closed Then conn.Close()
							Call msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			' Catches failures outside the execution block, such as one from getConnOleDB; result
			' is still False then.
			Call msgError(ex, "")
		End Try
		Return (result)
	End Function
	''' <summary>
	''' MySQL insert path. It matches InsertAccess but uses named @ parameters and backtick-quoted
	''' column names.
	''' </summary>
	Private Function InsertMySQL() As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.InsertMySQL "
		Dim result As Boolean = False

		Try
			Dim conn As MySqlConnection
			Dim sSql As String

			conn = dbAdressen.getConnMySQL()
			If Not IsNothing(conn) Then
				Using (conn)
					' MySqlCommand matches each @name in the text to the parameter with the same
					' name. The names added below must match these tokens exactly, while their
					' order matters less than on OleDb.
					sSql = "INSERT INTO " & TableName & " (`ObjID`, `GUID`, `AnlTypeID`, `Hinweis`, `LetzteWartung`, `Spezielles`, `Anl01`, `Anl02`, `Anl03`, `Anl04`, `Anl05`, `Anl06`, `Anl07`, `Anl08`, `Anl09`, `Anl10`, `Anl11`, `Anl12`, `Anl13`, `Anl14`, `Anl15`, `Anl16`, `Anl17`, `Anl18`, `Anl19`, `Anl20`, `Anl21`, `Anl22`, `Anl23`, `Anl24`, `Anl25`, `Anl26`, `Anl27`, `Anl28`, `Anl29`, `Anl30`, `Anl31`, `Anl32`, `Anl33`, `Anl34`, `Anl35`, `Anl36`, `Anl37`, `Anl38`, `Anl39`, `Anl40`, `Anl41`, `Anl42`, `Anl43`, `Anl44`, `Anl45`, `Anl46`, `Anl47`, `Anl48`, `Anl49`, `Anl50`, `Anl51`, `Anl52`, `Anl53`, `Anl54`, `Anl55`, `Anl56`, `Anl57`, `Anl58`, `Anl59`, `Anl60`) VALUES (@ObjID, @GUID, @AnlTypeID, @Hinweis, @LetzteWartung, @Spezielles, @Anl01, @Anl02, @Anl03, @Anl04, @Anl05, @Anl06, @Anl07, @Anl08, @Anl09, @Anl10, @Anl11, @Anl12, @Anl13, @Anl14, @Anl15, @Anl16, @Anl17, @Anl18, @Anl19, @Anl20, @Anl21, @Anl22, @Anl23, @Anl24, @Anl25, @Anl26, @Anl27, @Anl28, @Anl29, @Anl30, @Anl31, @Anl32, @Anl33, @Anl34, @Anl35, @Anl36, @Anl37, @Anl38, @Anl39, @Anl40, @Anl41, @Anl42, @Anl43, @Anl44, @Anl45, @Anl46, @Anl47, @Anl48, @Anl49, @Anl50, @Anl51, @Anl52, @Anl53, @Anl54, @Anl55, @Anl56, @Anl57, @Anl58, @Anl59, @Anl60)"
					Using cmd As MySqlCommand = New MySqlCommand(sSql, conn)
						' AddWithValue infers each parameter type from the .NET value: Integer for
						' the two IDs, String for the text fields.
						cmd.Parameters.AddWithValue("@ObjID", ObjID)
						cmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
						cmd.Parameters.AddWithValue("@AnlTypeID", AnlTypeID)
						cmd.Parameters.AddWithValue("@Hinweis", Hinweis)
						' The same date helper is used here with a MySqlCommand, so it must add a
						' parameter whose name matches @LetzteWartung in the statement.
						cmdPars_AddDate(cmd, "LetzteWartung", LetzteWartung)
						cmd.Parameters.AddWithValue("@Spezielles", Spezielles)
						cmd.Parameters.AddWithValue("@Anl01", c_left(Anl01, 50))
						cmd.Parameters.AddWithValue("@Anl02", c_left(Anl02, 50))
						cmd.Parameters.AddWithValue("@Anl03", c_left(Anl03, 50))
						cmd.Parameters.AddWithValue("@Anl04", c_left(Anl04, 50))
						cmd.Parameters.AddWithValue("@Anl05", c_left(Anl05, 50))
						cmd.Parameters.AddWithValue("@Anl06", c_left(Anl06, 50))
						cmd.Parameters.AddWithValue("@Anl07", c_left(Anl07, 50))
						cmd.Parameters.AddWithValue("@Anl08", c_left(Anl08, 50))
						cmd.Parameters.AddWithValue("@Anl09", c_left(Anl09, 50))
						cmd.Parameters.AddWithValue("@Anl10", c_left(Anl10, 50))
						cmd.Parameters.AddWithValue("@Anl11", c_left(Anl11, 50))
						cmd.Parameters.AddWithValue("@Anl12", c_left(Anl12, 50))
						cmd.Parameters.AddWithValue("@Anl13", c_left(Anl13, 50))
						cmd.Parameters.AddWithValue("@Anl14", c_left(Anl14, 50))
						cmd.Parameters.AddWithValue("@Anl15", c_left(Anl15, 50))
						cmd.Parameters.AddWithValue("@Anl16", c_left(Anl16, 50))
						cmd.Parameters.AddWithValue("@Anl17", c_left(Anl17, 50))
						cmd.Parameters.AddWithValue("@Anl18", c_left(Anl18, 50))
						cmd.Parameters.AddWithValue("@Anl19", c_left(Anl19, 50))
						cmd.Parameters.AddWithValue("@Anl20", c_left(Anl20, 50))
						cmd.Parameters.AddWithValue("@Anl21", c_left(Anl21, 50))
						cmd.Parameters.AddWithValue("@Anl22", c_left(Anl22, 50))
						cmd.Parameters.AddWithValue("@Anl23", c_left(Anl23, 50))
						cmd.Parameters.AddWithValue("@Anl24", c_left(Anl24, 50))
						cmd.Parameters.AddWithValue("@Anl25", c_left(Anl25, 50))
						cmd.Parameters.AddWithValue("@Anl26", c_left(Anl26, 50))
						cmd.Parameters.AddWithValue("@Anl27", c_left(Anl27, 50))
						cmd.Parameters.AddWithValue("@Anl28", c_left(Anl28, 50))
						cmd.Parameters.AddWithValue("@Anl29", c_left(Anl29, 50))
						cmd.Parameters.AddWithValue("@Anl30", c_left(Anl30, 50))
						cmd.Parameters.AddWithValue("@Anl31", c_left(Anl31, 50))
						cmd.Parameters.AddWithValue("@Anl32", c_left(Anl32, 50))
						cmd.Parameters.AddWithValue("@Anl33", c_left(Anl33, 50))
						cmd.Parameters.AddWithValue("@Anl34", c_left(Anl34, 50))
						cmd.Parameters.AddWithValue("@Anl35", c_left(Anl35, 50))
						cmd.Parameters.AddWithValue("@Anl36", c_left(Anl36, 50))
						cmd.Parameters.AddWithValue("@Anl37", c_left(Anl37, 50))
						cmd.Parameters.AddWithValue("@Anl38", c_left(Anl38, 50))
						cmd.Parameters.AddWithValue("@Anl39", c_left(Anl39, 50))
						cmd.Parameters.AddWithValue("@Anl40", c_left(Anl40, 50))
						cmd.Parameters.AddWithValue("@Anl41", c_left(Anl41, 50))
						cmd.Parameters.AddWithValue("@Anl42", c_left(Anl42, 50))
						cmd.Parameters.AddWithValue("@Anl43", c_left(Anl43, 50))
						cmd.Parameters.AddWithValue("@Anl44", c_left(Anl44, 50))
						cmd.Parameters.AddWithValue("@Anl45", c_left(Anl45, 50))
						cmd.Parameters.AddWithValue("@Anl46", c_left(Anl46, 50))
						cmd.Parameters.AddWithValue("@Anl47", c_left(Anl47, 50))
						cmd.Parameters.AddWithValue("@Anl48", c_left(Anl48, 50))
						cmd.Parameters.AddWithValue("@Anl49", c_left(Anl49, 50))
						cmd.Parameters.AddWithValue("@Anl50", c_left(Anl50, 50))
						cmd.Parameters.AddWithValue("@Anl51", c_left(Anl51, 50))
						cmd.Parameters.AddWithValue("@Anl52", c_left(Anl52, 50))
						cmd.Parameters.AddWithValue("@Anl53", c_left(Anl53, 50))
						cmd.Parameters.AddWithValue("@Anl54", c_left(Anl54, 50))
						cmd.Parameters.AddWithValue("@Anl55", c_left(Anl55, 50))
						cmd.Parameters.AddWithValue("@Anl56", c_left(Anl56, 50))
						cmd.Parameters.AddWithValue("@Anl57", c_left(Anl57, 50))
						cmd.Parameters.AddWithValue("@Anl58", c_left(Anl58, 50))
						cmd.Parameters.AddWithValue("@Anl59", c_left(Anl59, 50))
						cmd.Parameters.AddWithValue("@Anl60", c_left(Anl60, 50))
						Try
							conn.Open()
							' As on the OleDb path, the scalar result is ignored and success means
							' only that no exception occurred.
							cmd.ExecuteScalar()
							conn.Close()
							result = True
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
		Return (result)
	End Function
	''' <summary>
	''' Writes the current property values to the row whose key equals AnlID. It returns True when
	''' the statement runs, whether or not any row matched.
	''' </summary>
	Public Function Update() As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.Update "
		Dim result As Boolean = False

		Try
			If dbAdressen.IsMySQL Then
				result = UpdateMySQL()
			Else
				result = UpdateAccess()
			End If
		Catch ex As Exception
			Call msgError(ex, "")
		End Try
		Return result
	End Function
	''' <summary>
	''' OleDb update path. SET covers GUID, Hinweis, LetzteWartung, Spezielles and Anl01 to Anl60,
	''' and the key is appended as literal text.
	''' </summary>
	Public Function UpdateAccess() As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.Update "
		Dim result As Boolean = False

		Try
			Dim conn As OleDbConnection
			Dim sSql As String

			conn = dbAdressen.getConnOleDB()
			If Not IsNothing(conn) Then
				Using (conn)
					' ObjID and AnlTypeID are not in the SET list, so they keep their stored
					' values. AnlID is concatenated as a number, for example AnlID = 42 gives
					' "WHERE AnlID = 42"; on an object that was never read, AnlID is 0 and the
					' WHERE targets AnlID = 0.
					sSql = "UPDATE " & TableName & " SET " &
							" [GUID] = ?, [Hinweis] = ?, [LetzteWartung] = ?, [Spezielles] = ?, [Anl01] = ?, [Anl02] = ?, [Anl03] = ?, [Anl04] = ?, [Anl05] = ?, [Anl06] = ?, [Anl07] = ?, [Anl08] = ?, [Anl09] = ?, [Anl10] = ?, [Anl11] = ?, [Anl12] = ?, [Anl13] = ?, [Anl14] = ?, [Anl15] = ?, [Anl16] = ?, [Anl17] = ?, [Anl18] = ?, [Anl19] = ?, [Anl20] = ?, [Anl21] = ?, [Anl22] = ?, [Anl23] = ?, [Anl24] = ?, [Anl25] = ?, [Anl26] = ?, [Anl27] = ?, [Anl28] = ?, [Anl29] = ?, [Anl30] = ?, [Anl31] = ?, [Anl32] = ?, [Anl33] = ?, [Anl34] = ?, [Anl35] = ?, [Anl36] = ?, [Anl37] = ?, [Anl38] = ?, [Anl39] = ?, [Anl40] = ?, [Anl41] = ?, [Anl42] = ?, [Anl43] = ?, [Anl44] = ?, [Anl45] = ?, [Anl46] = ?, [Anl47] = ?, [Anl48] = ?, [Anl49] = ?, [Anl50] = ?, [Anl51] = ?, [Anl52] = ?, [Anl53] = ?, [Anl54] = ?, [Anl55] = ?, [Anl56] = ?, [Anl57] = ?, [Anl58] = ?, [Anl59] = ?, [Anl60] = ? " &
							" WHERE AnlID = " & AnlID
					Using cmd As OleDbCommand = New OleDbCommand(sSql, conn)
						' Positional binding again: the order GUID, Hinweis, LetzteWartung,
						' Spezielles, Anl01 to Anl60 must match the SET list. The WHERE value is
						' literal text and takes no parameter.
						cmd.Parameters.Add("@GUID", OleDbType.VarChar).Value = c_left(GUID, 36)
						cmd.Parameters.Add("@Hinweis", OleDbType.VarChar).Value = Hinweis
						cmdPars_AddDate(cmd, "LetzteWartung", LetzteWartung)
						cmd.Parameters.Add("@Spezielles", OleDbType.VarChar).Value = Spezielles
						cmd.Parameters.Add("@Anl01", OleDbType.VarChar).Value = c_left(Anl01, 50)
						cmd.Parameters.Add("@Anl02", OleDbType.VarChar).Value = c_left(Anl02, 50)
						cmd.Parameters.Add("@Anl03", OleDbType.VarChar).Value = c_left(Anl03, 50)
						cmd.Parameters.Add("@Anl04", OleDbType.VarChar).Value = c_left(Anl04, 50)
						cmd.Parameters.Add("@Anl05", OleDbType.VarChar).Value = c_left(Anl05, 50)
						cmd.Parameters.Add("@Anl06", OleDbType.VarChar).Value = c_left(Anl06, 50)
						cmd.Parameters.Add("@Anl07", OleDbType.VarChar).Value = c_left(Anl07, 50)
						cmd.Parameters.Add("@Anl08", OleDbType.VarChar).Value = c_left(Anl08, 50)
						cmd.Parameters.Add("@Anl09", OleDbType.VarChar).Value = c_left(Anl09, 50)
						cmd.Parameters.Add("@Anl10", OleDbType.VarChar).Value = c_left(Anl10, 50)
						cmd.Parameters.Add("@Anl11", OleDbType.VarChar).Value = c_left(Anl11, 50)
						cmd.Parameters.Add("@Anl12", OleDbType.VarChar).Value = c_left(Anl12, 50)
						cmd.Parameters.Add("@Anl13", OleDbType.VarChar).Value = c_left(Anl13, 50)
						cmd.Parameters.Add("@Anl14", OleDbType.VarChar).Value = c_left(Anl14, 50)
						cmd.Parameters.Add("@Anl15", OleDbType.VarChar).Value = c_left(Anl15, 50)
						cmd.Parameters.Add("@Anl16", OleDbType.VarChar).Value = c_left(Anl16, 50)
						cmd.Parameters.Add("@Anl17", OleDbType.VarChar).Value = c_left(Anl17, 50)
						cmd.Parameters.Add("@Anl18", OleDbType.VarChar).Value = c_left(Anl18, 50)
						cmd.Parameters.Add("@Anl19", OleDbType.VarChar).Value = c_left(Anl19, 50)
						cmd.Parameters.Add("@Anl20", OleDbType.VarChar).Value = c_left(Anl20, 50)
						cmd.Parameters.Add("@Anl21", OleDbType.VarChar).Value = c_left(Anl21, 50)
						cmd.Parameters.Add("@Anl22", OleDbType.VarChar).Value = c_left(Anl22, 50)
						cmd.Parameters.Add("@Anl23", OleDbType.VarChar).Value = c_left(Anl23, 50)
						cmd.Parameters.Add("@Anl24", OleDbType.VarChar).Value = c_left(Anl24, 50)
						cmd.Parameters.Add("@Anl25", OleDbType.VarChar).Value = c_left(Anl25, 50)
						cmd.Parameters.Add("@Anl26", OleDbType.VarChar).Value = c_left(Anl26, 50)
						cmd.Parameters.Add("@Anl27", OleDbType.VarChar).Value = c_left(Anl27, 50)
						cmd.Parameters.Add("@Anl28", OleDbType.VarChar).Value = c_left(Anl28, 50)
						cmd.Parameters.Add("@Anl29", OleDbType.VarChar).Value = c_left(Anl29, 50)
						cmd.Parameters.Add("@Anl30", OleDbType.VarChar).Value = c_left(Anl30, 50)
						cmd.Parameters.Add("@Anl31", OleDbType.VarChar).Value = c_left(Anl31, 50)
						cmd.Parameters.Add("@Anl32", OleDbType.VarChar).Value = c_left(Anl32, 50)
						cmd.Parameters.Add("@Anl33", OleDbType.VarChar).Value = c_left(Anl33, 50)
						cmd.Parameters.Add("@Anl34", OleDbType.VarChar).Value = c_left(Anl34, 50)
						cmd.Parameters.Add("@Anl35", OleDbType.VarChar).Value = c_left(Anl35, 50)
						cmd.Parameters.Add("@Anl36", OleDbType.VarChar).Value = c_left(Anl36, 50)
						cmd.Parameters.Add("@Anl37", OleDbType.VarChar).Value = c_left(Anl37, 50)
						cmd.Parameters.Add("@Anl38", OleDbType.VarChar).Value = c_left(Anl38, 50)
						cmd.Parameters.Add("@Anl39", OleDbType.VarChar).Value = c_left(Anl39, 50)
						cmd.Parameters.Add("@Anl40", OleDbType.VarChar).Value = c_left(Anl40, 50)
						cmd.Parameters.Add("@Anl41", OleDbType.VarChar).Value = c_left(Anl41, 50)
						cmd.Parameters.Add("@Anl42", OleDbType.VarChar).Value = c_left(Anl42, 50)
						cmd.Parameters.Add("@Anl43", OleDbType.VarChar).Value = c_left(Anl43, 50)
						cmd.Parameters.Add("@Anl44", OleDbType.VarChar).Value = c_left(Anl44, 50)
						cmd.Parameters.Add("@Anl45", OleDbType.VarChar).Value = c_left(Anl45, 50)
						cmd.Parameters.Add("@Anl46", OleDbType.VarChar).Value = c_left(Anl46, 50)
						cmd.Parameters.Add("@Anl47", OleDbType.VarChar).Value = c_left(Anl47, 50)
						cmd.Parameters.Add("@Anl48", OleDbType.VarChar).Value = c_left(Anl48, 50)
						cmd.Parameters.Add("@Anl49", OleDbType.VarChar).Value = c_left(Anl49, 50)
						cmd.Parameters.Add("@Anl50", OleDbType.VarChar).Value = c_left(Anl50, 50)
						cmd.Parameters.Add("@Anl51", OleDbType.VarChar).Value = c_left(Anl51, 50)
						cmd.Parameters.Add("@Anl52", OleDbType.VarChar).Value = c_left(Anl52, 50)
						cmd.Parameters.Add("@Anl53", OleDbType.VarChar).Value = c_left(Anl53, 50)
						cmd.Parameters.Add("@Anl54", OleDbType.VarChar).Value = c_left(Anl54, 50)
						cmd.Parameters.Add("@Anl55", OleDbType.VarChar).Value = c_left(Anl55, 50)
						cmd.Parameters.Add("@Anl56", OleDbType.VarChar).Value = c_left(Anl56, 50)
						cmd.Parameters.Add("@Anl57", OleDbType.VarChar).Value = c_left(Anl57, 50)
						cmd.Parameters.Add("@Anl58", OleDbType.VarChar).Value = c_left(Anl58, 50)
						cmd.Parameters.Add("@Anl59", OleDbType.VarChar).Value = c_left(Anl59, 50)
						cmd.Parameters.Add("@Anl60", OleDbType.VarChar).Value = c_left(Anl60, 50)
						Try
							conn.Open()
							' The number of affected rows is never checked, so an update that
							' matched no row still sets result to True.
							cmd.ExecuteScalar()
							conn.Close()
							result = True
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
		Return (result)
	End Function
	''' <summary>
	''' MySQL update path with the same SET list and WHERE handling as UpdateAccess, using named @
	''' parameters.
	''' </summary>
	Private Function UpdateMySQL() As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.Update "
		Dim result As Boolean = False

		Try
			Dim conn As MySqlConnection
			Dim sSql As String

			conn = dbAdressen.getConnMySQL()
			If Not IsNothing(conn) Then
				Using (conn)
					' The @ tokens here must match the parameter names added below, and ObjID and
					' AnlTypeID are again left out of the SET list.
					sSql = "UPDATE " & TableName & " SET " &
							" `GUID`=@GUID, `Hinweis`=@Hinweis, `LetzteWartung`=@LetzteWartung, `Spezielles`=@Spezielles, `Anl01`=@Anl01, `Anl02`=@Anl02, `Anl03`=@Anl03, `Anl04`=@Anl04, `Anl05`=@Anl05, `Anl06`=@Anl06, `Anl07`=@Anl07, `Anl08`=@Anl08, `Anl09`=@Anl09, `Anl10`=@Anl10, `Anl11`=@Anl11, `Anl12`=@Anl12, `Anl13`=@Anl13, `Anl14`=@Anl14, `Anl15`=@Anl15, `Anl16`=@Anl16, `Anl17`=@Anl17, `Anl18`=@Anl18, `Anl19`=@Anl19, `Anl20`=@Anl20, `Anl21`=@Anl21, `Anl22`=@Anl22, `Anl23`=@Anl23, `Anl24`=@Anl24, `Anl25`=@Anl25, `Anl26`=@Anl26, `Anl27`=@Anl27, `Anl28`=@Anl28, `Anl29`=@Anl29, `Anl30`=@Anl30, `Anl31`=@Anl31, `Anl32`=@Anl32, `Anl33`=@Anl33, `Anl34`=@Anl34, `Anl35`=@Anl35, `Anl36`=@Anl36, `Anl37`=@Anl37, `Anl38`=@Anl38, `Anl39`=@Anl39, `Anl40`=@Anl40, `Anl41`=@Anl41, `Anl42`=@Anl42, `Anl43`=@Anl43, `Anl44`=@Anl44, `Anl45`=@Anl45, `Anl46`=@Anl46, `Anl47`=@Anl47, `Anl48`=@Anl48, `Anl49`=@Anl49, `Anl50`=@Anl50, `Anl51`=@Anl51, `Anl52`=@Anl52, `Anl53`=@Anl53, `Anl54`=@Anl54, `Anl55`=@Anl55, `Anl56`=@Anl56, `Anl57`=@Anl57, `Anl58`=@Anl58, `Anl59`=@Anl59, `Anl60`=@Anl60 " &
							" WHERE AnlID = " & AnlID
					Using cmd As MySqlCommand = New MySqlCommand(sSql, conn)
						cmd.Parameters.AddWithValue("@GUID", c_left(GUID, 36))
						cmd.Parameters.AddWithValue("@Hinweis", Hinweis)
						cmdPars_AddDate(cmd, "LetzteWartung", LetzteWartung)
						cmd.Parameters.AddWithValue("@Spezielles", Spezielles)
						cmd.Parameters.AddWithValue("@Anl01", c_left(Anl01, 50))
						cmd.Parameters.AddWithValue("@Anl02", c_left(Anl02, 50))
						cmd.Parameters.AddWithValue("@Anl03", c_left(Anl03, 50))
						cmd.Parameters.AddWithValue("@Anl04", c_left(Anl04, 50))
						cmd.Parameters.AddWithValue("@Anl05", c_left(Anl05, 50))
						cmd.Parameters.AddWithValue("@Anl06", c_left(Anl06, 50))
						cmd.Parameters.AddWithValue("@Anl07", c_left(Anl07, 50))
						cmd.Parameters.AddWithValue("@Anl08", c_left(Anl08, 50))
						cmd.Parameters.AddWithValue("@Anl09", c_left(Anl09, 50))
						cmd.Parameters.AddWithValue("@Anl10", c_left(Anl10, 50))
						cmd.Parameters.AddWithValue("@Anl11", c_left(Anl11, 50))
						cmd.Parameters.AddWithValue("@Anl12", c_left(Anl12, 50))
						cmd.Parameters.AddWithValue("@Anl13", c_left(Anl13, 50))
						cmd.Parameters.AddWithValue("@Anl14", c_left(Anl14, 50))
						cmd.Parameters.AddWithValue("@Anl15", c_left(Anl15, 50))
						cmd.Parameters.AddWithValue("@Anl16", c_left(Anl16, 50))
						cmd.Parameters.AddWithValue("@Anl17", c_left(Anl17, 50))
						cmd.Parameters.AddWithValue("@Anl18", c_left(Anl18, 50))
						cmd.Parameters.AddWithValue("@Anl19", c_left(Anl19, 50))
						cmd.Parameters.AddWithValue("@Anl20", c_left(Anl20, 50))
						cmd.Parameters.AddWithValue("@Anl21", c_left(Anl21, 50))
						cmd.Parameters.AddWithValue("@Anl22", c_left(Anl22, 50))
						cmd.Parameters.AddWithValue("@Anl23", c_left(Anl23, 50))
						cmd.Parameters.AddWithValue("@Anl24", c_left(Anl24, 50))
						cmd.Parameters.AddWithValue("@Anl25", c_left(Anl25, 50))
						cmd.Parameters.AddWithValue("@Anl26", c_left(Anl26, 50))
						cmd.Parameters.AddWithValue("@Anl27", c_left(Anl27, 50))
						cmd.Parameters.AddWithValue("@Anl28", c_left(Anl28, 50))
						cmd.Parameters.AddWithValue("@Anl29", c_left(Anl29, 50))
						cmd.Parameters.AddWithValue("@Anl30", c_left(Anl30, 50))
						cmd.Parameters.AddWithValue("@Anl31", c_left(Anl31, 50))
						cmd.Parameters.AddWithValue("@Anl32", c_left(Anl32, 50))
						cmd.Parameters.AddWithValue("@Anl33", c_left(Anl33, 50))
						cmd.Parameters.AddWithValue("@Anl34", c_left(Anl34, 50))
						cmd.Parameters.AddWithValue("@Anl35", c_left(Anl35, 50))
						cmd.Parameters.AddWithValue("@Anl36", c_left(Anl36, 50))
						cmd.Parameters.AddWithValue("@Anl37", c_left(Anl37, 50))
						cmd.Parameters.AddWithValue("@Anl38", c_left(Anl38, 50))
						cmd.Parameters.AddWithValue("@Anl39", c_left(Anl39, 50))
						cmd.Parameters.AddWithValue("@Anl40", c_left(Anl40, 50))
						cmd.Parameters.AddWithValue("@Anl41", c_left(Anl41, 50))
						cmd.Parameters.AddWithValue("@Anl42", c_left(Anl42, 50))
						cmd.Parameters.AddWithValue("@Anl43", c_left(Anl43, 50))
						cmd.Parameters.AddWithValue("@Anl44", c_left(Anl44, 50))
						cmd.Parameters.AddWithValue("@Anl45", c_left(Anl45, 50))
						cmd.Parameters.AddWithValue("@Anl46", c_left(Anl46, 50))
						cmd.Parameters.AddWithValue("@Anl47", c_left(Anl47, 50))
						cmd.Parameters.AddWithValue("@Anl48", c_left(Anl48, 50))
						cmd.Parameters.AddWithValue("@Anl49", c_left(Anl49, 50))
						cmd.Parameters.AddWithValue("@Anl50", c_left(Anl50, 50))
						cmd.Parameters.AddWithValue("@Anl51", c_left(Anl51, 50))
						cmd.Parameters.AddWithValue("@Anl52", c_left(Anl52, 50))
						cmd.Parameters.AddWithValue("@Anl53", c_left(Anl53, 50))
						cmd.Parameters.AddWithValue("@Anl54", c_left(Anl54, 50))
						cmd.Parameters.AddWithValue("@Anl55", c_left(Anl55, 50))
						cmd.Parameters.AddWithValue("@Anl56", c_left(Anl56, 50))
						cmd.Parameters.AddWithValue("@Anl57", c_left(Anl57, 50))
						cmd.Parameters.AddWithValue("@Anl58", c_left(Anl58, 50))
						cmd.Parameters.AddWithValue("@Anl59", c_left(Anl59, 50))
						cmd.Parameters.AddWithValue("@Anl60", c_left(Anl60, 50))
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							' As on the OleDb path, True means the statement executed without
							' error, not that any row changed.
							result = True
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
		Return (result)
	End Function
	''' <summary>
	''' Deletes every row that matches sFilter, which is inserted as raw SQL text after WHERE.
	''' Unlike ReadByFilter it does not turn asterisks into percent signs. An empty filter leaves a
	''' bare WHERE, the statement fails, msgError reports it and the method returns False.
	''' </summary>
	Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.DeleteByFilter "
		Dim result As Boolean = False

		Try
			If dbAdressen.IsMySQL Then
				result = DeleteByFilterMySQL(sFilter)
			Else
				' The engine methods catch their own errors, so False here means either a database
				' error or a missing connection.
				result = DeleteByFilterAccess(sFilter)
			End If
		Catch ex As Exception
			Call msgError(ex, "")
		End Try
		Return result
	End Function
	''' <summary>
	''' OleDb delete path. It builds the DELETE from TableName and the filter text and executes it
	''' without parameters.
	''' </summary>
	Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.DeleteByFilterMySQL "
		Dim result As Boolean = False

		Try
			Dim conn As OleDbConnection
			Dim sSql As String

			conn = dbAdressen.getConnOleDB()
			If Not IsNothing(conn) Then
				Using (conn)
					' The filter text goes in unchanged, so a filter that matches several rows
					' deletes all of them. For example "ObjID = 7" removes every row with that
					' ObjID.
					sSql = "Delete from " & TableName & " where " & sFilter
					Using cmd As OleDbCommand = New OleDbCommand(sSql, conn)
						Try
							conn.Open()
							' The count of deleted rows is not read, so a filter that matches
							' nothing still returns True.
							cmd.ExecuteScalar()
							conn.Close()
							result = True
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
		Return (result)
	End Function
	''' <summary>
	''' MySQL delete path. It mirrors DeleteByFilterAccess, including the raw filter, the missing
	''' asterisk rewrite and success meaning only that no exception occurred.
	''' </summary>
	Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
		Dim jobname As String = "Function Tab_Anlagen_Base.DeleteByFilterAccess "
		Dim result As Boolean = False

		Try
			Dim conn As MySqlConnection
			Dim sSql As String

			conn = dbAdressen.getConnMySQL()
			If Not IsNothing(conn) Then
				Using (conn)
					' Same statement shape as the OleDb variant; the doubled space after Delete
					' does not change the SQL.
					sSql = "Delete  from " & TableName & " where " & sFilter
					Using cmd As MySqlCommand = New MySqlCommand(sSql, conn)
						Try
							conn.Open()
							' As on the OleDb path, no row count is checked, so an empty match
							' still returns True.
							cmd.ExecuteScalar()
							conn.Close()
							result = True
						Catch ex As Exception
							' Closes an opened connection before the error is reported and the
							' Using block disposes it.
							If conn.State <> ConnectionState.Closed Then conn.Close()
							Call msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			Call msgError(ex, "")
		End Try
		Return (result)
	End Function
End Class
