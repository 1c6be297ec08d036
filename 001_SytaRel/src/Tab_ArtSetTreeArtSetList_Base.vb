''' <summary>
''' Loads rows of table ArtSetTreeArtSet into Items as Tab_ArtSetTreeArtSet objects. Fill chooses
''' the MySQL or the Access path by modGlobals.dbSet.IsMySQL. That path clears Items, builds a
''' SELECT of NodeID, TitelNr and Sort with an optional WHERE and ORDER BY, and hands the finished
''' SQL to the matching _U function. The _U function reads it into a DataTable and appends one
''' object per row. OK records whether the last Fill succeeded. Errors are reported through
''' modSonst.msgError and turned into a False result instead of being thrown.
''' </summary>
Public MustInherit Class Tab_ArtSetTreeArtSetList_Base
    ''' <summary>
    ''' Group name handed to modDB.DB_Check_Init by both constructors before any query runs.
    ''' </summary>
    Public Property DBGrp As String = "SET"
    ''' <summary>
    ''' Set to False at the start of each Fill and to the _U result afterwards. Calling a _U
    ''' function directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False

    Public Property Items As New List(Of Tab_ArtSetTreeArtSet)

    'Initialisierung
    Public Sub New()
        Dim sFunc As String = "Sub Tab_ArtSetTreeArtSetList.new "

        Try
            modDB.DB_Check_Init(DBGrp)
        Catch ex As Exception
            Call modSonst.msgError(ex, "")
        End Try
    End Sub
	
	
	Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
		Dim sFunc As String = "Sub Tab_ArtSetTreeArtSetList.new " & sFilter

		Try
            modDB.DB_Check_Init(DBGrp)
            ' Fill only runs when DB_Check_Init returns without an exception. Otherwise Items
            ' stays empty and OK stays False.
            Me.Fill(sFilter, sOrderBy)
        Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try
	End Sub
	
	Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSetList.Fill "
		Dim bResult As Boolean = False

		Try
			If modGlobals.dbSet.IsMySQL Then
				bResult = Me.Fill_MySQL(sFilter, sOrderBy)
			Else
				bResult = Me.Fill_Access(sFilter, sOrderBy)
			End If
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		Fill = bResult
	End Function
	
	Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSetList.Fill " & sFilter
		Dim bResult As Boolean = False

		Try
			Me.OK = False
			' Clearing first makes Items hold only this query's rows, because the _U functions
			' append and never clear.
			Me.Items.Clear()

			Dim sSQL As String = "SELECT `NodeID`, `TitelNr`, `Sort`  FROM ArtSetTreeArtSet "
			' The filter is raw SQL placed after WHERE. For example, sFilter "NodeID = 5" with
			' sOrderBy "Sort" gives "SELECT `NodeID`, `TitelNr`, `Sort`  FROM ArtSetTreeArtSet
			' WHERE NodeID = 5 ORDER BY Sort".
			If modAf.c_len(sFilter) Then sSQL = sSQL & " WHERE " & sFilter

			If Len(sOrderBy) Then sSQL = sSQL & " ORDER BY " & sOrderBy


			bResult = Fill_MySQL_U(sSQL)
			Me.OK = bResult
			
		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		Fill_MySQL = bResult
	End Function

	''' <summary>
	''' Runs any SQL whose result has NodeID, TitelNr and Sort columns and appends the rows to Items
	''' without clearing it. Returns True when the table loads, even with zero rows. Returns False
	''' when no connection is returned or DT_FromSQL_MySQL fails.
	''' </summary>
	Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSetList.Fill_U "
		Dim bResult As Boolean = False

		Try
			Dim dt As New Data.DataTable

            Dim cnMySQL As MySql.Data.MySqlClient.MySqlConnection = modGlobals.dbSet.getConnMySQL()
			If Not IsNothing(cnMySQL) Then		' Connection O.K.?
                If modDB.DT_FromSQL_MySQL(cnMySQL, dt, SQL, "ArtSetTreeArtSet") Then
					For Each row In dt.Rows
						' Each row gets a new object from the parameterless constructor, so
						' DB_Check_Init runs once per row.
						Dim db As New Tab_ArtSetTreeArtSet
						db.NodeID = modAf.c_int(row("NodeID"))
						db.TitelNr = modAf.c_str(row("TitelNr"))
						db.Sort = modAf.c_int(row("Sort"))
						
						Me.Items.Add(db)
					Next
					bResult = True
				End If
			End If

		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		Fill_MySQL_U = bResult
	End Function
	
	Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSetList.Fill_Access " & sFilter
		Dim bResult As Boolean = False

		Try
			Me.OK = False
			Me.Items.Clear()

			' Same query as the MySQL path, with Access bracket quoting in place of backticks.
			Dim sSQL As String = "SELECT [NodeID], [TitelNr], [Sort]  FROM ArtSetTreeArtSet "
			If modAf.c_len(sFilter) Then sSQL = sSQL & " WHERE " & sFilter
			
			If Len(sOrderBy) Then sSQL = sSQL & " ORDER BY " & sOrderBy

			bResult = Fill_Access_U(sSQL)
			Me.OK = bResult

		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		Fill_Access = bResult
	End Function
	
	
	''' <summary>
	''' OleDb twin of Fill_MySQL_U with the same append-only behaviour and the same True/False
	''' rules.
	''' </summary>
	Public Function Fill_Access_U(ByVal SQL As String) As Boolean
		Dim sFunc As String = "Function Tab_ArtSetTreeArtSetList.Fill_Access_U "
		Dim bResult As Boolean = False

		Try
			Dim dt As New Data.DataTable

			Dim cnAcc As System.Data.OleDb.OleDbConnection = modGlobals.dbSet.getConnOleDB()
			If Not IsNothing(cnAcc) Then		' Connection O.K.?
                If modDB.DT_FromSQL_Access(cnAcc, dt, SQL, "ArtSetTreeArtSet") Then
					For Each row In dt.Rows
						Dim db As New Tab_ArtSetTreeArtSet
						db.NodeID = modAf.c_int(row("NodeID"))
						db.TitelNr = modAf.c_str(row("TitelNr"))
						db.Sort = modAf.c_int(row("Sort"))
						
						Me.Items.Add(db)
					Next
					bResult = True
				End If
			End If

		Catch ex As Exception
			Call modSonst.msgError(ex, "")
		End Try

		Fill_Access_U = bResult
	End Function

End Class
