' Loads MobilStatus rows into Items from either MySQL or Access. The filtering constructor and
' Fill pick the backend from dbProjekt and build a SELECT over the same eleven columns in that
' dialect's quoting. They pass it to the matching _U method, which reads a DataTable and maps each
' row to a Tab_MobilStatus. Each method catches its own exceptions and reports them through
' msgError, and the functions then return False.
Imports SytaRel.modAf
Imports SytaRel.modDB
Imports SytaRel.modGlobals
Imports SytaRel.modSonst
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports SytaRel.modWebUtis

Public MustInherit Class Tab_MobilStatusList_Base
    ''' <summary>
    ''' Database group passed to DB_Check_Init by both constructors; it is not used when choosing
    ''' the backend, which always reads dbProjekt.
    ''' </summary>
    Public Property DBGrp As String = "PROJEKT"
    ''' <summary>
    ''' True only after Fill_MySQL or Fill_Access has completed successfully; calling a _U method
    ''' directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property Items As New List(Of Tab_MobilStatus)

    ''' <summary>
    ''' Only initializes the database group, so Items stays empty and OK stays False until Fill is
    ''' called.
    ''' </summary>
    Public Sub New()
        Dim sMyName As String = "Sub Tab_MobilStatusList.new "

        Try
            Call DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        Dim sMyName As String = "Sub Tab_MobilStatusList.new " & sFilter

        Try
            Call DB_Check_Init(DBGrp)
            ' If DB_Check_Init throws, Fill is skipped and the object is returned with an empty
            ' list.
            Call Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sMyName As String = "Function Tab_MobilStatusList.Fill "
        Dim bRet As Boolean = False

        Try
            ' Both branches clear Items and reset OK first, so a repeated Fill replaces the
            ' earlier result instead of appending to it.
            If dbProjekt.IsMySQL Then
                bRet = Fill_MySQL(sFilter, sOrderBy)
            Else
                bRet = Fill_Access(sFilter, sOrderBy)
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function


    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sMyName As String = "Function Tab_MobilStatusList.Fill " & sFilter
        Dim bRet As Boolean = False

        Try
            OK = False
            Items.Clear()

            Dim SQL As String = "SELECT `ID`, `Tabelle`, `KeyID`, `Datum`, `MitarbNr`, `Status`, `Dateiname`, `Markiert`, `KzFehler`, `Fehler`, `KeyStr`  FROM MobilStatus "

            ' sFilter and sOrderBy are inserted as raw SQL text and must use this dialect's
            ' backtick quoting; for example "KzFehler = 1" and "Datum DESC" give "... FROM
            ' MobilStatus  WHERE KzFehler = 1 ORDER BY Datum DESC".
            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If

            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If

            ' OK mirrors the loader's result, so a failed query leaves OK False.
            bRet = Fill_MySQL_U(SQL)
            OK = bRet

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Public so callers can run their own SELECT; it appends to Items without clearing it or
    ''' setting OK, and the SQL must return every column read below.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean
        Dim sMyName As String = "Function Tab_MobilStatusList.Fill_U "
        Dim bRet As Boolean = False

        Try
            Dim DT As New DataTable



            Dim Conn As MySqlConnection = dbProjekt.getConnMySQL
            ' With no connection the method returns False without querying, leaving Items as it
            ' was.
            If Not IsNothing(Conn) Then

                If DT_FromSQL_MySQL(Conn, DT, SQL, "MobilStatus") Then
                    For Each Row In DT.Rows
                        Dim Obj As New Tab_MobilStatus

                        Obj.ID = c_int(Row("ID"))
                        Obj.Tabelle = c_str(Row("Tabelle"))
                        Obj.KeyID = c_int(Row("KeyID"))
                        Obj.Datum = c_Date(Row("Datum"))
                        Obj.MitarbNr = c_int(Row("MitarbNr"))
                        Obj.Status = c_str(Row("Status"))
                        Obj.Dateiname = c_str(Row("Dateiname"))
                        Obj.Markiert = c_bool(Row("Markiert"))
                        Obj.KzFehler = c_bool(Row("KzFehler"))
                        Obj.Fehler = c_str(Row("Fehler"))
                        Obj.KeyStr = c_str(Row("KeyStr"))

                        Items.Add(Obj)
                    Next

                    ' Set after the loop, so a query with no rows still succeeds with nothing
                    ' added.
                    bRet = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean
        Dim sMyName As String = "Function Tab_MobilStatusList.Fill_Access " & sFilter
        Dim bRet As Boolean = False

        Try
            ' Same steps as Fill_MySQL, but the column list and any filter or ordering text use
            ' Access bracket quoting.
            OK = False
            Items.Clear()

            Dim SQL As String = "SELECT [ID], [Tabelle], [KeyID], [Datum], [MitarbNr], [Status], [Dateiname], [Markiert], [KzFehler], [Fehler], [KeyStr]  FROM MobilStatus "

            If c_len(sFilter) Then
                SQL &= " WHERE " & sFilter
            End If

            If Len(sOrderBy) Then
                SQL &= " ORDER BY " & sOrderBy
            End If

            bRet = Fill_Access_U(SQL)
            OK = bRet

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Access counterpart of Fill_MySQL_U, with the same mapping and the same append-without-clear
    ''' behaviour, reading through the OleDb connection of dbProjekt.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean
        Dim sMyName As String = "Function Tab_MobilStatusList.Fill_Access_U "
        Dim bRet As Boolean = False

        Try
            Dim DT As New DataTable


            Dim Conn As OleDbConnection = dbProjekt.getConnOleDB
            If Not IsNothing(Conn) Then

                If DT_FromSQL_Access(Conn, DT, SQL, "MobilStatus") Then
                    For Each Row In DT.Rows
                        Dim Obj As New Tab_MobilStatus

                        Obj.ID = c_int(Row("ID"))
                        Obj.Tabelle = c_str(Row("Tabelle"))
                        Obj.KeyID = c_int(Row("KeyID"))
                        Obj.Datum = c_Date(Row("Datum"))
                        Obj.MitarbNr = c_int(Row("MitarbNr"))
                        Obj.Status = c_str(Row("Status"))
                        Obj.Dateiname = c_str(Row("Dateiname"))
                        Obj.Markiert = c_bool(Row("Markiert"))
                        Obj.KzFehler = c_bool(Row("KzFehler"))
                        Obj.Fehler = c_str(Row("Fehler"))
                        Obj.KeyStr = c_str(Row("KeyStr"))

                        Items.Add(Obj)
                    Next

                    bRet = True
                End If
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bRet
    End Function

End Class
