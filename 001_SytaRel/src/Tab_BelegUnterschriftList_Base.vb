''' <summary>
''' Loads rows of the BelegUnterschrift table into Items as Tab_BelegUnterschrift objects, reading
''' from either a MySQL or an Access connection held by dbProjekt. Fill chooses the backend, the
''' private Fill_MySQL or Fill_Access builds a SELECT from an optional filter and sort order, and
''' the public _U method runs that SQL and maps the seven columns of each row. Items and OK are
''' shared state: each builder clears Items and resets OK before loading, then sets OK to the load
''' result. Errors go to msgError instead of being thrown.
''' </summary>
Public MustInherit Class Tab_BelegUnterschriftList_Base
    ''' <summary>
    ''' Property initializers run before the constructor bodies, so both constructors pass "PROJEKT"
    ''' to DB_Check_Init unless a subclass changes that.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' Only Fill_MySQL and Fill_Access set this, so calling a _U method directly leaves OK
    ''' unchanged.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_BelegUnterschrift)
    '===
    Public Sub New()
        Dim sFunk As String = "Sub Tab_BelegUnterschriftList.new "
        Try
            ' This constructor only prepares the database, so Items stays empty until Fill is
            ' called.
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    '===
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim sFunk As String = "Sub Tab_BelegUnterschriftList.new " & sFilter
        Try
            ' DB_Check_Init runs before Fill so that dbProjekt is ready when Fill reads IsMySQL.
            DB_Check_Init(DBGrp)
            '===
            Fill(sFilter, sOrderBy)
            '===
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub
    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_BelegUnterschriftList.Fill "
        Dim FunkReturn As Boolean = False
        '==
        Try
            ' The backend is chosen on every call, not once, and both paths fill the same Items
            ' list.
            If dbProjekt.IsMySQL Then
                FunkReturn = Fill_MySQL(sFilter, sOrderBy)
            Else
                FunkReturn = Fill_Access(sFilter, sOrderBy)
            End If
            '==
        Catch ex As Exception
            msgError(ex)
        End Try
        '===
        Return FunkReturn
    End Function
    '==== MySQL ===
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_BelegUnterschriftList.Fill " & sFilter
        Dim FunkReturn As Boolean = False
        '==
        Try
            '==
            Me.OK = False
            '===
            Me.Items.Clear()
            '===
            Dim SQL As String = "SELECT `GUID`, `Belegart`, `BelegNr`, `Bericht`, `DatumZeit`, `DateiName`, `DateiEndung`  FROM BelegUnterschrift "
            '===
            If c_len(sFilter) <> 0 Then
                ' The filter is raw SQL without the keyword. For example, "BelegNr = 5" gives "...
                ' FROM BelegUnterschrift  WHERE BelegNr = 5". An empty filter loads every row.
                SQL &= " WHERE " & sFilter
            End If
            '===
            If Len(sOrderBy) Then
                ' Len returns an Integer that is converted to Boolean, so any nonzero length adds
                ' the clause and an empty order leaves the row order up to the database.
                SQL &= " ORDER BY " & sOrderBy
            End If
            '==
            FunkReturn = Fill_MySQL_U(SQL)
            ' If an exception is thrown, the method returns False and OK keeps the False set
            ' above.
            Me.OK = FunkReturn
        Catch ex As Exception
            msgError(ex) : Return False
        End Try
        '==
        Return FunkReturn
    End Function
    '===
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunk As String = "Function Tab_BelegUnterschriftList.Fill_U "
        Dim FunkReturn As Boolean = False
        '===
        Try
            '==
            Dim DT As New DataTable
            Dim con As MySql.Data.MySqlClient.MySqlConnection = dbProjekt.getConnMySQL
            '==
            If Not IsNothing(con) Then
                ' Rows are read only when the connection exists and DT_FromSQL_MySQL reports
                ' success. Otherwise the method returns False and leaves Items as it was.
                If DT_FromSQL_MySQL(con, DT, SQL, "BelegUnterschrift") Then
                    '==
                    For Each R In DT.Rows
                        '===
                        Dim rr As New Tab_BelegUnterschrift
                        rr.GUID = c_str(R("GUID"))
                        rr.Belegart = c_str(R("Belegart"))
                        ' BelegNr and DatumZeit are converted to number and date, and the other
                        ' five columns to strings.
                        rr.BelegNr = c_int(R("BelegNr"))
                        rr.Bericht = c_str(R("Bericht"))
                        rr.DatumZeit = c_Date(R("DatumZeit"))
                        rr.DateiName = c_str(R("DateiName"))
                        rr.DateiEndung = c_str(R("DateiEndung"))
                        ' The method adds rows and never clears Items, so a direct caller appends
                        ' to any rows already loaded.
                        Me.Items.Add(rr)
                    Next
                    '==
                    FunkReturn = True
                End If
            End If
        Catch ex As Exception
            msgError(ex) : Return False
        End Try
        '==
        Return FunkReturn
    End Function
    '==== Access ===
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_BelegUnterschriftList.Fill_Access " & sFilter
        Dim FunkReturn As Boolean = False
        '==
        Try
            '==
            Me.OK = False
            '===
            Me.Items.Clear()
            '===
            Dim SQL As String = "SELECT [GUID], [Belegart], [BelegNr], [Bericht], [DatumZeit], [DateiName], [DateiEndung]  FROM BelegUnterschrift "
            '===
            If c_len(sFilter) <> 0 Then
                ' Access quotes identifiers with brackets where MySQL uses backticks. The WHERE
                ' and ORDER BY rules are the same as in Fill_MySQL.
                SQL &= " WHERE " & sFilter
            End If
            '===
            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If
            '==
            FunkReturn = Fill_Access_U(SQL)
            Me.OK = FunkReturn
        Catch ex As Exception
            msgError(ex) : Return False
        End Try
        '==
        Return FunkReturn
    End Function
    '===
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunk As String = "Function Tab_BelegUnterschriftList.Fill_Access_U "
        Dim FunkReturn As Boolean = False
        '===
        Try
            '==
            Dim DT As New DataTable
            Dim con As System.Data.OleDb.OleDbConnection = dbProjekt.getConnOleDB
            '==
            If Not IsNothing(con) Then
                ' The mapping below matches Fill_MySQL_U column for column, so a column change
                ' must be made in both places.
                If DT_FromSQL_Access(con, DT, SQL, "BelegUnterschrift") Then
                    '==
                    For Each R In DT.Rows
                        '===
                        Dim rr As New Tab_BelegUnterschrift
                        rr.GUID = c_str(R("GUID"))
                        rr.Belegart = c_str(R("Belegart"))
                        rr.BelegNr = c_int(R("BelegNr"))
                        rr.Bericht = c_str(R("Bericht"))
                        rr.DatumZeit = c_Date(R("DatumZeit"))
                        rr.DateiName = c_str(R("DateiName"))
                        rr.DateiEndung = c_str(R("DateiEndung"))
                        Me.Items.Add(rr)
                    Next
                    '==
                    FunkReturn = True
                End If
            End If
        Catch ex As Exception
            msgError(ex) : Return False
        End Try
        '==
        Return FunkReturn
    End Function
End Class
