''' <summary>
''' Maps one row of the Lohnarten table onto public properties and reads, inserts, updates or
''' deletes it through a MySQL or an OleDb connection taken from dbBlgEinst. Each public operation
''' checks dbBlgEinst.IsMySQL and hands off to a backend-specific twin that builds the same SQL with
''' that backend's quoting and placeholder style. Reads fill the properties from the first returned
''' row and set NoMatch, which the public read methods turn into their result. Insert and Update
''' write the current property values back. Every method catches its own exceptions and passes them
''' to msgError, so callers see failure only as a False result or a NoMatch of True. Tab_LohnGrp and
''' Tab_LohnGrpList at the end only forward their constructor arguments to their base classes.
''' </summary>
Public MustInherit Class Tab_Lohnarten_Base
	''' <summary>
	''' Both constructors pass this group to DB_Check_Init before any database access.
	''' </summary>
	Public Property DBGrp As String = "BLGEINST"
	Public Property TableName As String = "Lohnarten"

	''' <summary>
	''' Each read sets this to True first and clears it only after a row has been copied into the
	''' properties. A freshly constructed object that has not read anything keeps False.
	''' </summary>
	Public Property NoMatch As Boolean = False
	''' <summary>
	''' Update uses this as the key in its WHERE clause. Insert never writes or refreshes it, so
	''' after an Insert it still holds whatever it held before.
	''' </summary>
	Public Property ID As Integer = 0
	Public Property LohnartNr As String = ""
	Public Property Bez As String = ""
	Public Property Basis As Double = 0.0
	Public Property Aufschlagsatz As Double = 0.0
	Public Property DMGesamt As Double = 0.0
	Public Property KzStdTag As Integer = 0
	Public Property Kostenart As String = ""
	Public Property KzStd As Boolean = False
	Public Property KzProduktiv As Boolean = False
	Public Property KzIntern As Boolean = False

	''' <summary>
	''' Only prepares the database group. All properties keep their defaults until a read or until
	''' the caller sets them.
	''' </summary>
	Public Sub New()
		Call DB_Check_Init(Me.DBGrp)
	End Sub

	''' <summary>
	''' Loads the row with the given ID. A constructor cannot return a result, so the caller must
	''' check NoMatch afterwards to know whether a row was found.
	''' </summary>
	Public Sub New(_ID As Integer)
		Dim Fct As String = "Sub Tab_Lohnarten_Base.new "

		Try
			Call DB_Check_Init(Me.DBGrp)
			Me.ID = _ID
			' For example, _ID = 42 gives the filter "ID = 42".
			Dim sFilter As String = "ID = " & Me.ID
			ReadByFilter(sFilter, "")

		Catch ex As Exception
			Call msgError(ex, "")
		End Try
	End Sub

	''' <summary>
	''' Returns True when a row with this ID was loaded. If nothing matches, ID keeps the requested
	''' value, but the other properties keep whatever they held before.
	''' </summary>
	Public Function Read(_ID As Integer) As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.Read "

		Try
			Me.ID = _ID
			Dim sFilter As String = "ID = " & Me.ID
			ReadByFilter(sFilter, "")

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return Not Me.NoMatch
	End Function

	''' <summary>
	''' sFilter is raw SQL condition text and sOrderBy is a raw ORDER BY list. With an empty filter
	''' there is no WHERE clause, so the first row of the whole table, in sOrderBy order, is loaded.
	''' </summary>
	Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.ReadByFilter " & sFilter

		Try
			If dbBlgEinst.IsMySQL Then
				Call ReadByFilterMySQL(sFilter, sOrderBy)
			Else
				Call ReadByFilterAccess(sFilter, sOrderBy)
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return Not Me.NoMatch
	End Function

	Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.ReadByFilterAccess " & sFilter

		Try
			' Resetting NoMatch before touching the connection means a missing connection or a
			' failing query both end as "no match".
			Me.NoMatch = True
			Dim Conn As System.Data.OleDb.OleDbConnection = dbBlgEinst.getConnOleDB()

			' If getConnOleDB yields Nothing, no query runs and the method returns False.
			If Not IsNothing(Conn) Then
				Using Conn
					Dim sSql As String = "SELECT * FROM " & Me.TableName

					' Len returns the length, and any nonzero length counts as True, so the WHERE
					' clause is added only for a non-empty filter.
					If Len(sFilter) Then
						' Lets callers write * as a wildcard. For example, "Bez LIKE 'Lohn*'"
						' becomes "Bez LIKE 'Lohn%'".
						sFilter = Replace(sFilter, "*", "%",, , vbTextCompare)
						sSql &= " WHERE " & sFilter
					End If

					If Len(sOrderBy) Then
						sSql &= " ORDER BY " & sOrderBy
					End If

					Using Cmd As New System.Data.OleDb.OleDbCommand(sSql, Conn)
						Try
							Conn.Open()

							Dim reader As System.Data.OleDb.OleDbDataReader = Cmd.ExecuteReader

							' The loop leaves after the first row, so only one record is ever
							' loaded. When several rows match, sOrderBy decides which one that is.
							While (reader.Read())
								ID = col_int(reader, "ID")
								LohnartNr = col_Str(reader, "LohnartNr", 0)
								Bez = col_Str(reader, "Bez", 0)
								Basis = col_dbl(reader, "Basis")
								Aufschlagsatz = col_dbl(reader, "Aufschlagsatz")
								DMGesamt = col_dbl(reader, "DMGesamt")
								KzStdTag = col_int(reader, "KzStdTag")
								Kostenart = col_Str(reader, "Kostenart", 0)
								KzStd = col_bool(reader, "KzStd")
								KzProduktiv = col_bool(reader, "KzProduktiv")
								KzIntern = col_bool(reader, "KzIntern")

								' NoMatch is cleared only once every field has been assigned from
								' the row.
								Me.NoMatch = False
								Exit While
							End While

							' Reached only on success. If an exception occurs, the enclosing Using
							' disposes the connection instead.
							Conn.Close()

						Catch ex As Exception
							Call msgError(ex, "")
						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return Not Me.NoMatch
	End Function

	''' <summary>
	''' Works like ReadByFilterAccess, but uses the MySQL client classes.
	''' </summary>
	Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.Read "

		Try
			Me.NoMatch = True
			Dim Conn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL()

			If Not IsNothing(Conn) Then
				Using Conn
					Dim sSql As String = "SELECT * FROM " & Me.TableName

					If Len(sFilter) Then
						sFilter = Replace(sFilter, "*", "%",, , vbTextCompare)
						sSql &= " WHERE " & sFilter
					End If

					If Len(sOrderBy) Then
						sSql &= " ORDER BY " & sOrderBy
					End If

					Using Cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, Conn)
						Try
							Conn.Open()

							Dim reader As MySql.Data.MySqlClient.MySqlDataReader = Cmd.ExecuteReader

							While (reader.Read())
								ID = col_int(reader, "ID")
								LohnartNr = col_Str(reader, "LohnartNr", 0)
								Bez = col_Str(reader, "Bez", 0)
								Basis = col_dbl(reader, "Basis")
								Aufschlagsatz = col_dbl(reader, "Aufschlagsatz")
								DMGesamt = col_dbl(reader, "DMGesamt")
								KzStdTag = col_int(reader, "KzStdTag")
								Kostenart = col_Str(reader, "Kostenart", 0)
								KzStd = col_bool(reader, "KzStd")
								KzProduktiv = col_bool(reader, "KzProduktiv")
								KzIntern = col_bool(reader, "KzIntern")

								Me.NoMatch = False
								Exit While
							End While

							Conn.Close()

						Catch ex As Exception
							Call msgError(ex, "")
						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return Not Me.NoMatch
	End Function

	''' <summary>
	''' Returns True only when the backend method ran the statement without an exception.
	''' </summary>
	Public Function Insert() As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.Insert "
		Dim bRet As Boolean = False

		Try
			If dbBlgEinst.IsMySQL Then
				bRet = InsertMySQL()
			Else
				bRet = InsertAccess()
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

	Private Function InsertAccess() As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.InsertAccess "
		Dim bRet As Boolean = False

		Try
			Dim Conn As System.Data.OleDb.OleDbConnection = dbBlgEinst.getConnOleDB()

			If Not IsNothing(Conn) Then
				Using Conn
					' ID is left out of the column list, so the database supplies it. Me.ID is not
					' updated from the new row.
					Dim sSql As String = "INSERT INTO " & Me.TableName
					sSql &= " ([LohnartNr], [Bez], [Basis], [Aufschlagsatz], [DMGesamt], [KzStdTag], [Kostenart], [KzStd], [KzProduktiv], [KzIntern])"
					' OleDb binds ? placeholders by position, not by name. The order of the
					' Parameters.Add calls below must therefore match this column list exactly.
					sSql &= " VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

					Using cmd As New System.Data.OleDb.OleDbCommand(sSql, Conn)

						' String values go through c_left with the limits 10, 255 and 20. Both
						' update methods use the same limits, so a change here should be made
						' there too.
						cmd.Parameters.Add("@LohnartNr", System.Data.OleDb.OleDbType.VarChar).Value = c_left(LohnartNr, 10)
						cmd.Parameters.Add("@Bez", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Bez, 255)
						cmd.Parameters.Add("@Basis", System.Data.OleDb.OleDbType.Double).Value = Basis
						cmd.Parameters.Add("@Aufschlagsatz", System.Data.OleDb.OleDbType.Double).Value = Aufschlagsatz
						cmd.Parameters.Add("@DMGesamt", System.Data.OleDb.OleDbType.Double).Value = DMGesamt
						cmd.Parameters.Add("@KzStdTag", System.Data.OleDb.OleDbType.Integer).Value = KzStdTag
						cmd.Parameters.Add("@Kostenart", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Kostenart, 20)
						cmd.Parameters.Add("@KzStd", System.Data.OleDb.OleDbType.Boolean).Value = KzStd
						cmd.Parameters.Add("@KzProduktiv", System.Data.OleDb.OleDbType.Boolean).Value = KzProduktiv
						cmd.Parameters.Add("@KzIntern", System.Data.OleDb.OleDbType.Boolean).Value = KzIntern

						Try
							Conn.Open()
							' ExecuteScalar runs the statement here, and its return value is
							' discarded.
							cmd.ExecuteScalar()
							Conn.Close()
							bRet = True

						Catch ex As Exception
							' Closes the connection before reporting the error, so msgError runs
							' with no open connection.
							If Not Conn.State = ConnectionState.Closed Then
								Conn.Close()
							End If

							Call msgError(ex, "")

						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

	Private Function InsertMySQL() As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.InsertMySQL "
		Dim bRet As Boolean = False

		Try
			Dim Conn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL()

			If Not IsNothing(Conn) Then
				Using Conn
					' MySQL uses backtick quoting and named @ parameters. These are bound by name,
					' so the order of AddWithValue calls does not matter here.
					Dim sSql As String = "INSERT INTO " & Me.TableName
					sSql &= " (`LohnartNr`, `Bez`, `Basis`, `Aufschlagsatz`, `DMGesamt`, `KzStdTag`, `Kostenart`, `KzStd`, `KzProduktiv`, `KzIntern`)"
					sSql &= " VALUES (@LohnartNr, @Bez, @Basis, @Aufschlagsatz, @DMGesamt, @KzStdTag, @Kostenart, @KzStd, @KzProduktiv, @KzIntern)"

					Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, Conn)

						cmd.Parameters.AddWithValue("@LohnartNr", c_left(LohnartNr, 10))
						cmd.Parameters.AddWithValue("@Bez", c_left(Bez, 255))
						cmd.Parameters.AddWithValue("@Basis", Basis)
						cmd.Parameters.AddWithValue("@Aufschlagsatz", Aufschlagsatz)
						cmd.Parameters.AddWithValue("@DMGesamt", DMGesamt)
						cmd.Parameters.AddWithValue("@KzStdTag", KzStdTag)
						cmd.Parameters.AddWithValue("@Kostenart", c_left(Kostenart, 20))
						cmd.Parameters.AddWithValue("@KzStd", KzStd)
						cmd.Parameters.AddWithValue("@KzProduktiv", KzProduktiv)
						cmd.Parameters.AddWithValue("@KzIntern", KzIntern)

						Try
							Conn.Open()
							cmd.ExecuteScalar()
							Conn.Close()
							bRet = True

						Catch ex As Exception
							If Not Conn.State = ConnectionState.Closed Then
								Conn.Close()
							End If

							Call msgError(ex, "")

						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

	''' <summary>
	''' Returns True when the statement ran, whether or not any row actually had the current ID.
	''' </summary>
	Public Function Update() As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.Update "
		Dim bRet As Boolean = False

		Try
			If dbBlgEinst.IsMySQL Then
				bRet = UpdateMySQL()
			Else
				bRet = UpdateAccess()
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

	''' <summary>
	''' Unlike the other backend methods this one is Public, so calling it directly skips the
	''' IsMySQL choice that Update makes.
	''' </summary>
	Public Function UpdateAccess() As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.Update "
		Dim bRet As Boolean = False

		Try
			Dim Conn As System.Data.OleDb.OleDbConnection = dbBlgEinst.getConnOleDB()

			If Not IsNothing(Conn) Then
				Using Conn
					Dim sSql As String = "UPDATE " & Me.TableName
					sSql &= " SET "
					sSql &= " [LohnartNr] = ?, [Bez] = ?, [Basis] = ?, [Aufschlagsatz] = ?, [DMGesamt] = ?, [KzStdTag] = ?, [Kostenart] = ?, [KzStd] = ?, [KzProduktiv] = ?, [KzIntern] = ? "
					' Only the SET values are parameters, while ID is concatenated in. If ID is
					' still 0, or no row has that ID, no row changes, yet bRet still becomes True.
					sSql &= " WHERE ID = " & ID

					' The parameter order below must follow the SET list, because OleDb binds ? by
					' position.
					Using cmd As New System.Data.OleDb.OleDbCommand(sSql, Conn)

						cmd.Parameters.Add("@LohnartNr", System.Data.OleDb.OleDbType.VarChar).Value = c_left(LohnartNr, 10)
						cmd.Parameters.Add("@Bez", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Bez, 255)
						cmd.Parameters.Add("@Basis", System.Data.OleDb.OleDbType.Double).Value = Basis
						cmd.Parameters.Add("@Aufschlagsatz", System.Data.OleDb.OleDbType.Double).Value = Aufschlagsatz
						cmd.Parameters.Add("@DMGesamt", System.Data.OleDb.OleDbType.Double).Value = DMGesamt
						cmd.Parameters.Add("@KzStdTag", System.Data.OleDb.OleDbType.Integer).Value = KzStdTag
						cmd.Parameters.Add("@Kostenart", System.Data.OleDb.OleDbType.VarChar).Value = c_left(Kostenart, 20)
						cmd.Parameters.Add("@KzStd", System.Data.OleDb.OleDbType.Boolean).Value = KzStd
						cmd.Parameters.Add("@KzProduktiv", System.Data.OleDb.OleDbType.Boolean).Value = KzProduktiv
						cmd.Parameters.Add("@KzIntern", System.Data.OleDb.OleDbType.Boolean).Value = KzIntern

						Try
							Conn.Open()
							cmd.ExecuteScalar()
							Conn.Close()
							bRet = True

						Catch ex As Exception
							If Not Conn.State = ConnectionState.Closed Then
								Conn.Close()
							End If

							Call msgError(ex, "")

						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

	Private Function UpdateMySQL() As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.Update "
		Dim bRet As Boolean = False

		Try
			Dim Conn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL()

			If Not IsNothing(Conn) Then
				Using Conn
					Dim sSql As String = "UPDATE " & Me.TableName
					sSql &= " SET "
					' Same columns as the OleDb version, but with named parameters matching the
					' AddWithValue names below.
					sSql &= " `LohnartNr`=@LohnartNr, `Bez`=@Bez, `Basis`=@Basis, `Aufschlagsatz`=@Aufschlagsatz, `DMGesamt`=@DMGesamt, `KzStdTag`=@KzStdTag, `Kostenart`=@Kostenart, `KzStd`=@KzStd, `KzProduktiv`=@KzProduktiv, `KzIntern`=@KzIntern "
					sSql &= " WHERE ID = " & ID

					Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, Conn)

						cmd.Parameters.AddWithValue("@LohnartNr", c_left(LohnartNr, 10))
						cmd.Parameters.AddWithValue("@Bez", c_left(Bez, 255))
						cmd.Parameters.AddWithValue("@Basis", Basis)
						cmd.Parameters.AddWithValue("@Aufschlagsatz", Aufschlagsatz)
						cmd.Parameters.AddWithValue("@DMGesamt", DMGesamt)
						cmd.Parameters.AddWithValue("@KzStdTag", KzStdTag)
						cmd.Parameters.AddWithValue("@Kostenart", c_left(Kostenart, 20))
						cmd.Parameters.AddWithValue("@KzStd", KzStd)
						cmd.Parameters.AddWithValue("@KzProduktiv", KzProduktiv)
						cmd.Parameters.AddWithValue("@KzIntern", KzIntern)

						Try
							Conn.Open()
							cmd.ExecuteScalar()
							Conn.Close()
							bRet = True

						Catch ex As Exception
							If Not Conn.State = ConnectionState.Closed Then
								Conn.Close()
							End If

							Call msgError(ex, "")

						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

	''' <summary>
	''' sFilter is appended after WHERE exactly as given, without the * to % replacement that
	''' ReadByFilter does. An empty filter leaves "where " with nothing after it, which the database
	''' rejects, so the call returns False.
	''' </summary>
	Public Function DeleteByFilter(sFilter As String) As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.DeleteByFilter "
		Dim bRet As Boolean = False

		Try
			If dbBlgEinst.IsMySQL Then
				bRet = DeleteByFilterMySQL(sFilter)
			Else
				bRet = DeleteByFilterAccess(sFilter)
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

	Private Function DeleteByFilterAccess(sFilter As String) As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.DeleteByFilterMySQL "
		Dim bRet As Boolean = False

		Try
			Dim Conn As System.Data.OleDb.OleDbConnection = dbBlgEinst.getConnOleDB()

			If Not IsNothing(Conn) Then
				Using Conn
					' Every row that matches sFilter is deleted, not just the row loaded into this
					' object.
					Dim sSql As String = "Delete from " & Me.TableName

					sSql &= " where " & sFilter

					Using cmd As New System.Data.OleDb.OleDbCommand(sSql, Conn)
						Try
							Conn.Open()
							cmd.ExecuteScalar()
							Conn.Close()
							bRet = True

						Catch ex As Exception
							If Not Conn.State = ConnectionState.Closed Then
								Conn.Close()
							End If

							Call msgError(ex, "")

						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

	''' <summary>
	''' Works like DeleteByFilterAccess, but through the MySQL connection.
	''' </summary>
	Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
		Dim Fct As String = "Function Tab_Lohnarten_Base.DeleteByFilterAccess "
		Dim bRet As Boolean = False

		Try
			Dim Conn As MySql.Data.MySqlClient.MySqlConnection = dbBlgEinst.getConnMySQL()

			If Not IsNothing(Conn) Then
				Using Conn
					Dim sSql As String = "Delete  from " & Me.TableName

					sSql &= " where " & sFilter

					Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, Conn)
						Try
							Conn.Open()
							cmd.ExecuteScalar()
							Conn.Close()
							bRet = True

						Catch ex As Exception
							If Not Conn.State = ConnectionState.Closed Then
								Conn.Close()
							End If

							Call msgError(ex, "")

						End Try
					End Using
				End Using
			End If

		Catch ex As Exception
			Call msgError(ex, "")
		End Try

		Return bRet
	End Function

End Class

''' <summary>
''' Adds nothing of its own and forwards both constructors to Tab_LohnGrp_Base.
''' </summary>
Public Class Tab_LohnGrp
	Inherits Tab_LohnGrp_Base

	Public Sub New()
		MyBase.New
	End Sub

	Public Sub New(_LohnHptGrp As Integer, _LohnGrp As Integer)
		MyBase.New(_LohnHptGrp, _LohnGrp)
	End Sub
End Class

''' <summary>
''' Passes the filter and sort order unchanged to Tab_LohnGrpList_Base.
''' </summary>
Public Class Tab_LohnGrpList
	Inherits Tab_LohnGrpList_Base

	Public Sub New(sFilter As String, Optional sOrderBy As String = "")
		MyBase.New(sFilter, sOrderBy)
	End Sub
End Class
