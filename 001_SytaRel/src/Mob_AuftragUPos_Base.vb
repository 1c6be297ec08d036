' Holds the fields of one order sub-position and fills them from a DataRow, or from the
' AuftragUPos table of a DataSet, using the col_* helpers to read each column by name. FillOK is
' the shared success flag: FillFromDataRow resets it and sets it only after every column is read,
' and FillFromDataSet returns whatever the last row left in it. The constructors that take a row
' or data set call these fill methods and log on failure rather than throw, so callers check
' FillOK afterwards.
Imports SytaRel.modDB

Public Class Mob_AuftragUPos_Base
#Region "Properties"

    ''' <summary>
    ''' Set by the fill methods. It stays False until a fill completes and also serves as the return
    ''' value of FillFromDataSet.
    ''' </summary>
    Public Property FillOK As Boolean = False
    Public Property PosID As Integer = 0
    Public Property ParentGUID As String = ""
    Public Property PosGUID As String = ""
    Public Property TitelID As String = ""

    Public Property AuftragNr As String = ""
    Public Property KzGesperrt As Boolean = False
    Public Property PosIDFirma As Integer = 0
    Public Property PosNrInt As Integer = 0
    Public Property PosNr As String = ""
    Public Property PosArt As String = ""
    Public Property IdentNr As String = ""
    Public Property Kurztext As String = ""
    Public Property Langtext As String = ""
    Public Property VPE As Double = 0
    ''' <summary>
    ''' Mapped to the column and JSON key ME, not pME.
    ''' </summary>
    Public Property pME As String = ""

    Public Property Menge As Double = 0

    Public Property EK As Double = 0
    Public Property Aufschlag As Double = 0
    Public Property VK As Double = 0
    Public Property FormelID As Integer = 0
    Public Property a As Double = 0
    Public Property b As Double = 0
    Public Property c As Double = 0
    Public Property d As Double = 0
    Public Property Zeile As String = ""
    Public Property WerkzeugNr As String = ""
    Public Property PosZusWerte As String = ""
    Public Property PosStatusAbarbeitung As String = ""


#End Region

    Public Sub New()
        Try

        Catch ex As Exception

        End Try

    End Sub


    Public Sub New(ByRef row As DataRow)
        Dim sFunktion As String = "Sub Mob_AuftragUPos.new "
        Try
            FillFromDataRow(row)
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", sFunktion, "", 1, ex.Message, ex.StackTrace)
        End Try

    End Sub

    Public Sub New(ByRef ds As DataSet)
        Dim sFunktion As String = "Sub Mob_AuftragUPos.new "
        Try
            FillFromDataSet(ds)
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", sFunktion, "", 1, ex.Message, ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Each row overwrites all fields, so with several rows the object holds the last row's values
    ''' and FillOK reflects only that row. With no rows the loop is skipped and FillOK keeps its
    ''' earlier value.
    ''' </summary>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim sFunktion As String = "Function Mob_AuftragUPos.FillFromDataSet "
        Try

            ' A missing table gives Nothing here, and the For Each then throws. The exception is
            ' logged below and FillOK is left unchanged.
            Dim dt As DataTable = ds.Tables("AuftragUPos")

            For Each row As DataRow In dt.Rows
                FillOK = FillFromDataRow(row)
            Next

        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", sFunktion, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return FillOK
    End Function

    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean

        Dim sFunktion As String = "Function Mob_AuftragUPos.FillFromDataRow "
        ' Cleared first so a row that fails part-way is reported as False. Fields read before the
        ' failure keep their new values.
        FillOK = False

        Try

            PosID = col_int(row, "PosID")
            ParentGUID = col_Str(row, "ParentGUID")
            PosGUID = col_Str(row, "PosGUID")
            TitelID = col_Str(row, "TitelID")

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
            Aufschlag = col_dbl(row, "Aufschlag")
            VK = col_dbl(row, "VK")
            FormelID = col_int(row, "FormelID")
            a = col_dbl(row, "a")
            b = col_dbl(row, "b")
            c = col_dbl(row, "c")
            d = col_dbl(row, "d")
            Zeile = col_Str(row, "Zeile")
            WerkzeugNr = col_Str(row, "WerkzeugNr")
            PosZusWerte = col_Str(row, "PosZusWerte")
            PosStatusAbarbeitung = col_Str(row, "PosStatusAbarbeitung")

            FillOK = True

        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", sFunktion, "", 1, ex.Message, ex.StackTrace)

        End Try

        Return FillOK
    End Function

End Class
