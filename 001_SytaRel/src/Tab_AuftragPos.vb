' Manages order-position records on top of the inherited table class, with string comparisons in
' this file case-insensitive. It inserts a position, reads one back by title and position id or by
' GUID, and recalculates its sale price, markups and discount. Shared helpers look up a position's
' ids by GUID, on MySQL or Access as the shared connection reports, and work out the next position
' number for a title or parent. Another helper decides whether a position's title allows mobile
' editing. Tables are chosen by the Belegart prefix given to the constructor.
Option Compare Text

Public Class Tab_AuftragPos
    Inherits Tab_AuftragPos_Base

    Public Sub New(ByVal sBelegart As String)
        MyBase.New(sBelegart)
    End Sub
    Sub New(ByVal sBelegart As String, ByVal _PosiD As Integer)
        MyBase.New(sBelegart, _PosiD)
    End Sub
    ''' <summary>
    ''' Gives the position a GUID if it has none, saves it, then reads it back by that GUID to learn
    ''' the PosiD the database assigned. Returns that PosiD, or 0 if the read-back finds nothing or
    ''' any step throws.
    ''' </summary>
    Public Function Insert() As Integer
        Insert = 0
        Try
            If posGUID = "" Then posGUID = GUID_Create()

            MyBase.Insert()

            Me.Read_ByGUID(posGUID)
            If Not NoMatch Then
                Insert = PosiD
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Stores both ids on the instance first, so the filter is built from them, e.g. 5 and 12 give
    ''' "TitelID = 5 and PosiD = 12". Returns True when a row was found.
    ''' </summary>
    Public Function Read(_titelID As Integer, ByVal _PosiD As Integer) As Boolean
        Dim sFunc As String = "Function Tab_AuftragPos.Read " & _PosiD
        Dim sWhere As String = ""


        Try
            PosiD = _PosiD
            TiteliD = _titelID
            sWhere = "TitelID = " & TiteliD & " and PosiD = " & PosiD & ""
            ReadByFilter(sWhere, "")

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Read = Not NoMatch
    End Function

    Public Function Read_ByGUID(ByVal sPosGUIDs As String) As Boolean
        Dim sFunc As String = "Function Tab_AuftragPos.Read " & sPosGUIDs
        Dim sWhere As String = ""


        Try
            ' Doubles single quotes so the GUID stays one SQL string literal, e.g. ab'c becomes
            ' 'ab''c'.
            sWhere = "PosGUID = '" & Replace(sPosGUIDs, "'", "''") & "'"
            ReadByFilter(sWhere, "")

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Read_ByGUID = Not NoMatch
    End Function

    ''' <summary>
    ''' Recalculates dependent prices after a cost or sale part changes. Returns True only when
    ''' every step ran without an exception.
    ''' </summary>
    Public Function onUpdate_VKMat(ByVal dMwSt As Double, ByVal bUpdtKdnRabatt As Boolean) As Boolean
        Dim bRet As Boolean = False

        Try
            ' VK must be summed first, because the overall markup and the gross price below are
            ' derived from it.
            VK = VKLohn + VKMat + VKFremd + VKMasch
            AufschlagMat = r_Zuschlsatz(EKMat, VKMat, AufschlagMat)
            Aufschlag = r_Zuschlsatz(EK, VK, Aufschlag)
            VKinclMwSt = r_VK(VK, dMwSt)
            If bUpdtKdnRabatt Then KdnRabatt = r_Rabattsatz(VKListe2, VKMat)
            bRet = True

        Catch ex As Exception

        End Try
        onUpdate_VKMat = bRet
    End Function

    ''' <summary>
    ''' Builds a throwaway instance only to reach dbBeleg and pick the backend. Returns PosiD, or 0
    ''' when nothing matches, and passes the title id out through retTitelID.
    ''' </summary>
    Public Shared Function GetPosIDByGUID(ByVal Belegart As String, BelegNr As Long, ByVal posGUID As String, ByRef retTitelID As Long) As Integer
        Dim iRet As Integer = 0

        Try
            Dim instance As Tab_AuftragPos = New Tab_AuftragPos(Belegart)
            If instance.dbBeleg.IsMySQL Then
                iRet = instance.GetPosIDByGUID_MySQL(Belegart, BelegNr, posGUID, retTitelID)
            Else
                'nur falls wirklich access
                iRet = instance.GetPosIDByGUID_Access(Belegart, BelegNr, posGUID, retTitelID)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        GetPosIDByGUID = iRet
    End Function

    ''' <summary>
    ''' Joins the Belegart-prefixed titel and pos tables and filters on the document number and the
    ''' position GUID. Returns the first match's PosiD, or 0.
    ''' </summary>
    Private Function GetPosIDByGUID_Access(ByVal Belegart As String, BelegNr As Long, ByVal posGUID As String, ByRef retTitelID As Long) As Integer
        Dim iRet As Integer = 0

        Dim sDB As String
        Dim sSql As String
        Dim rst As DataTable
        Dim dba As OleDb.OleDbDataAdapter
        Dim dcb As OleDb.OleDbCommandBuilder
        Dim rowIndex As Long
        ' Reset first so callers see 0 when no row is found or the query fails.
        retTitelID = 0

        Try
            sDB = GetDBByTable(Belegart)
            Dim conn = dbBeleg.getConnOleDB()
            Using (conn)
                sSql = "Select " & Belegart & "titel.TiteliD, " & Belegart & "pos.PosiD, " &
                       Belegart & "titel.Nr, " &
                       Belegart & "pos.posGUID  From " & Belegart & "titel INNER Join " & Belegart & "pos On " & Belegart & "titel.TiteliD = " & Belegart & "pos.TiteliD  Where(((" & Belegart & "titel.Nr) = @Nr) And ((" & Belegart & "pos.posGUID) = @posGUID));"
                rst = New DataTable

                Using cmd As New OleDb.OleDbCommand(sSql, conn)
                    ' OleDb binds parameters by position, not by name, so these must be added in
                    ' the order they appear in the SQL.
                    cmd.Parameters.AddWithValue("@Nr", BelegNr)
                    cmd.Parameters.AddWithValue("@posGUID", posGUID)

                    Try
                        conn.Open()
                        dba = New OleDb.OleDbDataAdapter(cmd)
                        dcb = New OleDb.OleDbCommandBuilder(dba)
                        dba.Fill(rst)
                        dba.Dispose()
                        conn.Close()

                    Catch ex As Exception
                        ' Closes only if the connection is not already closed.
                        If conn.State <> 0 Then conn.Close()
                        msgError(ex, "")
                    End Try
                End Using 'Cmd

                If rst.Rows.Count = 0 Then
                    ' Leaves with iRet still 0 and retTitelID still 0.
                    Exit Function
                End If

                rowIndex = 0
                ' Only the first row is used.
                For Each row As DataRow In rst.Rows
                    iRet = c_int(row("PosiD").ToString)
                    retTitelID = c_lng(row("TitelID").ToString)
                    Exit For
                Next

            End Using  'Conn
        Catch ex As Exception
            msgError(ex, "")
        End Try

        GetPosIDByGUID_Access = iRet
    End Function

    ''' <summary>
    ''' Same query and result rules as the Access version, run through the MySQL client.
    ''' </summary>
    Private Function GetPosIDByGUID_MySQL(ByVal Belegart As String, BelegNr As Long, ByVal posGUID As String, ByRef retTitelID As Long) As Integer
        Dim iRet As Integer = 0

        Dim sDB As String
        Dim sSql As String
        Dim rst As DataTable
        Dim dba As MySql.Data.MySqlClient.MySqlDataAdapter
        Dim dcb As MySql.Data.MySqlClient.MySqlCommandBuilder
        Dim rowIndex As Long
        ' Reset first so callers see 0 when no row is found or the query fails.
        retTitelID = 0

        Try
            sDB = GetDBByTable(Belegart)
            Dim conn = dbBeleg.getConnMySQL()
            Using (conn)
                sSql = "Select " & Belegart & "titel.TiteliD, " & Belegart & "pos.PosiD, " &
                       Belegart & "titel.Nr, " &
                       Belegart & "pos.posGUID  From " & Belegart & "titel INNER Join " & Belegart & "pos On " & Belegart & "titel.TiteliD = " & Belegart & "pos.TiteliD  Where(((" & Belegart & "titel.Nr) = @Nr) And ((" & Belegart & "pos.posGUID) = @posGUID));"
                rst = New DataTable

                Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sSql, conn)
                    cmd.Parameters.AddWithValue("@Nr", BelegNr)
                    cmd.Parameters.AddWithValue("@posGUID", posGUID)

                    Try
                        conn.Open()
                        dba = New MySql.Data.MySqlClient.MySqlDataAdapter(cmd)
                        dcb = New MySql.Data.MySqlClient.MySqlCommandBuilder(dba)
                        dba.Fill(rst)
                        dba.Dispose()
                        conn.Close()

                    Catch ex As Exception
                        If conn.State <> 0 Then conn.Close()
                        msgError(ex, "")
                    End Try
                End Using 'Cmd

                If rst.Rows.Count = 0 Then
                    ' Leaves with iRet still 0 and retTitelID still 0.
                    Exit Function
                End If

                rowIndex = 0
                ' Only the first row is used.
                For Each row As DataRow In rst.Rows
                    iRet = c_int(row("PosiD").ToString)
                    retTitelID = c_lng(row("TitelID").ToString)
                    Exit For
                Next

            End Using  'Conn
        Catch ex As Exception
            msgError(ex, "")
        End Try

        GetPosIDByGUID_MySQL = iRet
    End Function


    ''' <summary>
    ''' Next integer position number among a title's top-level positions, those with ParentID 0 or
    ''' null. Reads with PosNrInt descending and adds 1 to the PosNrInt read, e.g. 7 gives 8.
    ''' Returns 1 when there are no rows and 0 on error.
    ''' </summary>
    Public Shared Function NeuePosNrInt(ByVal Belegart As String, ByVal TitelID As Integer) As Integer
        Dim iRet As Integer = 0

        Try
            Dim instance As Tab_AuftragPos = New Tab_AuftragPos(Belegart)
            Dim sWhere As String = "TitelID = " & TitelID & " And (ParentID = 0 Or ParentID Is Null)"

            instance.ReadByFilter(sWhere, "PosNrInt DESC")
            If instance.NoMatch Then
                iRet = 1
            Else
                iRet = instance.PosNrInt + 1
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        NeuePosNrInt = iRet
    End Function

    ''' <summary>
    ''' Same rule as NeuePosNrInt, but counts only children of ParentID, e.g. a highest child of 3
    ''' gives 4. Returns 1 when there are no children.
    ''' </summary>
    Public Shared Function NeueUPosNrInt(ByVal Belegart As String, ByVal ParentID As Integer) As Integer
        Dim iRet As Integer = 0

        Try
            Dim instance As Tab_AuftragPos = New Tab_AuftragPos(Belegart)
            Dim sWhere As String = "ParentID = " & ParentID

            instance.ReadByFilter(sWhere, "PosNrInt DESC")
            If instance.NoMatch Then
                iRet = 1
            Else
                iRet = instance.PosNrInt + 1
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try

        NeueUPosNrInt = iRet
    End Function
    ''' <summary>
    ''' Next formatted position number for a title's top-level positions, skipping Text and Summe
    ''' rows. The first row in PosNrInt descending order supplies the number passed to StrIncLen.
    ''' </summary>
    Public Shared Function NeuePosNr(ByVal Belegart As String, ByVal TitelID As Long, ByVal iLen As Integer, ByVal lStep As Long) As String
        Dim sRet As String = ""
        Dim sWhere As String

        Try
            ' Default used when no qualifying row exists.
            sRet = StrIncLen(0, iLen, lStep)
            sWhere = "TitelID = " & TitelID & " And (ParentID = 0 Or ParentID Is Null) and PosArt <> 'Text' and Posart <> 'Summe'"
            Dim lstPos As New Tab_AuftragPosList(Belegart, sWhere, "PosNrInt DESC")

            For Each pos In lstPos.Items
                If c_len(pos.PosNr) > 0 Then
                    sRet = StrIncLen(pos.PosNr, iLen, lStep)
                Else
                    ' A qualifying row with an empty PosNr yields this fixed value, whatever iLen
                    ' and lStep are.
                    sRet = "  1"
                End If
                Exit For
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try

        NeuePosNr = sRet
    End Function

    ''' <summary>
    ''' Child version of NeuePosNr, limited to rows under ParentID. Only Text rows are skipped here,
    ''' so Summe rows count.
    ''' </summary>
    Public Shared Function NeueUPosNr(ByVal Belegart As String, ByVal ParentID As Integer, ByVal iLen As Integer, ByVal lStep As Long) As String
        Dim sRet As String = ""
        Dim sWhere As String

        Try
            sRet = StrIncLen(0, iLen, lStep)
            sWhere = "ParentID = " & ParentID & " And  PosArt <> 'Text'"
            Dim lstPos As New Tab_AuftragPosList(Belegart, sWhere, "PosNrInt DESC")

            For Each pos In lstPos.Items
                If c_len(pos.PosNr) > 0 Then
                    sRet = StrIncLen(pos.PosNr, iLen, lStep)
                Else
                    sRet = "  1"
                End If
                Exit For
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try

        NeueUPosNr = sRet
    End Function

    ''' <summary>
    ''' Returns True at once when bAuftragIsProjekt is False. Otherwise reads the position by GUID
    ''' and returns the KzMobilEdit flag of its title within document BelegNr. Returns False if the
    ''' position yields TiteliD 0.
    ''' </summary>
    Public Shared Function IsTitelMobilEdit(ByVal Belegart As String, BelegNr As Long, ByVal sPosGUID As String, ByVal bAuftragIsProjekt As Boolean) As Boolean
        Dim bRet As Boolean = False

        Try
            If bAuftragIsProjekt Then
                Dim pos As Tab_AuftragPos = New Tab_AuftragPos(Belegart)
                pos.Read_ByGUID(sPosGUID)
                If pos.TiteliD <> 0 Then
                    Dim instance As Tab_AuftragTitel = New Tab_AuftragTitel(Belegart)

                    instance.ReadByFilter("Nr = " & BelegNr & " and TitelID = " & pos.TiteliD, "")
                    bRet = instance.KzMobilEdit
                Else
                End If
            Else
                bRet = True
            End If


        Catch ex As Exception
            msgError(ex, "")
        End Try
        IsTitelMobilEdit = bRet
    End Function

End Class
