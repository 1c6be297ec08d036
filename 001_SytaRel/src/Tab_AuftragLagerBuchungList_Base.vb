Option Strict Off
Option Explicit On
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
''' <summary>
''' Holds the rows of table AuftragLagerBuchung as Tab_AuftragLagerBuchung objects in Items, read
''' through MySQL or OleDb depending on dbAuftrag.IsMySQL.
''' </summary>
Public MustInherit Class Tab_AuftragLagerBuchungList_Base

    ''' <summary>
    ''' Database group passed to DB_Check_Init; property initializers run before the constructor
    ''' bodies, so it is already set when they use it.
    ''' </summary>
    Public Property DBGrp As String = "AUFTRAG"
    ''' <summary>
    ''' Set only by Fill_MySQL and Fill_Access: False at the start of a load, then the load result;
    ''' the _U methods leave it untouched.
    ''' </summary>
    Public Property OK As Boolean = False

    ''' <summary>
    ''' Rebuilt by Fill; the _U methods only append to it.
    ''' </summary>
    Public Property Items As New List(Of Tab_AuftragLagerBuchung)

    Sub New()

        Dim sFn As String = "Sub Tab_AuftragLagerBuchungList.new "

        Try

            DB_Check_Init(DBGrp)

        Catch ex As Exception
            msgError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Same as the parameterless constructor, then loads; a failure inside Fill is reported there
    ''' and leaves Items empty or partly filled rather than throwing.
    ''' </summary>
    Sub New(ByVal sFilter As String, Optional sOrderBy As String = "")

        Dim sFn As String = "Sub Tab_AuftragLagerBuchungList.new " & sFilter

        Try

            DB_Check_Init(DBGrp)
            Fill(sFilter, sOrderBy)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the backend by dbAuftrag.IsMySQL; sFilter and sOrderBy are inserted verbatim into the
    ''' SQL, so they must use that backend's syntax. Returns False on any failure, with the error
    ''' shown through msgError.
    ''' </summary>
    Public Function Fill(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFn As String = "Function Tab_AuftragLagerBuchungList.Fill "

        Dim Result As Boolean = False

        Try

            If dbAuftrag.IsMySQL Then
                Result = Fill_MySQL(sFilter, sOrderBy)
            Else
                Result = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Result

    End Function

    Private Function Fill_MySQL(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFn As String = "Function Tab_AuftragLagerBuchungList.Fill " & sFilter

        Dim Result As Boolean = False

        Try
            OK = False

            ' Cleared before querying, so a failed load never keeps earlier rows; rows already
            ' added before an error inside Fill_MySQL_U do stay.
            Items.Clear()
            Dim SQL As String = "SELECT `ID`, `GUID`, `BelegNr`, `IdentNr`, `Menge`, `Buchdatum`, `BuchID`, `KzGebucht`, `LagerBez`, `EK`, `LieferantenNr`, `ExtBelegNr`, `KzPosKopiert`, `Text`, `TextSpeicher`, `KzText`, `ME`, `PE`, `VPE` " _
                         & " FROM AuftragLagerBuchung "

            If Not c_len(sFilter) = 0 Then
                ' Example: sFilter "BelegNr = 5" and sOrderBy "ID" give "... FROM
                ' AuftragLagerBuchung  WHERE BelegNr = 5 ORDER BY ID".
                SQL = SQL & " WHERE " & sFilter
            End If

            If Not Len(sOrderBy) = 0 Then
                SQL = SQL & " ORDER BY " & sOrderBy

            End If

            Result = Fill_MySQL_U(SQL)
            ' OK mirrors the result so callers can check it after constructing the list, where no
            ' return value is available.
            OK = Result

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Runs any SELECT and maps each row to a new item appended to Items, without clearing Items or
    ''' touching OK, so a direct call adds to what is already loaded. The query must return every
    ''' column read below by name.
    ''' </summary>
    Function Fill_MySQL_U(SQL As String) As Boolean

        Dim sFn As String = "Function Tab_AuftragLagerBuchungList.Fill_U "

        Dim Result As Boolean = False

        Try

            Dim Tbl As New DataTable
            Dim conn As MySqlConnection = dbAuftrag.getConnMySQL

            ' A missing connection gives False with no rows and no message.
            If Not IsNothing(conn) Then

                If DT_FromSQL_MySQL(conn, Tbl, SQL, "AuftragLagerBuchung") Then
                    For Each Row In Tbl.Rows
                        Dim oItem As New Tab_AuftragLagerBuchung
                        oItem.ID = c_int(Row.Item("ID"))
                        oItem.GUID = c_str(Row.Item("GUID"))
                        oItem.BelegNr = c_int(Row.Item("BelegNr"))
                        oItem.IdentNr = c_str(Row.Item("IdentNr"))
                        oItem.Menge = c_dbl(Row.Item("Menge"))
                        oItem.Buchdatum = c_Date(Row.Item("Buchdatum"))
                        oItem.BuchID = c_int(Row.Item("BuchID"))
                        oItem.KzGebucht = c_bool(Row.Item("KzGebucht"))
                        oItem.LagerBez = c_str(Row.Item("LagerBez"))
                        oItem.EK = c_dbl(Row.Item("EK"))
                        oItem.LieferantenNr = c_int(Row.Item("LieferantenNr"))
                        oItem.ExtBelegNr = c_str(Row.Item("ExtBelegNr"))
                        oItem.KzPosKopiert = c_bool(Row.Item("KzPosKopiert"))
                        oItem.Text = c_str(Row.Item("Text"))
                        oItem.TextSpeicher = c_str(Row.Item("TextSpeicher"))
                        oItem.KzText = c_bool(Row.Item("KzText"))
                        ' Column ME is stored in property pME; every other column maps to the
                        ' property of the same name.
                        oItem.pME = c_str(Row.Item("ME"))
                        oItem.PE = c_int(Row.Item("PE"))
                        oItem.VPE = c_dbl(Row.Item("VPE"))

                        Items.Add(oItem)

                    Next
                    ' True once the query succeeded, even when it returned zero rows; only a
                    ' failed query or an exception gives False.
                    Result = True
                End If

            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Result

    End Function

    Private Function Fill_Access(sFilter As String, Optional sOrderBy As String = "") As Boolean

        Dim sFn As String = "Function Tab_AuftragLagerBuchungList.Fill_Access " & sFilter

        Dim Result As Boolean = False

        Try
            OK = False

            Items.Clear()
            ' Same columns as the MySQL path, quoted with brackets for Access instead of
            ' backticks.
            Dim SQL As String = "SELECT [ID], [GUID], [BelegNr], [IdentNr], [Menge], [Buchdatum], [BuchID], [KzGebucht], [LagerBez], [EK], [LieferantenNr], [ExtBelegNr], [KzPosKopiert], [Text], [TextSpeicher], [KzText], [ME], [PE], [VPE] " _
                 & " FROM AuftragLagerBuchung "

            If Not c_len(sFilter) = 0 Then
                SQL = SQL & " WHERE " & sFilter
            End If

            If Not Len(sOrderBy) = 0 Then
                SQL = SQL & " ORDER BY " & sOrderBy

            End If

            Result = Fill_Access_U(SQL)
            OK = Result

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Access counterpart of Fill_MySQL_U with the same column mapping and the same append-only
    ''' behaviour; a missing connection or a failed query both give False.
    ''' </summary>
    Function Fill_Access_U(SQL As String) As Boolean

        Dim sFn As String = "Function Tab_AuftragLagerBuchungList.Fill_Access_U "

        Dim Result As Boolean = False

        Try

            Dim Tbl As New DataTable
            Dim conn As OleDbConnection = dbAuftrag.getConnOleDB
            If Not IsNothing(conn) AndAlso DT_FromSQL_Access(conn, Tbl, SQL, "AuftragLagerBuchung") Then

                For Each Row In Tbl.Rows
                    Dim oItem As New Tab_AuftragLagerBuchung
                    oItem.ID = c_int(Row.Item("ID"))
                    oItem.GUID = c_str(Row.Item("GUID"))
                    oItem.BelegNr = c_int(Row.Item("BelegNr"))
                    oItem.IdentNr = c_str(Row.Item("IdentNr"))
                    oItem.Menge = c_dbl(Row.Item("Menge"))
                    oItem.Buchdatum = c_Date(Row.Item("Buchdatum"))
                    oItem.BuchID = c_int(Row.Item("BuchID"))
                    oItem.KzGebucht = c_bool(Row.Item("KzGebucht"))
                    oItem.LagerBez = c_str(Row.Item("LagerBez"))
                    oItem.EK = c_dbl(Row.Item("EK"))
                    oItem.LieferantenNr = c_int(Row.Item("LieferantenNr"))
                    oItem.ExtBelegNr = c_str(Row.Item("ExtBelegNr"))
                    oItem.KzPosKopiert = c_bool(Row.Item("KzPosKopiert"))
                    oItem.Text = c_str(Row.Item("Text"))
                    oItem.TextSpeicher = c_str(Row.Item("TextSpeicher"))
                    oItem.KzText = c_bool(Row.Item("KzText"))
                    oItem.pME = c_str(Row.Item("ME"))
                    oItem.PE = c_int(Row.Item("PE"))
                    oItem.VPE = c_dbl(Row.Item("VPE"))

                    Items.Add(oItem)

                Next
                ' As with MySQL, an empty result still counts as success.
                Result = True
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return Result

    End Function

End Class
