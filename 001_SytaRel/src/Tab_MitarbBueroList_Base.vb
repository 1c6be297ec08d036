Imports System.Data.OleDb
Imports MySql.Data.MySqlClient

''' <summary>
''' Abstract base that loads rows of the MitarbBuero table into Items as Tab_MitarbBuero objects. It
''' reads through MySQL or through OleDb (Access), depending on dbAdressen.IsMySQL.
''' </summary>
Public MustInherit Class Tab_MitarbBueroList_Base

    ''' <summary>
    ''' Property initializers run before the constructor bodies, so this value is already set when
    ''' both constructors pass it to modDB.DB_Check_Init.
    ''' </summary>
    Property DBGrp As String = "ADRESSEN"

    ''' <summary>
    ''' Holds the result of the last Fill. Fill_MySQL and Fill_Access reset it to False before
    ''' loading, so a failed load leaves it False.
    ''' </summary>
    Property OK As Boolean = False
    ''' <summary>
    ''' Fill_MySQL and Fill_Access clear this list before each load. Fill_MySQL_U and Fill_Access_U
    ''' only append, so calling them directly adds to the current entries.
    ''' </summary>
    Property Items As New List(Of Tab_MitarbBuero)

    ' Default Constructor: Only Init Connection 
    Sub New()
        ' Any exception from the connection init is reported through msgError and swallowed, so
        ' the object is still constructed.
        Dim sFunk As String = "Sub Tab_MitarbBueroList.new "
        Try
            '--- DB Connection Init ---
            modDB.DB_Check_Init(Me.DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ' Constructor with fill from DB
    Sub New(sFilter As String, Optional sOrderBy As String = "")
        ' Errors here are also swallowed via msgError. A caller should check OK afterwards instead
        ' of relying on an exception.
        Dim sFunk As String = "Sub Tab_MitarbBueroList.new " & sFilter
        Try
            '--- DB Connection Init ---
            modDB.DB_Check_Init(Me.DBGrp)
            Fill(sFilter, sOrderBy)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches to the MySQL or Access path and copies the result into OK. The return value and
    ''' OK therefore agree after a normal run.
    ''' </summary>
    Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_MitarbBueroList.Fill "
        Dim bRet As Boolean = False
        Try
            If dbAdressen.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
            OK = bRet
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_MitarbBueroList.Fill " & sFilter
        Dim bRet As Boolean = False
        Try
            OK = False
            Items.Clear()

            Dim SQL As String = "SELECT `Buero`, `Bemerkungen`, `BueroRueckFax`, `BueroKostenstelle`, `BueroMail`, `GKZuschlagBuero`, `GKZuschlagServiceCenter`, `GKZuschlagSonst`, `MandantKosten`, `BueroKostenstelleLW`, `NULNPosLfKennz`, `NoTermineAbMorgen`, `KzTO`, `KzReTO`, `BuOJVNr`, `NoTermineAbHeute`  FROM MitarbBuero "
            ' sFilter and sOrderBy are appended verbatim, so they must use the active dialect's
            ' syntax. For example, sFilter "Buero = 'A'" yields "... FROM MitarbBuero  WHERE Buero
            ' = 'A'". An empty string has length 0 and adds no clause.
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy
            bRet = Fill_MySQL_U(SQL)
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function


    ''' <summary>
    ''' Public entry that takes a complete SQL statement. Its result set must contain all sixteen
    ''' columns named below, because each is looked up by name. A missing column throws, the
    ''' exception is caught, and the method returns False, but rows added before the failure stay in
    ''' Items.
    ''' </summary>
    Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sFunk As String = "Function Tab_MitarbBueroList.Fill_U "
        Dim bRet As Boolean = False
        Try
            Dim DT As New DataTable
            Dim conn As MySqlConnection = dbAdressen.getConnMySQL
            ' With no connection the method returns False and leaves Items untouched.
            If Not IsNothing(conn) Then
                If DT_FromSQL_MySQL(conn, DT, SQL, "MitarbBuero") Then
                    For Each R In DT.Rows
                        Dim O As New Tab_MitarbBuero
                        O.Buero = c_str(R("Buero"))
                        O.Bemerkungen = c_str(R("Bemerkungen"))
                        O.BueroRueckFax = c_str(R("BueroRueckFax"))
                        O.BueroKostenstelle = c_str(R("BueroKostenstelle"))
                        O.BueroMail = c_str(R("BueroMail"))
                        O.GKZuschlagBuero = c_dbl(R("GKZuschlagBuero"))
                        O.GKZuschlagServiceCenter = c_dbl(R("GKZuschlagServiceCenter"))
                        O.GKZuschlagSonst = c_dbl(R("GKZuschlagSonst"))
                        O.MandantKosten = c_int(R("MandantKosten"))
                        O.BueroKostenstelleLW = c_str(R("BueroKostenstelleLW"))
                        O.NULNPosLfKennz = c_str(R("NULNPosLfKennz"))
                        O.NoTermineAbMorgen = c_bool(R("NoTermineAbMorgen"))
                        O.KzTO = c_bool(R("KzTO"))
                        O.KzReTO = c_bool(R("KzReTO"))
                        O.BuOJVNr = c_str(R("BuOJVNr"))
                        O.NoTermineAbHeute = c_bool(R("NoTermineAbHeute"))
                        Items.Add(O)
                    Next
                    ' Set even when the query returns zero rows, so True means the query ran, not
                    ' that any office was found.
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sFunk As String = "Function Tab_MitarbBueroList.Fill_Access " & sFilter
        Dim bRet As Boolean = False
        Try
            OK = False
            Items.Clear()

            ' Same sixteen columns as the MySQL query, quoted with Access brackets instead of
            ' backticks.
            Dim SQL As String = "SELECT [Buero], [Bemerkungen], [BueroRueckFax], [BueroKostenstelle], [BueroMail], [GKZuschlagBuero], [GKZuschlagServiceCenter], [GKZuschlagSonst], [MandantKosten], [BueroKostenstelleLW], [NULNPosLfKennz], [NoTermineAbMorgen], [KzTO], [KzReTO], [BuOJVNr], [NoTermineAbHeute] " & " FROM MitarbBuero "
            If c_len(sFilter) Then SQL = SQL & " WHERE " & sFilter
            If Len(sOrderBy) Then SQL = SQL & " ORDER BY " & sOrderBy
            bRet = Fill_Access_U(SQL)

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Mirrors Fill_MySQL_U over an OleDb connection. Any column added to one mapping must also be
    ''' added to the other, or the two database paths will fill objects differently.
    ''' </summary>
    Function Fill_Access_U(SQL As String) As Boolean
        Dim sFunk As String = "Function Tab_MitarbBueroList.Fill_Access_U "
        Dim bRet As Boolean = False
        Try
            Dim DT As New DataTable
            Dim conn As OleDbConnection = dbAdressen.getConnOleDB
            If Not IsNothing(conn) Then
                If DT_FromSQL_Access(conn, DT, SQL, "MitarbBuero") Then
                    For Each R In DT.Rows
                        Dim O As New Tab_MitarbBuero
                        O.Buero = c_str(R("Buero"))
                        O.Bemerkungen = c_str(R("Bemerkungen"))
                        O.BueroRueckFax = c_str(R("BueroRueckFax"))
                        O.BueroKostenstelle = c_str(R("BueroKostenstelle"))
                        O.BueroMail = c_str(R("BueroMail"))
                        O.GKZuschlagBuero = c_dbl(R("GKZuschlagBuero"))
                        O.GKZuschlagServiceCenter = c_dbl(R("GKZuschlagServiceCenter"))
                        O.GKZuschlagSonst = c_dbl(R("GKZuschlagSonst"))
                        O.MandantKosten = c_int(R("MandantKosten"))
                        O.BueroKostenstelleLW = c_str(R("BueroKostenstelleLW"))
                        O.NULNPosLfKennz = c_str(R("NULNPosLfKennz"))
                        O.NoTermineAbMorgen = c_bool(R("NoTermineAbMorgen"))
                        O.KzTO = c_bool(R("KzTO"))
                        O.KzReTO = c_bool(R("KzReTO"))
                        O.BuOJVNr = c_str(R("BuOJVNr"))
                        O.NoTermineAbHeute = c_bool(R("NoTermineAbHeute"))
                        Items.Add(O)
                    Next
                    ' As on the MySQL path, an empty result still counts as success.
                    bRet = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return bRet
    End Function

End Class
