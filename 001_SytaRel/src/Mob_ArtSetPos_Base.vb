''' <summary>
''' Holds one item-set position read from a data row. FillOK tells whether the last fill ran through
''' every column.
''' </summary>
Public Class Mob_ArtSetPos_Base
    Public Property FillOK As Boolean = False
    'Feld: PosID --> Spaltenname in Datenquelle: PosID
    Public Property PosID As Int32 = 0
    'Feld: PosGUID --> Spaltenname in Datenquelle: PosGUID
    Public Property PosGUID As String = ""
    'Feld: SetNr --> Spaltenname in Datenquelle: SetNr
    Public Property SetNr As String = ""
    'Feld: PosNrInt --> Spaltenname in Datenquelle: PosNrInt
    Public Property PosNrInt As Int32 = 0
    'Feld: PosNr --> Spaltenname in Datenquelle: PosNr
    Public Property PosNr As String = ""
    'Feld: PosArt --> Spaltenname in Datenquelle: PosArt
    Public Property PosArt As String = ""
    'Feld: IdentNr --> Spaltenname in Datenquelle: IdentNr
    Public Property IdentNr As String = ""
    'Feld: Kurztext --> Spaltenname in Datenquelle: Kurztext
    Public Property Kurztext As String = ""
    'Feld: Langtext --> Spaltenname in Datenquelle: Langtext
    Public Property Langtext As String = ""
    'Feld: VPE --> Spaltenname in Datenquelle: VPE
    Public Property VPE As Double = 0
    'Feld: ME --> Spaltenname in Datenquelle: ME
    Public Property pME As String = ""
    'Feld: Menge --> Spaltenname in Datenquelle: Menge
    Public Property Menge As Double = 0
    'Feld: EK --> Spaltenname in Datenquelle: EK
    Public Property EK As Double = 0
    'Feld: Aufschlag --> Spaltenname in Datenquelle: Aufschlag
    Public Property Aufschlag As Double = 0
    'Feld: VK --> Spaltenname in Datenquelle: VK
    Public Property VK As Double = 0
    'Feld: FormelID --> Spaltenname in Datenquelle: FormelID
    Public Property FormelID As Int32 = 0
    'Feld: a --> Spaltenname in Datenquelle: a
    Public Property a As Double = 0
    'Feld: b --> Spaltenname in Datenquelle: b
    Public Property b As Double = 0
    'Feld: c --> Spaltenname in Datenquelle: c
    Public Property c As Double = 0
    'Feld: d --> Spaltenname in Datenquelle: d
    Public Property d As Double = 0
    'Feld: Zeile --> Spaltenname in Datenquelle: Zeile
    Public Property Zeile As String = ""

    ''' <summary>
    ''' Reads nothing, so every property keeps its default and FillOK stays False.
    ''' </summary>
    Public Sub New()
        Try

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Exceptions are logged, not rethrown, so a failed fill still yields an object; callers must
    ''' check FillOK.
    ''' </summary>
    Public Sub New(ByRef row As DataRow)
        Dim strFunctionName As String = "Sub Mob_ArtSetPos.new "
        Try
            Call FillFromDataRow(row)

        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try
    End Sub

    Public Sub New(ByRef ds As DataSet)
        Dim strFunctionName As String = "Sub Mob_ArtSetPos.new "
        Try
            Call FillFromDataSet(ds)


        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Each row of table "ArtSetPos" overwrites the same properties, so the object ends up with the
    ''' last row's values and FillOK reflects only that row. With no rows, FillOK keeps its previous
    ''' value. If the table is missing, dt is Nothing, the resulting exception is logged, and the
    ''' previous FillOK is returned.
    ''' </summary>
    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean
        Dim strFunctionName As String = "Function Mob_ArtSetPos.FillFromDataSet "
        Dim dt As DataTable
        Dim row As DataRow

        Try
            dt = ds.Tables("ArtSetPos")

            For Each row In dt.Rows
                FillOK = FillFromDataRow(row)

            Next row


        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return FillOK
    End Function

    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean
        Dim strFunctionName As String = "Function Mob_ArtSetPos.FillFromDataRow "
        ' Reset first so that a failure part-way returns False. Properties set before the failing
        ' column keep their new values, while the rest keep the old ones.
        FillOK = False
        Try

            PosID = col_int(row, "PosID")
            PosGUID = col_Str(row, "PosGUID")
            SetNr = col_Str(row, "SetNr")
            PosNrInt = col_int(row, "PosNrInt")
            PosNr = col_Str(row, "PosNr")
            PosArt = col_Str(row, "PosArt")
            IdentNr = col_Str(row, "IdentNr")
            Kurztext = col_Str(row, "Kurztext")
            Langtext = col_Str(row, "Langtext")
            VPE = col_dbl(row, "VPE")
            ' The property name differs from the column: pME is filled from column "ME".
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

            FillOK = True


        Catch ex As Exception
            Call WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", strFunctionName, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return FillOK
    End Function


End Class
