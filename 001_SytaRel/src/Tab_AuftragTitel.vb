''' <summary>
''' Shared helpers that look up, count and create the title records of one document, identified by
''' document type (Belegart) and document number Nr. Each helper builds a throwaway instance for the
''' given type to get the database handle dbBeleg. It then either calls the inherited ReadByFilter
''' with a hand-built filter and reads TiteliD, NoMatch or KzMobilEdit off that instance, or, for
''' counting, runs its own query through MySQL or OleDb depending on dbBeleg.IsMySQL. No state is
''' kept between calls. Errors go to msgError and are swallowed, so callers get 0 or False instead
''' of an exception.
''' </summary>
Public Class Tab_AuftragTitel
    Inherits Tab_AuftragTitel_Base
    Public Sub New(ByVal sBelegart As String)
        MyBase.New(sBelegart)
    End Sub
    Sub New(ByVal sBelegart As String, ByVal _TiteliD As Integer)
        MyBase.New(sBelegart, _TiteliD)
    End Sub

    Public Shared Function GetTitelID_ByTitelBez(ByVal sBelegart As String, ByVal iBelegNr As Integer, sTitelBez As String) As Integer
        Dim CurrentRoutine As String = "Function Tab_AuftragTitel.GetTitelID_ByTitelBez " & sTitelBez
        Dim retval As Integer = 0
        Try
            Dim _Typ As New Tab_AuftragTitel(sBelegart)
            ' The title text goes through SQL_Literal for the target database before it is put
            ' between quotes, while the number is concatenated as is. Example: title Dach in
            ' document 17 gives TitelBez = 'Dach' and Nr = 17.
            _Typ.ReadByFilter("TitelBez = '" & SQL_Literal(sTitelBez, _Typ.dbBeleg) & "' and Nr = " & iBelegNr, "")
            ' NoMatch is not checked here, so when nothing matches, the result is whatever TiteliD
            ' the instance holds after ReadByFilter.
            retval = _Typ.TiteliD
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Counts the titles of one document and returns 0 if anything fails, since every error is
    ''' reported and swallowed.
    ''' </summary>
    Public Shared Function GetCount(ByVal Belegart As String, ByVal BelegNr As String) As Long
        Dim retval As Long = 0
        Try
            Dim xAuftrag As New Tab_AuftragTitel(Belegart)
            If xAuftrag.dbBeleg.IsMySQL Then
                retval = xAuftrag.GetCount_MySQL(BelegNr)
            Else
                retval = xAuftrag.GetCount_Access(BelegNr)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Queries the table named Belegart plus Titel (for example AuftragTitel). Only the document
    ''' number is bound as a parameter; the table name is concatenated into the SQL.
    ''' </summary>
    Private Function GetCount_MySQL(ByVal BelegNr As String) As Long
        Dim retval As Long = 0
        Try
            Using conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
                Dim strSQL As String = "SELECT Count(TitelID) as Anzahl" &
                                       " FROM " & Belegart & "Titel" &
                                       " WHERE Nr = @Nr"

                Dim dt As New DataTable
                Using comm As MySql.Data.MySqlClient.MySqlCommand = New MySql.Data.MySqlClient.MySqlCommand(strSQL, conn)
                    comm.Parameters.AddWithValue("@Nr", BelegNr)
                    Try
                        conn.Open()
                        Dim da As MySql.Data.MySqlClient.MySqlDataAdapter = New MySql.Data.MySqlClient.MySqlDataAdapter(comm)
                        Dim sqlBuild As MySql.Data.MySqlClient.MySqlCommandBuilder
                        sqlBuild = New MySql.Data.MySqlClient.MySqlCommandBuilder(da)
                        da.Fill(dt)
                        da.Dispose()
                        conn.Close()
                    Catch pError As Exception
                        ' A state other than 0 (ConnectionState.Closed) means the connection is
                        ' still open, so it is closed before the error is reported; dt then stays
                        ' empty.
                        If conn.State <> 0 Then
                            conn.Close()
                        End If
                        msgError(pError, "")
                    End Try
                End Using
                ' A COUNT query returns a single row, so only the first row is read. An empty
                ' result leaves the count at 0.
                If dt.Rows.Count = 0 Then
                Else

                    Dim i As Long = 0
                    For Each dr As DataRow In dt.Rows
                        retval = c_lng(dr("Anzahl").ToString)
                        Exit For
                    Next
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retval
    End Function
    Private Function GetCount_Access(ByVal BelegNr As String) As Long
        Dim retval As Long = 0
        Try
            Using conn As OleDb.OleDbConnection = dbBeleg.getConnOleDB

                Dim strSQL As String = "SELECT Count(TitelID) as Anzahl" &
                                       " FROM " & Belegart & "Titel" &
                                       " WHERE Nr = @Nr"
                Dim dt As New DataTable
                Using comm As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, conn)
                    comm.Parameters.AddWithValue("@Nr", BelegNr)
                    Try
                        conn.Open()
                        Dim da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(comm)
                        Dim sqlBuild As OleDb.OleDbCommandBuilder
                        sqlBuild = New OleDb.OleDbCommandBuilder(da)
                        da.Fill(dt)
                        da.Dispose()
                        conn.Close()
                    Catch pError As Exception
                        If conn.State <> 0 Then
                            conn.Close()
                        End If
                        msgError(pError, "")
                    End Try
                End Using
                If dt.Rows.Count = 0 Then
                Else

                    Dim i As Long = 0
                    For Each dr As DataRow In dt.Rows
                        retval = c_lng(dr("Anzahl").ToString)
                        Exit For
                    Next
                End If
            End Using

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retval
    End Function
    Public Shared Function GetFirstTitelID(ByVal Belegart As String, BelegNr As String) As Integer
        Dim retVal As Integer = 0
        Try
            Dim _Position As New Tab_AuftragTitel(Belegart)
            Dim lBelegNr As Long
            ' A non-numeric number such as A12 skips the query and returns 0. An input of 0042
            ' parses to 42 and gives the filter Nr = 42, formatted with the invariant culture so
            ' the digits do not depend on the user's settings.
            If Long.TryParse(BelegNr, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, lBelegNr) Then
                ' TitelNrInt is passed as the sort argument, so the ID returned belongs to the
                ' first title the base reads in that order.
                _Position.ReadByFilter("Nr = " & lBelegNr.ToString(Globalization.CultureInfo.InvariantCulture), "TitelNrInt")
                retVal = _Position.TiteliD
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retVal
    End Function
    Public Shared Function Create999(sBelegart As String, iBelegNr As Integer, sNeuePos_TitelBez As String) As Integer
        Dim RetVal As Integer = 0
        Try
            Dim Titel As Tab_AuftragTitel = New Tab_AuftragTitel(sBelegart)
            Titel.Nr = iBelegNr
            ' The sort value and the shown number are both 999, so in a TitelNrInt ordering the
            ' new title comes after titles numbered below 999. It is also marked as editable on
            ' mobile.
            Titel.TitelNrInt = 999
            Titel.TitelBez = sNeuePos_TitelBez
            Titel.TitelNr = 999
            Titel.KzMobilEdit = True
            Titel.Insert()
            Dim filter = "TitelBez = '" & sNeuePos_TitelBez & "' and Nr = " & iBelegNr
            ' The new ID is not taken from Insert but read back by title text and document number.
            ' It stays 0 if the insert or that lookup throws.
            RetVal = GetTitelID_ByTitelBez(sBelegart, iBelegNr, sNeuePos_TitelBez)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Returns the TiteliD of the title with this GUID in the given document, or 0 when none
    ''' matches or an error occurs.
    ''' </summary>
    Public Shared Function GetTitelIDByGUID(ByVal Belegart As String, ByVal BelegNr As Long, ByVal titelGUID As String) As Integer
        Dim retval As Integer = 0
        Try
            Dim PosGUID = New Tab_AuftragTitel(Belegart)
            PosGUID.ReadByFilter("Nr = " & BelegNr & " and TitelGUID = '" & SQL_Literal(titelGUID, PosGUID.dbBeleg) & "'", "")
            If PosGUID.NoMatch = True Then
                retval = 0
            Else
                retval = PosGUID.TiteliD
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retval
    End Function
    Public Shared Function isMobilEdit(ByVal sBelegart As String, ByVal iBelegNr As Integer, ByVal sTitelGUID As String, ByVal iTitelID As Integer, ByRef bRetVorhanden As Boolean, isProjekt As Boolean) As Boolean
        Dim retval As Boolean = False
        Try
            Dim TitelTyp As New Tab_AuftragTitel(sBelegart)
            ' A GUID takes precedence over the ID. With an empty GUID and an ID of 0 or less, no
            ' query runs and the title counts as not found.
            If c_len(sTitelGUID) > 0 Then
                TitelTyp.ReadByFilter("Nr = " & iBelegNr & " and TitelGUID = '" & SQL_Literal(sTitelGUID, TitelTyp.dbBeleg) & "'", "")
            Else
                If iTitelID > 0 Then
                    TitelTyp.ReadByFilter("Nr = " & iBelegNr & " and TitelID = " & iTitelID, "")
                Else
                    TitelTyp.NoMatch = True
                End If
            End If
            ' Not found gives True with bRetVorhanden False. Found gives bRetVorhanden True, and
            ' only a project title can return False, taken from its stored KzMobilEdit. On an
            ' exception the result is False and bRetVorhanden keeps the caller's value.
            If TitelTyp.NoMatch = True Then
                retval = True
                bRetVorhanden = False
            Else
                If isProjekt = True Then
                    retval = TitelTyp.KzMobilEdit
                Else
                    retval = True
                End If
                bRetVorhanden = True
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return retval
    End Function


#Region "Methoden"
#End Region

End Class
