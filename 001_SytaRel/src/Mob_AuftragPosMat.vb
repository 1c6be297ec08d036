' Maps one material position of an order between typed properties and two sources, a JSON object
' or a DataRow (directly or from a DataSet table named "AuftragPosMat"), and builds the same table
' shape back from objects. Every constructor first resets all fields to zero, empty or False and
' then delegates to a single Fill method. Failures are reported through msgError and leave FillOK
' False instead of propagating. Mob_AuftragPosMatDT creates a table whose name and columns match
' what the Fill methods read, so rows written with AddRow can be read back by placing that table
' in a DataSet and passing it to the DataSet constructor.
Imports Newtonsoft.Json.Linq

Public Class Mob_AuftragPosMat

    ''' <summary>
    ''' True only when the latest Fill call finished reading all fifteen fields; because
    ''' constructors swallow errors, this flag is the only sign that construction from a row,
    ''' DataSet or JSON object worked.
    ''' </summary>
    Public Property FillOK As Boolean
    Public Property PosID As Integer
    Public Property PosGUID As String
    Public Property AuftragNr As String
    Public Property KzGesperrt As Boolean
    Public Property PosIDFirma As Integer
    Public Property PosNrInt As Integer
    Public Property PosNr As String
    Public Property PosArt As String
    Public Property IdentNr As String
    Public Property Kurztext As String
    Public Property Langtext As String
    Public Property VPE As Double
    ''' <summary>
    ''' Stored under the key and column "ME" in JSON, DataRow and the built table, so any mapping
    ''' that touches this property must use "ME", not "pME".
    ''' </summary>
    Public Property pME As String 'ME
    Public Property Menge As Double
    Public Property EK As Double


    Sub New()
        FillOK = False
        PosID = 0
        PosGUID = ""
        AuftragNr = ""
        KzGesperrt = False
        PosIDFirma = 0
        PosNrInt = 0
        PosNr = ""
        PosArt = ""
        IdentNr = ""
        Kurztext = ""
        Langtext = ""
        VPE = 0
        pME = ""
        Menge = 0
        EK = 0

        Try
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Defaults come first so that a read failing partway leaves earlier fields with row values and
    ''' later fields at these defaults.
    ''' </summary>
    Sub New(ByRef row As DataRow)
        FillOK = False
        PosID = 0
        PosGUID = ""
        AuftragNr = ""
        KzGesperrt = False
        PosIDFirma = 0
        PosNrInt = 0
        PosNr = ""
        PosArt = ""
        IdentNr = ""
        Kurztext = ""
        Langtext = ""
        VPE = 0
        pME = ""
        Menge = 0
        EK = 0

        Dim sSub As String = "Sub Mob_AuftragPosMat.new "
        Try
            FillFromDataRow(row)

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' With no rows in the "AuftragPosMat" table the loop in FillFromDataSet never runs and FillOK
    ''' keeps the False set here.
    ''' </summary>
    Sub New(ByRef ds As DataSet)
        FillOK = False
        PosID = 0
        PosGUID = ""
        AuftragNr = ""
        KzGesperrt = False
        PosIDFirma = 0
        PosNrInt = 0
        PosNr = ""
        PosArt = ""
        IdentNr = ""
        Kurztext = ""
        Langtext = ""
        VPE = 0
        pME = ""
        Menge = 0
        EK = 0

        Dim sSub As String = "Sub Mob_AuftragPosMat.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    Sub New(ByRef jObj As JObject)
        FillOK = False
        PosID = 0
        PosGUID = ""
        AuftragNr = ""
        KzGesperrt = False
        PosIDFirma = 0
        PosNrInt = 0
        PosNr = ""
        PosArt = ""
        IdentNr = ""
        Kurztext = ""
        Langtext = ""
        VPE = 0
        pME = ""
        Menge = 0
        EK = 0


        Try
            FillFromJObj(jObj)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' FillOK is reset before the reads so a failure on any key leaves it False even after an
    ''' earlier success; values assigned before the failing key remain on the object.
    ''' </summary>
    Public Function FillFromJObj(ByRef jObj As JObject) As Boolean
        Dim sFunc As String = "Function Mob_Auftrag.FillFromJObj "
        FillOK = False

        Try
            PosID = jObj_getInt(jObj, "PosID")
            PosGUID = jObj_getStr(jObj, "PosGUID")
            AuftragNr = jObj_getStr(jObj, "AuftragNr")
            KzGesperrt = jObj_getBool(jObj, "KzGesperrt")
            PosIDFirma = jObj_getInt(jObj, "PosIDFirma")
            PosNrInt = jObj_getInt(jObj, "PosNrInt")
            PosNr = jObj_getStr(jObj, "PosNr")
            PosArt = jObj_getStr(jObj, "PosArt")
            IdentNr = jObj_getStr(jObj, "IdentNr")
            Kurztext = jObj_getStr(jObj, "Kurztext")
            Langtext = jObj_getStr(jObj, "Langtext")
            VPE = jObj_getdbl(jObj, "VPE")
            ' The JSON key is "ME" while the property is pME.
            pME = jObj_getStr(jObj, "ME")
            Menge = jObj_getdbl(jObj, "Menge")
            EK = jObj_getdbl(jObj, "EK")

            ' Reached only after all fifteen reads complete without an exception.
            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function
    ''' <summary>
    ''' All rows of the table are read into this one object in turn, so the properties end up
    ''' holding the last row and FillOK reports only that row: with two rows where the first fails
    ''' and the second succeeds, FillOK is True. An empty table leaves FillOK unchanged.
    ''' </summary>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim sFunc As String = "Function Mob_AuftragPosMat.FillFromDataSet "
        Dim dt As DataTable
        Dim row As DataRow

        Try
            ' An unknown table name yields Nothing here, so dt.Rows then throws and the error goes
            ' to msgError with FillOK unchanged.
            dt = ds.Tables("AuftragPosMat")

            For Each row In dt.Rows
                FillOK = FillFromDataRow(row)
            Next
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return FillOK
    End Function
    ''' <summary>
    ''' FillOK is not cleared at the start; the catch sets it False, so a failed read still reports
    ''' False.
    ''' </summary>
    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim sFunc As String = "Function Mob_AuftragPosMat.FillFromDataRow "


        Try
            PosID = col_int(row, "PosID")
            PosGUID = col_Str(row, "PosGUID")
            AuftragNr = col_Str(row, "AuftragNr")
            KzGesperrt = col_bool(row, "KzGesperrt")
            PosIDFirma = col_int(row, "PosIDFirma")
            PosNrInt = col_int(row, "PosNrInt")
            PosNr = col_Str(row, "PosNr")
            PosArt = col_Str(row, "PosArt")
            IdentNr = col_Str(row, "IdentNr")
            Kurztext = col_Str(row, "Kurztext")
            Langtext = col_Str(row, "Langtext")
            VPE = col_dbl(row, "VPE")
            pME = col_Str(row, "ME")
            Menge = col_dbl(row, "Menge")
            EK = col_dbl(row, "EK")

            FillOK = True
        Catch ex As Exception
            msgError(ex, "")
            FillOK = False
        End Try

        Return FillOK
    End Function

End Class
''' <summary>
''' Owns a DataTable created in the constructor; OK records whether creation succeeded, and if it
''' did not, dt stays Nothing and every AddRow call fails and returns False.
''' </summary>
Public Class Mob_AuftragPosMatDT
    Public Property OK As Boolean
    Public Property dt As DataTable
    Sub New()
        OK = False
        Try
            OK = Create_DataTable()
        Catch ex As Exception
        End Try
    End Sub
    Public Function Create_DataTable() As Boolean
        Dim sFunc As String = "Function MobAuftragPosMatDT.Create "
        Dim b As Boolean = False
        Dim row As DataRow

        Try

            ' The name "AuftragPosMat" must match the lookup in FillFromDataSet for a round trip
            ' through a DataSet to work.
            dt = New DataTable("AuftragPosMat")

            dt.Columns.Add("PosID", Type.GetType("System.Int32"))
            dt.Columns.Add("PosGUID", Type.GetType("System.String"))
            dt.Columns.Add("AuftragNr", Type.GetType("System.String"))
            ' Typed Boolean so KzGesperrt values from AddRow store without conversion and col_bool
            ' reads them back.
            dt.Columns.Add("KzGesperrt", Type.GetType("System.Boolean"))
            dt.Columns.Add("PosIDFirma", Type.GetType("System.Int32"))
            dt.Columns.Add("PosNrInt", Type.GetType("System.Int32"))
            dt.Columns.Add("PosNr", Type.GetType("System.String"))
            dt.Columns.Add("PosArt", Type.GetType("System.String"))
            dt.Columns.Add("IdentNr", Type.GetType("System.String"))
            dt.Columns.Add("Kurztext", Type.GetType("System.String"))
            dt.Columns.Add("Langtext", Type.GetType("System.String"))
            dt.Columns.Add("VPE", Type.GetType("System.Double"))
            ' Column name "ME" pairs with the pME property in both AddRow and FillFromDataRow.
            dt.Columns.Add("ME", Type.GetType("System.String"))
            dt.Columns.Add("Menge", Type.GetType("System.Double"))
            dt.Columns.Add("EK", Type.GetType("System.Double"))
            b = True
        Catch ex As Exception
            msgError(ex, "")
        End Try


        Return b
    End Function
    ''' <summary>
    ''' Builds a new row from the object's properties using the exact column names from
    ''' Create_DataTable and appends it to dt; if a name no longer matches or dt is Nothing, the
    ''' exception is reported, no row is added, and False is returned.
    ''' </summary>
    Public Function AddRow(ByVal mobAuftragPosMat As Mob_AuftragPosMat) As Boolean
        Dim sFunc As String = "Function MobAuftragPosMatDT.Add "
        Dim b As Boolean = False

        Dim dtr As DataRow

        Try

            dtr = dt.NewRow
            dtr("PosID") = mobAuftragPosMat.PosID
            dtr("PosGUID") = mobAuftragPosMat.PosGUID
            dtr("AuftragNr") = mobAuftragPosMat.AuftragNr
            dtr("KzGesperrt") = mobAuftragPosMat.KzGesperrt
            dtr("PosIDFirma") = mobAuftragPosMat.PosIDFirma
            dtr("PosNrInt") = mobAuftragPosMat.PosNrInt
            dtr("PosNr") = mobAuftragPosMat.PosNr
            dtr("PosArt") = mobAuftragPosMat.PosArt
            dtr("IdentNr") = mobAuftragPosMat.IdentNr
            dtr("Kurztext") = mobAuftragPosMat.Kurztext
            dtr("Langtext") = mobAuftragPosMat.Langtext
            dtr("VPE") = mobAuftragPosMat.VPE
            dtr("ME") = mobAuftragPosMat.pME
            dtr("Menge") = mobAuftragPosMat.Menge
            dtr("EK") = mobAuftragPosMat.EK

            dt.Rows.Add(dtr)
            b = True

        Catch ex As Exception
            msgError(ex, "")
        End Try


        Return b
    End Function

End Class
