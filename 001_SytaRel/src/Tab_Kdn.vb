''' <summary>
''' Loads rows of the Kdn table into a list of Tab_Kdn records, and looks up one record's LohnHptGrp
''' by number. The list constructor calls DB_Check_Init for the "ADRESSEN" group and then Fill,
''' which picks the MySQL or Access path from dbAdressen.IsMySQL. Each path quotes the same fixed
''' column list in its own dialect and appends the optional WHERE and ORDER BY text. It then hands
''' the statement to a _U method, which opens the matching connection, loads a DataTable and maps
''' each row onto a new Tab_Kdn in Items. Errors go to msgError and come back as False or 0 instead
''' of being thrown.
''' </summary>
Public Class Tab_Kdn
	Inherits Tab_Kdn_Base
	Sub New()
		MyBase.new
	End Sub
	Sub New(_Nr As Integer)
		MyBase.new(_Nr)
	End Sub
	''' <summary>
	''' Builds a record through the Tab_Kdn(Nr) constructor and returns its LohnHptGrp; if anything
	''' throws, 0 is returned, so a failure looks the same as a stored 0.
	''' </summary>
	Shared Function GetLohnHptGrp(Nr As Integer) As Integer
		Dim sFunc As String = "Function Tab_Mitarb.GetLohnGrp " & Nr
		Dim result As Integer = 0
		Try
			Dim mitarbeiter As New Tab_Kdn(Nr)
			result = mitarbeiter.LohnHptGrp
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return result
	End Function
End Class
'=========================================================================================================
Public Class Tab_KdnList
	Inherits Tab_KdnList_Base
	Sub New(sFilter As String, Optional sOrderBy As String = "")
		MyBase.New(sFilter, sOrderBy)
	End Sub
End Class
'=========================================================================================================
Public MustInherit Class Tab_KdnList_Base
	'-----------------------------------------------------------------------------------------------------
	Property DBGrp As String = "ADRESSEN"
	''' <summary>
	''' Private fills set this to False at their start and to the fill result at their end; the
	''' public _U methods leave it untouched.
	''' </summary>
	Property OK As Boolean = False
	Property Items As New List(Of Tab_Kdn)

	'-----------------------------------------------------------------------------------------------------
	Sub New()
		Dim sSub As String = "Sub Tab_KdnList.new "
		Try
			' DBGrp's initializer has already run before this body, so the check receives
			' "ADRESSEN".
			Call DB_Check_Init(DBGrp)
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub
	'-----------------------------------------------------------------------------------------------------
	Sub New(sFilter As String, Optional sOrderBy As String = "")
		Dim sSub As String = "Sub Tab_KdnList.new " & sFilter
		Try
			Call DB_Check_Init(DBGrp)
			' Fill catches its own errors, so this Catch mainly covers DB_Check_Init; if that
			' throws, Fill is skipped and Items stays empty.
			Call Fill(sFilter, sOrderBy)
		Catch ex As Exception
			msgError(ex, "")
		End Try
	End Sub
	'-----------------------------------------------------------------------------------------------------
	Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_KdnList.Fill "
		Dim result As Boolean = False
		Try
			' The flag selects both the identifier quoting and the connection type; both paths
			' must keep the same columns for the row mapping to work.
			If dbAdressen.IsMySQL Then
				result = Fill_MySQL(sFilter, sOrderBy)
			Else
				result = Fill_Access(sFilter, sOrderBy)
			End If
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return result
	End Function
	'-----------------------------------------------------------------------------------------------------
	Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_KdnList.Fill " & sFilter
		Dim result As Boolean = False
		Try
			' Clearing first means a failed fill leaves an empty list with OK False instead of
			' stale rows.
			Me.OK = False
			Me.Items.Clear()

			Dim SQL As String = "SELECT `Nr`, `Grp`, `Matchcode`, `Anrede`, `Name1`, `Name2`, `Name3`, `Straße`, " _
			& "`S-PLZ`, `S-Ort`, `Ansprechpartner`, `Briefanrede`, `Tel1`, `Tel2`, `Tel3`, `Tel4`, `Fax`, `Bemerkungen`, `RabattHptGrp`, `LohnHptGrp`, `PreislisteNr`, " _
			& "`Hinweis`, `MwSt`, `KzMwStAnwenden`, `Fibu-Konto`, `ArtikelTreeID` " _
			& " FROM Kdn "
			' Both clauses are appended verbatim; sFilter "Grp='A'" and sOrderBy "Name1" give "...
			' FROM Kdn  WHERE Grp='A' ORDER BY Name1", while empty text adds no clause.
			If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
			If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

			result = Fill_MySQL_U(SQL)
			Me.OK = result
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return result
	End Function
	''' <summary>
	''' Appends to Items without clearing and never sets OK, so direct callers add to existing rows.
	''' Their SQL must return every column read below; a missing column throws mid-loop, leaving the
	''' rows added so far in Items, and False is returned.
	''' </summary>
	Function Fill_MySQL_U(SQL As String) As Boolean
		Dim sFunc As String = "Function Tab_KdnList.Fill_U "
		Dim result As Boolean = False

		Try
			Dim dt As New DataTable
			Dim conn = dbAdressen.getConnMySQL
			If Not IsNothing(conn) Then
				' True whenever the table load succeeds, even with zero rows; a missing connection
				' or failed load gives False.
				If DT_FromSQL_MySQL(conn, dt, SQL, "Kdn") Then
					For Each row In dt.Rows()
						Dim l As New Tab_Kdn
						l.Nr = c_int(row("Nr"))
						l.Grp = c_str(row("Grp"))
						l.Matchcode = c_str(row("Matchcode"))
						l.Anrede = c_str(row("Anrede"))
						l.Name1 = c_str(row("Name1"))
						l.Name2 = c_str(row("Name2"))
						l.Name3 = c_str(row("Name3"))
						' Columns with umlauts or dashes map to plain names: Straße to Strasse,
						' S-PLZ to SPLZ, S-Ort to SOrt, and Fibu-Konto to FibuKonto below.
						l.Strasse = c_str(row("Straße"))
						l.SPLZ = c_str(row("S-PLZ"))
						l.SOrt = c_str(row("S-Ort"))
						l.Ansprechpartner = c_str(row("Ansprechpartner"))
						l.Briefanrede = c_str(row("Briefanrede"))
						l.Tel1 = c_str(row("Tel1"))
						l.Tel2 = c_str(row("Tel2"))
						l.Tel3 = c_str(row("Tel3"))
						l.Tel4 = c_str(row("Tel4"))
						l.Fax = c_str(row("Fax"))
						l.Bemerkungen = c_str(row("Bemerkungen"))
						l.RabattHptGrp = c_str(row("RabattHptGrp"))
						l.LohnHptGrp = c_int(row("LohnHptGrp"))
						l.PreislisteNr = c_dbl(row("PreislisteNr"))
						l.Hinweis = c_str(row("Hinweis"))
						l.MwSt = c_dbl(row("MwSt"))
						l.KzMwStAnwenden = c_bool(row("KzMwStAnwenden"))
						l.FibuKonto = c_str(row("Fibu-Konto"))
						l.ArtikelTreeID = c_int(row("ArtikelTreeID"))
						Me.Items.Add(l)
					Next

					result = True
				End If
			End If

		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return result
	End Function

	'--------------------------------------------------------------------------------
	Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
		Dim sFunc As String = "Function Tab_KdnList.Fill_Access " & sFilter
		Dim result As Boolean = False
		Try
			Me.OK = False
			Me.Items.Clear()

			Dim SQL As String = "SELECT [Nr], [Grp], [Matchcode], [Anrede], [Name1], [Name2], [Name3], [Straße], " _
			& "[S-PLZ], [S-Ort], [Ansprechpartner], [Briefanrede], [Tel1], [Tel2], [Tel3], [Tel4], [Fax], [Bemerkungen], [RabattHptGrp], [LohnHptGrp], [PreislisteNr], " _
			& "[Hinweis], [MwSt], [KzMwStAnwenden], [Fibu-Konto], [ArtikelTreeID] " _
			& " FROM Kdn "
			If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
			If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy

			result = Fill_Access_U(SQL)
			Me.OK = result
		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return result
	End Function

	''' <summary>
	''' Same steps as Fill_MySQL_U over the OleDB connection, with the same appending and column
	''' rules.
	''' </summary>
	Function Fill_Access_U(SQL As String) As Boolean
		Dim sFunc As String = "Function Tab_KdnList.Fill_Access_U "
		Dim result As Boolean = False
		Try
			Dim dt As New DataTable
			Dim conn = dbAdressen.getConnOleDB
			If Not IsNothing(conn) Then
				If DT_FromSQL_Access(conn, dt, SQL, "Kdn") Then
					For Each row In dt.Rows()
						Dim l As New Tab_Kdn
						l.Nr = c_int(row("Nr"))
						l.Grp = c_str(row("Grp"))
						l.Matchcode = c_str(row("Matchcode"))
						l.Anrede = c_str(row("Anrede"))
						l.Name1 = c_str(row("Name1"))
						l.Name2 = c_str(row("Name2"))
						l.Name3 = c_str(row("Name3"))
						l.Strasse = c_str(row("Straße"))
						l.SPLZ = c_str(row("S-PLZ"))
						l.SOrt = c_str(row("S-Ort"))
						l.Ansprechpartner = c_str(row("Ansprechpartner"))
						l.Briefanrede = c_str(row("Briefanrede"))
						l.Tel1 = c_str(row("Tel1"))
						l.Tel2 = c_str(row("Tel2"))
						l.Tel3 = c_str(row("Tel3"))
						l.Tel4 = c_str(row("Tel4"))
						l.Fax = c_str(row("Fax"))
						l.Bemerkungen = c_str(row("Bemerkungen"))
						l.RabattHptGrp = c_str(row("RabattHptGrp"))
						l.LohnHptGrp = c_int(row("LohnHptGrp"))
						l.PreislisteNr = c_dbl(row("PreislisteNr"))
						l.Hinweis = c_str(row("Hinweis"))
						l.MwSt = c_dbl(row("MwSt"))
						l.KzMwStAnwenden = c_bool(row("KzMwStAnwenden"))
						l.FibuKonto = c_str(row("Fibu-Konto"))
						l.ArtikelTreeID = c_int(row("ArtikelTreeID"))
						Me.Items.Add(l)
					Next

					result = True
				End If
			End If

		Catch ex As Exception
			msgError(ex, "")
		End Try
		Return result
	End Function

End Class
