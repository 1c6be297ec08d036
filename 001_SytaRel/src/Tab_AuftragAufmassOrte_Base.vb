' Loads and stores rows (Nr, Ort, Beschreibung) of a per-Belegart "AufmassOrte" table held either
' in MySQL or in an OleDb database. Init derives the table name and database object from the
' Belegart, and each public read, insert, update or delete checks dbBeleg.IsMySQL and delegates to
' a matching private Access or MySQL routine. The public properties act as the current record:
' reads fill them from the first matching row, and Insert and Update write them back. Init must
' run first, which both constructors do. Exceptions are caught and passed to msgError, so callers
' see False or NoMatch rather than an error.
Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

Public MustInherit Class Tab_AuftragAufmassOrte_Base
	Public Property Belegart As String = ""
	Public Property dbBeleg As DB
	''' <summary>
	''' Appended to Belegart in Init to form TableName, so it must be set before Init runs to change
	''' the table.
	''' </summary>
	Public Property Zus As String = "AufmassOrte"
	Public Property DBGrp As String = ""
	Public Property TableName As String = ""
	''' <summary>
	''' Set True at the start of every read and cleared only when a row arrives, so it is also True
	''' after a failed read; it stays False until the first read.
	''' </summary>
	Public Property NoMatch As Boolean = False

	Public Property Nr As Integer = 0
	Public Property Ort As String = ""
	Public Property Beschreibung As String = ""

	Public Sub New(ByVal sBelegart As String)
		Init(sBelegart)
	End Sub
	''' <summary>
	''' Loads record _Nr at once; the Read result is discarded, so callers check NoMatch afterwards.
	''' </summary>
	Public Sub New(ByVal sBelegart As String, ByVal _Nr As Integer)
		Dim msg = "Sub Tab_AuftragAufmassOrte_Base.new " & _Nr
		Try
			Init(sBelegart)
			Nr = _Nr
			Read(Nr)
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub
	''' <summary>
	''' Option Compare Text makes the Case matching case-insensitive, so "wabericht" still selects
	''' the Wartung group; TableName becomes e.g. "AuftragAufmassOrte". Any other Belegart leaves
	''' DBGrp empty and dbBeleg unset.
	''' </summary>
	Public Sub Init(ByVal sBelegart As String)
		Dim msg = "Sub Tab_Auftrag_Base.Init " & sBelegart
		Try
			Belegart = sBelegart
			TableName = Belegart & Zus
			Select Case sBelegart
				Case "Auftrag"
					DBGrp = "Auftrag"
					DB_Check_Init(DBGrp)
					dbBeleg = dbAuftrag
				Case "WaBericht"
					DBGrp = "Wartung"
					DB_Check_Init(DBGrp)
					dbBeleg = dbWartung
			End Select
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub
	''' <summary>
	''' Nr is stored before the lookup, so after a miss Nr holds the requested value while Ort and
	''' Beschreibung keep whatever they held before. Example: 5 gives the filter "Nr = 5".
	''' </summary>
	Public Function Read(ByVal _Nr As Integer) As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.Read " & _Nr
		Try
			Nr = _Nr
			Dim sFilter As String = "Nr = " & Nr & ""
			ReadByFilter(sFilter, "")
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return Not NoMatch
	End Function
	''' <summary>
	''' The result comes from NoMatch, not from the branch's return value, so an exception here
	''' returns the NoMatch left by the last read.
	''' </summary>
	Public Function ReadByFilter(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.ReadByFilter " & sFilter
		Try
			If (dbBeleg.IsMySQL) Then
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
		Dim msg = "Function Tab_AuftragAufmassOrte.ReadByFilterAccess " & sFilter
		Try
			' Set before the connection is fetched, so a missing connection or a failing query
			' both end as "no match".
			NoMatch = True
			Dim conn As OleDbConnection = dbBeleg.getConnOleDB()
			If (Not IsNothing(conn)) Then
				Using (conn)
					Dim sSql = "SELECT * FROM " & TableName
					If (Len(sFilter)) Then
						' Lets callers use "*" wildcards: "Ort LIKE 'Bad*'" becomes "Ort LIKE
						' 'Bad%'".
						sFilter = Replace(sFilter, "*", "%")
						sSql = sSql & " WHERE " & sFilter
					End If
					If (Len(sOrderBy)) Then sSql = sSql & " ORDER BY " & sOrderBy
					Using Cmd As New OleDbCommand(sSql, conn)
						Try
							conn.Open()
							Dim dr1 As OleDbDataReader = Cmd.ExecuteReader()
							' Only the first row is taken; further matches are ignored, so the
							' sort order decides which row wins.
							Do While dr1.Read = True
								Nr = col_int(dr1, "Nr")
								Ort = col_Str(dr1, "Ort", 0)
								Beschreibung = col_Str(dr1, "Beschreibung", 0)
								NoMatch = False : Exit Do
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
	''' Same steps as the Access reader, with a MySQL connection and reader.
	''' </summary>
	Private Function ReadByFilterMySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.Read " & _Nr
		Try
			NoMatch = True

			Dim conn As MySqlConnection = dbBeleg.getConnMySQL()
			If (Not IsNothing(conn)) Then
				Using (conn)
					Dim sSql = "SELECT * FROM " & TableName
					If (Len(sFilter)) Then
						sFilter = Replace(sFilter, "*", "%")
						sSql = sSql & " WHERE " & sFilter
					End If
					If (Len(sOrderBy)) Then sSql = sSql & " ORDER BY " & sOrderBy
					Using Cmd As New MySqlCommand(sSql, conn)
						Try
							conn.Open()
							Dim dr1 As MySqlDataReader = Cmd.ExecuteReader()
							Do While dr1.Read = True
								Nr = col_int(dr1, "Nr")
								Ort = col_Str(dr1, "Ort", 0)
								Beschreibung = col_Str(dr1, "Beschreibung", 0)
								NoMatch = False : Exit Do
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
	Public Function Insert() As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.Insert "
		' Nr is written as the caller set it; nothing here generates or checks a key, so Nr must
		' be assigned before calling.
		Insert = False
		Try
			If (dbBeleg.IsMySQL) Then
				Insert = InsertMySQL()
			Else
				Insert = InsertAccess()
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
	Private Function InsertAccess() As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.InsertAccess "
		InsertAccess = False
		Try
			Dim conn As OleDbConnection = dbBeleg.getConnOleDB()
			If (Not IsNothing(conn)) Then
				Using (conn)
					Dim sSql As String = "INSERT INTO " & TableName & " ([Nr], [Ort], [Beschreibung]) VALUES (?, ?, ?)"
					Using Cmd As New OleDbCommand(sSql, conn)
						' OleDb binds "?" markers by position, so the Add order must stay Nr, Ort,
						' Beschreibung to match the column list.
						Cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
						Cmd.Parameters.Add("@Ort", OleDbType.VarChar).Value = c_left(Ort, 40)
						Cmd.Parameters.Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
						Try
							conn.Open()
							' The scalar result is ignored; success means only that no exception
							' occurred before the flag is set.
							Cmd.ExecuteScalar()
							conn.Close()
							InsertAccess = True
						Catch ex As Exception
							' ConnectionState.Closed is zero, so any other state counts as true
							' and the connection is closed before reporting.
							If (conn.State) Then conn.Close()
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
	Private Function InsertMySQL() As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.InsertMySQL "
		InsertMySQL = False
		Try
			Dim conn As MySqlConnection = dbBeleg.getConnMySQL()
			If (Not IsNothing(conn)) Then
				Using (conn)
					' Named MySQL parameters bind by name, so their order matters less here than
					' in the OleDb version.
					Dim sSql As String = "INSERT INTO " & TableName & " (`Nr`, `Ort`, `Beschreibung`) VALUES (@Nr, @Ort, @Beschreibung)"
					Using Cmd As New MySqlCommand(sSql, conn)
						Cmd.Parameters.AddWithValue("@Nr", Nr)
						Cmd.Parameters.AddWithValue("@Ort", c_left(Ort, 40))
						Cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
						Try
							conn.Open()
							Cmd.ExecuteScalar()
							conn.Close()
							InsertMySQL = True
						Catch ex As Exception
							If (conn.State) Then conn.Close()
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
	''' <summary>
	''' Rows are matched by the current Nr, which is never changed here; to renumber a record,
	''' delete and insert instead.
	''' </summary>
	Public Function Update() As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.Update "
		Update = False
		Try
			If (dbBeleg.IsMySQL) Then
				Update = UpdateMySQL()
			Else
				Update = UpdateAccess()
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
	Function UpdateAccess() As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.Update "
		UpdateAccess = False
		Try
			Dim conn As OleDbConnection = dbBeleg.getConnOleDB()
			If (Not IsNothing(conn)) Then
				Using (conn)
					Dim sSql As String = "UPDATE " & TableName & " SET  [Ort] = ?, [Beschreibung] = ?  WHERE [Nr] = ?"
					Using Cmd As New OleDbCommand(sSql, conn)
						Cmd.Parameters.Add("@Ort", OleDbType.VarChar).Value = c_left(Ort, 40)
						Cmd.Parameters.Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
						' Nr is added last because its "?" is the last marker, in the WHERE
						' clause; moving it would write the values into the wrong places.
						Cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
						Try
							conn.Open()
							Cmd.ExecuteScalar()
							conn.Close()
							UpdateAccess = True
						Catch ex As Exception
							If (conn.State) Then conn.Close()
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
	Private Function UpdateMySQL() As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.Update "
		UpdateMySQL = False
		Try
			Dim conn As MySqlConnection = dbBeleg.getConnMySQL()
			If (Not IsNothing(conn)) Then
				Using (conn)
					Dim sSql = "UPDATE " & TableName & " SET " &
					" `Ort`=@Ort," &
					" `Beschreibung`=@Beschreibung " &
					" WHERE Nr = @Nr"
					Using Cmd As New MySqlCommand(sSql, conn)
						Cmd.Parameters.AddWithValue("@Ort", c_left(Ort, 40))
						Cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
						Cmd.Parameters.AddWithValue("@Nr", Nr)
						Try
							conn.Open()
							Cmd.ExecuteScalar()
							conn.Close()
							UpdateMySQL = True
						Catch ex As Exception
							If (conn.State) Then conn.Close()
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
	''' <summary>
	''' sFilter is inserted unchanged, without the "*" to "%" step of the reads, and may remove
	''' several rows; an empty filter leaves a bare "where", the command fails and False is
	''' returned.
	''' </summary>
	Public Function DeleteByFilter(ByVal sFilter As String) As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.DeleteByFilter "
		DeleteByFilter = False
		Try
			If (dbBeleg.IsMySQL) Then
				DeleteByFilter = DeleteByFilterMySQL(sFilter)
			Else
				DeleteByFilter = DeleteByFilterAccess(sFilter)
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
	Private Function DeleteByFilterAccess(ByVal sFilter As String) As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.DeleteByFilterMySQL "
		DeleteByFilterAccess = False
		Try
			Dim conn As OleDbConnection = dbBeleg.getConnOleDB()
			If (Not IsNothing(conn)) Then
				Using (conn)
					Dim sSql = "Delete from " & TableName & " where " & sFilter
					Using Cmd As New OleDbCommand(sSql, conn)
						Try
							conn.Open()
							Cmd.ExecuteScalar()
							conn.Close()
							DeleteByFilterAccess = True
						Catch ex As Exception
							If (conn.State) Then conn.Close()
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
	''' <summary>
	''' Mirrors the Access delete over a MySQL connection; True means the statement ran, not that
	''' any row was removed.
	''' </summary>
	Private Function DeleteByFilterMySQL(ByVal sFilter As String) As Boolean
		Dim msg = "Function Tab_AuftragAufmassOrte.DeleteByFilterAccess "
		DeleteByFilterMySQL = False
		Try
			Dim conn As MySqlConnection = dbBeleg.getConnMySQL()
			If (Not IsNothing(conn)) Then
				Using (conn)
					Dim sSql = "Delete  from " & TableName & " where " & sFilter
					Using Cmd As New MySqlCommand(sSql, conn)
						Try
							conn.Open()
							Cmd.ExecuteScalar()
							conn.Close()
							DeleteByFilterMySQL = True
						Catch ex As Exception
							If (conn.State) Then conn.Close()
							msgError(ex, "")
						End Try
					End Using
				End Using
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Function
End Class
