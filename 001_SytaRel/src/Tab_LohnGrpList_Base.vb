' Loads rows of the LohnGrp table into Items as Tab_LohnGrp objects, using MySQL or Access
' depending on dbBlgEinst.IsMySQL. Fill picks the backend, whose private method builds a SELECT
' with optional WHERE and ORDER BY and hands it to the matching public _U method, which converts
' each row column by column with c_int, c_dbl or c_str. OK records only the outcome of the private
' fills. Every method catches its own exceptions, reports them through msgError and returns False.
Imports SytaRel.modGlobals

Public MustInherit Class Tab_LohnGrpList_Base

    Public Property DBGrp As String = "BLGEINST"
    ''' <summary>
    ''' Set only by Fill_MySQL and Fill_Access; calling a _U method directly leaves it unchanged.
    ''' </summary>
    Public Property OK As Boolean = False

    ''' <summary>
    ''' Cleared and rebuilt by Fill, but the _U methods only append, so calling them directly adds
    ''' to whatever is already here.
    ''' </summary>
    Public Property Items As New List(Of Tab_LohnGrp)

    Public Sub New()
        Dim sFunc As String = "Sub Tab_LohnGrpList.new "

        Try
            Call DB_Check_Init(DBGrp)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' sFilter and sOrderBy go unchanged into the SQL text; if anything throws, the error is
    ''' reported and the object keeps an empty Items and OK False.
    ''' </summary>
    Public Sub New(ByVal sFilter As String, Optional ByVal sOrderBy As String = "")
        Dim sFunc As String = "Sub Tab_LohnGrpList.new " & sFilter

        Try
            Call DB_Check_Init(DBGrp)
            Call Fill(sFilter, sOrderBy)

        Catch ex As Exception
            Call msgError(ex, "")
        End Try
    End Sub

    Public Function Fill(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_LohnGrpList.Fill "
        Dim FillOK As Boolean = False

        Try
            If dbBlgEinst.IsMySQL Then
                FillOK = Fill_MySQL(sFilter, sOrderBy)
            Else
                FillOK = Fill_Access(sFilter, sOrderBy)
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return FillOK
    End Function

    Private Function Fill_MySQL(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_LohnGrpList.Fill " & sFilter
        Dim FillOK As Boolean = False

        Try
            ' Reset before querying so that a failed or thrown fill leaves an empty list and OK
            ' False rather than stale rows.
            OK = False
            Items.Clear()

            Dim sSQL As String = "SELECT `LohnHptGrp`, `LohnGrp`, `EK1`, `Aufschlag1`, `EK2`, `Aufschlag2`, `EKLohnProStd`, `AufschlagLohnProStd`, `VKLohnProStd`, `LohnProStd`, `PosZusText`, `Bez`, `LohnGrpVK`, `Kostenstelle`  FROM LohnGrp "
            ' An empty filter or sort leaves out the clause; for example sFilter "LohnHptGrp = 2"
            ' and sOrderBy "LohnGrp" give "... FROM LohnGrp  WHERE LohnHptGrp = 2 ORDER BY
            ' LohnGrp".
            If c_len(sFilter) Then sSQL += " WHERE " & sFilter
            If Len(sOrderBy) Then sSQL += " ORDER BY " & sOrderBy

            FillOK = Fill_MySQL_U(SQL:=sSQL)
            OK = FillOK

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return FillOK
    End Function

    ''' <summary>
    ''' Accepts any SQL, but each result row must carry all fourteen named columns; a missing column
    ''' throws inside the loop, so rows added before it stay in Items while the result is False.
    ''' </summary>
    Public Function Fill_MySQL_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_LohnGrpList.Fill_U "
        Dim FillOK As Boolean = False

        Try
            Dim oTable As New DataTable
            Dim connMySQL = dbBlgEinst.getConnMySQL()

            ' With no connection the method returns False without any message.
            If Not IsNothing(connMySQL) Then
                If DT_FromSQL_MySQL(connMySQL, oTable, SQL, "LohnGrp") Then
                    For Each oRow As Object In oTable.Rows
                        Dim Item As New Tab_LohnGrp

                        Item.LohnHptGrp = c_int(oRow("LohnHptGrp"))
                        Item.LohnGrp = c_int(oRow("LohnGrp"))
                        Item.EK1 = c_dbl(oRow("EK1"))
                        Item.Aufschlag1 = c_dbl(oRow("Aufschlag1"))
                        Item.EK2 = c_dbl(oRow("EK2"))
                        Item.Aufschlag2 = c_dbl(oRow("Aufschlag2"))
                        Item.EKLohnProStd = c_dbl(oRow("EKLohnProStd"))
                        Item.AufschlagLohnProStd = c_dbl(oRow("AufschlagLohnProStd"))
                        Item.VKLohnProStd = c_dbl(oRow("VKLohnProStd"))
                        Item.LohnProStd = c_dbl(oRow("LohnProStd"))
                        Item.PosZusText = c_str(oRow("PosZusText"))
                        Item.Bez = c_str(oRow("Bez"))
                        Item.LohnGrpVK = c_int(oRow("LohnGrpVK"))
                        Item.Kostenstelle = c_str(oRow("Kostenstelle"))

                        Items.Add(Item)
                    Next
                    ' Set True once the query succeeds, even when it returns no rows, so True with
                    ' an empty Items is possible.
                    FillOK = True
                End If
            End If

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return FillOK
    End Function

    Private Function Fill_Access(ByVal sFilter As String, Optional ByVal sOrderBy As String = "") As Boolean
        Dim sFunc As String = "Function Tab_LohnGrpList.Fill_Access " & sFilter
        Dim FillOK As Boolean = False

        Try
            OK = False
            Items.Clear()

            ' Same column list as the MySQL query but with bracket quoting, so a caller's filter
            ' text must use the quoting of the active backend.
            Dim sSQL As String = "SELECT [LohnHptGrp], [LohnGrp], [EK1], [Aufschlag1], [EK2], [Aufschlag2], [EKLohnProStd], [AufschlagLohnProStd], [VKLohnProStd], [LohnProStd], [PosZusText], [Bez], [LohnGrpVK], [Kostenstelle]  FROM LohnGrp "
            If c_len(sFilter) Then sSQL += " WHERE " & sFilter
            If Len(sOrderBy) Then sSQL += " ORDER BY " & sOrderBy

            FillOK = Fill_Access_U(SQL:=sSQL)
            OK = FillOK

        Catch ex As Exception
            Call msgError(ex, "")
        End Try

        Return FillOK
    End Function

    ''' <summary>
    ''' Access counterpart of Fill_MySQL_U with the same column mapping, the same append-only
    ''' behaviour and the same outcomes on a missing connection, a missing column or an empty
    ''' result.
    ''' </summary>
    Public Function Fill_Access_U(ByVal SQL As String) As Boolean
        Dim sFunc As String = "Function Tab_LohnGrpList.Fill_Access_U "
        Dim FillOK As Boolean = False

        Try
            Dim oTable As New DataTable
            Dim connOleDB = dbBlgEinst.getConnOleDB()

            ' A Nothing OleDb connection returns False silently, as on the MySQL side.
            If Not IsNothing(connOleDB) Then
                If DT_FromSQL_Access(connOleDB, oTable, SQL, "LohnGrp") Then
                    For Each oRow As Object In oTable.Rows
                        Dim Item As New Tab_LohnGrp

                        Item.LohnHptGrp = c_int(oRow("LohnHptGrp"))
                        Item.LohnGrp = c_int(oRow("LohnGrp"))
                        Item.EK1 = c_dbl(oRow("EK1"))
                        Item.Aufschlag1 = c_dbl(oRow("Aufschlag1"))
                        Item.EK2 = c_dbl(oRow("EK2"))
                        Item.Aufschlag2 = c_dbl(oRow("Aufschlag2"))
                        Item.EKLohnProStd = c_dbl(oRow("EKLohnProStd"))
                        Item.AufschlagLohnProStd = c_dbl(oRow("AufschlagLohnProStd"))
                        Item.VKLohnProStd = c_dbl(oRow("VKLohnProStd"))
                        Item.LohnProStd = c_dbl(oRow("LohnProStd"))
                        Item.PosZusText = c_str(oRow("PosZusText"))
                        Item.Bez = c_str(oRow("Bez"))
                        Item.LohnGrpVK = c_int(oRow("LohnGrpVK"))
                        Item.Kostenstelle = c_str(oRow("Kostenstelle"))

                        Items.Add(Item)
                    Next
                    FillOK = True
                End If
            End If

        Catch ex As Exception
            ' Any failure, including a partial row loop, ends here with FillOK still False.
            Call msgError(ex, "")
        End Try

        Return FillOK
    End Function

End Class
