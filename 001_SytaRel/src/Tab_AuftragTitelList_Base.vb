Option Compare Text

''' <summary>
''' Loads the rows of a document type's title table into Items as Tab_AuftragTitel objects, choosing
''' the database and the SQL dialect from the document type.
''' </summary>
Public MustInherit Class Tab_AuftragTitelList_Base

#Region "Funktionsvariablen"
    Public Property Belegart As String = ""
    Public Property dbBeleg As DB
    ''' <summary>
    ''' TableName is built as Belegart plus this suffix, so WaBericht gives WaBerichtTitel.
    ''' </summary>
    Public Property Zus As String = "Titel"
    Public Property DBGrp As String = ""
    Public Property TableName As String = ""
    ''' <summary>
    ''' Set by Fill_MySQL and Fill_Access to their result. It is the only success signal after
    ''' construction, because the constructor swallows errors.
    ''' </summary>
    Public Property OK As Boolean = False
#End Region

#Region "Entity Items"
    Public Property Items As New List(Of Tab_AuftragTitel)
#End Region

    ''' <summary>
    ''' Init must run before Fill, because Fill reads dbBeleg and TableName, which Init sets.
    ''' </summary>
    Sub New(ByVal sBelegart As String, ByVal sFilter As String, Optional sOrderBy As String = "")
        Dim CurrentRoutine As String = "Sub Tab_AuftragTitelList_Base.new " & sFilter
        Try
            Init(sBelegart)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Public Sub Init(ByVal sBelegart As String)
        Dim CurrentRoutine As String = "Sub Tab_AuftragList_Base.Init " & sBelegart
        Try
            Belegart = sBelegart
            TableName = Belegart & Zus
            ' Auftrag maps to group Auftrag and dbAuftrag, and WaBericht maps to group Wartung and
            ' dbWartung. Any other type leaves dbBeleg unset, so the later Fill throws on
            ' dbBeleg.IsMySQL, catches it and returns False. DB_Check_Init runs for the group
            ' before the matching global handle is read.
            Select Case sBelegart
                Case "Auftrag"
                    DBGrp = "Auftrag"
                    DB_Check_Init(DBGrp)
                    dbBeleg = dbAuftrag
                Case "WaBericht"
                    DBGrp = "Wartung"
                    DB_Check_Init(DBGrp)
                    dbBeleg = dbWartung
            End Select
        Catch oErr As Exception
            msgError(oErr, "")
        End Try
    End Sub
    Public Function Fill(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim CurrentRoutine As String = "Function Tab_AuftragTitelList_Base.Fill "
        Dim RetVal As Boolean = False
        Try
            ' The backend decides both the quoting style (backticks or brackets) and the data
            ' provider used.
            If dbBeleg.IsMySQL = True Then
                RetVal = Fill_MySQL(sFilter, sOrderBy)
            Else
                RetVal = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return RetVal
    End Function
    Private Function Fill_MySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim CurrentRoutine As String = "Function Tab_AuftragTitelList.Fill " & sFilter
        Dim RetVal As Boolean = False
        Try
            ' OK and Items are reset first, so a failed load leaves an empty list and OK False
            ' instead of stale rows.
            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT `TiteliD`, `Nr`, `ParentID`, `TitelNrInt`, `TitelBez`, " &
            "`TitelText`, `TitelBildID`, `TitelBildSize`, `Titelart`, `TitelNr`, `ZusWerte`, `TitelGUID`, `KzMobilEdit`, `TitelStatusAbarbeitung` " &
" FROM " & Me.TableName
            ' sFilter and sOrderBy are raw SQL fragments, added only when non-empty. Example: Nr =
            ' 5 and TitelNrInt give ... FROM AuftragTitel WHERE Nr = 5 ORDER BY TitelNrInt.
            If c_len(sFilter) Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If
            RetVal = Fill_MySQL_U(SQL)
            OK = RetVal

        Catch Excep As Exception
            msgError(Excep, "")
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Runs any full SELECT that returns these fourteen columns. It does not clear Items, so
    ''' calling it directly appends to the existing list.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim CurrentRoutine As String = "Function Tab_AuftragTitelList.Fill_U "
        Dim RetVal As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As MySql.Data.MySqlClient.MySqlConnection = dbBeleg.getConnMySQL
            If Not IsNothing(conn) Then
                ' Returns False when there is no connection or the query fails. Zero rows still
                ' count as success and return True.
                If DT_FromSQL_MySQL(conn, dt, SQL, TableName) = True Then
                    For Each dr As Object In dt.Rows
                        Dim titel As New Tab_AuftragTitel(Belegart)

                        ' Each column is converted with the c_ helpers. If a conversion throws
                        ' partway through, the rows added so far stay in Items and the result is
                        ' False.
                        titel.TiteliD = c_int(dr("TiteliD"))
                        titel.Nr = c_int(dr("Nr"))
                        titel.ParentID = c_int(dr("ParentID"))
                        titel.TitelNrInt = c_dbl(dr("TitelNrInt"))
                        titel.TitelBez = c_str(dr("TitelBez"))
                        titel.TitelText = c_str(dr("TitelText"))
                        titel.TitelBildID = c_int(dr("TitelBildID"))
                        titel.TitelBildSize = c_dbl(dr("TitelBildSize"))
                        titel.Titelart = c_str(dr("Titelart"))
                        titel.TitelNr = c_str(dr("TitelNr"))
                        titel.ZusWerte = c_str(dr("ZusWerte"))
                        titel.TitelGUID = c_str(dr("TitelGUID"))
                        titel.KzMobilEdit = c_bool(dr("KzMobilEdit"))
                        titel.TitelStatusAbarbeitung = c_str(dr("TitelStatusAbarbeitung"))

                        Items.Add(titel)
                    Next
                    RetVal = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return RetVal
    End Function
    Private Function Fill_Access(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim CurrentRoutine As String = "Function Tab_AuftragTitelList.Fill_Access " & sFilter
        Dim RetVal As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' Same column list as the MySQL query, but with bracket quoting for Access.
            Dim SQL As String = "SELECT [TiteliD], [Nr], [ParentID], [TitelNrInt], [TitelBez], " &
            "[TitelText], [TitelBildID], [TitelBildSize], [Titelart], [TitelNr], [ZusWerte], [TitelGUID], [KzMobilEdit], [TitelStatusAbarbeitung] " &
" FROM " & Me.TableName
            If c_len(sFilter) Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If
            RetVal = Fill_Access_U(SQL)
            OK = RetVal

        Catch Excep As Exception
            msgError(Excep, "")
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' OleDb counterpart of Fill_MySQL_U. It also appends without clearing and returns True even
    ''' when no rows come back.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim CurrentRoutine As String = "Function Tab_AuftragTitelList.Fill_Access_U "
        Dim RetVal As Boolean = False
        Try
            Dim dt As New DataTable
            Dim conn As OleDb.OleDbConnection = dbBeleg.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, TableName) = True Then
                    For Each dr As Object In dt.Rows
                        Dim titel As New Tab_AuftragTitel(Belegart)

                        ' Field mapping matches Fill_MySQL_U exactly, so both backends produce the
                        ' same Tab_AuftragTitel values.
                        titel.TiteliD = c_int(dr("TiteliD"))
                        titel.Nr = c_int(dr("Nr"))
                        titel.ParentID = c_int(dr("ParentID"))
                        titel.TitelNrInt = c_dbl(dr("TitelNrInt"))
                        titel.TitelBez = c_str(dr("TitelBez"))
                        titel.TitelText = c_str(dr("TitelText"))
                        titel.TitelBildID = c_int(dr("TitelBildID"))
                        titel.TitelBildSize = c_dbl(dr("TitelBildSize"))
                        titel.Titelart = c_str(dr("Titelart"))
                        titel.TitelNr = c_str(dr("TitelNr"))
                        titel.ZusWerte = c_str(dr("ZusWerte"))
                        titel.TitelGUID = c_str(dr("TitelGUID"))
                        titel.KzMobilEdit = c_bool(dr("KzMobilEdit"))
                        titel.TitelStatusAbarbeitung = c_str(dr("TitelStatusAbarbeitung"))

                        Items.Add(titel)
                    Next
                    RetVal = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return RetVal
    End Function


#Region "Methoden"
#End Region

End Class
