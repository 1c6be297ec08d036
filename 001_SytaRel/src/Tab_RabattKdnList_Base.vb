''' <summary>
''' Loads rows of the RabattKdn table into Items as Tab_RabattKdn objects, copying RabattHptGrp,
''' Beschreibung and KzLfBezogen from each row. Fill uses dbMaterial.IsMySQL to pick the MySQL or
''' the OleDB path. Each path clears Items, resets OK, builds a SELECT with the caller's filter and
''' sort order appended as raw SQL, and hands it to a public _U method that runs it and maps the
''' rows. OK holds the result of the last Fill. Errors are reported through msgError and turned into
''' a False result instead of leaving the class.
''' </summary>
Public MustInherit Class Tab_RabattKdnList_Base

#Region "Declarations"

  Public Property DBGrp As String = "MATERIAL"
  Public Property OK As Boolean = False
  Public Property Items As List(Of Tab_RabattKdn) = New List(Of Tab_RabattKdn)

#End Region ' Declarations

#Region "New"

  Public Sub New()

    Dim FctName As String = "Sub Tab_RabattKdnList.new "
    Try

      DB_Check_Init(DBGrp)

    Catch ex As Exception
      msgError(ex, "")
    End Try

  End Sub

  ''' <summary>
  ''' Fills at construction time, and a failure has already gone to msgError, so callers must check
  ''' OK rather than expect an exception.
  ''' </summary>
  Public Sub New(sFilter As String, Optional sOrderBy As String = "")

    Dim FctName As String = "Sub Tab_RabattKdnList.new " & sFilter

    Try

      DB_Check_Init(DBGrp)

      Fill(sFilter, sOrderBy)

    Catch ex As Exception
      msgError(ex, "")
    End Try

  End Sub

#End Region ' New

#Region "Funktionen"

#Region "Fill"

  Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean

    Dim FctName As String = "Function Tab_RabattKdnList.Fill "
    Dim Erg As Boolean = False

    Try

      If dbMaterial.IsMySQL Then
        Erg = Fill_MySQL(sFilter, sOrderBy)
      Else
        Erg = Fill_Access(sFilter, sOrderBy)
      End If
      ' The paths reset OK before loading and this records their outcome, so a query that ran but
      ' matched nothing gives True with an empty Items.
      OK = Erg
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Erg
  End Function

  Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

    Dim FctName As String = "Function Tab_RabattKdnList.Fill " & sFilter
    Dim Erg As Boolean = False

    Try
      OK = False
      Items.Clear()

      Dim SQL As String = "SELECT `RabattHptGrp`, `Beschreibung`, `KzLfBezogen`  FROM RabattKdn "

      ' sFilter and sOrderBy go in unchanged, so they must use this backend's quoting (backticks
      ' here, brackets in the Access path); an empty filter reads the whole table.
      If c_len(sFilter) Then
        SQL = SQL & " WHERE " & sFilter
      End If

      If Len(sOrderBy) Then
        SQL = SQL & " ORDER BY " & sOrderBy
      End If

      Erg = Fill_MySQL_U(SQL)

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Erg

  End Function

  ''' <summary>
  ''' Public and does not clear Items, so a direct call appends to the current list. It returns True
  ''' whenever the query ran, even for zero rows, and False when no connection came back or
  ''' DT_FromSQL_MySQL failed.
  ''' </summary>
  Public Function Fill_MySQL_U(SQL As String) As Boolean
    Dim FctName As String = "Function Tab_RabattKdnList.Fill_U "
    Dim Erg As Boolean = False
    Try
      Dim dt As DataTable = New DataTable
      Dim conn = dbMaterial.getConnMySQL()
      If Not IsNothing(conn) Then
        If DT_FromSQL_MySQL(conn, dt, SQL, "RabattKdn") Then
          For Each row As Object In dt.Rows
            Dim Tab_RabattKdn As Tab_RabattKdn = New Tab_RabattKdn
            Tab_RabattKdn.RabattHptGrp = c_str(row("RabattHptGrp"))
            Tab_RabattKdn.Beschreibung = c_str(row("Beschreibung"))
            Tab_RabattKdn.KzLfBezogen = c_bool(row("KzLfBezogen"))
            Items.Add(Tab_RabattKdn)
          Next
          Erg = True
        End If
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Fill_MySQL_U = Erg
  End Function

  Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean

    Dim FctName As String = "Function Tab_RabattKdnList.Fill_Access " & sFilter
    Dim Erg As Boolean = False

    Try
      OK = False
      Items.Clear()

      Dim SQL As String = "SELECT [RabattHptGrp], [Beschreibung], [KzLfBezogen]  FROM RabattKdn "

      If c_len(sFilter) Then
        SQL = SQL & " WHERE " & sFilter
      End If

      If Len(sOrderBy) Then
        SQL = SQL & " ORDER BY " & sOrderBy
      End If

      Erg = Fill_Access_U(SQL)

    Catch ex As Exception
      msgError(ex, "")
    End Try

    Return Erg

  End Function

  ''' <summary>
  ''' Same row mapping as Fill_MySQL_U over the OleDB connection, with the same append-without-clear
  ''' behaviour.
  ''' </summary>
  Public Function Fill_Access_U(SQL As String) As Boolean
    Dim FctName As String = "Function Tab_RabattKdnList.Fill_Access_U "
    Dim Erg As Boolean = False
    Try
      Dim dt As DataTable = New DataTable
      Dim conn = dbMaterial.getConnOleDB()
      If Not IsNothing(conn) Then
        If DT_FromSQL_Access(conn, dt, SQL, "RabattKdn") Then
          For Each row As Object In dt.Rows
            Dim Tab_RabattKdn As Tab_RabattKdn = New Tab_RabattKdn
            Tab_RabattKdn.RabattHptGrp = c_str(row("RabattHptGrp"))
            Tab_RabattKdn.Beschreibung = c_str(row("Beschreibung"))
            Tab_RabattKdn.KzLfBezogen = c_bool(row("KzLfBezogen"))
            Items.Add(Tab_RabattKdn)
          Next
          Erg = True
        End If
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try

    Fill_Access_U = Erg
  End Function

#End Region ' Fill


#End Region ' Funktionen

End Class
