Option Compare Text
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
'************************************************
' *** Diese Klasse dient als Vorlage für Klassen,
' *** welche von den Tabellen abgeleitet werden.
' *** Kann also mittels copy/past hier sehr einfach erstellt werden
'************************************************
''' <summary>
''' Tab_ProjektStdrdwerteList
''' </summary>
Public MustInherit Class Tab_ProjektStdrdwerteList_Base
  ''' <summary>
  ''' Only passed to DB_Check_Init; every query in this class goes through dbProjekt whatever this
  ''' value is.
  ''' </summary>
  Public Property DBGrp As String = "PROJEKT"
  ''' <summary>
  ''' False while filling; Fill_MySQL and Fill_Access set it to the fill result, while Fill_MySQL_U
  ''' and Fill_Access_U called directly leave it unchanged.
  ''' </summary>
  Public Property OK As Boolean = False
  ''' <summary>
  ''' Cleared only by Fill_MySQL and Fill_Access; the _U methods append, so calling them directly
  ''' adds to the rows already held.
  ''' </summary>
  Public Property Items As New List(Of Tab_ProjektStdrdwerte)
  ''' <summary>
  ''' Prepares the PROJEKT connection only; Items stays empty until Fill is called.
  ''' </summary>
  Public Sub New()
    Dim Fct As String = "Sub Tab_ProjektStdrdwerteList.new "
    Try
      DB_Check_Init(DBGrp)
    Catch ex As Exception
      msgError(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Errors inside Fill are logged through msgError and not thrown, so check OK after construction.
  ''' </summary>
  Public Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")
    Dim Fct As String = "Sub Tab_ProjektStdrdwerteList.new " & sFilter
    Try
      DB_Check_Init(DBGrp)
      Fill(sFilter, sOrderBy)
    Catch ex As Exception
      msgError(ex)
    End Try
  End Sub


  ''' <summary>
  ''' Dispatches on dbProjekt.IsMySQL; both variants build the same SELECT of feld, typ and wert and
  ''' differ only in identifier quoting, backticks for MySQL and brackets for Access. sFilter and
  ''' sOrderBy are inserted as SQL text unchanged.
  ''' </summary>
  Public Function Fill(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerteList.Fill "
    Dim bResult As Boolean = False
    Try
      If dbProjekt.IsMySQL Then
        bResult = Fill_MySQL(sFilter, sOrderBy)
      Else
        bResult = Fill_Access(sFilter, sOrderBy)
      End If
    Catch ex As Exception
      msgError(ex)
    End Try
    Return bResult
  End Function


  Private Function Fill_MySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerteList.Fill " & sFilter
    Dim bResult As Boolean = False
    Try
      ' Reset before querying, so a failed fill leaves Items empty and OK False rather than
      ' keeping stale rows.
      OK = False
      Items.Clear()
      Dim strSQL As String = "SELECT `feld`, `typ`, `wert`  FROM ProjektStdrdwerte "
      ' Example: sFilter "typ = 'N'" with sOrderBy "feld" gives SELECT `feld`, `typ`, `wert`  FROM
      ' ProjektStdrdwerte  WHERE typ = 'N' ORDER BY feld; an empty filter selects all rows.
      If c_len(sFilter) <> 0 Then
        strSQL &= " WHERE " & sFilter
      End If
      If Len(sOrderBy) <> 0 Then
        strSQL = strSQL & " ORDER BY " & sOrderBy
      End If

      bResult = Fill_MySQL_U(strSQL)
      OK = bResult

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function


  ''' <summary>
  ''' Accepts any SELECT whose result has feld, typ and wert columns and appends one
  ''' Tab_ProjektStdrdwerte per row.
  ''' </summary>
  Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerteList.Fill_U "
    Dim bResult As Boolean = False
    Try
      Dim objDT As New DataTable
      Dim objConn As MySqlConnection = dbProjekt.getConnMySQL()
      ' No connection from getConnMySQL means False, with Items untouched.
      If Not IsNothing(objConn) Then
        If DT_FromSQL_MySQL(objConn, objDT, SQL, "ProjektStdrdwerte") Then
          For Each objRow In objDT.Rows
            Dim objNew As New Tab_ProjektStdrdwerte
            objNew.feld = c_str(objRow("feld"))
            objNew.typ = c_str(objRow("typ"))
            objNew.wert = c_str(objRow("wert"))

            Items.Add(objNew)
          Next
          ' Set only after the loop, so a query without rows still gives True, while an exception
          ' mid-loop gives False with the earlier rows already in Items.
          bResult = True
        End If
      End If

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function


  ''' <summary>
  ''' Access/OleDb twin of Fill_MySQL with bracket-quoted columns; the same reset and WHERE/ORDER BY
  ''' rules apply.
  ''' </summary>
  Private Function Fill_Access(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerteList.Fill_Access " & sFilter
    Dim bResult As Boolean = False
    Try
      OK = False
      Items.Clear()
      Dim strSQL As String = "SELECT [feld], [typ], [wert]  FROM ProjektStdrdwerte "
      If c_len(sFilter) <> 0 Then
        strSQL &= " WHERE " & sFilter
      End If
      If Len(sOrderBy) <> 0 Then
        strSQL = strSQL & " ORDER BY " & sOrderBy
      End If

      bResult = Fill_Access_U(strSQL)
      OK = bResult

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function


  ''' <summary>
  ''' Same row mapping as Fill_MySQL_U, but through getConnOleDB and DT_FromSQL_Access.
  ''' </summary>
  Public Function Fill_Access_U(ByVal SQL As String) As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerteList.Fill_Access_U "
    Dim bResult As Boolean = False
    Try
      Dim objDT As New DataTable
      Dim objConn As OleDbConnection = dbProjekt.getConnOleDB()
      If Not IsNothing(objConn) Then
        If DT_FromSQL_Access(objConn, objDT, SQL, "ProjektStdrdwerte") Then
          For Each objRow In objDT.Rows
            Dim objNew As New Tab_ProjektStdrdwerte
            objNew.feld = c_str(objRow("feld"))
            objNew.typ = c_str(objRow("typ"))
            objNew.wert = c_str(objRow("wert"))

            Items.Add(objNew)
          Next
          bResult = True
        End If
      End If

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function

End Class

''' <summary>
''' Tab_ProjektStdrdwerte
''' </summary>
Public MustInherit Class Tab_ProjektStdrdwerte_Base
  Public Property DBGrp As String = "PROJEKT"
  Public Property TableName As String = "ProjektStdrdwerte"
  ''' <summary>
  ''' Starts False, so a record made with New() counts as found until a read runs; each read sets it
  ''' True before querying and back to False only on a hit.
  ''' </summary>
  Public Property NoMatch As Boolean = False
  Public Property feld As String = ""
  Public Property typ As String = ""
  Public Property wert As String = ""
  ''' <summary>
  ''' Builds an empty record to fill in and pass to Insert; nothing is read.
  ''' </summary>
  Public Sub New()
    DB_Check_Init(DBGrp)
  End Sub

  ''' <summary>
  ''' Sets feld and reads its row; check NoMatch afterwards, since errors are only logged.
  ''' </summary>
  Public Sub New(_feld As String)
    Dim Fct As String = "Sub Tab_ProjektStdrdwerte_Base.new "

    Try
      DB_Check_Init(DBGrp)
      feld = _feld
      ReadByFeld(feld)

    Catch ex As Exception
      msgError(ex)
    End Try
  End Sub


  ''' <summary>
  ''' On a miss, feld holds _feld, but typ and wert keep the values of the previous read, because
  ''' they are only assigned on a hit.
  ''' </summary>
  Public Function Read(_feld As String) As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.Read "
    Try
      feld = _feld
      ReadByFeld(feld)
    Catch ex As Exception
      msgError(ex)
    End Try

    Return Not NoMatch
  End Function


  ''' <summary>
  ''' Looks up by feld with a bound parameter and reads only the first returned row.
  ''' </summary>
  Private Function ReadByFeld(sFeld As String) As Boolean
    Try
      ' Reset first, so a failed or empty lookup reports a miss.
      NoMatch = True
      If dbProjekt.IsMySQL Then
        ' The Using blocks dispose the connection and the command even when Open or ExecuteReader
        ' throws.
        Using dbConn As MySqlConnection = dbProjekt.getConnMySQL()
          If Not IsNothing(dbConn) Then
            Using dbCmd As New MySqlCommand("SELECT * FROM " & TableName & " WHERE feld = @feld", dbConn)
              dbCmd.Parameters.AddWithValue("@feld", sFeld)
              Try
                ' Query errors are logged here and leave NoMatch True, so the method returns
                ' False.
                dbConn.Open()
                Dim dbRead As MySqlDataReader = dbCmd.ExecuteReader
                If dbRead.Read Then
                  feld = col_Str(dbRead, "feld")
                  typ = col_Str(dbRead, "typ")
                  wert = col_Str(dbRead, "wert")
                  NoMatch = False
                End If
                dbConn.Close()
              Catch ex As Exception
                msgError(ex)
              End Try
            End Using
          End If
        End Using
      Else
        Using dbConn As OleDbConnection = dbProjekt.getConnOleDB()
          If Not IsNothing(dbConn) Then
            Using dbCmd As New OleDbCommand("SELECT * FROM " & TableName & " WHERE feld = ?", dbConn)
              ' OleDb binds parameters by position; the name @feld only labels the single ?.
              dbCmd.Parameters.Add("@feld", OleDbType.VarChar).Value = sFeld
              Try
                dbConn.Open()
                Dim dbRead As OleDbDataReader = dbCmd.ExecuteReader
                If dbRead.Read Then
                  feld = col_Str(dbRead, "feld")
                  typ = col_Str(dbRead, "typ")
                  wert = col_Str(dbRead, "wert")
                  NoMatch = False
                End If
                dbConn.Close()
              Catch ex As Exception
                msgError(ex)
              End Try
            End Using
          End If
        End Using
      End If
    Catch ex As Exception
      msgError(ex)
    End Try

    Return Not NoMatch
  End Function


  ''' <summary>
  ''' Loads the first row matching a raw SQL filter into this record; through sOrderBy the caller
  ''' decides which row that is.
  ''' </summary>
  Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.ReadByFilter " & sFilter
    Try
      If dbProjekt.IsMySQL Then
        ReadByFilterMySQL(sFilter, sOrderBy)
      Else
        ReadByFilterAccess(sFilter, sOrderBy)
      End If

    Catch ex As Exception
      msgError(ex)
    End Try

    Return Not NoMatch
  End Function


  Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.ReadByFilterAccess " & sFilter
    Try
      NoMatch = True
      Using dbConn As OleDbConnection = dbProjekt.getConnOleDB()
        If Not IsNothing(dbConn) Then

          ' Built by concatenation, so sFilter and sOrderBy must already be valid SQL for the
          ' Access engine.
          Dim sSQL As String = "SELECT * FROM " & TableName
          If Len(sFilter) <> 0 Then
            ' Each '*' becomes the SQL wildcard '%', including any inside quoted values: "feld
            ' LIKE 'Std*'" runs as LIKE 'Std%'.
            sFilter = Replace(sFilter, "*", "%")
            sSQL = sSQL & " WHERE " & sFilter
          End If
          If Len(sOrderBy) <> 0 Then
            sSQL = sSQL & " ORDER BY " & sOrderBy
          End If

          Using dbCmd As New OleDbCommand(sSQL, dbConn)
            Try
              dbConn.Open()
              Dim dbRead As OleDbDataReader = dbCmd.ExecuteReader
              While dbRead.Read
                feld = col_Str(dbRead, "feld")
                typ = col_Str(dbRead, "typ")
                wert = col_Str(dbRead, "wert")
                NoMatch = False
                ' Only the first row is taken; later matches are not read.
                Exit While
              End While
              dbConn.Close()
            Catch ex As Exception
              msgError(ex)
            End Try
          End Using
        End If
      End Using

    Catch ex As Exception
      msgError(ex)
    End Try

    Return Not NoMatch
  End Function


  Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.Read "
    Try
      NoMatch = True
      Using dbConn As MySqlConnection = dbProjekt.getConnMySQL()
        If Not IsNothing(dbConn) Then

          Dim sSQL As String = "SELECT * FROM " & TableName
          If Len(sFilter) <> 0 Then
            ' Same '*' to '%' rewrite as the Access variant.
            sFilter = Replace(sFilter, "*", "%")
            sSQL = sSQL & " WHERE " & sFilter
          End If
          If Len(sOrderBy) <> 0 Then
            sSQL = sSQL & " ORDER BY " & sOrderBy
          End If

          Using dbCmd As New MySqlCommand(sSQL, dbConn)
            Try
              dbConn.Open()
              Dim dbRead As MySqlDataReader = dbCmd.ExecuteReader
              While dbRead.Read
                feld = col_Str(dbRead, "feld")
                typ = col_Str(dbRead, "typ")
                wert = col_Str(dbRead, "wert")
                NoMatch = False
                Exit While
              End While
              dbConn.Close()
            Catch ex As Exception
              msgError(ex)
            End Try
          End Using
        End If
      End Using

    Catch ex As Exception
      msgError(ex)
    End Try

    Return Not NoMatch
  End Function


  ''' <summary>
  ''' Inserts the current feld, typ and wert as a new row through the engine chosen by
  ''' dbProjekt.IsMySQL; errors are logged by msgError and give False.
  ''' </summary>
  Public Function Insert() As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.Insert "
    Dim bResult As Boolean = False
    Try
      If dbProjekt.IsMySQL Then
        bResult = InsertMySQL()
      Else
        bResult = InsertAccess()
      End If

    Catch ex As Exception
      msgError(ex)
    End Try
    Return bResult
  End Function


  Private Function InsertAccess() As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.InsertAccess "
    Dim bResult As Boolean = False
    Try
      Using dbConn As OleDbConnection = dbProjekt.getConnOleDB()
        If Not IsNothing(dbConn) Then
          Dim sSql As String = "INSERT INTO " & TableName & " ([feld], [typ], [wert]) VALUES (?, ?, ?)"
          Using sqlCmd As New OleDbCommand(sSql, dbConn)
            ' All three values pass through c_left with 50, and Update does the same to feld, so
            ' its WHERE compares the same text that Insert stored.
            sqlCmd.Parameters.Add("@feld", OleDbType.VarChar).Value = c_left(feld, 50)
            sqlCmd.Parameters.Add("@typ", OleDbType.VarChar).Value = c_left(typ, 50)
            sqlCmd.Parameters.Add("@wert", OleDbType.VarChar).Value = c_left(wert, 50)

            Try
              dbConn.Open()
              ' The result of ExecuteScalar is ignored; True means only that no exception
              ' occurred.
              sqlCmd.ExecuteScalar()
              dbConn.Close()
              bResult = True
            Catch ex As Exception
              ' Closes the connection when Open succeeded but the command failed, before the error
              ' is logged.
              If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
              msgError(ex)
            End Try
          End Using
        End If
      End Using

    Catch ex As Exception
      msgError(ex)
    End Try
    Return bResult
  End Function

  Private Function InsertMySQL() As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.InsertMySQL "
    Dim bResult As Boolean = False
    Try
      Using dbConn As MySqlConnection = dbProjekt.getConnMySQL()
        If Not IsNothing(dbConn) Then
          Dim sSql As String = "INSERT INTO " & TableName & " (`feld`, `typ`, `wert`) VALUES (@feld, @typ, @wert)"

          Using sqlCmd As New MySqlCommand(sSql, dbConn)
            sqlCmd.Parameters.AddWithValue("@feld", c_left(feld, 50))
            sqlCmd.Parameters.AddWithValue("@typ", c_left(typ, 50))
            sqlCmd.Parameters.AddWithValue("@wert", c_left(wert, 50))
            Try
              dbConn.Open()
              sqlCmd.ExecuteScalar()
              dbConn.Close()
              bResult = True
            Catch ex As Exception
              If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
              msgError(ex)
            End Try
          End Using
        End If
      End Using

    Catch ex As Exception
      msgError(ex)
    End Try
    Return bResult
  End Function

  ''' <summary>
  ''' Writes typ and wert to every row whose feld equals this record's feld; when no such row exists
  ''' it still returns True, since the affected count is not checked.
  ''' </summary>
  Public Function Update() As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.Update "
    Dim bResult As Boolean = False
    Try
      If dbProjekt.IsMySQL Then
        bResult = UpdateMySQL()
      Else
        bResult = UpdateAccess()
      End If

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function


  Public Function UpdateAccess() As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.Update "
    Dim bResult As Boolean = False
    Try
      Using dbConn As OleDbConnection = dbProjekt.getConnOleDB()
        If Not IsNothing(dbConn) Then
          ' The parameters must follow the order of the ? placeholders: typ, wert, then feld for
          ' the WHERE.
          Dim sSql As String = "UPDATE " & TableName & " SET  [typ] = ?, [wert] = ?  WHERE feld = ?"
          Using sqlCmd As New OleDbCommand(sSql, dbConn)
            sqlCmd.Parameters.Add("@typ", OleDbType.VarChar).Value = c_left(typ, 50)
            sqlCmd.Parameters.Add("@wert", OleDbType.VarChar).Value = c_left(wert, 50)
            sqlCmd.Parameters.Add("@feld", OleDbType.VarChar).Value = c_left(feld, 50)
            Try
              dbConn.Open()
              sqlCmd.ExecuteScalar()
              dbConn.Close()
              bResult = True
            Catch ex As Exception
              If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
              msgError(ex)
            End Try
          End Using
        End If
      End Using

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function

  Private Function UpdateMySQL() As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.Update "
    Dim bResult As Boolean = False
    Try

      Using dbConn As MySqlConnection = dbProjekt.getConnMySQL()
        If Not IsNothing(dbConn) Then
          ' The parameters are named, so the order of the AddWithValue calls does not matter here.
          Dim sSql As String = "UPDATE " & TableName & " SET  `typ`=@typ, `wert`=@wert  WHERE feld = @feld"

          Using sqlCmd As New MySqlCommand(sSql, dbConn)
            sqlCmd.Parameters.AddWithValue("@typ", c_left(typ, 50))
            sqlCmd.Parameters.AddWithValue("@wert", c_left(wert, 50))
            sqlCmd.Parameters.AddWithValue("@feld", c_left(feld, 50))
            Try
              dbConn.Open()
              sqlCmd.ExecuteScalar()
              dbConn.Close()
              bResult = True
            Catch ex As Exception
              If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
              msgError(ex)
            End Try
          End Using
        End If
      End Using

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function

  ''' <summary>
  ''' Deletes every row matching sFilter, which is appended after 'where' as raw SQL; an empty
  ''' filter makes the statement invalid, so nothing is deleted and False comes back.
  ''' </summary>
  Public Function DeleteByFilter(sFilter As String) As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.DeleteByFilter "
    Dim bResult As Boolean = False
    Try
      If dbProjekt.IsMySQL Then
        bResult = DeleteByFilterMySQL(sFilter)
      Else
        bResult = DeleteByFilterAccess(sFilter)
      End If

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function


  Private Function DeleteByFilterAccess(sFilter As String) As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.DeleteByFilterMySQL "
    Dim bResult As Boolean = False
    Try
      Using dbConn As OleDbConnection = dbProjekt.getConnOleDB()
        If Not IsNothing(dbConn) Then
          ' Unlike ReadByFilter, '*' is not rewritten to '%' here.
          Dim sSql As String = "Delete from " & TableName & " where " & sFilter
          Using sqlCmd As New OleDbCommand(sSql, dbConn)

            Try
              dbConn.Open()
              sqlCmd.ExecuteScalar()
              dbConn.Close()
              bResult = True
            Catch ex As Exception
              If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
              msgError(ex)
            End Try
          End Using
        End If
      End Using

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function


  Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
    Dim Fct As String = "Function Tab_ProjektStdrdwerte_Base.DeleteByFilterAccess "
    Dim bResult As Boolean = False
    Try
      Using dbConn As MySqlConnection = dbProjekt.getConnMySQL()
        If Not IsNothing(dbConn) Then
          Dim sSql As String = "Delete  from " & TableName & " where " & sFilter

          Using sqlCmd As New MySqlCommand(sSql, dbConn)

            Try
              dbConn.Open()
              sqlCmd.ExecuteScalar()
              dbConn.Close()
              bResult = True
            Catch ex As Exception
              If dbConn.State <> ConnectionState.Closed Then dbConn.Close()
              msgError(ex)
            End Try
          End Using
        End If
      End Using

    Catch ex As Exception
      msgError(ex)
    End Try

    Return bResult
  End Function
End Class
