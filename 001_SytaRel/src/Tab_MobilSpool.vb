' Marks a spool row as sent or stores its send-error text, with each shared entry point picking
' the MySQL or Access path from dbProjekt.IsMySQL. The shared functions build a throwaway instance
' only to reach the instance update methods and the inherited TableName and cmdPars_AddDate. Each
' update opens its own connection, runs one parameterized UPDATE keyed by ID, closes the
' connection and returns True. Any exception goes to modSonst.msgError and yields False. True
' means the statement ran, not that a row with that ID existed.
Imports MySql.Data.MySqlClient


Public Class Tab_MobilSpool
	Inherits Tab_MobilSpool_Base

	Public Sub New()
	End Sub

	Public Sub New(ByVal _ID As Integer)
		MyBase.New(_ID)
	End Sub

	Public Shared Function SetGesendetNow(ByVal iID As Integer) As Boolean
		Dim sFunkName As String = "Function Tab_MobilStatus_Base.Update "
		Dim bRet As Boolean = False
		Try
			' The update methods and TableName are instance members, so an instance is created
			' here only to call them.
			Dim clsTab As New Tab_MobilSpool
			' The backend is chosen on every call, so both paths must write the same column.
			If dbProjekt.IsMySQL Then
				bRet = clsTab.SetGesendetNow_MySQL(iID)
			Else
				bRet = clsTab.SetGesendetNow_Access(iID)
			End If
		Catch ex As Exception
			modSonst.msgError(ex)
		End Try
		Return bRet
	End Function

	Public Function SetGesendetNow_Access(ByVal iID As Integer) As Boolean
		Dim sFunkName As String = "Function Tab_MobilStatus_Base.Update "
		Dim bRet As Boolean = False
		Try
			Using oConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB
				' If getConnOleDB returns Nothing, no statement runs and False comes back without
				' any message.
				If Not IsNothing(oConn) Then
					' OleDb binds the ? placeholders by position, so parameters must be added in
					' the order they appear: Gesendet first, then ID.
					Dim sql As String = "UPDATE " & TableName & " SET  [Gesendet] = ?  WHERE [ID] = ?"
					Using oCmd As New OleDb.OleDbCommand(sql, oConn)
						cmdPars_AddDate(oCmd, "Gesendet", Now) 'DB_CmdPars_Add.. Muss blöderweise vorher gemacht werden
						oCmd.Parameters.Add("@ID", OleDb.OleDbType.Integer).Value = iID
						Try
							oConn.Open()
							oCmd.ExecuteScalar()
							oConn.Close()
							' bRet is set only after Close succeeds, so a failure in Open, the
							' execute or Close leaves the result False.
							bRet = True
						Catch ex As Exception
							' Closes the connection before reporting so it is not left open while
							' the error is shown; the outer Using disposes it afterwards.
							If oConn.State <> ConnectionState.Closed Then oConn.Close()
							modSonst.msgError(ex)
						End Try
					End Using
				End If
			End Using
		Catch ex As Exception
			' Catches failures outside the inner block, such as in getConnOleDB or in building the
			' command or its parameters.
			modSonst.msgError(ex)
		End Try
		Return bRet
	End Function

	Private Function SetGesendetNow_MySQL(ByVal iID As Integer) As Boolean
		Dim sFunkName As String = "Function Tab_MobilStatus_Base.Update "
		Dim bRet As Boolean = False
		Try
			Using oConn As MySqlConnection = dbProjekt.getConnMySQL
				If Not IsNothing(oConn) Then
					' MySqlCommand matches the @ placeholders by name, so the order of the two
					' parameters does not decide which value lands where.
					Dim sql As String = "UPDATE " & TableName & " SET  `Gesendet`=@Gesendet  WHERE ID = @ID"
					Using oCmd As New MySqlCommand(sql, oConn)
						cmdPars_AddDate(oCmd, "Gesendet", Now) 'DB_CmdPars_Add.. Muss blöderweise vorher gemacht werden
						' AddWithValue takes its parameter type from the Integer argument.
						oCmd.Parameters.AddWithValue("@ID", iID)
						Try
							oConn.Open()
							oCmd.ExecuteScalar()
							oConn.Close()
							bRet = True
						Catch ex As Exception
							If oConn.State <> ConnectionState.Closed Then oConn.Close()
							modSonst.msgError(ex)
						End Try
					End Using
				End If
			End Using
		Catch ex As Exception
			modSonst.msgError(ex)
		End Try
		Return bRet
	End Function

	''' <summary>
	''' Same dispatch as SetGesendetNow, but writes the caller's error text to Sendefehler instead
	''' of a timestamp.
	''' </summary>
	Public Shared Function SetSendefehler(ByVal iID As Integer, ByVal sError As String) As Boolean
		Dim sFunkName As String = "Function Tab_MobilStatus_Base.Update "
		Dim bRet As Boolean = False
		Try
			Dim clsTab As New Tab_MobilSpool
			If dbProjekt.IsMySQL Then
				bRet = clsTab.SetSendefehler_MySQL(iID, sError)
			Else
				bRet = clsTab.SetSendefehler_Access(iID, sError)
			End If
		Catch ex As Exception
			modSonst.msgError(ex)
		End Try
		Return bRet
	End Function

	Public Function SetSendefehler_Access(ByVal iID As Integer, ByVal sError As String) As Boolean
		Dim sFunkName As String = "Function Tab_MobilStatus_Base.Update "
		Dim bRet As Boolean = False
		Try
			Using oConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB
				If Not IsNothing(oConn) Then
					Dim sql As String = "UPDATE " & TableName & " SET  [Sendefehler] = ?  WHERE [ID] = ?"
					Using oCmd As New OleDb.OleDbCommand(sql, oConn)
						' The order Sendefehler then ID must match the two positional ?
						' placeholders in the statement above.
						oCmd.Parameters.Add("@Sendefehler", OleDb.OleDbType.VarChar).Value = sError
						oCmd.Parameters.Add("@ID", OleDb.OleDbType.Integer).Value = iID
						Try
							oConn.Open()
							oCmd.ExecuteScalar()
							oConn.Close()
							bRet = True
						Catch ex As Exception
							If oConn.State <> ConnectionState.Closed Then oConn.Close()
							modSonst.msgError(ex)
						End Try
					End Using
				End If
			End Using
		Catch ex As Exception
			modSonst.msgError(ex)
		End Try
		Return bRet
	End Function

	''' <summary>
	''' MySQL mirror of SetSendefehler_Access, using named parameters; the result is True once the
	''' UPDATE has run.
	''' </summary>
	Private Function SetSendefehler_MySQL(ByVal iID As Integer, ByVal sError As String) As Boolean
		Dim sFunkName As String = "Function Tab_MobilStatus_Base.Update "
		Dim bRet As Boolean = False
		Try
			Using oConn As MySqlConnection = dbProjekt.getConnMySQL
				If Not IsNothing(oConn) Then
					Dim sql As String = "UPDATE " & TableName & " SET  `Sendefehler`=@Sendefehler  WHERE ID = @ID"
					Using oCmd As New MySqlCommand(sql, oConn)
						oCmd.Parameters.AddWithValue("@Sendefehler", sError)
						oCmd.Parameters.AddWithValue("@ID", iID)
						Try
							oConn.Open()
							oCmd.ExecuteScalar()
							oConn.Close()
							bRet = True
						Catch ex As Exception
							If oConn.State <> ConnectionState.Closed Then oConn.Close()
							modSonst.msgError(ex)
						End Try
					End Using
				End If
			End Using
		Catch ex As Exception
			modSonst.msgError(ex)
		End Try
		Return bRet
	End Function

End Class
