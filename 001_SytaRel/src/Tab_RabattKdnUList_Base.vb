''' <summary>
''' Loads rows of the RabattKdnU table into Items as Tab_RabattKdnU objects, working against either
''' MySQL or Access depending on dbMaterial.IsMySQL. The filter constructor calls DB_Check_Init and
''' then Fill. Fill picks Fill_MySQL or Fill_Access, which reset OK, clear Items and build a SELECT
''' in that dialect's quoting. They then pass the SQL to Fill_MySQL_U or Fill_Access_U, which run it
''' into a DataTable and map each row by column name. Errors are reported through msgError and show
''' up as a False result rather than an exception.
''' </summary>
Public MustInherit Class Tab_RabattKdnUList_Base
	Public Property DBGrp As String = "MATERIAL"
	''' <summary>
	''' Holds the result of the last Fill. Calling Fill_MySQL_U or Fill_Access_U directly leaves it
	''' untouched.
	''' </summary>
	Public Property OK As Boolean = False

	''' <summary>
	''' Fill empties this list before loading. Calling Fill_MySQL_U or Fill_Access_U directly
	''' appends to whatever is already there.
	''' </summary>
	Public Property Items As New List(Of Tab_RabattKdnU)
#Region "New / Fill"
	' --------------------------------------------------
	Public Sub New()
		Dim strSub As String = "Sub Tab_RabattKdnUList.new "
		Try
			DB_Check_Init(DBGrp)
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub
	' --------------------------------------------------
	Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
		Dim strSub As String = "Sub Tab_RabattKdnUList.new " & sFilter
		Try
			DB_Check_Init(DBGrp)
			' Fill handles its own errors, so construction does not throw. Check OK to see whether
			' the load succeeded.
			Fill(sFilter, sOrderBy)
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub
	' --------------------------------------------------
	Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnUList.Fill "
		Dim blnOK As Boolean = False
		Try
			If dbMaterial.IsMySQL = True Then
				blnOK = Fill_MySQL(sFilter, sOrderBy)
			Else
				blnOK = Fill_Access(sFilter, sOrderBy)
			End If
			OK = blnOK
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
	' --------------------------------------------------
	Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnUList.Fill " & sFilter
		Dim blnOK As Boolean = False
		Try
			OK = False
			Items.Clear()
			Dim sSQL As String = "SELECT `RabattHptGrp`, `LfKennz`, `RG`, `KdnRabatt`  FROM RabattKdnU "
			' An empty filter leaves out the WHERE clause, so the whole table is loaded. The
			' filter text is inserted as is and must already be valid MySQL.
			If c_len(sFilter) Then
				sSQL &= " WHERE " & sFilter
			End If
			' Example: filter "RG = 'A'" with sort order "LfKennz" yields "... FROM RabattKdnU
			' WHERE RG = 'A' ORDER BY LfKennz".
			If Len(sOrderBy) Then
				sSQL &= " ORDER BY " & sOrderBy
			End If
			blnOK = Fill_MySQL_U(sSQL)
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
	' --------------------------------------------------
	Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnUList.Fill_U "
		Dim blnOK As Boolean = False
		Try
			Dim dt As New DataTable
			Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbMaterial.getConnMySQL
			' AndAlso keeps the query from running without a connection. In that case, or when the
			' query reports failure, Items is unchanged and the result is False.
			If IsNothing(conn) = False AndAlso DT_FromSQL_MySQL(conn, dt, SQL, "RabattKdnU") = True Then
				For Each row In dt.Rows
					Dim item As New Tab_RabattKdnU
					item.RabattHptGrp = c_str(row("RabattHptGrp"))
					item.LfKennz = c_str(row("LfKennz"))
					item.RG = c_str(row("RG"))
					item.KdnRabatt = c_dbl(row("KdnRabatt"))
					Items.Add(item)
				Next
				blnOK = True
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
	' --------------------------------------------------
	Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnUList.Fill_Access " & sFilter
		Dim blnOK As Boolean = False
		Try
			OK = False
			Items.Clear()
			' Same query as the MySQL branch, but with Access bracket quoting instead of
			' backticks.
			Dim sSQL As String = "SELECT [RabattHptGrp], [LfKennz], [RG], [KdnRabatt]  FROM RabattKdnU "
			If c_len(sFilter) Then
				sSQL &= " WHERE " & sFilter
			End If
			If Len(sOrderBy) Then
				sSQL &= " ORDER BY " & sOrderBy
			End If
			blnOK = Fill_Access_U(sSQL)
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
	' --------------------------------------------------
	Public Function Fill_Access_U(ByVal SQL As String) As Boolean
		Dim strFunc As String = "Function Tab_RabattKdnUList.Fill_Access_U "
		Dim blnOK As Boolean = False
		Try
			Dim dt As New DataTable
			Dim conn As OleDb.OleDbConnection = dbMaterial.getConnOleDB()
			If IsNothing(conn) = False AndAlso DT_FromSQL_Access(conn, dt, SQL, "RabattKdnU") = True Then
				For Each row In dt.Rows
					Dim item As New Tab_RabattKdnU
					item.RabattHptGrp = c_str(row("RabattHptGrp"))
					item.LfKennz = c_str(row("LfKennz"))
					item.RG = c_str(row("RG"))
					item.KdnRabatt = c_dbl(row("KdnRabatt"))
					Items.Add(item)
				Next
				blnOK = True
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return blnOK
	End Function
#End Region
End Class
