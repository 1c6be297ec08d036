Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
''' <summary>
''' Tab_Lohnarten adds constructors and a factory on top of Tab_Lohnarten_Base that load a single
''' record, either by ID through the base class or by LohnartNr through a filter.
''' </summary>
Public Class Tab_Lohnarten
    Inherits Tab_Lohnarten_Base
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal _ID As Integer)
        MyBase.New(_ID)
    End Sub
    ''' <summary>
    ''' LohnartNr is stored first and then used in a filter with single quotes doubled. For example,
    ''' a value of 1'A becomes LohnartNr = '1''A', so the quote stays inside the string literal.
    ''' Exceptions from ReadByFilter are not caught here.
    ''' </summary>
    Public Sub New(ByVal sLohnartNr As String)
        LohnartNr = sLohnartNr
        ReadByFilter("LohnartNr = '" & Replace(sLohnartNr, "'", "''") & "'", "")
    End Sub
    ''' <summary>
    ''' This starts from the parameterless constructor and then does the same load as the string
    ''' constructor. Any exception is passed to msgError instead of being thrown, so the caller
    ''' always gets an instance back, possibly without loaded data.
    ''' </summary>
    Shared Function New_ByLohnartNr(ByVal sLohnartNr As String) As Tab_Lohnarten
        Dim f As New Tab_Lohnarten
        Try
            f.LohnartNr = sLohnartNr
            f.ReadByFilter("LohnartNr = '" & Replace(sLohnartNr, "'", "''") & "'", "")
        Catch ex As Exception
            msgError(ex, String.Empty)
        Finally

        End Try
        Return f
    End Function
End Class
''' <summary>
''' This subclass only exposes the filtered constructor. Building one loads Items immediately.
''' </summary>
Public Class Tab_LohnartenList
    Inherits Tab_LohnartenList_Base

    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
Public MustInherit Class Tab_LohnartenList_Base
    ''' <summary>
    ''' DBGrp is the group name handed to DB_Check_Init before any query runs.
    ''' </summary>
    Public Property DBGrp As String = "BLGEINST"
    ''' <summary>
    ''' OK is reset to False at the start of each Fill_MySQL or Fill_Access call. It then holds the
    ''' result of that fill, so it stays False when an exception is caught before the assignment.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_Lohnarten)
    Public Sub New()
        Dim f As String = "Sub Tab_LohnartenList.new "
        Try
            Call DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, String.Empty)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This constructor initialises the database group and then fills at once. Any exception goes
    ''' to msgError and leaves OK False.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim f As String = "Sub Tab_LohnartenList.new " & sFilter
        Try
            Call DB_Check_Init(DBGrp)
            Call Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, String.Empty)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Daten füllen
    ''' </summary>
    Function Fill(sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim f As String = "Function Tab_LohnartenList.Fill "
        Dim ret As Boolean = False
        Try
            ' The backend is chosen per call from dbBlgEinst.IsMySQL. Both branches select the
            ' same eleven columns and differ only in identifier quoting and connection type.
            If dbBlgEinst.IsMySQL Then
                ret = Fill_MySQL(sFilter, sOrderBy)
            Else
                ret = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, String.Empty)
        Finally
        End Try
        Return ret
    End Function
#Region "SQL MySQL"
    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim f As String = "Function Tab_LohnartenList.Fill " & sFilter
        Fill_MySQL = False
        Try
            OK = False
            ' Items is cleared first, so a repeated Fill replaces the previous rows instead of
            ' adding to them.
            Items.Clear()

            Dim sSQL As String = "SELECT `ID`, `LohnartNr`, `Bez`, `Basis`, `Aufschlagsatz`, `DMGesamt`, `KzStdTag`, `Kostenart`, `KzStd`, `KzProduktiv`, `KzIntern` " & _
                                 " FROM Lohnarten "
            ' sFilter is inserted verbatim after WHERE, so it must already be valid in the active
            ' dialect. For example, "KzIntern = 1" yields "... FROM Lohnarten  WHERE KzIntern =
            ' 1".
            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If

            ' sOrderBy is appended the same way. An empty string adds no ORDER BY, and row order
            ' is then whatever the database returns.
            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            Fill_MySQL = Fill_MySQL_U(sSQL)
            OK = Fill_MySQL

        Catch ex As Exception
            msgError(ex, String.Empty)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' This function runs any SQL it is given and appends to Items without clearing them. The
    ''' result set must contain all eleven column names read below. It returns True whenever a
    ''' connection exists and DT_FromSQL_MySQL succeeds, including when zero rows come back.
    ''' </summary>
    Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim f As String = "Function Tab_LohnartenList.Fill_U "
        Fill_MySQL_U = False

        Try
            Dim dt As New DataTable
            Dim conn As MySqlConnection = dbBlgEinst.getConnMySQL
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, dt, SQL, "Lohnarten") Then
                    ' Each row becomes a new Tab_Lohnarten filled field by field through the c_
                    ' helpers. A missing column would throw and end the loop, with earlier rows
                    ' already added.
                    For Each r In dt.Rows
                        Dim a As New Tab_Lohnarten
                        a.ID = c_int(r("ID"))
                        a.LohnartNr = c_str(r("LohnartNr"))
                        a.Bez = c_str(r("Bez"))
                        a.Basis = c_dbl(r("Basis"))
                        a.Aufschlagsatz = c_dbl(r("Aufschlagsatz"))
                        a.DMGesamt = c_dbl(r("DMGesamt"))
                        a.KzStdTag = c_int(r("KzStdTag"))
                        a.Kostenart = c_str(r("Kostenart"))
                        a.KzStd = c_bool(r("KzStd"))
                        a.KzProduktiv = c_bool(r("KzProduktiv"))
                        a.KzIntern = c_bool(r("KzIntern"))
                        Items.Add(a)
                    Next
                    Fill_MySQL_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, String.Empty)
        End Try
    End Function
#End Region
#Region "SQL Access"
    ''' <summary>
    ''' This mirrors Fill_MySQL for the OleDb path. It uses square-bracket identifiers and the same
    ''' clear-then-fill order.
    ''' </summary>
    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim f As String = "Function Tab_LohnartenList.Fill_Access " & sFilter
        Fill_Access = False
        Try
            OK = False
            Items.Clear()

            Dim sSQL As String = "SELECT [ID], [LohnartNr], [Bez], [Basis], [Aufschlagsatz], [DMGesamt], [KzStdTag], [Kostenart], [KzStd], [KzProduktiv], [KzIntern] " & _
                                 " FROM Lohnarten "
            If c_len(sFilter) Then
                sSQL = sSQL & " WHERE " & sFilter
            End If

            If Len(sOrderBy) Then
                sSQL = sSQL & " ORDER BY " & sOrderBy
            End If

            Fill_Access = Fill_Access_U(sSQL)
            OK = Fill_Access

        Catch ex As Exception
            msgError(ex, String.Empty)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Like Fill_MySQL_U, this is callable from outside with custom SQL. It appends without
    ''' clearing and reports True even for an empty result.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim f As String = "Function Tab_LohnartenList.Fill_Access_U "
        Fill_Access_U = False

        Try
            Dim dt As New DataTable
            Dim conn As OleDbConnection = dbBlgEinst.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, dt, SQL, "Lohnarten") Then
                    ' The column mapping must stay identical to the MySQL loop, so that both
                    ' backends produce equal Tab_Lohnarten objects.
                    For Each r In dt.Rows
                        Dim a As New Tab_Lohnarten
                        a.ID = c_int(r("ID"))
                        a.LohnartNr = c_str(r("LohnartNr"))
                        a.Bez = c_str(r("Bez"))
                        a.Basis = c_dbl(r("Basis"))
                        a.Aufschlagsatz = c_dbl(r("Aufschlagsatz"))
                        a.DMGesamt = c_dbl(r("DMGesamt"))
                        a.KzStdTag = c_int(r("KzStdTag"))
                        a.Kostenart = c_str(r("Kostenart"))
                        a.KzStd = c_bool(r("KzStd"))
                        a.KzProduktiv = c_bool(r("KzProduktiv"))
                        a.KzIntern = c_bool(r("KzIntern"))
                        Items.Add(a)
                    Next
                    Fill_Access_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, String.Empty)
        End Try
    End Function
#End Region
End Class
