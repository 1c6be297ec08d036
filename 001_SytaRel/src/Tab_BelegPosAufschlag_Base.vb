Option Compare Text
Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient

''' <summary>
''' Holds one BelegPosAufschlag row (Nr, Text, Aufschlagsatz) and reads, inserts, updates or deletes
''' it. Each public operation sends the work to a MySQL or an Access variant according to
''' dbMaterial.IsMySQL. Failures are reported through msgError and come back as a False or NoMatch
''' result instead of an exception.
''' </summary>
Public MustInherit Class Tab_BelegPosAufschlag_Base
  Public Property DBGrp As String = "MATERIAL"
  Public Property TableName As String = "BelegPosAufschlag"
  ''' <summary>
  ''' Each read sets this to True before querying and sets it to False only when a row is found.
  ''' Read and ReadByFilter return its negation.
  ''' </summary>
  Public Property NoMatch As Boolean = False
  ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
  Private bExactKey As Boolean = False

  Public Property Nr As String = ""
  Public Property Text As String = ""
  Public Property Aufschlagsatz As Double = 0

  ''' <summary>
  ''' Only prepares the database group. The fields keep their defaults, and NoMatch stays False
  ''' until a read runs.
  ''' </summary>
  Public Sub New()
    DB_Check_Init(DBGrp)
  End Sub

  ''' <summary>
  ''' Looks up the row during construction, so callers should check NoMatch afterwards. Nr keeps _Nr
  ''' even when no row is found.
  ''' </summary>
  Public Sub New(_Nr As String)
    Dim FuncTag As String = "Sub Tab_BelegPosAufschlag_Base.new "
    Try
      DB_Check_Init(DBGrp)

      Nr = _Nr

      Dim strFilter As String
      strFilter = "Nr = '" & SqlText(Nr) & "'"
      ' ReadByFilter catches its own exceptions, so the reset two lines below is reached and later
      ' filter reads get the * to % replacement again.
      bExactKey = True
      ReadByFilter(strFilter)
      bExactKey = False
    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Sub

  ''' <summary>
  ''' Escapes a value for use inside a single-quoted SQL literal. Single quotes are doubled on both
  ''' databases. On MySQL, backslashes are also doubled, because MySQL treats a backslash as an
  ''' escape in string literals. For example, a'b\c becomes a''b\\c on MySQL and a''b\c on Access.
  ''' </summary>
  Private Function SqlText(ByVal sValue As String) As String
    Dim sRes As String = Replace(sValue, "'", "''")
    If dbMaterial.IsMySQL Then sRes = Replace(sRes, "\", "\\")
    Return sRes
  End Function

  ''' <summary>
  ''' Performs the same lookup as the keyed constructor on an existing instance. When no row
  ''' matches, only Nr is changed, and Text and Aufschlagsatz keep their earlier values.
  ''' </summary>
  Public Function Read(ByVal _Nr As String) As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.Read "

    Try
      Nr = _Nr

      Dim strFilter As String
      strFilter = "Nr = '" & SqlText(Nr) & "'"
      bExactKey = True
      ReadByFilter(strFilter)
      bExactKey = False
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function

  ''' <summary>
  ''' Loads the first row that matches a raw SQL filter. When several rows match, sOrderBy decides
  ''' which one is loaded. Outside exact-key reads, * in the filter becomes %, so "Nr LIKE 'A*'"
  ''' runs as "Nr LIKE 'A%'".
  ''' </summary>
  Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.ReadByFilter " & sFilter

    Try
      If dbMaterial.IsMySQL Then
        ReadByFilterMySQL(sFilter, sOrderBy)
      Else
        ReadByFilterAccess(sFilter, sOrderBy)
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function

  Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.ReadByFilterAccess " & sFilter

    Try
      NoMatch = True

      ' Set up the DB-Connection
      Using Conn = dbMaterial.getConnOleDB()
        ' Leaving here returns False, and NoMatch stays True from the line above.
        If IsNothing(Conn) Then Exit Function

        Dim sql As String = "SELECT * FROM " & TableName

        If Len(sFilter) Then
          If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
          sql = sql & " WHERE " & sFilter
        End If
        If Len(sOrderBy) Then
          sql = sql & " ORDER BY " & sOrderBy
        End If

        Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, Conn)
          Try
            ' Opening happens inside the inner Try, so a connection that cannot be opened is
            ' reported and leaves NoMatch True.
            Conn.Open()
            Dim reader As OleDb.OleDbDataReader = cmd.ExecuteReader()

            While (reader.Read())
              Nr = col_Str(reader, "Nr", 0)
              Text = col_Str(reader, "Text", 0)
              Aufschlagsatz = col_dbl(reader, "Aufschlagsatz")
              NoMatch = False

              ' just the first one
              Exit While
            End While

            ' Reached only on success. On an exception, the Using blocks dispose the command and
            ' the connection.
            Conn.Close()
          Catch ex As Exception
            msgError(ex, "")
          End Try
        End Using
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function

  ''' <summary>
  ''' Same steps as ReadByFilterAccess, but with MySqlCommand over the MySQL connection.
  ''' </summary>
  Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.Read "

    Try
      NoMatch = True

      ' Set up the DB-Connection
      Using Conn = dbMaterial.getConnMySQL()
        If IsNothing(Conn) Then Exit Function

        Dim sql As String = "SELECT * FROM " & TableName

        If Len(sFilter) Then
          If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
          sql = sql & " WHERE " & sFilter
        End If
        If Len(sOrderBy) Then
          sql = sql & " ORDER BY " & sOrderBy
        End If

        Using cmd As MySqlCommand = New MySqlCommand(sql, Conn)
          Try
            Conn.Open()
            Dim reader As MySqlDataReader = cmd.ExecuteReader()

            While (reader.Read())
              Nr = col_Str(reader, "Nr", 0)
              Text = col_Str(reader, "Text", 0)
              Aufschlagsatz = col_dbl(reader, "Aufschlagsatz")
              NoMatch = False

              ' just the first one
              Exit While
            End While

            Conn.Close()
          Catch ex As Exception
            msgError(ex, "")
          End Try
        End Using
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function


  ''' <summary>
  ''' Writes the current field values as a new row. The values are passed as parameters, so they
  ''' need no SqlText escaping. True means the statement ran without an exception.
  ''' </summary>
  Public Function Insert() As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.Insert "


    Dim res = False
    Try
      If dbMaterial.IsMySQL Then
        res = InsertMySQL()
      Else
        res = InsertAccess()
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

  Private Function InsertAccess() As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.InsertAccess "

    Dim res = False
    Try
      ' Set up the DB-Connection
      Using Conn = dbMaterial.getConnOleDB()
        If IsNothing(Conn) Then Exit Function

        ' OleDb binds ? placeholders by position, not by name, so the three Parameters.Add calls
        ' below must stay in the same order as the column list.
        Dim sql As String = "INSERT INTO " & TableName & " ([Nr], [Text], [Aufschlagsatz]) " &
                           "VALUES (?, ?, ?)"

        Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, Conn)
          cmd.Parameters.Add("@Nr", OleDb.OleDbType.VarChar).Value = c_left(Nr, 20)
          cmd.Parameters.Add("@Text", OleDb.OleDbType.VarChar).Value = c_left(Text, 30)
          cmd.Parameters.Add("@Aufschlagsatz", OleDb.OleDbType.Double).Value = Aufschlagsatz

          Try
            Conn.Open()
            cmd.ExecuteScalar()
            Conn.Close()
            res = True
          Catch ex As Exception
            ' On failure, res stays False and the connection is closed before the error is
            ' reported.
            If Conn.State <> ConnectionState.Closed Then Conn.Close()
            msgError(ex, "")
          End Try
        End Using
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

  Private Function InsertMySQL() As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.InsertMySQL "

    Dim res = False
    Try
      ' Set up the DB-Connection
      Using Conn = dbMaterial.getConnMySQL()
        If IsNothing(Conn) Then Exit Function

        ' MySQL binds the named @ parameters, so their Add order here does not matter.
        Dim sql As String = "INSERT INTO " & TableName & " (`Nr`, `Text`, `Aufschlagsatz`) " &
                            "VALUES (@Nr, @Text, @Aufschlagsatz)"

        Using cmd As MySqlCommand = New MySqlCommand(sql, Conn)
          cmd.Parameters.AddWithValue("@Nr", c_left(Nr, 20))
          cmd.Parameters.AddWithValue("@Text", c_left(Text, 30))
          cmd.Parameters.AddWithValue("@Aufschlagsatz", Aufschlagsatz)

          Try
            Conn.Open()
            cmd.ExecuteScalar()
            Conn.Close()
            res = True
          Catch ex As Exception
            If Conn.State <> ConnectionState.Closed Then Conn.Close()
            msgError(ex, "")
          End Try
        End Using
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

  ''' <summary>
  ''' Writes Text and Aufschlagsatz to the row whose Nr equals the current Nr, so Nr itself cannot
  ''' be changed this way. True means only that no exception occurred, even if no row matched.
  ''' </summary>
  Public Function Update() As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.Update "

    Dim res = False
    Try
      If dbMaterial.IsMySQL Then
        res = UpdateMySQL()
      Else
        res = UpdateAccess()
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

  ''' <summary>
  ''' Public, so it can be called without the IsMySQL check; it always uses the OleDb connection.
  ''' </summary>
  Public Function UpdateAccess() As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.Update "

    Dim res = False
    Try
      ' Set up the DB-Connection
      Using Conn = dbMaterial.getConnOleDB()
        If IsNothing(Conn) Then Exit Function

        ' The parameters below are added in the order Text, Aufschlagsatz, Nr to match these
        ' positional ? marks. Any reordering must change both places together.
        Dim sql As String = "UPDATE " & TableName & " SET " &
                            " [Text] = ?, [Aufschlagsatz] = ? " &
                            " WHERE Nr = ?"

        Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, Conn)
          cmd.Parameters.Add("@Text", OleDb.OleDbType.VarChar).Value = c_left(Text, 30)
          cmd.Parameters.Add("@Aufschlagsatz", OleDb.OleDbType.Double).Value = Aufschlagsatz
          cmd.Parameters.Add("@Nr", OleDb.OleDbType.VarChar).Value = Nr

          Try
            Conn.Open()
            cmd.ExecuteScalar()
            Conn.Close()
            res = True
          Catch ex As Exception
            If Conn.State <> ConnectionState.Closed Then Conn.Close()
            msgError(ex, "")
          End Try
        End Using
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

  Private Function UpdateMySQL() As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.Update "

    Dim res = False
    Try
      ' Set up the DB-Connection
      Using Conn = dbMaterial.getConnMySQL()
        If IsNothing(Conn) Then Exit Function

        Dim sql As String = "UPDATE " & TableName & " SET " &
                            " `Text`=@Text, `Aufschlagsatz`=@Aufschlagsatz " &
                            " WHERE Nr = @Nr"

        Using cmd As MySqlCommand = New MySqlCommand(sql, Conn)
          cmd.Parameters.AddWithValue("@Text", c_left(Text, 30))
          cmd.Parameters.AddWithValue("@Aufschlagsatz", Aufschlagsatz)
          cmd.Parameters.AddWithValue("@Nr", Nr)

          Try
            Conn.Open()
            cmd.ExecuteScalar()
            Conn.Close()
            res = True
          Catch ex As Exception
            If Conn.State <> ConnectionState.Closed Then Conn.Close()
            msgError(ex, "")
          End Try
        End Using
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

  ''' <summary>
  ''' sFilter is appended after WHERE as-is, without the * replacement, and every matching row is
  ''' removed. True means the statement ran, whatever number of rows it deleted.
  ''' </summary>
  Public Function DeleteByFilter(sFilter As String) As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.DeleteByFilter "

    Dim res As Boolean = False
    Try
      If dbMaterial.IsMySQL Then
        res = DeleteByFilterMySQL(sFilter)
      Else
        res = DeleteByFilterAccess(sFilter)
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

  Private Function DeleteByFilterAccess(sFilter As String) As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.DeleteByFilterMySQL "

    Dim res = False
    Try
      ' Set up the DB-Connection
      Using Conn = dbMaterial.getConnOleDB()
        If IsNothing(Conn) Then Exit Function

        ' With an empty sFilter the statement ends in "where " followed by nothing, which the
        ' database rejects, so the result is False.
        Dim sql As String = "Delete from " & TableName & " where " & sFilter

        Using cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sql, Conn)
          Try
            Conn.Open()
            cmd.ExecuteScalar()
            Conn.Close()
            res = True
          Catch ex As Exception
            If Conn.State <> ConnectionState.Closed Then Conn.Close()
            msgError(ex, "")
          End Try
        End Using
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

  Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlag_Base.DeleteByFilterAccess "

    Dim res = False
    Try
      ' Set up the DB-Connection
      Using Conn = dbMaterial.getConnMySQL()
        If IsNothing(Conn) Then Exit Function

        ' Builds the same DELETE as the Access path, here run through MySqlCommand.
        Dim sql As String = "Delete  from " & TableName & " where " & sFilter

        Using cmd As MySqlCommand = New MySqlCommand(sql, Conn)
          Try
            Conn.Open()
            cmd.ExecuteScalar()
            Conn.Close()
            res = True
          Catch ex As Exception
            If Conn.State <> ConnectionState.Closed Then Conn.Close()
            msgError(ex, "")
          End Try
        End Using
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return res
  End Function

End Class
