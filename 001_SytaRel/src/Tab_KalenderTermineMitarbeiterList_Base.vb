' Loads sets of KalenderTermineMitarbeiter rows into Items as Tab_KalenderTermineMitarbeiter
' objects, from MySQL or an OleDb (Access) database depending on dbAdressen.IsMySQL. Fill picks
' the provider. The private Fill_MySQL or Fill_Access then clears Items and builds a SELECT of
' KalID and MitarbeiterNr with the caller's filter and order. Fill_MySQL_U or Fill_Access_U runs
' that query and adds one object per row. OK mirrors the result of the most recent Fill.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Public MustInherit Class Tab_KalenderTermineMitarbeiterList_Base
    Public Property DBGrp As String = "ADRESSEN"
    ''' <summary>
    ''' Reset to False at the start of each Fill and set from its result; the _U loaders never
    ''' change it.
    ''' </summary>
    Public Property OK As Boolean = False
    ''' <summary>
    ''' Cleared by each Fill, while the _U loaders only append to it.
    ''' </summary>
    Public Property Items As New List(Of Tab_KalenderTermineMitarbeiter)

    Public Sub New()

        Dim sSub = "Sub Tab_KalenderTermineMitarbeiterList.new "
        Try
            DB_Check_Init(DBGrp)
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")

        Dim sSub = "Sub Tab_KalenderTermineMitarbeiterList.new " & sFilter
        Try

            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Both strings are inserted verbatim, so on MySQL Fill("KalID = 5", "MitarbeiterNr") sends
    ''' SELECT `KalID`, `MitarbeiterNr` FROM KalenderTermineMitarbeiter WHERE KalID = 5 ORDER BY
    ''' MitarbeiterNr; unlike the single-row reads, asterisks are not turned into percent signs.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiterList.Fill "

        Fill = False
        Try
            If dbAdressen.IsMySQL Then
                Fill = Fill_MySQL(sFilter, sOrderBy)
            Else
                Fill = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function
    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiterList.Fill " & sFilter

        Fill_MySQL = False
        Try

            OK = False
            ' Cleared before querying, so a failed query leaves Items empty rather than holding
            ' the previous result.
            Items.Clear()
            Dim SQL = "SELECT `KalID`, `MitarbeiterNr` " &
                      " FROM KalenderTermineMitarbeiter "

            If c_len(sFilter) <> 0 Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            Fill_MySQL = Fill_MySQL_U(SQL)
            OK = Fill_MySQL

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' Public so a caller can run any SELECT that returns KalID and MitarbeiterNr columns; it
    ''' appends to Items without clearing it or touching OK, and its result depends only on
    ''' DT_FromSQL_MySQL succeeding, not on the row count.
    ''' </summary>
    Public Function Fill_MySQL_U(SQL As String) As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiterList.Fill_U "

        Fill_MySQL_U = False

        Try

            Dim daten As New DataTable
            Dim conn As MySqlConnection = dbAdressen.getConnMySQL()

            If Not IsNothing(conn) Then

                If DT_FromSQL_MySQL(conn, daten, SQL, "KalenderTermineMitarbeiter") Then
                    For Each r In daten.Rows
                        ' Each New runs the parameterless constructor, which calls DB_Check_Init,
                        ' before the row's values are copied in through c_int.
                        Dim opjTemp As New Tab_KalenderTermineMitarbeiter

                        opjTemp.KalID = c_int(r("KalID"))
                        opjTemp.MitarbeiterNr = c_int(r("MitarbeiterNr"))
                        Items.Add(opjTemp)
                    Next

                    Fill_MySQL_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function
    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiterList.Fill_Access " & sFilter

        Fill_Access = False
        Try

            OK = False
            Items.Clear()
            Dim SQL = "SELECT [KalID], [MitarbeiterNr] " &
                      " FROM KalenderTermineMitarbeiter "

            If c_len(sFilter) <> 0 Then
                SQL = SQL & " WHERE " & sFilter
            End If
            If Len(sOrderBy) <> 0 Then
                SQL = SQL & " ORDER BY " & sOrderBy
            End If

            Fill_Access = Fill_Access_U(SQL)
            OK = Fill_Access

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Function

    ''' <summary>
    ''' Access counterpart of Fill_MySQL_U with the same append-only behaviour and the same column
    ''' mapping.
    ''' </summary>
    Public Function Fill_Access_U(SQL As String) As Boolean

        Dim sFunc = "Function Tab_KalenderTermineMitarbeiterList.Fill_Access_U "

        Fill_Access_U = False
        Try

            Dim daten As New DataTable
            Dim conn As OleDbConnection = dbAdressen.getConnOleDB()

            If Not IsNothing(conn) Then

                If DT_FromSQL_Access(conn, daten, SQL, "KalenderTermineMitarbeiter") Then

                    For Each r In daten.Rows
                        Dim opjTemp As New Tab_KalenderTermineMitarbeiter

                        opjTemp.KalID = c_int(r("KalID"))
                        opjTemp.MitarbeiterNr = c_int(r("MitarbeiterNr"))
                        Items.Add(opjTemp)
                    Next


                    Fill_Access_U = True
                End If
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try


    End Function
End Class
