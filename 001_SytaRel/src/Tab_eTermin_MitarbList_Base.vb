' Loads rows of the eTermin_Mitarb table into Items as Tab_eTermin_Mitarb objects, reading from
' MySQL or from Access over OLE DB depending on dbAdressen.IsMySQL. Fill chooses the backend, and
' the private builder clears Items, resets OK and composes the SELECT. The matching public _U
' method then runs the query and maps each row. Every method catches exceptions, reports them
' through msgError and returns False.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_eTermin_MitarbList_Base
	Public Property DBGrp As String = "ADRESSEN"
	''' <summary>
	''' Set only by Fill_MySQL and Fill_Access, so it mirrors the last Fill result; direct _U calls
	''' leave it unchanged.
	''' </summary>
	Public Property OK As Boolean = False

	Public Property Items As New List(Of Tab_eTermin_Mitarb)

	''' <summary>
	''' Only prepares the DBGrp connection; Items stays empty until Fill is called.
	''' </summary>
	Public Sub New()
		Dim FctName$ = "Sub Tab_eTermin_MitarbList.new " : Try


			DB_Check_Init(DBGrp)

		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub
	Public Sub New(sFilter As String, Optional sOrderBy As String = "")
		Dim FctName$ = "Sub Tab_eTermin_MitarbList.new " & sFilter : Try

			DB_Check_Init(DBGrp)

			Fill(sFilter, sOrderBy)

		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub


	Public Overloads Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim FctName$ = "Function Tab_eTermin_MitarbList.Fill " : Dim Ret As Boolean = False : Try

			If dbAdressen.IsMySQL Then
				Ret = Fill_MySQL(sFilter, sOrderBy)
			Else
				Ret = Fill_Access(sFilter, sOrderBy)
			End If

		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return Ret
	End Function
	Private Overloads Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim FctName$ = "Function Tab_eTermin_MitarbList.Fill " & sFilter : Dim Ret As Boolean = False : Try


			OK = False
			' Clearing first makes each Fill replace the list rather than append to it.
			Items.Clear()

			Dim SQL As String = "SELECT `MitarbNr`, `CalendarID`, `CalendarName`, `SyncAktiv` " &
				" FROM eTermin_Mitarb "
			' For example, sFilter "MitarbNr = 5" and sOrderBy "CalendarName" produce "... FROM
			' eTermin_Mitarb  WHERE MitarbNr = 5 ORDER BY CalendarName"; empty strings add neither
			' clause.
			If c_len(sFilter) Then SQL &= " WHERE " & sFilter
			If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy

			Ret = Fill_MySQL_U(SQL) : OK = Ret


		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return Ret
	End Function
	''' <summary>
	''' Appends to Items without clearing it, and returns False when no connection exists or the
	''' query fails; rows added before an exception stay in the list.
	''' </summary>
	Public Function Fill_MySQL_U(SQL As String) As Boolean
		Dim FctName$ = "Function Tab_eTermin_MitarbList.Fill_U " : Dim Ret As Boolean = False : Try

			Dim dt As New DataTable
			Dim conn = dbAdressen.getConnMySQL
			If Not IsNothing(conn) Then
				If DT_FromSQL_MySQL(conn, dt, SQL, "eTermin_Mitarb") Then
					For Each dr In dt.Rows
						Dim it As New Tab_eTermin_Mitarb

						it.MitarbNr = c_int(dr("MitarbNr"))
						it.CalendarID = c_int(dr("CalendarID"))
						it.CalendarName = c_str(dr("CalendarName"))
						it.SyncAktiv = c_bool(dr("SyncAktiv"))

						Items.Add(it)
					Next
					Ret = True
				End If
			End If

		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return Ret
	End Function


	Private Overloads Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim FctName$ = "Function Tab_eTermin_MitarbList.Fill_Access " & sFilter : Dim Ret As Boolean = False : Try


			OK = False
			Items.Clear()

			' Same query as the MySQL path, but with Access bracket quoting instead of backticks.
			Dim SQL As String = "SELECT [MitarbNr], [CalendarID], [CalendarName], [SyncAktiv] " &
				" FROM eTermin_Mitarb "
			If c_len(sFilter) Then SQL &= " WHERE " & sFilter
			If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy

			Ret = Fill_Access_U(SQL) : OK = Ret


		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return Ret
	End Function
	Public Function Fill_Access_U(SQL As String) As Boolean
		Dim FctName$ = "Function Tab_eTermin_MitarbList.Fill_Access_U " : Dim Ret As Boolean = False : Try

			Dim dt As New DataTable
			Dim conn = dbAdressen.getConnOleDB
			If Not IsNothing(conn) Then
				If DT_FromSQL_Access(conn, dt, SQL, "eTermin_Mitarb") Then
					For Each dr In dt.Rows
						Dim it As New Tab_eTermin_Mitarb

						it.MitarbNr = c_int(dr("MitarbNr"))
						it.CalendarID = c_int(dr("CalendarID"))
						it.CalendarName = c_str(dr("CalendarName"))
						it.SyncAktiv = c_bool(dr("SyncAktiv"))

						Items.Add(it)
					Next
					Ret = True
				End If
			End If


		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return Ret
	End Function


End Class
