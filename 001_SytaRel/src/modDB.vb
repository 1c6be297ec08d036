Option Strict Off
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Database helpers shared by the Tab_* classes: one DB object per DB group (modGlobals), column
''' readers that turn NULL and missing columns into defaults, parameters and SQL builders.
''' </summary>
Module modDB

    ''' <summary>
    ''' Creates the DB object of a DB group on first use (case does not matter) and returns it.
    ''' </summary>
    Public Function DB_Check_Init(sDBGrp As String) As DB
        Select Case UCase(c_str(sDBGrp))
            Case "ADRESSEN" : Return DB_Get(dbAdressen, "ADRESSEN")
            Case "PROJEKT" : Return DB_Get(dbProjekt, "PROJEKT")
            Case "MATERIAL" : Return DB_Get(dbMaterial, "MATERIAL")
            Case "AUFTRAG" : Return DB_Get(dbAuftrag, "AUFTRAG")
            Case "WARTUNG", "WABERICHT" : Return DB_Get(dbWartung, "WARTUNG")
            Case "BLGEINST" : Return DB_Get(dbBlgEinst, "BLGEINST")
            Case "DATEN" : Return DB_Get(dbDaten, "DATEN")
            Case "ARBEIT" : Return DB_Get(dbArbeit, "ARBEIT")
            Case "BRIEFE" : Return DB_Get(dbBriefe, "BRIEFE")
            Case "SET" : Return DB_Get(dbSet, "SET")
            Case "RECHNUNG" : Return DB_Get(dbRechnung, "RECHNUNG")
            Case "LIEFERS", "LIEFERSCHEIN" : Return DB_Get(dbLiefers, "LIEFERS")
            Case "GUTSCHR", "GUTSCHRIFT" : Return DB_Get(dbGutschr, "GUTSCHR")
            Case "BESTELL" : Return DB_Get(dbBestell, "BESTELL")
            Case "ANGEBOT" : Return DB_Get(dbAngebot, "ANGEBOT")
        End Select
        Return Nothing
    End Function

    Private Function DB_Get(ByRef oDB As DB, sDBGrp As String) As DB
        If oDB Is Nothing OrElse Not oDB.IsInit Then oDB = New DB(sDBGrp)
        Return oDB
    End Function

    ''' <summary>
    ''' The DB group that holds a document table, e.g. "WaBerichtpos" gives "WARTUNG".
    ''' </summary>
    Public Function GetDBByTable(sTabelle As String) As String
        For Each sGrp As String In {"WABERICHT", "WARTUNG", "ANGEBOT", "RECHNUNG", "LIEFERS", "GUTSCHR", "BESTELL"}
            If c_str(sTabelle).StartsWith(sGrp, StringComparison.OrdinalIgnoreCase) Then Return If(sGrp = "WABERICHT", "WARTUNG", sGrp)
        Next
        Return "AUFTRAG"
    End Function

    Public Function GetNewConnByTable(sTabelle As String) As MySqlConnection
        Return DB_Check_Init(GetDBByTable(sTabelle)).getConnMySQL()
    End Function

    ''' <summary>
    ''' A new connection to a MySQL catalog with the server settings of cEinst.
    ''' </summary>
    Public Function GetNewConnection(sDatabase As String) As MySqlConnection
        Return New MySqlConnection(cEinst.GetConnStr(sDatabase))
    End Function

    Public Function DT_FromSQL_MySQL(conn As MySqlConnection, ByRef dt As DataTable, sql As String, sTblName As String, Optional sDataSetName As String = "") As Boolean
        dt = New DataTable(sTblName)
        Using da As New MySqlDataAdapter(sql, conn)
            da.Fill(dt)
        End Using
        Return True
    End Function

    Public Function DT_FromSQL_Access(conn As OleDbConnection, ByRef dt As DataTable, sql As String, sTblName As String, Optional sDataSetName As String = "") As Boolean
        dt = New DataTable(sTblName)
        Using da As New OleDbDataAdapter(sql, conn)
            da.Fill(dt)
        End Using
        Return True
    End Function

    Public Function DT_HasRows(dt As DataTable) As Boolean
        Return dt IsNot Nothing AndAlso dt.Rows.Count > 0
    End Function

    Public Function OleDb_GetAutoID(conn As OleDbConnection) As Integer
        Using cmd As New OleDbCommand("SELECT @@IDENTITY", conn)
            Return c_int(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Appends the filter as WHERE clause, or with AND where the SQL already has a WHERE.
    ''' </summary>
    Public Function sql_addFilter(sql As String, sFilter As String) As String
        If c_len(sFilter) = 0 Then Return sql
        If InStr(sql, " WHERE ", CompareMethod.Text) > 0 Then Return sql & " AND (" & sFilter & ")"
        Return sql & " WHERE " & sFilter
    End Function

    Public Function SQL_getSelectStr(sTableName As String, sFilter As String, sOrderBy As String, Optional sFelder As String = "", Optional iLimit As Integer = 0, Optional iOffset As Integer = 0) As String
        Dim sql As String = sql_addFilter("SELECT " & If(c_len(sFelder) = 0, "*", sFelder) & " FROM " & sTableName, sFilter)
        If c_len(sOrderBy) Then sql &= " ORDER BY " & sOrderBy
        If iLimit > 0 Then sql &= " LIMIT " & CStr(iLimit) & If(iOffset > 0, " OFFSET " & CStr(iOffset), "")
        Return sql
    End Function

    ''' <summary>
    ''' Escapes a value for a quoted SQL literal: quotes are doubled, and on a MySQL connection
    ''' backslashes too, as MySQL reads them as escape characters.
    ''' </summary>
    Public Function SQL_Literal(s As String, oDB As DB) As String
        If oDB IsNot Nothing AndAlso oDB.IsMySQL Then s = Replace(s, "\", "\\")
        Return Replace(s, "'", "''")
    End Function

    Public Function SQL_GetDelStr(sTableName As String, sFilter As String) As String
        Return sql_addFilter("DELETE FROM " & sTableName, sFilter)
    End Function

    ''' <summary>
    ''' Runs one statement on the MySQL or Access connection of a DB group.
    ''' </summary>
    Public Function DB_Execute(oDB As DB, sql As String) As Integer
        Using conn As IDbConnection = If(oDB.IsMySQL, CType(oDB.getConnMySQL(), IDbConnection), oDB.getConnOleDB())
            conn.Open()
            Using cmd As IDbCommand = conn.CreateCommand()
                cmd.CommandText = sql
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A SELECT with @p0, @p1 ... as parameters on the MySQL or Access connection of a DB group.
    ''' </summary>
    Public Function DB_Select(oDB As DB, sql As String, ParamArray pars() As Object) As DataTable
        Dim dt As New DataTable
        Using conn As IDbConnection = If(oDB.IsMySQL, CType(oDB.getConnMySQL(), IDbConnection), oDB.getConnOleDB())
            conn.Open()
            Using cmd As IDbCommand = conn.CreateCommand()
                cmd.CommandText = sql
                For i As Integer = 0 To pars.Length - 1
                    Dim par As IDbDataParameter = cmd.CreateParameter()
                    par.ParameterName = "@p" & i
                    par.Value = pars(i)
                    cmd.Parameters.Add(par)
                Next
                dt.Load(cmd.ExecuteReader())
            End Using
        End Using
        Return dt
    End Function

#Region "Spalten lesen"

    ''' <summary>
    ''' The value of a column, or Nothing when the column is missing or NULL.
    ''' </summary>
    Private Function col_Value(rd As Object, sFeld As String) As Object
        Dim v As Object = Nothing
        If TypeOf rd Is DataRow Then
            Dim row As DataRow = rd
            If row.Table.Columns.Contains(sFeld) Then v = row(sFeld)
        ElseIf TypeOf rd Is DataRowView Then
            Return col_Value(CType(rd, DataRowView).Row, sFeld)
        ElseIf TypeOf rd Is IDataRecord Then
            Dim rec As IDataRecord = rd
            For i As Integer = 0 To rec.FieldCount - 1
                If String.Equals(rec.GetName(i), sFeld, StringComparison.OrdinalIgnoreCase) Then v = rec.GetValue(i) : Exit For
            Next
        End If
        If IsDBNull(v) Then Return Nothing
        Return v
    End Function

    ''' <summary>
    ''' Text of a column; iMaxLen above 0 cuts it to that length.
    ''' </summary>
    Public Function col_Str(rd As Object, sFeld As String, Optional iMaxLen As Integer = 0) As String
        Dim s As String = c_str(col_Value(rd, sFeld))
        If iMaxLen > 0 AndAlso s.Length > iMaxLen Then s = s.Substring(0, iMaxLen)
        Return s
    End Function

    Public Function col_int(rd As Object, sFeld As String) As Integer
        Return c_int(col_Value(rd, sFeld))
    End Function

    Public Function col_dbl(rd As Object, sFeld As String) As Double
        Return c_dbl(col_Value(rd, sFeld))
    End Function

    Public Function col_bool(rd As Object, sFeld As String) As Boolean
        Return c_bool(col_Value(rd, sFeld))
    End Function

    ''' <summary>
    ''' A date column; NULL or missing gives Nothing (Date.MinValue).
    ''' </summary>
    Public Function col_date(rd As Object, sFeld As String) As Date
        Dim v As Object = col_Value(rd, sFeld)
        If v Is Nothing Then Return Nothing
        If TypeOf v Is MySql.Data.Types.MySqlDateTime Then
            Dim md As MySql.Data.Types.MySqlDateTime = v
            If Not md.IsValidDateTime Then Return Nothing
            Return md.GetDateTime()
        End If
        Return c_Date(v)
    End Function

    ''' <summary>
    ''' A time column (a MySQL TIME reads as TimeSpan) on the base day 1899-12-30.
    ''' </summary>
    Public Function col_Time(rd As Object, sFeld As String) As Date
        Dim v As Object = col_Value(rd, sFeld)
        If v Is Nothing Then Return Nothing
        If TypeOf v Is TimeSpan Then Return New Date(1899, 12, 30).Add(CType(v, TimeSpan))
        Return c_Time(col_date(rd, sFeld)).Value
    End Function

#End Region

#Region "Parameter"

    ''' <summary>
    ''' Adds @sFeld with the date, or NULL for an empty date: Nothing or a null date up to
    ''' 1900-01-01 (GetNulldate, getDBNullDate). A time of day on the base day 1899-12-30 (c_Time,
    ''' e.g. Arbeitsbericht.Pause) is kept.
    ''' </summary>
    Public Sub cmdPars_AddDate(cmd As Object, sFeld As String, d As Date)
        cmd.Parameters.AddWithValue("@" & sFeld, If(d <= New Date(1900, 1, 1) AndAlso Not (d.Date = New Date(1899, 12, 30) AndAlso d.TimeOfDay.Ticks > 0), CObj(DBNull.Value), d))
    End Sub

    Public Sub CmdPars_AddTime(cmd As Object, sFeld As String, d As Date)
        If TypeOf cmd Is MySqlCommand Then
            cmd.Parameters.AddWithValue("@" & sFeld, If(d = Nothing, CObj(DBNull.Value), d.TimeOfDay))
        Else
            cmdPars_AddDate(cmd, sFeld, If(d = Nothing, d, c_Time(d).Value))
        End If
    End Sub

#End Region

End Module
