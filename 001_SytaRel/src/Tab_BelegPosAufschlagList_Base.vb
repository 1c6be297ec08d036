Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient

''' <summary>
''' Loads rows of the BelegPosAufschlag table into Items. Fill picks the MySQL or the Access path by
''' dbMaterial.IsMySQL, builds the SELECT and hands it to the matching Fill_*_U method, which
''' creates one Tab_BelegPosAufschlag per row.
''' </summary>
Public MustInherit Class Tab_BelegPosAufschlagList_Base
  Public Property DBGrp As String = "MATERIAL"
  ''' <summary>
  ''' Fill_MySQL and Fill_Access set this to False first and then to their result, so it reflects
  ''' the last such call. Fill_MySQL_U and Fill_Access_U called directly leave it unchanged.
  ''' </summary>
  Public Property OK As Boolean = False
  ''' <summary>
  ''' Only Fill_MySQL and Fill_Access clear the list. Calling Fill_MySQL_U or Fill_Access_U directly
  ''' appends to whatever is already here.
  ''' </summary>
  Public Property Items As List(Of Tab_BelegPosAufschlag) = New List(Of Tab_BelegPosAufschlag)

  Public Sub New()
    Dim FuncTag As String = "Sub Tab_BelegPosAufschlagList.new "

    Try
      DB_Check_Init(DBGrp)
    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Sub

  ''' <summary>
  ''' The list is loaded during construction. Errors are passed to msgError instead of thrown, so a
  ''' failed load leaves OK False and Items empty.
  ''' </summary>
  Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
    Dim FuncTag As String = "Sub Tab_BelegPosAufschlagList.new " & sFilter

    Try
      DB_Check_Init(DBGrp)

      Fill(sFilter, sOrderBy)
    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Sub

  Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlagList.Fill "

    Fill = False
    Try
      If dbMaterial.IsMySQL Then
        Fill = Fill_MySQL(sFilter, sOrderBy)
      Else
        Fill = Fill_Access(sFilter, sOrderBy)
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Function

  Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlagList.Fill " & sFilter

    Fill_MySQL = False
    Try
      OK = False
      Items.Clear()

      Dim sSQL As String = "SELECT `Nr`, `Text`, `Aufschlagsatz`  FROM BelegPosAufschlag "

      ' sFilter is raw SQL placed after WHERE. For example, "Nr = 'A1'" gives "SELECT `Nr`,
      ' `Text`, `Aufschlagsatz`  FROM BelegPosAufschlag  WHERE Nr = 'A1'".
      If c_len(sFilter) Then
        sSQL = sSQL & " WHERE " & sFilter
      End If
      ' An empty sOrderBy has length 0, which converts to False, so no ORDER BY is added.
      If Len(sOrderBy) Then
        sSQL = sSQL & " ORDER BY " & sOrderBy
      End If

      Fill_MySQL = Fill_MySQL_U(sSQL)
      OK = Fill_MySQL
    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Function

  ''' <summary>
  ''' Public, so callers can pass their own full SELECT. That query must return columns named Nr,
  ''' Text and Aufschlagsatz, because each row is read by those names.
  ''' </summary>
  Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlagList.Fill_U "

    Fill_MySQL_U = False
    Try
      Dim da As DataTable = New DataTable()
      Dim Conn = dbMaterial.getConnMySQL

      If Not IsNothing(Conn) Then
        ' If there is no connection, or DT_FromSQL_MySQL returns False, the result stays False and
        ' nothing is added. A query that matches zero rows still returns True.
        If DT_FromSQL_MySQL(Conn, da, SQL, "BelegPosAufschlag") Then
          For Each row As Object In da.Rows
            Dim Tab As Tab_BelegPosAufschlag = New Tab_BelegPosAufschlag
            Tab.Nr = c_str(row("Nr"))
            Tab.Text = c_str(row("Text"))
            Tab.Aufschlagsatz = c_dbl(row("Aufschlagsatz"))
            Items.Add(Tab)
          Next
          Fill_MySQL_U = True
        End If
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Function

  Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlagList.Fill_Access " & sFilter

    Fill_Access = False
    Try
      OK = False
      Items.Clear()

      ' Same query as the MySQL path, but with square-bracket identifiers instead of backticks.
      Dim sSQL As String = "SELECT [Nr], [Text], [Aufschlagsatz]  FROM BelegPosAufschlag "

      If c_len(sFilter) Then
        sSQL = sSQL & " WHERE " & sFilter
      End If
      If Len(sOrderBy) Then
        sSQL = sSQL & " ORDER BY " & sOrderBy
      End If

      Fill_Access = Fill_Access_U(sSQL)
      OK = Fill_Access
    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Function


  ''' <summary>
  ''' Works like Fill_MySQL_U, but uses the OleDb connection and DT_FromSQL_Access.
  ''' </summary>
  Public Function Fill_Access_U(ByVal SQL As String) As Boolean
    Dim FuncTag As String = "Function Tab_BelegPosAufschlagList.Fill_Access_U "

    Fill_Access_U = False
    Try
      Dim da As DataTable = New DataTable()
      Dim Conn = dbMaterial.getConnOleDB

      If Not IsNothing(Conn) Then
        If DT_FromSQL_Access(Conn, da, SQL, "BelegPosAufschlag") Then
          For Each row As Object In da.Rows
            Dim Tab As Tab_BelegPosAufschlag = New Tab_BelegPosAufschlag
            Tab.Nr = c_str(row("Nr"))
            Tab.Text = c_str(row("Text"))
            Tab.Aufschlagsatz = c_dbl(row("Aufschlagsatz"))
            Items.Add(Tab)
          Next
          Fill_Access_U = True
        End If
      End If
    Catch ex As Exception
      msgError(ex, "")
    End Try
  End Function

End Class
