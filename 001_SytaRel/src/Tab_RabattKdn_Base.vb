Option Compare Text

Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

''' <summary>
''' Holds one RabattKdn row in its properties and moves it to and from the database. Read, New(key)
''' and ReadByFilter fill the properties from the first matching row, Insert and Update write them
''' back, and DeleteByFilter removes rows. Each public method checks dbMaterial.IsMySQL and calls a
''' private MySQL or Access twin; the twins differ only in driver, identifier quoting and parameter
''' style.
''' </summary>
Public MustInherit Class Tab_RabattKdn_Base

#Region "Declarations"


  Public Property DBGrp As String = "MATERIAL"
  ''' <summary>
  ''' Every statement in this class is built on this name, so changing it retargets reads, writes
  ''' and deletes together.
  ''' </summary>
  Public Property TableName As String = "RabattKdn"
  ''' <summary>
  ''' Set to True at the start of each read and cleared only once a row is copied, so it stays True
  ''' when no connection came back or the query failed; Read and ReadByFilter return its negation.
  ''' </summary>
  Public Property NoMatch As Boolean = False
  ' True while Read or New looks up its exact key, so a * in the key is not turned into %.
  Private bExactKey As Boolean = False
  Public Property RabattHptGrp As String = ""
  Public Property Beschreibung As String = ""
  Public Property KzLfBezogen As Boolean = False
#End Region ' Declarations

#Region "New"

  Public Sub New()
    DB_Check_Init(DBGrp)
  End Sub

  ''' <summary>
  ''' Looks up the given key right away. On no match, RabattHptGrp still holds the key, the other
  ''' properties keep their defaults and NoMatch is True, so the object can be filled in and passed
  ''' to Insert.
  ''' </summary>
  Public Sub New(_RabattHptGrp As String)

    Dim FctName As String = "Sub Tab_RabattKdn_Base.new "

    Try

      DB_Check_Init(DBGrp)

      RabattHptGrp = _RabattHptGrp

      ' Single quotes are doubled for the SQL literal: the key O'K gives the filter RabattHptGrp =
      ' 'O''K'.
      Dim strFilter As String = "RabattHptGrp = '" & Replace(RabattHptGrp, "'", "''") & "'"
      bExactKey = True
      ReadByFilter(strFilter, "")
      ' ReadByFilter catches its own exceptions, so this reset is always reached and later filter
      ' reads get the wildcard translation again.
      bExactKey = False

    Catch ex As Exception
      msgError(ex, "")
    End Try

  End Sub

#End Region ' New

#Region "Funktionen"

#Region "Read"

  ''' <summary>
  ''' Same lookup as the key constructor, but on an existing object. Values from a previous read are
  ''' overwritten only if a row is found, except RabattHptGrp, which takes the new key in every
  ''' case.
  ''' </summary>
  Public Function Read(_RabattHptGrp As String) As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.Read "

    Try

      RabattHptGrp = _RabattHptGrp

      Dim strFilter As String = "RabattHptGrp = '" & Replace(RabattHptGrp, "'", "''") & "'"
      bExactKey = True
      ReadByFilter(strFilter, "")
      bExactKey = False

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Not NoMatch
  End Function

  ''' <summary>
  ''' Only the first returned row is used, so sOrderBy decides which row wins when the filter
  ''' matches several. Outside an exact-key read, * in the filter becomes the SQL wildcard %:
  ''' RabattHptGrp LIKE 'A*' runs as RabattHptGrp LIKE 'A%'.
  ''' </summary>
  Public Function ReadByFilter(sFilter As String, Optional sOrderBy As String = "") As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.ReadByFilter " & sFilter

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

    Dim FctName As String = "Function Tab_RabattKdn_Base.ReadByFilterAccess " & sFilter

    Try

      NoMatch = True

      Using conn As OleDbConnection = dbMaterial.getConnOleDB()

        If Not IsNothing(conn) Then

          Dim SQL As String = "SELECT * FROM " & TableName

          If Len(sFilter) Then
            If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
            SQL = SQL & " WHERE " & sFilter
          End If

          If Len(sOrderBy) Then
            SQL = SQL & " ORDER BY " & sOrderBy
          End If
          Using cmd As OleDbCommand = New OleDbCommand(SQL, conn)
            ' The inner Try keeps errors from opening or reading inside this block; anything
            ' copied before the error stays in the properties.
            Try
              conn.Open()
              Dim dr As OleDbDataReader = cmd.ExecuteReader()
              ' Exit While stops after the first row, so later matches are never read.
              While (dr.Read())
                RabattHptGrp = col_Str(dr, "RabattHptGrp", 0)
                Beschreibung = col_Str(dr, "Beschreibung", 0)
                KzLfBezogen = col_bool(dr, "KzLfBezogen")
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
  ''' Same flow as ReadByFilterAccess, over a MySQL connection with its own reader type.
  ''' </summary>
  Private Function ReadByFilterMySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.Read "

    Try

      NoMatch = True

      Using conn As MySqlConnection = dbMaterial.getConnMySQL()

        If Not IsNothing(conn) Then

          Dim SQL As String = "SELECT * FROM " & TableName

          If Len(sFilter) Then
            If Not bExactKey Then sFilter = Replace(sFilter, "*", "%")
            SQL = SQL & " WHERE " & sFilter
          End If

          If Len(sOrderBy) Then
            SQL = SQL & " ORDER BY " & sOrderBy
          End If
          Using cmd As MySqlCommand = New MySqlCommand(SQL, conn)
            Try
              conn.Open()
              Dim dr As MySqlDataReader = cmd.ExecuteReader()
              While (dr.Read())
                RabattHptGrp = col_Str(dr, "RabattHptGrp", 0)
                Beschreibung = col_Str(dr, "Beschreibung", 0)
                KzLfBezogen = col_bool(dr, "KzLfBezogen")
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

#End Region ' Read
#Region "Insert"

  ''' <summary>
  ''' Writes the current properties as a new row and returns True once the statement ran without an
  ''' exception. A row the database refuses, such as a repeated key where the table forbids one,
  ''' ends in msgError and False.
  ''' </summary>
  Public Function Insert() As Boolean
    Dim FctName As String = "Function Tab_RabattKdn_Base.Insert "
    Dim Erg As Boolean = False

    Try

      If dbMaterial.IsMySQL Then
        Erg = InsertMySQL()
      Else
        Erg = InsertAccess()
      End If

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Erg
  End Function

  Private Function InsertAccess() As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.InsertAccess "
    Dim Erg As Boolean = False

    Try

      Using conn As OleDbConnection = dbMaterial.getConnOleDB()

        If Not IsNothing(conn) Then

          ' OleDB binds ? placeholders by position, so the parameter Add order must match the
          ' column list; the @ names are only labels.
          Dim SQL As String = "INSERT INTO " & TableName & " ([RabattHptGrp], [Beschreibung], [KzLfBezogen]) VALUES (?, ?, ?)"

          Using cmd As OleDbCommand = New OleDbCommand(SQL, conn)
            With cmd.Parameters
              ' The key goes through c_left with 40 here, in the Access update and in both MySQL
              ' statements, so a written key and the key an update matches on are formed the same
              ' way.
              .Add("@RabattHptGrp", OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
              .Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
              .Add("@KzLfBezogen", OleDbType.Boolean).Value = KzLfBezogen
            End With
            Try
              conn.Open()
              ' ExecuteScalar runs the statement; its return value is not used.
              cmd.ExecuteScalar()
              conn.Close()
              Erg = True
            Catch ex As Exception
              ' ConnectionState.Closed is 0, so this closes only a connection that is not already
              ' closed.
              If conn.State Then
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

    Return Erg
  End Function

  Private Function InsertMySQL() As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.InsertMySQL "
    Dim Erg As Boolean = False

    Try

      Using conn As MySqlConnection = dbMaterial.getConnMySQL()

        If Not IsNothing(conn) Then

          ' MySQL parameters bind by name, so their Add order does not have to follow the SQL.
          Dim SQL As String = "INSERT INTO " & TableName & " (`RabattHptGrp`, `Beschreibung`, `KzLfBezogen`) VALUES (@RabattHptGrp, @Beschreibung, @KzLfBezogen)"

          Using cmd As MySqlCommand = New MySqlCommand(SQL, conn)
            cmd.Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
            cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
            cmd.Parameters.AddWithValue("@KzLfBezogen", KzLfBezogen)
            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              Erg = True
            Catch ex As Exception
              If conn.State Then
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

    Return Erg
  End Function

#End Region ' Insert
#Region "Update"

  ''' <summary>
  ''' Rewrites Beschreibung and KzLfBezogen on the row whose key equals RabattHptGrp; the key itself
  ''' cannot be changed this way. The result is True whenever the statement ran, even when no row
  ''' matched, because the affected-row count is not checked.
  ''' </summary>
  Public Function Update() As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.Update "
    Dim Erg As Boolean = False

    Try

      If dbMaterial.IsMySQL Then
        Erg = UpdateMySQL()
      Else

        Erg = UpdateAccess()
      End If

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Erg
  End Function

  Public Function UpdateAccess() As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.Update "
    Dim Erg As Boolean = False

    Try

      Using conn As OleDbConnection = dbMaterial.getConnOleDB()

        If Not IsNothing(conn) Then

          ' Placeholder order is the two SET values and then the WHERE key, which is the order the
          ' parameters are added below.
          Dim SQL As String = "UPDATE " & TableName & " SET  [Beschreibung] = ?, [KzLfBezogen] = ?  WHERE RabattHptGrp = ?"

          Using cmd As OleDbCommand = New OleDbCommand(SQL, conn)
            With cmd.Parameters
              .Add("@Beschreibung", OleDbType.VarChar).Value = Beschreibung
              .Add("@KzLfBezogen", OleDbType.Boolean).Value = KzLfBezogen
              .Add("@RabattHptGrp", OleDbType.VarChar).Value = c_left(RabattHptGrp, 40)
            End With
            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              Erg = True
            Catch ex As Exception
              If conn.State Then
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

    Return Erg
  End Function

  Private Function UpdateMySQL() As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.Update "
    Dim Erg As Boolean = False

    Try

      Using conn As MySqlConnection = dbMaterial.getConnMySQL()

        If Not IsNothing(conn) Then

          Dim SQL As String = "UPDATE " & TableName & " SET  `Beschreibung`=@Beschreibung, `KzLfBezogen`=@KzLfBezogen  WHERE RabattHptGrp = @RabattHptGrp"

          Using cmd As MySqlCommand = New MySqlCommand(SQL, conn)
            cmd.Parameters.AddWithValue("@Beschreibung", Beschreibung)
            cmd.Parameters.AddWithValue("@KzLfBezogen", KzLfBezogen)
            cmd.Parameters.AddWithValue("@RabattHptGrp", c_left(RabattHptGrp, 40))
            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              Erg = True
            Catch ex As Exception
              If conn.State Then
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

    Return Erg
  End Function

#End Region ' Update

#Region "Delete"

  ''' <summary>
  ''' sFilter is placed after WHERE unchanged, with no * translation, so it must be a full condition
  ''' in the backend's syntax. An empty filter leaves a bare WHERE that the database rejects, giving
  ''' False through msgError.
  ''' </summary>
  Public Function DeleteByFilter(sFilter As String) As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.DeleteByFilter "
    Dim Erg As Boolean = False

    Try
      If dbMaterial.IsMySQL Then
        Erg = DeleteByFilterMySQL(sFilter)
      Else
        Erg = DeleteByFilterAccess(sFilter)
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Erg
  End Function

  Private Function DeleteByFilterAccess(sFilter As String) As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.DeleteByFilterMySQL "
    Dim Erg As Boolean = False

    Try

      Using conn As OleDbConnection = dbMaterial.getConnOleDB()

        If Not IsNothing(conn) Then

          Dim SQL As String = "Delete from " & TableName & " where " & sFilter

          Using cmd As OleDbCommand = New OleDbCommand(SQL, conn)
            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              Erg = True
            Catch ex As Exception
              If conn.State Then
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

    Return Erg
  End Function

  ''' <summary>
  ''' Same steps as DeleteByFilterAccess, over a MySQL connection.
  ''' </summary>
  Private Function DeleteByFilterMySQL(sFilter As String) As Boolean

    Dim FctName As String = "Function Tab_RabattKdn_Base.DeleteByFilterAccess "
    Dim Erg As Boolean = False

    Try

      Using conn As MySqlConnection = dbMaterial.getConnMySQL()

        If Not IsNothing(conn) Then

          Dim SQL As String = "Delete  from " & TableName & " where " & sFilter

          Using cmd As MySqlCommand = New MySqlCommand(SQL, conn)
            Try
              conn.Open()
              cmd.ExecuteScalar()
              conn.Close()
              Erg = True
            Catch ex As Exception
              If conn.State Then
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

    Return Erg
  End Function

#End Region ' Delete

#End Region ' Funktionen

End Class
