Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
''' <summary>
''' Holds one row of the status history table in its properties. The read methods fill the
''' properties from the first matching row, and Insert and Update write them back. Each public
''' operation checks dbAuftrag.IsMySQL and hands off to an OleDb or a MySQL variant, which builds
''' the same statement in that dialect. Exceptions are caught and passed to msgError, so callers
''' judge the outcome by the Boolean result or by NoMatch.
''' </summary>
Public MustInherit Class Tab_BuO_AuftragStatusHistorie_Base

  ''' <summary>
  ''' Both constructors pass this group name to modDB.DB_Check_Init before any database access.
  ''' </summary>
  Public Property DBGrp As String = "AUFTRAG"
  ''' <summary>
  ''' Every SELECT, INSERT, UPDATE and DELETE below joins this name into its SQL text, so changing
  ''' it retargets all of them.
  ''' </summary>
  Public Property TableName As String = "BuO_AuftragStatusHistorie"
  ''' <summary>
  ''' Each read sets this True at its start and sets it False only after copying a row, so Read and
  ''' ReadByFilter return its negation. It starts as False, so a fresh object reports a match before
  ''' any read has run.
  ''' </summary>
  Public Property NoMatch As Boolean = False

  ''' <summary>
  ''' ID is the key for Read and for the WHERE clause of Update. Insert never writes it and never
  ''' fetches it back, so after Insert it keeps whatever value it had.
  ''' </summary>
  Public Property ID As Integer = 0
  Public Property Nr As Integer = 0
  Public Property StatusAbarbeitung As String = ""
  Public Property Status As String = ""
  ''' <summary>
  ''' The Date properties have no initializer, so they hold the default Date value until a read
  ''' fills them; all three are written through cmdPars_AddDate.
  ''' </summary>
  Public Property StatusDatumZeit As Date
  Public Property Sachbearbeiter As String = ""
  Public Property StatusBemerkungen As String = ""
  Public Property Wiedervorlage As Date
  Public Property Stoerungsart As String = ""
  Public Property AnSAPGesendet As Date


  ''' <summary>
  ''' Leaves every property at its default, ready to be filled and passed to Insert.
  ''' </summary>
  Public Sub New()
    modDB.DB_Check_Init(DBGrp)
  End Sub

  ''' <summary>
  ''' Loads the row with the given ID. A constructor cannot return a result, so the caller must
  ''' check NoMatch afterwards.
  ''' </summary>
  Public Sub New(_ID As Integer)
    Dim sSub As String = "Sub Tab_BuO_AuftragStatusHistorie_Base.new "

    Try
      modDB.DB_Check_Init(DBGrp)

      ' ID is set before the read, so if no row is found it still holds the requested value while
      ' the other properties keep their defaults.
      ID = _ID

      ' The filter is plain SQL text; _ID = 42 gives "ID = 42".
      Dim sFilter As String = "ID = " & ID
      Call ReadByFilter(sFilter, "")

    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Sub


  ''' <summary>
  ''' Returns True when a row with that ID was found and copied into the properties.
  ''' </summary>
  Public Function Read(_ID As Integer) As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.Read "

    Try
      ID = _ID
      Dim sFilter As String = "ID = " & ID
      Call ReadByFilter(sFilter, "")
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function

  ''' <summary>
  ''' sFilter is a WHERE condition without the keyword, and sOrderBy is ORDER BY text without the
  ''' keyword. An empty filter selects the whole table, and still only the first row is loaded.
  ''' </summary>
  Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.ReadByFilter " & sFilter

    Try
      ' The backend is chosen again on every call, so one object follows whichever database
      ' dbAuftrag points to at that moment.
      If dbAuftrag.IsMySQL Then
        Call ReadByFilterMySQL(sFilter, sOrderBy)
      Else
        Call ReadByFilterAccess(sFilter, sOrderBy)
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function

  Private Function ReadByFilterAccess(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.ReadByFilterAccess " & sFilter

    Try
      ' Set before the connection is fetched, so a missing connection, a failed open or an empty
      ' result all leave the object reporting no match.
      NoMatch = True

      Using conn As OleDbConnection = dbAuftrag.getConnOleDB()
        If Not IsNothing(conn) Then

          Dim sCmd As String = "SELECT * FROM " & TableName
          'Filterung der DS
          If Len(sFilter) Then
            ' Every asterisk in the filter becomes a percent sign, so callers can write
            ' Access-style wildcards: "Status LIKE 'Off*'" becomes "Status LIKE 'Off%'". Asterisks
            ' inside quoted values are replaced too.
            sFilter = Replace(sFilter, "*", "%")
            sCmd = sCmd & " WHERE " & sFilter
          End If
          'Reihenfolge der DS
          If Len(sOrderBy) Then
            sCmd = sCmd & " ORDER BY " & sOrderBy
          End If

          Using cmd As New OleDbCommand(sCmd, conn)
            Try
              conn.Open()

              Dim reader As OleDbDataReader = cmd.ExecuteReader()

              ' Exit While ends the loop after the first row, so with several matches sOrderBy
              ' decides which row is loaded; for example, "StatusDatumZeit DESC" loads the newest
              ' entry.
              While reader.Read()

                ' Columns are read by name, so their order in the table does not matter. A new
                ' column must be added here, in the MySQL twin, and in every INSERT and UPDATE.
                ID = col_int(reader, "ID")
                Nr = col_int(reader, "Nr")
                StatusAbarbeitung = col_Str(reader, "StatusAbarbeitung", 0)
                Status = col_Str(reader, "Status", 0)
                StatusDatumZeit = col_date(reader, "StatusDatumZeit")
                Sachbearbeiter = col_Str(reader, "Sachbearbeiter", 0)
                StatusBemerkungen = col_Str(reader, "StatusBemerkungen", 0)
                Wiedervorlage = col_date(reader, "Wiedervorlage")
                Stoerungsart = col_Str(reader, "Stoerungsart", 0)
                AnSAPGesendet = col_date(reader, "AnSAPGesendet")

                NoMatch = False
                Exit While
              End While
              ' Closes the connection on the success path; if an exception occurs, the enclosing
              ' Using disposes the connection when it is left.
              conn.Close()

            Catch ex As Exception
              msgError(ex, "")
            End Try
          End Using
        End If
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function

  ''' <summary>
  ''' Mirrors ReadByFilterAccess step by step, including the wildcard replacement and the single-row
  ''' copy, so both backends give the same result for the same filter.
  ''' </summary>
  Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.Read "

    Try
      NoMatch = True

      Using conn As MySqlConnection = dbAuftrag.getConnMySQL()
        If Not IsNothing(conn) Then

          Dim sCmd As String = "SELECT * FROM " & TableName
          'Filterung der DS
          If Len(sFilter) Then
            sFilter = Replace(sFilter, "*", "%")
            sCmd = sCmd & " WHERE " & sFilter
          End If
          'Reihenfolge der DS
          If Len(sOrderBy) Then
            sCmd = sCmd & " ORDER BY " & sOrderBy
          End If

          Using cmd As New MySqlCommand(sCmd, conn)
            Try
              conn.Open()

              Dim reader As MySqlDataReader = cmd.ExecuteReader()

              While reader.Read()

                ID = col_int(reader, "ID")
                Nr = col_int(reader, "Nr")
                StatusAbarbeitung = col_Str(reader, "StatusAbarbeitung", 0)
                Status = col_Str(reader, "Status", 0)
                StatusDatumZeit = col_date(reader, "StatusDatumZeit")
                Sachbearbeiter = col_Str(reader, "Sachbearbeiter", 0)
                StatusBemerkungen = col_Str(reader, "StatusBemerkungen", 0)
                Wiedervorlage = col_date(reader, "Wiedervorlage")
                Stoerungsart = col_Str(reader, "Stoerungsart", 0)
                AnSAPGesendet = col_date(reader, "AnSAPGesendet")

                ' As in the Access variant, only a copied row clears NoMatch.
                NoMatch = False
                Exit While
              End While
              conn.Close()

            Catch ex As Exception
              msgError(ex, "")
            End Try
          End Using
        End If
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function


  ''' <summary>
  ''' Writes every property except ID as a new row. True means only that the statement ran without
  ''' an exception.
  ''' </summary>
  Public Function Insert() As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.Insert "
    Dim bRet As Boolean = False

    Try

      If dbAuftrag.IsMySQL Then
        bRet = InsertMySQL()
      Else
        bRet = InsertAccess()
      End If

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function

  Private Function InsertAccess() As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.InsertAccess "
    Dim bRet As Boolean = False

    Try
      Using conn As OleDbConnection = dbAuftrag.getConnOleDB
        If Not IsNothing(conn) Then

          ' OleDb binds the ? placeholders by position, so the parameters must be added in exactly
          ' the order of the column list; the names given to Add do not decide the binding.
          Dim sCmd As String = "INSERT INTO " & TableName & " ([Nr], [StatusAbarbeitung], [Status], [StatusDatumZeit], [Sachbearbeiter], [StatusBemerkungen], [Wiedervorlage], [Stoerungsart], [AnSAPGesendet]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
          Using cmd As New OleDbCommand(sCmd, conn)

            cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
            ' The text values pass through c_left with limits of 50, 50, 20 and 50, while
            ' StatusBemerkungen goes in unchanged. Keep these limits the same across Insert and
            ' Update in both backends.
            cmd.Parameters.Add("@StatusAbarbeitung", OleDbType.VarChar).Value = c_left(StatusAbarbeitung, 50)
            cmd.Parameters.Add("@Status", OleDbType.VarChar).Value = c_left(Status, 50)
            ' The date parameters are added through cmdPars_AddDate at the position of their
            ' placeholders; moving any of these calls would shift the values into the wrong
            ' columns.
            cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
            cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 20)
            cmd.Parameters.Add("@StatusBemerkungen", OleDbType.VarChar).Value = StatusBemerkungen
            cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
            cmd.Parameters.Add("@Stoerungsart", OleDbType.VarChar).Value = c_left(Stoerungsart, 50)
            cmdPars_AddDate(cmd, "AnSAPGesendet", AnSAPGesendet)

            Try
              conn.Open()
              ' The statement's result is discarded; bRet becomes True only after this call
              ' returns without an exception.
              cmd.ExecuteScalar()
              conn.Close()
              bRet = True
            Catch ex As Exception
              ' On failure the connection is closed first if it was opened, and then the error is
              ' reported.
              If Not conn.State = ConnectionState.Closed Then
                conn.Close()
              End If
              msgError(ex, "")
            End Try

          End Using
        End If
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function

  Private Function InsertMySQL() As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.InsertMySQL "
    Dim bRet As Boolean = False

    Try
      Using conn As MySqlConnection = dbAuftrag.getConnMySQL
        If Not IsNothing(conn) Then

          ' MySQL binds the @ parameters by name, so their order is free here. Columns are quoted
          ' with backticks instead of the brackets used for Access.
          Dim sCmd As String = "INSERT INTO " & TableName & " (`Nr`, `StatusAbarbeitung`, `Status`, `StatusDatumZeit`, `Sachbearbeiter`, `StatusBemerkungen`, `Wiedervorlage`, `Stoerungsart`, `AnSAPGesendet`) VALUES (@Nr, @StatusAbarbeitung, @Status, @StatusDatumZeit, @Sachbearbeiter, @StatusBemerkungen, @Wiedervorlage, @Stoerungsart, @AnSAPGesendet)"
          Using cmd As New MySqlCommand(sCmd, conn)

            'feste Parameterübergabe
            cmd.Parameters.AddWithValue("@Nr", Nr)
            ' AddWithValue takes the parameter type from the value, unlike the explicit OleDbType
            ' values in the Access variant.
            cmd.Parameters.AddWithValue("@StatusAbarbeitung", c_left(StatusAbarbeitung, 50))
            cmd.Parameters.AddWithValue("@Status", c_left(Status, 50))
            cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
            cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 20))
            cmd.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
            cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
            cmd.Parameters.AddWithValue("@Stoerungsart", c_left(Stoerungsart, 50))
            cmdPars_AddDate(cmd, "AnSAPGesendet", AnSAPGesendet)

            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              bRet = True
            Catch ex As Exception
              If Not conn.State = ConnectionState.Closed Then
                conn.Close()
              End If
              msgError(ex, "")
            End Try

          End Using
        End If
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function


  ''' <summary>
  ''' Overwrites every column except ID in the row whose key equals the current ID. An UPDATE that
  ''' matches no row raises no error, so True does not prove that the row exists.
  ''' </summary>
  Public Function Update() As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.Update "
    Dim bRet As Boolean = False

    Try

      If dbAuftrag.IsMySQL Then
        bRet = UpdateMySQL()
      Else
        bRet = UpdateAccess()
      End If

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function

  ''' <summary>
  ''' Because this method is Public, it can be called directly, and it then sends the statement over
  ''' the OleDb connection whatever IsMySQL says.
  ''' </summary>
  Public Function UpdateAccess() As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.Update "
    Dim bRet As Boolean = False
 
    Try
      Using conn As OleDbConnection = dbAuftrag.getConnOleDB()
        If Not IsNothing(conn) Then

          ' ID is joined into the WHERE clause as a literal and has no placeholder, so the nine
          ' parameters below line up only with the SET list.
          Dim sCmd As String = "UPDATE " & TableName & " SET " &
                               " [Nr] = ?, [StatusAbarbeitung] = ?, [Status] = ?, [StatusDatumZeit] = ?, [Sachbearbeiter] = ?, [StatusBemerkungen] = ?, [Wiedervorlage] = ?, [Stoerungsart] = ?, [AnSAPGesendet] = ? " &
                               " WHERE ID = " & ID

          Using cmd As New OleDbCommand(sCmd, conn)

            cmd.Parameters.Add("@Nr", OleDbType.Integer).Value = Nr
            cmd.Parameters.Add("@StatusAbarbeitung", OleDbType.VarChar).Value = c_left(StatusAbarbeitung, 50)
            cmd.Parameters.Add("@Status", OleDbType.VarChar).Value = c_left(Status, 50)
            cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
            cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 20)
            cmd.Parameters.Add("@StatusBemerkungen", OleDbType.VarChar).Value = StatusBemerkungen
            cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
            cmd.Parameters.Add("@Stoerungsart", OleDbType.VarChar).Value = c_left(Stoerungsart, 50)
            cmdPars_AddDate(cmd, "AnSAPGesendet", AnSAPGesendet)

            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              bRet = True
            Catch ex As Exception
              If Not conn.State = ConnectionState.Closed Then
                conn.Close()
              End If
              msgError(ex, "")
            End Try

          End Using
        End If
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function

  Private Function UpdateMySQL() As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.Update "
    Dim bRet As Boolean = False

    Try
      Using conn As MySqlConnection = dbAuftrag.getConnMySQL()
        If Not IsNothing(conn) Then

          ' The same SET list as the Access variant, written with named parameters; ID is again
          ' joined in as a literal.
          Dim sCmd As String = "UPDATE " & TableName & " SET  `Nr`=@Nr, `StatusAbarbeitung`=@StatusAbarbeitung, `Status`=@Status, `StatusDatumZeit`=@StatusDatumZeit, `Sachbearbeiter`=@Sachbearbeiter, `StatusBemerkungen`=@StatusBemerkungen, `Wiedervorlage`=@Wiedervorlage, `Stoerungsart`=@Stoerungsart, `AnSAPGesendet`=@AnSAPGesendet  WHERE ID = " & ID

          Using cmd As New MySqlCommand(sCmd, conn)

            'feste Parameterübergabe
            cmd.Parameters.AddWithValue("@Nr", Nr)
            cmd.Parameters.AddWithValue("@StatusAbarbeitung", c_left(StatusAbarbeitung, 50))
            cmd.Parameters.AddWithValue("@Status", c_left(Status, 50))
            cmdPars_AddDate(cmd, "StatusDatumZeit", StatusDatumZeit)
            cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 20))
            cmd.Parameters.AddWithValue("@StatusBemerkungen", StatusBemerkungen)
            cmdPars_AddDate(cmd, "Wiedervorlage", Wiedervorlage)
            cmd.Parameters.AddWithValue("@Stoerungsart", c_left(Stoerungsart, 50))
            cmdPars_AddDate(cmd, "AnSAPGesendet", AnSAPGesendet)

            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              bRet = True
            Catch ex As Exception
              If Not conn.State = ConnectionState.Closed Then
                conn.Close()
              End If
              msgError(ex, "")
            End Try

          End Using

        End If
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function

  ''' <summary>
  ''' Removes every row that matches sFilter, and may remove many. Unlike ReadByFilter, asterisks
  ''' are not turned into percent signs. An empty filter leaves a bare "where" that the database
  ''' rejects, so nothing is deleted and the result is False.
  ''' </summary>
  Public Function DeleteByFilter(sFilter As String) As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.DeleteByFilter "
    Dim bRet As Boolean = False

    Try

      If dbAuftrag.IsMySQL Then
        bRet = DeleteByFilterMySQL(sFilter)
      Else
        bRet = DeleteByFilterAccess(sFilter)
      End If

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function

  Private Function DeleteByFilterAccess(sFilter As String) As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.DeleteByFilterMySQL "
    Dim bRet As Boolean = False

    Try
      Using conn As OleDbConnection = dbAuftrag.getConnOleDB
        If Not IsNothing(conn) Then

          ' For example, sFilter "Nr = 7" gives "Delete from BuO_AuftragStatusHistorie where Nr =
          ' 7", which deletes every history row for number 7.
          Dim sCmd As String = "Delete from " & TableName & " where " & sFilter

          Using cmd As New OleDbCommand(sCmd, conn)

            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              bRet = True
            Catch ex As Exception
              If Not conn.State = ConnectionState.Closed Then
                conn.Close()
              End If
              msgError(ex, "")
            End Try

          End Using
        End If
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function

  Private Function DeleteByFilterMySQL(sFilter As String) As Boolean
    Dim sFunc As String = "Function Tab_BuO_AuftragStatusHistorie_Base.DeleteByFilterAccess "
    Dim bRet As Boolean = False

    Try
      Using conn As MySqlConnection = dbAuftrag.getConnMySQL
        If Not IsNothing(conn) Then

          ' The same statement as the Access variant; the extra space does not change the SQL.
          Dim sCmd As String = "Delete  from " & TableName & " where " & sFilter

          Using cmd As New MySqlCommand(sCmd, conn)

            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              bRet = True
            Catch ex As Exception
              If Not conn.State = ConnectionState.Closed Then
                conn.Close()
              End If
              msgError(ex, "")
            End Try

          End Using
        End If
      End Using
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return bRet
  End Function

End Class
