''' <summary>
''' Loads rows of the KdnObjAdressen table into a list of Tab_KdnObjAdressen objects, reading from
''' MySQL or from Access through OleDb depending on dbAdressen.IsMySQL. The list constructor first
''' runs DB_Check_Init for its group, then Fill picks the back end, builds the SELECT from the
''' filter and sort text, and the matching _U method runs it into a DataTable and maps each row.
''' Items and the OK flag are shared by all fill methods. Exceptions go to msgError and show up only
''' as a False result.
''' </summary>
Public Class Tab_KdnObjAdressen
    Inherits Tab_KdnObjAdressen_Base
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(_AdrID As Integer)
        MyBase.New(_AdrID)
    End Sub

End Class

''' <summary>
''' Declares only the filter constructor, so no parameterless constructor exists and every instance
''' is filled when it is created.
''' </summary>
Public Class Tab_KdnObjAdressenList
    Inherits Tab_KdnObjAdressenList_Base

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class


Public MustInherit Class Tab_KdnObjAdressenList_Base
    ''' <summary>
    ''' Property initializers run before the constructor body, so this group name is already set
    ''' when DB_Check_Init receives it.
    ''' </summary>
    Public Property DBGrp As String = "ADRESSEN"
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_KdnObjAdressen)
    ''' <summary>
    ''' Sets up the database only; Items stays empty until Fill is called.
    ''' </summary>
    Public Sub New()
        Dim T As String = "Sub Tab_KdnObjAdressenList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Errors are caught here and not rethrown, so callers learn of a failed load only from OK or
    ''' an empty Items.
    ''' </summary>
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim T As String = "Sub Tab_KdnObjAdressenList.new " & sFilter
        Try
            DB_Check_Init(DBGrp)
            Call Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Both branches clear Items before querying, so a failed refill leaves an empty list rather
    ''' than the previous rows.
    ''' </summary>
    Public Function Fill(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim T As String = "Function Tab_KdnObjAdressenList.Fill "
        Dim bRet As Boolean = False
        Try

            If dbAdressen.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim T As String = "Function Tab_KdnObjAdressenList.Fill " & sFilter
        Dim ret As Boolean = False
        Try
            OK = False
            Items.Clear()
            Dim SQL As String = "SELECT `AdrID`, `ObjID`, `KundenNr`, `Adressart`, `KzObjAdresse`  FROM KdnObjAdressen "

            ' sFilter is condition text without the WHERE keyword. With sFilter "ObjID = 5" and
            ' sOrderBy "AdrID", the query ends in "FROM KdnObjAdressen  WHERE ObjID = 5 ORDER BY
            ' AdrID".
            If c_len(sFilter) <> 0 Then SQL &= " WHERE " & sFilter
            ' Len returns an Integer, and any non-zero length converts to True.
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy
            ret = Fill_MySQL_U(SQL)
            OK = ret

        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Takes a complete SQL statement and appends to Items without clearing it or setting OK. The
    ''' statement must return the five columns read by name below.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim T As String = "Function Tab_KdnObjAdressenList.Fill_U "
        Dim bRet As Boolean = False
        Try
            Dim dt As New DataTable
            Dim myConn As MySql.Data.MySqlClient.MySqlConnection = dbAdressen.getConnMySQL
            ' With no connection the method returns False and adds nothing.
            If IsNothing(myConn) = False Then
                If (DT_FromSQL_MySQL(myConn, dt, SQL, "KdnObjAdressen")) Then
                    ' If a row fails to convert, the rows added before it stay in Items while the
                    ' result is False.
                    For Each dr In dt.Rows
                        Dim i As New Tab_KdnObjAdressen
                        i.AdrID = c_int(dr("AdrID"))
                        i.ObjID = c_int(dr("ObjID"))
                        i.KundenNr = c_int(dr("KundenNr"))
                        i.Adressart = c_str(dr("Adressart"))
                        i.KzObjAdresse = c_bool(dr("KzObjAdresse"))
                        Items.Add(i)
                    Next
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim T As String = "Function Tab_KdnObjAdressenList.Fill_Access " & sFilter
        Dim ret As Boolean = False
        Try
            OK = False
            Items.Clear()
            ' Access needs bracket quoting where the MySQL query uses backticks; the column list
            ' is otherwise the same.
            Dim SQL As String = "SELECT [AdrID], [ObjID], [KundenNr], [Adressart], [KzObjAdresse]  FROM KdnObjAdressen "

            If c_len(sFilter) <> 0 Then SQL &= " WHERE " & sFilter
            If Len(sOrderBy) Then SQL &= " ORDER BY " & sOrderBy
            ret = Fill_Access_U(SQL)
            OK = ret

        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Mirrors Fill_MySQL_U for the OleDb connection, with the same appending behaviour and the
    ''' same column requirements.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim T As String = "Function Tab_KdnObjAdressenList.Fill_Access_U "
        Dim bRet As Boolean = False
        Try
            Dim dt As New DataTable
            Dim OleDBConn As System.Data.OleDb.OleDbConnection = dbAdressen.getConnOleDB
            If IsNothing(OleDBConn) = False Then
                If (DT_FromSQL_Access(OleDBConn, dt, SQL, "KdnObjAdressen")) Then
                    For Each dr In dt.Rows
                        Dim i As New Tab_KdnObjAdressen
                        i.AdrID = c_int(dr("AdrID"))
                        i.ObjID = c_int(dr("ObjID"))
                        i.KundenNr = c_int(dr("KundenNr"))
                        i.Adressart = c_str(dr("Adressart"))
                        i.KzObjAdresse = c_bool(dr("KzObjAdresse"))
                        Items.Add(i)
                    Next
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return bRet
    End Function

End Class
