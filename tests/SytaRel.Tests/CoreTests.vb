Imports MySql.Data.MySqlClient

Public Class CoreTests

    <Fact>
    Public Sub ColReaders_NullAndMissingColumnsGiveDefaults()
        ' Row 0 holds only DBNull and row 1 real values, so each reader is checked on both the
        ' empty row and the filled one.
        Dim dt As New DataTable
        dt.Columns.Add("Text", GetType(String))
        dt.Columns.Add("Zahl", GetType(Integer))
        dt.Columns.Add("Datum", GetType(Date))
        dt.Rows.Add(DBNull.Value, DBNull.Value, DBNull.Value)
        dt.Rows.Add("abcdef", 7, New Date(2026, 3, 4))
        Dim leer As DataRow = dt.Rows(0)
        Assert.Equal("", col_Str(leer, "Text"))
        Assert.Equal(0, col_int(leer, "Zahl"))
        Assert.Equal(Nothing, col_date(leer, "Datum"))
        ' A column that does not exist gives the type's default (empty string, False) instead of
        ' throwing, just as DBNull does.
        Assert.Equal("", col_Str(leer, "Fehlt"))
        Assert.False(col_bool(leer, "Fehlt"))
        Dim voll As DataRow = dt.Rows(1)
        ' Column names match regardless of case, and the third argument cuts the text to that many
        ' characters: abcdef becomes abc.
        Assert.Equal("abc", col_Str(voll, "text", 3))
        Assert.Equal(7.0, col_dbl(voll, "Zahl"))
        ' The reader overloads follow the same rules; each Read moves one row on, so the first
        ' check sees the DBNull row and the second the filled one.
        Using rd As DataTableReader = dt.CreateDataReader()
            rd.Read()
            Assert.Equal(0, col_int(rd, "Zahl"))
            rd.Read()
            Assert.Equal(New Date(2026, 3, 4), col_date(rd, "DATUM"))
            Assert.Equal(0, col_int(rd, "Fehlt"))
        End Using
    End Sub

    <Fact>
    Public Sub SqlBuilders_AddFilterOrderAndLimit()
        Assert.Equal("SELECT * FROM Log", SQL_getSelectStr("Log", "", ""))
        ' Clauses come in the order WHERE, ORDER BY, LIMIT, OFFSET, the fourth argument replaces
        ' the star, and 5 and 10 become LIMIT 5 OFFSET 10.
        Assert.Equal("SELECT a, b FROM Log WHERE x = 1 ORDER BY a LIMIT 5 OFFSET 10", SQL_getSelectStr("Log", "x = 1", "a", "a, b", 5, 10))
        ' An existing WHERE gets the new filter appended with AND inside parentheses, so an OR in
        ' the filter cannot widen the existing condition.
        Assert.Equal("SELECT * FROM t WHERE a = 1 AND (b = 2)", sql_addFilter("SELECT * FROM t WHERE a = 1", "b = 2"))
        Assert.Equal("DELETE FROM t WHERE GUID = 'x'", SQL_GetDelStr("t", "GUID = 'x'"))
    End Sub

End Class
