Imports MySql.Data.MySqlClient
Imports System.Data.OleDb


''' <summary>
''' Base list of Tab_ArtSet records read from the ArtSet table. It runs the same column list against
''' either MySQL or Access, depending on dbSet.IsMySQL. Items holds the rows of the last load, and
''' OK reports whether that load succeeded.
''' </summary>
Public MustInherit Class Tab_ArtSetList_Base

    ''' <summary>
    ''' Group name handed to DB_Check_Init by both constructors. VB runs property initializers
    ''' before the constructor body, so the constructors already see "SET" here.
    ''' </summary>
    Public Property DBGrp As String = "SET"
    ''' <summary>
    ''' False until a Fill_MySQL or Fill_Access call succeeds. It is reset to False at the start of
    ''' each of those calls. It is not touched by Fill_MySQL_U or Fill_Access_U.
    ''' </summary>
    Public Property OK As Boolean = False


    ''' <summary>
    ''' Created empty with the object, so it is never Nothing after construction. Fill_MySQL and
    ''' Fill_Access clear it before loading; the _U methods only append to it.
    ''' </summary>
    Public Property Items As List(Of Tab_ArtSet) = New List(Of Tab_ArtSet)

    ''' <summary>
    ''' Prepares the "SET" database group without loading rows, leaving Items empty. Call Fill later
    ''' to load data.
    ''' </summary>
    Sub New()
        Dim sSub As String = "Sub Tab_ArtSetList.new "
        Try
            Call DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the database group, then loads at once through Fill. If either step throws,
    ''' msgError handles it and the caller gets an object whose OK is False.
    ''' </summary>
    Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim sSub As String = "Sub Tab_ArtSetList.new " & sFilter
        Try
            Call DB_Check_Init(DBGrp)
            Call Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the SQL dialect by backend and returns that loader's result. False means the query
    ''' failed, there was no connection, or an exception occurred.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSub = "Function Tab_ArtSetList.Fill "
        Dim ret As Boolean = False
        Try
            If dbSet.IsMySQL Then
                ret = Fill_MySQL(sFilter, sOrderBy)
            Else
                ret = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Builds the MySQL query text from the optional WHERE and ORDER BY fragments and loads it.
    ''' Items is cleared first, so a failed call leaves the list empty or only partly filled, never
    ''' holding the previous rows.
    ''' </summary>
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSub As String = "Function Tab_ArtSetList.Fill " & sFilter
        Dim ret As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' Column names are quoted with backticks, which MySQL needs for names such as
            ' ErlösGrp. Every column listed here must be read by name in Fill_MySQL_U.
            Dim SQL = "SELECT `TiteliD`, `TitelNr`, `Nr`, `ParentID`, `TitelNrInt`, `TitelBez`, `TitelText`, `TitelEKMat`, `TitelEKLohn`, `TitelEK`, `TitelAufschlagMat`, `TitelAufschlagLohn`, `TitelAufschlag`, `TitelVKMat`, `TitelVKLohn`, `TitelVK`, `TitelLohnMin`, `ME`, `PE`, `VPE`, `Datum`, `KzFestpreis`, `CuNotierung`, `TitelBildID`, `TitelBildSize`, `TitelVKInclMwst`, `Titelart`, `TitelCuGewicht`, `LohnHptGrp`, `LohnGrp`, `Matchcode`, `ErlösGrp`, `TitelEKFremd`, `TitelCuBasis`, `TitelEKMasch`, `TitelAufschlagFremd`, `TitelAufschlagMasch`, `TitelVKFremd`, `TitelVKMasch`, `Grp`, `TitelBetrag35a`  FROM ArtSet "
            ' A WHERE clause is added only when c_len gives a non-zero result for the filter. For
            ' example, a filter of "ParentID = 5" with an order of "Nr" yields "... FROM ArtSet
            ' WHERE ParentID = 5 ORDER BY Nr".
            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If
            ' VB's Len returns 0 for both Nothing and "", so an omitted sort order adds no ORDER
            ' BY clause.
            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If

            ret = Fill_MySQL_U(SQL)
            ' OK mirrors the loader result, so callers can check either the return value or the
            ' property.
            OK = ret

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function


    ''' <summary>
    ''' Runs any complete SELECT on the MySQL connection and maps each row into a new Tab_ArtSet
    ''' appended to Items. It does not clear Items, so calling it directly adds to whatever is
    ''' already loaded. The SQL must return every column read below; a missing column throws, and
    ''' msgError handles it.
    ''' </summary>
    Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sSub = "Function Tab_ArtSetList.Fill_U "
        Dim ret As Boolean = False
        Try
            Dim objTable As DataTable = New DataTable

            Dim connMySQL = dbSet.getConnMySQL()
            ' With no connection the method returns False without reading anything.
            If Not IsNothing(connMySQL) Then
                If DT_FromSQL_MySQL(connMySQL, objTable, SQL, "ArtSet") Then

                    ' An exception partway through this loop leaves the records added so far in
                    ' Items while ret stays False.
                    For Each objRow In objTable.Rows
                        Dim Rec = New Tab_ArtSet
                        Rec.TiteliD = c_int(objRow.Item("TiteliD"))
                        Rec.TitelNr = c_str(objRow.Item("TitelNr"))
                        Rec.Nr = c_int(objRow.Item("Nr"))
                        Rec.ParentID = c_int(objRow.Item("ParentID"))
                        Rec.TitelNrInt = c_dbl(objRow.Item("TitelNrInt"))
                        Rec.TitelBez = c_str(objRow.Item("TitelBez"))
                        Rec.TitelText = c_str(objRow.Item("TitelText"))
                        Rec.TitelEKMat = c_dbl(objRow.Item("TitelEKMat"))
                        Rec.TitelEKLohn = c_dbl(objRow.Item("TitelEKLohn"))
                        Rec.TitelEK = c_dbl(objRow.Item("TitelEK"))
                        Rec.TitelAufschlagMat = c_dbl(objRow.Item("TitelAufschlagMat"))
                        Rec.TitelAufschlagLohn = c_dbl(objRow.Item("TitelAufschlagLohn"))
                        Rec.TitelAufschlag = c_dbl(objRow.Item("TitelAufschlag"))
                        Rec.TitelVKMat = c_dbl(objRow.Item("TitelVKMat"))
                        Rec.TitelVKLohn = c_dbl(objRow.Item("TitelVKLohn"))
                        Rec.TitelVK = c_dbl(objRow.Item("TitelVK"))
                        Rec.TitelLohnMin = c_dbl(objRow.Item("TitelLohnMin"))
                        ' The column ME is stored in the property pME.
                        Rec.pME = c_str(objRow.Item("ME"))
                        Rec.PE = c_int(objRow.Item("PE"))
                        Rec.VPE = c_dbl(objRow.Item("VPE"))
                        Rec.Datum = c_Date(objRow.Item("Datum"))
                        Rec.KzFestpreis = c_bool(objRow.Item("KzFestpreis"))
                        Rec.CuNotierung = c_dbl(objRow.Item("CuNotierung"))
                        Rec.TitelBildID = c_int(objRow.Item("TitelBildID"))
                        Rec.TitelBildSize = c_dbl(objRow.Item("TitelBildSize"))
                        Rec.TitelVKInclMwst = c_dbl(objRow.Item("TitelVKInclMwst"))
                        Rec.Titelart = c_str(objRow.Item("Titelart"))
                        Rec.TitelCuGewicht = c_dbl(objRow.Item("TitelCuGewicht"))
                        Rec.LohnHptGrp = c_int(objRow.Item("LohnHptGrp"))
                        Rec.LohnGrp = c_int(objRow.Item("LohnGrp"))
                        Rec.Matchcode = c_str(objRow.Item("Matchcode"))
                        ' The column ErlösGrp is read by its database name but stored in
                        ' ErloesGrp.
                        Rec.ErloesGrp = c_int(objRow.Item("ErlösGrp"))
                        Rec.TitelEKFremd = c_dbl(objRow.Item("TitelEKFremd"))
                        Rec.TitelCuBasis = c_int(objRow.Item("TitelCuBasis"))
                        Rec.TitelEKMasch = c_dbl(objRow.Item("TitelEKMasch"))
                        Rec.TitelAufschlagFremd = c_dbl(objRow.Item("TitelAufschlagFremd"))
                        Rec.TitelAufschlagMasch = c_dbl(objRow.Item("TitelAufschlagMasch"))
                        Rec.TitelVKFremd = c_dbl(objRow.Item("TitelVKFremd"))
                        Rec.TitelVKMasch = c_dbl(objRow.Item("TitelVKMasch"))
                        Rec.Grp = c_str(objRow.Item("Grp"))
                        Rec.TitelBetrag35a = c_dbl(objRow.Item("TitelBetrag35a"))
                        Items.Add(Rec)
                    Next
                    ' True is set even when the query returned no rows, so success does not imply
                    ' that Items is non-empty.
                    ret = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Access counterpart of Fill_MySQL, with the same clearing, filter and sort handling and the
    ''' same OK update.
    ''' </summary>
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sSub = "Function Tab_ArtSetList.Fill_Access " & sFilter
        Dim ret As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' Same columns as the MySQL query, but quoted with square brackets for Access. Both
            ' lists must stay in step with the row mapping in Fill_Access_U.
            Dim SQL = "SELECT [TiteliD], [TitelNr], [Nr], [ParentID], [TitelNrInt], [TitelBez], [TitelText], [TitelEKMat], [TitelEKLohn], [TitelEK], [TitelAufschlagMat], [TitelAufschlagLohn], [TitelAufschlag], [TitelVKMat], [TitelVKLohn], [TitelVK], [TitelLohnMin], [ME], [PE], [VPE], [Datum], [KzFestpreis], [CuNotierung], [TitelBildID], [TitelBildSize], [TitelVKInclMwst], [Titelart], [TitelCuGewicht], [LohnHptGrp], [LohnGrp], [Matchcode], [ErlösGrp], [TitelEKFremd], [TitelCuBasis], [TitelEKMasch], [TitelAufschlagFremd], [TitelAufschlagMasch], [TitelVKFremd], [TitelVKMasch], [Grp], [TitelBetrag35a]  FROM ArtSet "

            ' A WHERE clause is added only when c_len gives a non-zero result for the filter; the
            ' fragment is appended exactly as given.
            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If

            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If

            ' Fill_Access_U appends to Items, which was cleared a few lines above.
            ret = Fill_Access_U(SQL)
            OK = ret


        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Runs a complete SELECT through the OleDb connection and maps the rows exactly as
    ''' Fill_MySQL_U does. A column added to one mapping must also be added to the other. Items is
    ''' not cleared here.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sSub = "Function Tab_ArtSetList.Fill_Access_U "
        Dim ret As Boolean = False
        Try
            Dim objTable As DataTable = New DataTable

            Dim connOleDB = dbSet.getConnOleDB()
            ' Returns False without reading anything when there is no OleDb connection.
            If Not IsNothing(connOleDB) Then
                If DT_FromSQL_Access(connOleDB, objTable, SQL, "ArtSet") Then

                    For Each objRow In objTable.Rows
                        Dim Rec = New Tab_ArtSet
                        Rec.TiteliD = c_int(objRow.Item("TiteliD"))
                        Rec.TitelNr = c_str(objRow.Item("TitelNr"))
                        Rec.Nr = c_int(objRow.Item("Nr"))
                        Rec.ParentID = c_int(objRow.Item("ParentID"))
                        Rec.TitelNrInt = c_dbl(objRow.Item("TitelNrInt"))
                        Rec.TitelBez = c_str(objRow.Item("TitelBez"))
                        Rec.TitelText = c_str(objRow.Item("TitelText"))
                        Rec.TitelEKMat = c_dbl(objRow.Item("TitelEKMat"))
                        Rec.TitelEKLohn = c_dbl(objRow.Item("TitelEKLohn"))
                        Rec.TitelEK = c_dbl(objRow.Item("TitelEK"))
                        Rec.TitelAufschlagMat = c_dbl(objRow.Item("TitelAufschlagMat"))
                        Rec.TitelAufschlagLohn = c_dbl(objRow.Item("TitelAufschlagLohn"))
                        Rec.TitelAufschlag = c_dbl(objRow.Item("TitelAufschlag"))
                        Rec.TitelVKMat = c_dbl(objRow.Item("TitelVKMat"))
                        Rec.TitelVKLohn = c_dbl(objRow.Item("TitelVKLohn"))
                        Rec.TitelVK = c_dbl(objRow.Item("TitelVK"))
                        Rec.TitelLohnMin = c_dbl(objRow.Item("TitelLohnMin"))
                        Rec.pME = c_str(objRow.Item("ME"))
                        Rec.PE = c_int(objRow.Item("PE"))
                        Rec.VPE = c_dbl(objRow.Item("VPE"))
                        Rec.Datum = c_Date(objRow.Item("Datum"))
                        Rec.KzFestpreis = c_bool(objRow.Item("KzFestpreis"))
                        Rec.CuNotierung = c_dbl(objRow.Item("CuNotierung"))
                        Rec.TitelBildID = c_int(objRow.Item("TitelBildID"))
                        Rec.TitelBildSize = c_dbl(objRow.Item("TitelBildSize"))
                        Rec.TitelVKInclMwst = c_dbl(objRow.Item("TitelVKInclMwst"))
                        Rec.Titelart = c_str(objRow.Item("Titelart"))
                        Rec.TitelCuGewicht = c_dbl(objRow.Item("TitelCuGewicht"))
                        Rec.LohnHptGrp = c_int(objRow.Item("LohnHptGrp"))
                        Rec.LohnGrp = c_int(objRow.Item("LohnGrp"))
                        Rec.Matchcode = c_str(objRow.Item("Matchcode"))
                        Rec.ErloesGrp = c_int(objRow.Item("ErlösGrp"))
                        Rec.TitelEKFremd = c_dbl(objRow.Item("TitelEKFremd"))
                        Rec.TitelCuBasis = c_int(objRow.Item("TitelCuBasis"))
                        Rec.TitelEKMasch = c_dbl(objRow.Item("TitelEKMasch"))
                        Rec.TitelAufschlagFremd = c_dbl(objRow.Item("TitelAufschlagFremd"))
                        Rec.TitelAufschlagMasch = c_dbl(objRow.Item("TitelAufschlagMasch"))
                        Rec.TitelVKFremd = c_dbl(objRow.Item("TitelVKFremd"))
                        Rec.TitelVKMasch = c_dbl(objRow.Item("TitelVKMasch"))
                        Rec.Grp = c_str(objRow.Item("Grp"))
                        Rec.TitelBetrag35a = c_dbl(objRow.Item("TitelBetrag35a"))
                        Items.Add(Rec)
                    Next
                    ' True means the query succeeded, even if it matched zero rows.
                    ret = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return ret
    End Function
End Class
