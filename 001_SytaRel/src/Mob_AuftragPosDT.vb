' Builds an in-memory DataTable named AuftragPos whose columns mirror the properties of
' Mob_AuftragPos, then appends positions to it one row at a time. The constructor creates the
' table and records success in OK, and AddRow copies a position's properties into a new row. The
' table name and column names match those read by Mob_AuftragPos_Base.FillFromDataSet and
' FillFromDataRow, so a DataSet holding this table can be read back into position objects. PosiD
' is the exception, because it has no column here.
Imports System.Data
Imports System.Data.SqlClient

Public Class Mob_AuftragPosDT

    ''' <summary>
    ''' True only when the constructor's Create_DataTable call completed. Check it before calling
    ''' AddRow, because a failed build leaves dt as Nothing or with only some of its columns.
    ''' </summary>
    Public Property OK As Boolean = False
    Public Property dt As DataTable

    Public Sub New()

        Me.OK = False
        ' Exceptions here are dropped without a message. Create_DataTable reports its own errors
        ' and returns False, and that value lands in OK.
        Try

            Me.OK = Me.Create_DataTable()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Replaces dt with a new, empty table on every call, so calling it again after rows were added
    ''' discards them all. Column order and types here must stay in step with AddRow and with the
    ''' base class readers.
    ''' </summary>
    Public Function Create_DataTable() As Boolean

        Dim METHODE As String = "Function MobAuftragPosDT.Create "
        Dim mRet As Boolean = False

        Try

            Me.dt = New DataTable("AuftragPos")
            Me.dt.Columns.Add("PosGUID", Type.GetType("System.String"))
            Me.dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            Me.dt.Columns.Add("TitelID", Type.GetType("System.String"))
            Me.dt.Columns.Add("TitelGUID", Type.GetType("System.String"))
            Me.dt.Columns.Add("PosIDFirma", Type.GetType("System.Int32"))
            Me.dt.Columns.Add("PosNrInt", Type.GetType("System.Int32"))
            Me.dt.Columns.Add("PosNr", Type.GetType("System.String"))
            Me.dt.Columns.Add("PosArt", Type.GetType("System.String"))
            Me.dt.Columns.Add("IdentNr", Type.GetType("System.String"))
            Me.dt.Columns.Add("Kurztext", Type.GetType("System.String"))
            Me.dt.Columns.Add("Langtext", Type.GetType("System.String"))
            Me.dt.Columns.Add("VPE", Type.GetType("System.Double"))
            Me.dt.Columns.Add("ME", Type.GetType("System.String"))
            Me.dt.Columns.Add("Menge", Type.GetType("System.Double"))
            Me.dt.Columns.Add("EK", Type.GetType("System.Double"))
            Me.dt.Columns.Add("Aufschlag", Type.GetType("System.Double"))
            Me.dt.Columns.Add("VK", Type.GetType("System.Double"))
            Me.dt.Columns.Add("KzGesperrt", Type.GetType("System.Boolean"))
            Me.dt.Columns.Add("FormelID", Type.GetType("System.Int32"))
            Me.dt.Columns.Add("a", Type.GetType("System.Double"))
            Me.dt.Columns.Add("b", Type.GetType("System.Double"))
            Me.dt.Columns.Add("c", Type.GetType("System.Double"))
            Me.dt.Columns.Add("d", Type.GetType("System.Double"))

            Me.dt.Columns.Add("Zeile", Type.GetType("System.String"))
            Me.dt.Columns.Add("WerkzeugNr", Type.GetType("System.String"))
            Me.dt.Columns.Add("PosZusWerte", Type.GetType("System.String"))
            Me.dt.Columns.Add("PosStatusAbarbeitung", Type.GetType("System.String"))

            mRet = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return mRet

    End Function

    ''' <summary>
    ''' The row joins dt only at the Rows.Add step, after every column has been set, so an exception
    ''' while filling it leaves the table unchanged and returns False. If dt is Nothing because the
    ''' build failed, the call fails at NewRow and likewise returns False.
    ''' </summary>
    Public Function AddRow(ByVal mobAuftragPos As Mob_AuftragPos) As Boolean

        Dim METHODE As String = "Function MobAuftragPosDT.Add "
        Dim mRet As Boolean = False

        Try

            Dim row As DataRow = Me.dt.NewRow
            row("PosGUID") = mobAuftragPos.PosGUID
            row("AuftragNr") = mobAuftragPos.AuftragNr
            row("TitelID") = mobAuftragPos.TitelID
            row("TitelGUID") = mobAuftragPos.TitelGUID
            row("PosIDFirma") = mobAuftragPos.PosIDFirma
            row("PosNrInt") = mobAuftragPos.PosNrInt
            row("PosNr") = mobAuftragPos.PosNr
            row("PosArt") = mobAuftragPos.PosArt
            row("IdentNr") = mobAuftragPos.IdentNr
            row("Kurztext") = mobAuftragPos.Kurztext
            row("Langtext") = mobAuftragPos.Langtext
            row("VPE") = mobAuftragPos.VPE
            ' The pME property goes into the column named ME, the same name FillFromDataRow reads
            ' back into pME.
            row("ME") = mobAuftragPos.pME
            row("Menge") = mobAuftragPos.Menge
            row("EK") = mobAuftragPos.EK
            row("Aufschlag") = mobAuftragPos.Aufschlag
            row("VK") = mobAuftragPos.VK
            row("KzGesperrt") = mobAuftragPos.KzGesperrt
            row("FormelID") = mobAuftragPos.FormelID
            row("a") = mobAuftragPos.a
            row("b") = mobAuftragPos.b
            row("c") = mobAuftragPos.c
            row("d") = mobAuftragPos.d

            row("Zeile") = mobAuftragPos.Zeile
            row("WerkzeugNr") = mobAuftragPos.WerkzeugNr
            row("PosZusWerte") = mobAuftragPos.PosZusWerte
            row("PosStatusAbarbeitung") = mobAuftragPos.PosStatusAbarbeitung

            ' Rows.Add applies the column types defined in Create_DataTable. A value that cannot
            ' be stored in its column raises here, and the catch turns it into a False result.
            Me.dt.Rows.Add(row)

            mRet = True

        Catch ex As Exception
            msgError(ex)
        End Try

        Return mRet

    End Function

End Class
