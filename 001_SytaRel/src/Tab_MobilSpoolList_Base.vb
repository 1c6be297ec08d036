''' <summary>
''' Loads MobilSpool rows into Items as Tab_MobilSpool objects, choosing MySQL or Access SQL from
''' dbProjekt.IsMySQL. Fill builds a SELECT over twelve fixed columns and appends the caller's
''' filter and sort. The matching _U method then reads the result into a DataTable through
''' DT_FromSQL_* and maps each row with the c_* converters. Fill clears Items and resets OK first,
''' so repeated calls replace the list, while calling a _U method directly adds to it.
''' </summary>
Public MustInherit Class Tab_MobilSpoolList_Base
	''' <summary>
	''' Auto-property initializers run before the constructor body, so DB_Check_Init already
	''' receives this value.
	''' </summary>
	Public Property DBGrp As String = "PROJEKT"
	Public Property OK As Boolean = False
	Public Property Items As New List(Of Tab_MobilSpool)
	''' <summary>
	''' Only initialises the database group; Items stays empty and OK False until Fill is called.
	''' </summary>
	Sub New()
		Dim sFunkName As String = "Sub Tab_MobilSpoolList.new "
		Try
			DB_Check_Init(DBGrp)
		Catch ex As Exception
			msgError(ex)
		End Try
	End Sub

	Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
		Dim sFunkName As String = "Sub Tab_MobilSpoolList.new " & sFilter
		Try
			DB_Check_Init(DBGrp)
			' An error here is reported but not rethrown, so the caller gets an object with OK
			' False and possibly no rows.
			Fill(sFilter, sOrderBy)
		Catch ex As Exception
			msgError(ex)
		End Try
	End Sub

	Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunkName As String = "Function Tab_MobilSpoolList.Fill "
		Dim ret As Boolean = False
		Try
			If dbProjekt.IsMySQL Then
				ret = Fill_MySQL(sFilter, sOrderBy)
			Else
				ret = Fill_Access(sFilter, sOrderBy)
			End If
		Catch ex As Exception
			msgError(ex)
		End Try
		Return ret
	End Function

	Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunkName As String = "Function Tab_MobilSpoolList.Fill " & sFilter
		Dim ret As Boolean = False
		Try
			' Reset before querying, so a failure leaves an empty list and OK False rather than
			' stale rows.
			OK = False
			Items.Clear()
			Dim SQL As String = "SELECT `ID`, `Funktion`, `Belegart`, `BelegNr`, `MitarbNr`, `Gesendet`, `Erstellt`, `KzStorno`, `MobilApp`, `TabFilter`, `MitarbListe`, `Sendefehler`  FROM MobilSpool "

			' sFilter and sOrderBy are raw SQL fragments without their keywords; for example, "ID
			' = 5" and "Erstellt" give "... FROM MobilSpool  WHERE ID = 5 ORDER BY Erstellt".
			If c_len(sFilter) Then
				SQL = SQL & " WHERE " & sFilter
			End If

			' An empty sOrderBy has length 0, which counts as False, so no ORDER BY clause is
			' added.
			If Len(sOrderBy) Then
				SQL = SQL & " ORDER BY " & sOrderBy
			End If
			ret = Fill_MySQL_U(SQL)
			OK = ret

		Catch ex As Exception
			msgError(ex)
		End Try
		Return ret
	End Function

	''' <summary>
	''' Takes a complete SQL statement and neither clears Items nor sets OK. The statement must
	''' return all twelve column names used below; a missing one throws on the first row, and the
	''' catch turns that into False.
	''' </summary>
	Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
		Dim sFunkName As String = "Function Tab_MobilSpoolList.Fill_U "
		Dim ret As Boolean = False
		Try
			Dim dt As New DataTable
			Dim oConn As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL

			If Not IsNothing(oConn) Then
				' If DT_FromSQL_MySQL reports failure, nothing is added and False returns; a query
				' with zero rows still returns True with no items added.
				If DT_FromSQL_MySQL(oConn, dt, SQL, "MobilSpool") Then

					For Each dRow As Data.DataRow In dt.Rows
						Dim oTab As New Tab_MobilSpool
						With oTab
							.ID = c_int(dRow("ID"))
							.Funktion = c_str(dRow("Funktion"))
							.Belegart = c_str(dRow("Belegart"))
							.BelegNr = c_str(dRow("BelegNr"))
							.MitarbNr = c_int(dRow("MitarbNr"))
							.Gesendet = c_Date(dRow("Gesendet"))
							.Erstellt = c_Date(dRow("Erstellt"))
							.KzStorno = c_bool(dRow("KzStorno"))
							.MobilApp = c_str(dRow("MobilApp"))
							.TabFilter = c_str(dRow("TabFilter"))
							.MitarbListe = c_str(dRow("MitarbListe"))
							.Sendefehler = c_str(dRow("Sendefehler"))
						End With
						Items.Add(oTab)
					Next
					ret = True
				End If
			End If

		Catch ex As Exception
			msgError(ex)
		End Try
		Return ret
	End Function

	Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunkName As String = "Function Tab_MobilSpoolList.Fill_Access " & sFilter
		Dim ret As Boolean = False
		Try
			OK = False
			Items.Clear()
			' Same query as the MySQL path, with Access-style bracketed identifiers in place of
			' backticks.
			Dim SQL As String = "SELECT [ID], [Funktion], [Belegart], [BelegNr], [MitarbNr], [Gesendet], [Erstellt], [KzStorno], [MobilApp], [TabFilter], [MitarbListe], [Sendefehler]  FROM MobilSpool "

			If c_len(sFilter) Then
				SQL = SQL & " WHERE " & sFilter
			End If

			If Len(sOrderBy) Then
				SQL = SQL & " ORDER BY " & sOrderBy
			End If
			ret = Fill_Access_U(SQL)
			OK = ret

		Catch ex As Exception
			msgError(ex)
		End Try
		Return ret
	End Function

	''' <summary>
	''' Access twin of Fill_MySQL_U with an identical column mapping, so a column change must be
	''' made in both.
	''' </summary>
	Public Function Fill_Access_U(ByVal SQL As String) As Boolean
		Dim sFunkName As String = "Function Tab_MobilSpoolList.Fill_Access_U "
		Dim ret As Boolean = False
		Try
			Dim dt As New DataTable
			Dim oConn As OleDb.OleDbConnection = dbProjekt.getConnOleDB

			If Not IsNothing(oConn) Then
				If DT_FromSQL_Access(oConn, dt, SQL, "MobilSpool") Then

					For Each dRow As Data.DataRow In dt.Rows
						Dim oTab As New Tab_MobilSpool
						With oTab
							.ID = c_int(dRow("ID"))
							.Funktion = c_str(dRow("Funktion"))
							.Belegart = c_str(dRow("Belegart"))
							.BelegNr = c_str(dRow("BelegNr"))
							.MitarbNr = c_int(dRow("MitarbNr"))
							.Gesendet = c_Date(dRow("Gesendet"))
							.Erstellt = c_Date(dRow("Erstellt"))
							.KzStorno = c_bool(dRow("KzStorno"))
							.MobilApp = c_str(dRow("MobilApp"))
							.TabFilter = c_str(dRow("TabFilter"))
							.MitarbListe = c_str(dRow("MitarbListe"))
							.Sendefehler = c_str(dRow("Sendefehler"))
						End With
						Items.Add(oTab)
					Next

					ret = True
				End If
			End If

		Catch ex As Exception
			msgError(ex)
		End Try
		Return ret
	End Function
End Class
