Option Compare Text
''' <summary>
''' Holds one RabattKdnU row, identified by RabattHptGrp, LfKennz and RG. Read, ReadByFilter,
''' Insert, Update and DeleteByFilter each switch on dbMaterial.IsMySQL to a MySQL or OleDb variant.
''' Failures go to msgError and come back as False rather than exceptions.
''' </summary>
Public MustInherit Class Tab_RabattKdnU_Base
	Public Property DBGrp As String = "MATERIAL"
	Public Property TableName As String = "RabattKdnU"
	''' <summary>
	''' A read sets this to True before it starts and to False once a row is found. It starts False,
	''' so it only means something after a read has run.
	''' </summary>
	Public Property NoMatch As Boolean = False
	' True while Read or New looks up its exact key, so a * in the key is not turned into %.
	Private bExactKey As Boolean = False
	' Fields -----------------------------------------------
	Public Property RabattHptGrp As String = ""
	''' <summary>
	''' Insert and Update pass RabattHptGrp, LfKennz and RG through c_left with lengths 40, 4 and 6
	''' before sending them.
	''' </summary>
	Public Property LfKennz As String = ""
	Public Property RG As String = ""
	''' <summary>
	''' The only column Update writes. The three key fields only select the row to change.
	''' </summary>
	Public Property KdnRabatt As Double = 0
	' --------------------------------------------------
	Public Sub New()
		DB_Check_Init(DBGrp)
	End Sub
	' --------------------------------------------------
	Public Sub New(ByVal _RabattHptGrp As String, ByVal _LfKennz As String, ByVal _RG As String)
		Dim strFilter As String
		Dim strSub As String = "Sub Tab_RabattKdnU_Base.new "
		Try
			DB_Check_Init(DBGrp)
			RabattHptGrp = _RabattHptGrp
			LfKennz = _LfKennz
			RG = _RG
			' SqlText escapes each value. For example, RG "O'K" becomes 'O''K' in the filter.
			strFilter = "RabattHptGrp = '" & SqlText(RabattHptGrp) & "' and LfKennz = '" & SqlText(LfKennz) & "' and RG = '" & SqlText(RG) & "'"
			bExactKey = True
			ReadByFilter(strFilter, "")
			' ReadByFilter catches its own exceptions, so this reset is always reached.
			bExactKey = False
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub
	' --------------------------------------------------
	Public Function Read(ByVal _RabattHptGrp As String, ByVal _LfKennz As String, ByVal _RG As String) As Boolean
		Dim strFilter As String
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.Read "
		Try
			RabattHptGrp = _RabattHptGrp
			LfKennz = _LfKennz
			RG = _RG
			strFilter = "RabattHptGrp = '" & SqlText(RabattHptGrp) & "' and LfKennz = '" & SqlText(LfKennz) & "' and RG = '" & SqlText(RG) & "'"
			bExactKey = True
			ReadByFilter(strFilter, "")
			bExactKey = False
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return NoMatch = False
	End Function
	' --------------------------------------------------
	Private Function SqlText(ByVal sValue As String) As String
		Dim sResult As String = Replace(sValue, "'", "''")
		If dbMaterial.IsMySQL = True Then sResult = Replace(sResult, "\", "\\")
		Return sResult
	End Function
	' --------------------------------------------------
	Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.ReadByFilter " & sFilter
		Try
			If dbMaterial.IsMySQL = True Then
				ReadByFilterMySQL(sFilter, sOrderBy)
			Else
				ReadByFilterAccess(sFilter, sOrderBy)
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return NoMatch = False
	End Function
	' --------------------------------------------------
	Private Function ReadByFilterAccess(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.ReadByFilterAccess " & sFilter
		Try
			' Set first so that a missing connection or an exception still reports no match.
			NoMatch = True
			Using conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB()
				If IsNothing(conn) = False Then
					Dim sSQL As String = "SELECT * FROM " & TableName
					If Len(sFilter) Then
						' Lets callers write * as a LIKE wildcard for both databases: "RG like
						' 'A*'" becomes "RG like 'A%'". This is skipped for exact-key reads, so a
						' literal * in a key value survives.
						If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
						sSQL &= " WHERE " & sFilter
					End If
					If Len(sOrderBy) Then
						sSQL &= " ORDER BY " & sOrderBy
					End If
					Using cmd As New OleDb.OleDbCommand(sSQL, conn)
						Try
							conn.Open()
							Dim dr As OleDb.OleDbDataReader
							dr = cmd.ExecuteReader()
							' Only the first row is taken. With several matches, sOrderBy decides
							' which one that is.
							While dr.Read()
								RabattHptGrp = col_Str(dr, "RabattHptGrp", 0)
								LfKennz = col_Str(dr, "LfKennz", 0)
								RG = col_Str(dr, "RG", 0)
								KdnRabatt = col_dbl(dr, "KdnRabatt")
								NoMatch = False
								Exit While
							End While
							' Closes only on success. On an exception, the surrounding Using
							' disposes the connection.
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
		Return NoMatch = False
	End Function
	' --------------------------------------------------
	Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.Read "
		Try
			NoMatch = True
			Using conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
				If IsNothing(conn) = False Then
					Dim sSQL As String = "SELECT * FROM " & TableName
					If Len(sFilter) Then
						If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
						sSQL &= " WHERE " & sFilter
					End If
					If Len(sOrderBy) Then
						sSQL &= " ORDER BY " & sOrderBy
					End If
					Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
						Try
							conn.Open()
							Dim dr As MySql.Data.MySqlClient.MySqlDataReader
							dr = cmd.ExecuteReader()
							While dr.Read()
								RabattHptGrp = col_Str(dr, "RabattHptGrp", 0)
								LfKennz = col_Str(dr, "LfKennz", 0)
								RG = col_Str(dr, "RG", 0)
								KdnRabatt = col_dbl(dr, "KdnRabatt")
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
		Return NoMatch = False
	End Function
	' --------------------------------------------------
	Public Function Insert() As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.Insert "
		Dim blnOK As Boolean = False
		Try
			If dbMaterial.IsMySQL = True Then
				blnOK = InsertMySQL()
			Else
				blnOK = InsertAccess()
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
	' --------------------------------------------------
	Private Function InsertAccess() As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.InsertAccess "
		Dim blnOK As Boolean = False
		Try
			Using conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB()
				If IsNothing(conn) = False Then
					' OleDb placeholders are positional, so the Parameters.Add calls must follow
					' the column order. The parameter names are not used for matching.
					Dim sSQL As String = "INSERT INTO " & TableName & " ([RabattHptGrp], [LfKennz], [RG], [KdnRabatt]) " &
					"VALUES (?, ?, ?, ?)"
					Using cmd As New OleDb.OleDbCommand(sSQL, conn)
						cmd.Parameters.Add("@RabattHptGrp", OleDb.OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
						cmd.Parameters.Add("@LfKennz", OleDb.OleDbType.VarChar).Value = c_left(LfKennz, 4)
						cmd.Parameters.Add("@RG", OleDb.OleDbType.VarChar).Value = c_left(RG, 6)
						cmd.Parameters.Add("@KdnRabatt", OleDb.OleDbType.Double).Value = KdnRabatt
						Try
							conn.Open()
							' The statement returns no rows, and the result of ExecuteScalar is
							' discarded. Success means only that no exception occurred.
							cmd.ExecuteScalar()
							conn.Close()
							blnOK = True
						Catch ex As Exception
							' State 0 is ConnectionState.Closed, so only an opened connection is
							' closed here.
							If conn.State <> 0 Then conn.Close()
							msgError(ex, "")
						End Try
					End Using
				End If
			End Using
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
	' --------------------------------------------------
	Private Function InsertMySQL() As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.InsertMySQL "
		Dim blnOK As Boolean = False
		Try
			Using conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL()
				If IsNothing(conn) = False Then
					' MySQL binds by name, so the order of the AddWithValue calls does not matter
					' here.
					Dim sSQL As String = "INSERT INTO " & TableName & " (`RabattHptGrp`, `LfKennz`, `RG`, `KdnRabatt`) " &
					"VALUES (@RabattHptGrp, @LfKennz, @RG, @KdnRabatt)"
					Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
						cmd.Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
						cmd.Parameters.AddWithValue("@LfKennz", c_left(LfKennz, 4))
						cmd.Parameters.AddWithValue("@RG", c_left(RG, 6))
						cmd.Parameters.AddWithValue("@KdnRabatt", KdnRabatt)
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							blnOK = True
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
		Return blnOK
	End Function
	' --------------------------------------------------
	Public Function Update() As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.Update "
		Dim blnOK As Boolean = False
		Try
			If dbMaterial.IsMySQL = True Then
				blnOK = UpdateMySQL()
			Else
				blnOK = UpdateAccess()
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
	' --------------------------------------------------
	Public Function UpdateAccess() As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.Update "
		Dim blnOK As Boolean = False
		Try
			Using conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB()
				If IsNothing(conn) = False Then
					Dim sSQL As String = "UPDATE " & TableName & " SET  [KdnRabatt] = ? " &
						 " WHERE RabattHptGrp = ? and LfKennz = ? and RG = ?"
					Using cmd As New OleDb.OleDbCommand(sSQL, conn)
						' KdnRabatt is added first because its ? comes before the three WHERE
						' placeholders. Reordering these lines would bind values to the wrong
						' columns.
						cmd.Parameters.Add("@KdnRabatt", OleDb.OleDbType.Double).Value = KdnRabatt
						cmd.Parameters.Add("@RabattHptGrp", OleDb.OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
						cmd.Parameters.Add("@LfKennz", OleDb.OleDbType.VarChar).Value = c_left(LfKennz, 4)
						cmd.Parameters.Add("@RG", OleDb.OleDbType.VarChar).Value = c_left(RG, 6)
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							blnOK = True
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
		Return blnOK
	End Function
	' --------------------------------------------------
	Private Function UpdateMySQL() As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.Update "
		Dim blnOK As Boolean = False
		Try
			Using conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL()
				If IsNothing(conn) = False Then
					Dim sSQL As String = "UPDATE " & TableName & " SET  `KdnRabatt`=@KdnRabatt " &
						 " WHERE RabattHptGrp = @RabattHptGrp and LfKennz = @LfKennz and RG = @RG"
					Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
						cmd.Parameters.AddWithValue("@KdnRabatt", KdnRabatt)
						cmd.Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
						cmd.Parameters.AddWithValue("@LfKennz", c_left(LfKennz, 4))
						cmd.Parameters.AddWithValue("@RG", c_left(RG, 6))
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							blnOK = True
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
		Return blnOK
	End Function
	' --------------------------------------------------
	Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.DeleteByFilter "
		Dim blnOK As Boolean = False
		Try
			If dbMaterial.IsMySQL = True Then
				blnOK = DeleteByFilterMySQL(sFilter)
			Else
				blnOK = DeleteByFilterAccess(sFilter)
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
	' --------------------------------------------------
	Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.DeleteByFilterMySQL "
		Dim blnOK As Boolean = False
		Try
			Using conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB()
				If IsNothing(conn) = False Then
					' The filter is appended unchanged, so its syntax must suit Access.
					Dim sSQL As String = "Delete from " & TableName & " where " & sFilter
					Using cmd As New OleDb.OleDbCommand(sSQL, conn)
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							blnOK = True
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
		Return blnOK
	End Function
	' --------------------------------------------------
	Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnU_Base.DeleteByFilterAccess "
		Dim blnOK As Boolean = False
		Try
			Using conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL()
				If IsNothing(conn) = False Then
					' The filter is appended unchanged, so its syntax must suit MySQL.
					Dim sSQL As String = "Delete  from " & TableName & " where " & sFilter
					Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSQL, conn)
						Try
							conn.Open()
							cmd.ExecuteScalar()
							conn.Close()
							blnOK = True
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
		Return blnOK
	End Function
End Class
