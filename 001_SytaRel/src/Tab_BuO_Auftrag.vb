' Recomputes and stores cost and sales totals for an order record of type BuO_Auftrag, and sets
' the send status of a row in a named table. Sum drives the totals: Sum_Lohn, Sum_VK and Sum_EK
' each open their own connection, run one aggregate query filtered by the object's Nr and write
' the results into the passed object. Sum then combines the cost parts into BelegEK and
' KostenGesamt and calls Update. Each step catches and reports its own errors through msgError, so
' a failed query leaves the earlier values in place and the chain continues.
Option Compare Text

Imports MySql.Data
Imports MySql.Data.MySqlClient

Public Class Tab_BuO_Auftrag
    Inherits Tab_BuO_Auftrag_Base

    ''' <summary>
    ''' Both constructors set this to BuO_Auftrag, the same value SetStatus_Gesendet compares
    ''' against to choose the Mobilstatus column.
    ''' </summary>
    Public Property Belegart As String

    Public Sub New()
        Me.Belegart = "BuO_Auftrag"
    End Sub

    Public Sub New(_Nr As Integer)
        MyBase.New(_Nr)
        ' The number is passed to the base constructor first, and Belegart is set only after the
        ' base has run.
        Me.Belegart = "BuO_Auftrag"
    End Sub

    ''' <summary>
    ''' Writes Status to the row Nr in the table named by Belegart. It returns True on success, or
    ''' False after reporting the error, as an untyped Object holding a Boolean.
    ''' </summary>
    Public Shared Function SetStatus_Gesendet(Nr As Long, Belegart As String, Status As String)
        Try

        Using myConn As MySqlConnection = GetNewConnByTable(Belegart)
            Dim sSQL As String = ""
            ' A table name cannot be a command parameter, so it is wrapped in backticks with any
            ' embedded backticks doubled; for example, a`b becomes `a``b`.
            Dim sTabelle As String = "`" & Replace(Belegart, "`", "``") & "`"
            ' Option Compare Text makes this test ignore case, so buo_auftrag also updates
            ' Mobilstatus, while every other table has its Status column updated.
            If Belegart <> "BuO_Auftrag" Then
                    sSQL = "UPDATE " & sTabelle & " Set Status = @Status WHERE Nr = @Nr "
            Else
                    sSQL = "UPDATE " & sTabelle & " Set Mobilstatus = @Status WHERE Nr = @Nr "
            End If

            Using myCmd As New MySqlCommand(sSQL, myConn)
                myCmd.Parameters.AddWithValue("@Status", Status)
                myCmd.Parameters.AddWithValue("@Nr", Nr)
                Try
                    myConn.Open()
                    ' No affected-row count is checked, so a Nr that matches no row still returns
                    ' True.
                    myCmd.ExecuteScalar()
                    myConn.Close()
                    Return True
                Catch myEx As Exception
                    If myConn.State <> ConnectionState.Closed Then myConn.Close()
                    msgError(myEx, "")
                        Return False
                End Try
            End Using
        End Using

        Catch ex As Exception
            msgError(ex, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sums hours and wage cost from Arbeitsbericht for this order's number and writes them to
    ''' BelegStunden and BelegEKLohn.
    ''' </summary>
    Public Shared Sub Sum_Lohn(buo_auftrag As Tab_BuO_Auftrag)
        Try
            Dim BelegStunden As Double = 0.0
            Dim BelegEKLohn As Double = 0.0
            Dim myConn As MySqlConnection = GetNewConnection(cEinst.MySQL_DB_Auftrag)
            Dim dt As New DataTable

            Using myConn
                ' The inner query keeps Stunden as NurStunden only where the wage type's KzStd
                ' flag is set, otherwise 0. Grouping by Belegart and BelegNr and keeping only the
                ' Buo_Auftrag group yields at most one row. For example, reports of 3 h with KzStd
                ' and 2 h without give BelegStunden 3.
                Dim sql As String = "Select Belegart, BelegNr, Sum(NurStunden) As BelegStunden, Sum(DMGesamt) As BelegEKLohn FROM  " &
                             "(Select DISTINCTROW Arbeitsbericht.*, Arbeitsbericht.LohnProStd As Lohn, If(KzProduktiv,Stunden,0) As ProduktivStunden, If(KzStd,Stunden,0) As NurStunden, " &
                             "If(KzStd,LohnProStdGes,0) As NurLohnProStdGes, Lohnarten.KzStd, Lohnarten.Bez As LohnartBez, Projekt.Bez, Projekt.Suchwort  " &
                             "FROM (Arbeitsbericht LEFT JOIN Lohnarten On Arbeitsbericht.LohnartNr = Lohnarten.LohnartNr) LEFT JOIN Projekt On Arbeitsbericht.ProjektID = Projekt.ProjektID  " &
                             "WHERE BelegNr = @BelegNr ORDER BY Arbeitsbericht.Datum, Arbeitsbericht.vonZeit, Arbeitsbericht.ID) As Arbeitsbericht  " &
                             "GROUP BY Belegart, Belegnr Having (Belegart = 'Buo_Auftrag') "

                Using cmd As New MySqlCommand(sql, myConn)
                    cmd.Parameters.AddWithValue("@BelegNr", buo_auftrag.Nr)
                    Try
                        myConn.Open()
                        Dim da As New MySqlDataAdapter(cmd)
                        Dim cb As New MySqlCommandBuilder(da)
                        da.Fill(dt)
                        da.Dispose()
                        myConn.Close()
                    Catch myEx As Exception
                        If myConn.State <> ConnectionState.Closed Then myConn.Close()
                        msgError(myEx, "")
                    End Try
                End Using
            End Using

            ' If no row matches, the loop does not run and both properties keep their previous
            ' values. A NULL sum stores 0, because the locals start at 0.
            For Each dr As DataRow In dt.Rows
                    If IsDBNull(dr("BelegStunden")) = False Then
                        Double.TryParse(dr("BelegStunden").ToString, BelegStunden)
                    End If
                    If IsDBNull(dr("BelegEKLohn")) = False Then
                        Double.TryParse(dr("BelegEKLohn").ToString, BelegEKLohn)
                    End If
                    buo_auftrag.BelegStunden = BelegStunden
                    buo_auftrag.BelegEKLohn = BelegEKLohn
                Next

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the sum of PosVK over all BuO_AuftragPos rows of this order to BelegVK; the other
    ''' summed columns are not copied.
    ''' </summary>
    Public Shared Sub Sum_VK(buo_auftrag As Tab_BuO_Auftrag)
        Try
            Dim myConn As MySqlConnection = GetNewConnection(cEinst.MySQL_DB_Auftrag)
            Dim dt As New DataTable

            Using myConn
                Dim sql As String = "SELECT BuO_AuftragPos.Nr, Sum(BuO_AuftragPos.PosEKMat) AS PosEKMat, Sum(BuO_AuftragPos.PosEKFremd) AS PosEKFremd, Sum(BuO_AuftragPos.PosEKLohn) AS PosEKLohn, " &
                             "Sum(BuO_AuftragPos.PosEK) AS PosEK, Sum(BuO_AuftragPos.PosVK) AS PosVK  " &
                             "FROM BuO_AuftragPos WHERE BuO_AuftragPos.Nr = @BelegNr GROUP BY BuO_AuftragPos.Nr "

                Using cmd As New MySqlCommand(sql, myConn)
                    cmd.Parameters.AddWithValue("@BelegNr", buo_auftrag.Nr)
                    Try
                        myConn.Open()
                        Dim da As New MySqlDataAdapter(cmd)
                        Dim cb As New MySqlCommandBuilder(da)
                        da.Fill(dt)
                        da.Dispose()
                        myConn.Close()
                    Catch myEx As Exception
                        If myConn.State <> ConnectionState.Closed Then myConn.Close()
                        msgError(myEx, "")
                    End Try
                End Using
            End Using

            Dim BelegVK As Double
            ' The same rule as in Sum_Lohn applies here: no row leaves BelegVK unchanged, and a
            ' NULL sum stores 0.
            For Each dr As DataRow In dt.Rows
                If IsDBNull(dr("PosVK")) = False Then
                    Double.TryParse(dr("PosVK").ToString, BelegVK)
                End If
                buo_auftrag.BelegVK = BelegVK
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Splits the material position costs of this order into BelegEKMat and BelegEKFremd.
    ''' </summary>
    Public Shared Sub Sum_EK(buo_auftrag As Tab_BuO_Auftrag)
        Try

            Dim myConn As MySqlConnection = GetNewConnection(cEinst.MySQL_DB_Auftrag)
            Dim dt As New DataTable

            Using myConn
                ' Rows with Posart Normal or NULL count as material, rows with Fremd count as
                ' external, and any other Posart is in neither sum. For example, Normal 100, NULL
                ' 20, Fremd 50 and another type 30 give PosEK_Mat 120 and PosEKFremd 50.
                Dim sql As String = "SELECT BuO_AuftragPosMat.Nr, Sum(If(posart='Normal' Or Posart Is Null,PosEKmat,0)) AS PosEK_Mat, Sum(If(posart='Fremd',PosEKmat,0)) AS PosEKFremd  " &
                             "FROM BuO_AuftragPosMat WHERE BuO_AuftragPosMat.Nr = @BelegNr GROUP BY BuO_AuftragPosMat.Nr"

                Using cmd As New MySqlCommand(sql, myConn)
                    cmd.Parameters.AddWithValue("@BelegNr", buo_auftrag.Nr)
                    Try
                        myConn.Open()
                        Dim da As New MySqlDataAdapter(cmd)
                        Dim cb As New MySqlCommandBuilder(da)
                        da.Fill(dt)
                        da.Dispose()
                        myConn.Close()
                    Catch myEx As Exception
                        If myConn.State <> ConnectionState.Closed Then myConn.Close()
                        msgError(myEx, "")
                    End Try
                End Using
            End Using

            Dim BelegEKFremd As Double
            Dim BelegEKMat As Double
            For Each dr As DataRow In dt.Rows
                If IsDBNull(dr("PosEKFremd")) = False Then
                    Double.TryParse(dr("PosEKFremd").ToString, BelegEKFremd)
                End If
                If IsDBNull(dr("PosEK_Mat")) = False Then
                    Double.TryParse(dr("PosEK_Mat").ToString, BelegEKMat)
                End If
                buo_auftrag.BelegEKFremd = BelegEKFremd
                buo_auftrag.BelegEKMat = BelegEKMat
            Next

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the three sums and then derives the totals from them. The combination must come after
    ''' all three because it reads the properties they set. The function returns nothing.
    ''' </summary>
    Public Shared Function Sum(buo_auftrag As Tab_BuO_Auftrag)
        Try
            Sum_Lohn(buo_auftrag)
            Sum_VK(buo_auftrag)
            Sum_EK(buo_auftrag)

            ' Each part is passed through runden with 2 before adding, so BelegEK is built from
            ' the processed parts rather than the raw sums. KostenGesamt receives the same value.
            buo_auftrag.BelegEK = runden(buo_auftrag.BelegEKLohn, 2) + runden(buo_auftrag.BelegEKMat, 2) + runden(buo_auftrag.BelegEKFremd, 2)
            buo_auftrag.KostenGesamt = buo_auftrag.BelegEK
            ' Update runs even when a sum step failed, because those steps report their errors
            ' without throwing.
            buo_auftrag.Update()

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function

End Class
