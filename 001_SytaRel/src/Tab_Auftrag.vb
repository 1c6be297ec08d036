' Extends the order record class with derived properties and shared helpers that read, update or
' count order rows of one document type (Belegart). Instances come from the base constructors,
' either empty for a type or loaded by type and number, and the properties interpret loaded fields
' such as ProjektID, StatusAbarbeitung and UnserZeichen. GetCount picks a MySQL or an OleDb query
' from the record's database. Most members catch their own exceptions, log or drop them, and
' return 0, False or an empty string. Option Compare Text makes string comparisons here
' case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient

Public Class Tab_Auftrag
    Inherits Tab_Auftrag_Base

    Public Sub New(Optional ByVal sBelegart As String = "")
        MyBase.New(sBelegart)
    End Sub

    Public Sub New(ByVal sBelegart As String, _Nr As Integer)
        MyBase.New(sBelegart, _Nr)
    End Sub

    ''' <summary>
    ''' The article tree ID is kept in the UnserZeichen field. The getter converts it with c_int and
    ''' returns 0, after logging, if the conversion throws. The setter writes the number back into
    ''' that field.
    ''' </summary>
    Public Property ArtikelTreeID As Integer
        Get
            Dim kzErl As Integer
            Try
                kzErl = c_int(UnserZeichen)
            Catch ex As Exception
                msgError(ex, "")
            End Try
            Return kzErl
        End Get
        Set(value As Integer)
            UnserZeichen = value
        End Set
    End Property

    Public ReadOnly Property IsProjekt
        Get
            Dim res As Boolean = False
            Try
                ' An order whose ProjektID is above 10 counts as a project. For example, 11 gives
                ' True, while 10 or lower falls through to False.
                If ProjektID > 10 Then
                    Return True
                End If
            Catch ex As Exception
                msgError(ex, "")
            End Try
            Return res
        End Get
    End Property

    Public ReadOnly Property isStatusBerechnet As Boolean
        Get
            Dim res As Boolean = False
            Try
                ' The expected text is looked up from the master entry "05 Berechnet", not written
                ' in here, so the result depends on that mapping. Any error leaves False without
                ' logging.
                Dim tabStatAbarb As New Tab_StatusAbarbeitung
                Dim status As String = tabStatAbarb.getStatusByMaster("05 Berechnet")
                If StatusAbarbeitung = status Then
                    res = True
                End If
            Catch ex As Exception

            End Try
            Return res
        End Get
    End Property

    Public ReadOnly Property ProjektBez As String
        Get
            Dim res As String = ""
            Try
                res = Tab_Projekt.GetBez(ProjektID)
            Catch ex As Exception

            End Try
            Return res
        End Get
    End Property

    Public Function isMobilEditable() As Boolean
        Dim res As Boolean = False
        Try
            res = Tab_StatusAbarbeitung.isMobilEditable(StatusAbarbeitung)
        Catch ex As Exception

        End Try
        Return res
    End Function

    Public Shared Function GetNr_byMAuftragNr(ByVal sBelegart As String, ByVal sKategorie As String) As Integer
        Dim sFcn As String = "Function Tab_Auftrag.GetNr_byMAuftragNr "
        Dim Nr As Integer = 0
        Try
            ' Reads the order of this type whose Kategorie matches and returns its Nr. The
            ' category is escaped with SQL_Literal for the instance's database before it is quoted
            ' into the filter. An exception is logged and gives 0.
            Dim tabAuftrag As New Tab_Auftrag(sBelegart)
            Dim Filter As String = "Kategorie = '" & SQL_Literal(sKategorie, tabAuftrag.dbBeleg) & "'"
            tabAuftrag.ReadByFilter(Filter, "")
            Nr = tabAuftrag.Nr

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Nr

    End Function

    Public Shared Function SetStatus(ByVal Nr As Long, ByVal Belegart As String, ByVal Status As String) As Integer
        Dim sFcn As String = "Function Tab_Auftrag.SetGesendet "
        Dim Nr_Upd As Integer = 0
        Try
            ' Nr is a Long, but this constructor takes an Integer, so a number beyond Integer
            ' range throws, is logged and returns 0. The Nr is returned only when the row exists
            ' and Update reports success.
            Dim Auftrag As New Tab_Auftrag(Belegart, Nr)
            If Not Auftrag.NoMatch Then
                Auftrag.Status = Status
                If Auftrag.Update() Then Nr_Upd = Auftrag.Nr
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return Nr_Upd

    End Function

    ''' <summary>
    ''' Dispatches on the backend. Any error is logged and the result is 0.
    ''' </summary>
    Public Shared Function GetCount(ByVal Belegart As String, ByVal BelegNr As String) As Long
        Dim res As Long = 0

        Try
            ' This instance exists only to supply the database handle and the table name for the
            ' backend-specific query.
            Dim tabAuftrag As New Tab_Auftrag(Belegart)

            If tabAuftrag.dbBeleg.IsMySQL Then
                res = tabAuftrag.GetCount_MySQL(BelegNr)
            Else
                res = tabAuftrag.GetCount_Access(BelegNr)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return res
    End Function
    ''' <summary>
    ''' Counts rows whose Nr equals BelegNr in the table named by Belegart. Errors while opening or
    ''' filling are logged here and leave the table empty, so the result is then 0.
    ''' </summary>
    Private Function GetCount_MySQL(ByVal BelegNr As String) As Long
        Dim res As Long = 0

        Try
            Using oConn = dbBeleg.getConnMySQL
                Dim strSQL As String = "SELECT Count(Nr) as Anzahl FROM " & Belegart & " WHERE Nr = @Nr"
                Dim dt As New DataTable
                Using cmd As New MySqlCommand(strSQL, oConn)
                    cmd.Parameters.AddWithValue("@Nr", BelegNr)
                    Try
                        oConn.Open()
                        Dim da As New MySqlDataAdapter(cmd)
                        Dim builder As New MySqlCommandBuilder(da)
                        da.Fill(dt)
                        da.Dispose()
                        oConn.Close()
                    Catch ex As Exception
                        If oConn.State <> ConnectionState.Closed Then oConn.Close()
                        msgError(ex, "")
                    End Try
                End Using
                ' COUNT yields one row, so only the first row's Anzahl is read.
                If dt.Rows.Count = 0 Then
                    'NOOP
                Else
                    Dim iCnt As Long = 0
                    For Each dr As DataRow In dt.Rows
                        res = c_lng(dr("Anzahl").ToString)
                        Exit For
                    Next
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Uses the same query and result handling as GetCount_MySQL, run through the OleDb connection.
    ''' </summary>
    Private Function GetCount_Access(ByVal BelegNr As String) As Long
        Dim res As Long = 0
        Try
            Using oConn = dbBeleg.getConnOleDB
                Dim strSQL As String = "SELECT Count(Nr) as Anzahl FROM " & Belegart & " WHERE Nr = @Nr"
                Dim dt As New DataTable
                Using cmd As New System.Data.OleDb.OleDbCommand(strSQL, oConn)
                    ' OleDb binds parameters by position, so the single value fills the only
                    ' placeholder whatever its name.
                    cmd.Parameters.AddWithValue("@Nr", BelegNr)
                    Try
                        oConn.Open()
                        Dim da As New System.Data.OleDb.OleDbDataAdapter(cmd)
                        Dim builder As New System.Data.OleDb.OleDbCommandBuilder(da)
                        da.Fill(dt)
                        da.Dispose()
                        oConn.Close()
                    Catch ex As Exception
                        If oConn.State <> ConnectionState.Closed Then oConn.Close()
                        msgError(ex, "")
                    End Try
                End Using
                If dt.Rows.Count = 0 Then
                    'NOOP
                Else
                    Dim iCnt As Long = 0
                    For Each dr As DataRow In dt.Rows
                        res = c_lng(dr("Anzahl").ToString)
                        Exit For
                    Next
                End If
            End Using
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return res
    End Function

End Class
