Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports MySql.Data.MySqlClient

Public Class Mob_AuftragPos_Base

    ''' <summary>
    ''' False until a fill completes. FillFromDataRow and the derived FillFromJObj reset it to False
    ''' before reading.
    ''' </summary>
    Public Property FillOK As Boolean = False

    ''' <summary>
    ''' FillFromDataRow does not touch this property, so on the DataRow and DataSet paths it keeps
    ''' its default of 0.
    ''' </summary>
    Public Property PosiD As Int32 = 0

    Public Property PosGUID As String = ""
    Public Property AuftragNr As String = ""
    Public Property TitelID As String = ""
    Public Property TitelGUID As String = ""

    Public Property PosIDFirma As Int32 = 0
    Public Property PosNrInt As Int32 = 0
    Public Property PosNr As String = ""
    Public Property PosArt As String = ""
    Public Property IdentNr As String = ""
    Public Property Kurztext As String = ""
    Public Property Langtext As String = ""
    Public Property VPE As Double = 0
    Public Property pME As String = ""
    Public Property Menge As Double = 0
    Public Property EK As Double = 0
    Public Property Aufschlag As Double = 0
    Public Property VK As Double = 0
    Public Property KzGesperrt As Boolean = False
    Public Property FormelID As Int32 = 0
    Public Property a As Double = 0
    Public Property b As Double = 0
    Public Property c As Double = 0
    Public Property d As Double = 0
    Public Property Zeile As String = ""
    Public Property WerkzeugNr As String = ""

    Public Property PosZusWerte As String = ""
    Public Property PosStatusAbarbeitung As String = ""

    Public Sub New()

        Try

        Catch ex As Exception

        End Try

    End Sub

    Public Sub New(ByRef row As DataRow)

        Dim METHODE As String = "Sub Mob_AuftragPos.new "

        Try

            FillFromDataRow(row)

        Catch ex As Exception
            msgError(ex)
        End Try

    End Sub

    Public Sub New(ByRef ds As DataSet)

        Dim METHODE As String = "Sub Mob_AuftragPos.new "

        Try

            FillFromDataSet(ds)

        Catch ex As Exception
            msgError(ex)
        End Try

    End Sub

    Public Function FillFromDataSet(ByRef ds As DataSet) As Boolean

        Dim METHODE As String = "Function Mob_AuftragPos.FillFromDataSet "

        Try

            Dim tbl As DataTable = ds.Tables("AuftragPos")
            ' Each row overwrites every property that FillFromDataRow reads, so with several rows
            ' the object ends up holding the last row and FillOK reflects only that row. For a
            ' table of three rows, the values of row 3 remain. An empty table leaves all defaults
            ' and FillOK unchanged. If the DataSet has no AuftragPos table, tbl is Nothing and the
            ' loop throws; the catch reports it and returns the current FillOK.
            For Each row As DataRow In tbl.Rows
                Me.FillOK = Me.FillFromDataRow(row)
            Next

        Catch ex As Exception
            msgError(ex)
        End Try

        Return Me.FillOK

    End Function

    Public Function FillFromDataRow(ByRef row As DataRow) As Boolean

        Dim METHODE As String = "Function Mob_AuftragPos.FillFromDataRow "
        ' Reset first, so a failure in any column read leaves False. Properties assigned before
        ' the failure keep their new values, and later ones keep their previous values.
        Me.FillOK = False
        Try
            With Me
                .PosGUID = col_Str(row, "PosGUID")
                .AuftragNr = col_Str(row, "AuftragNr")
                .TitelID = col_Str(row, "TitelID")
                .TitelGUID = col_Str(row, "TitelGUID")
                .PosIDFirma = col_int(row, "PosIDFirma")
                .PosNrInt = col_int(row, "PosNrInt")
                .PosNr = col_Str(row, "PosNr")
                .PosArt = col_Str(row, "PosArt")
                .IdentNr = col_Str(row, "IdentNr")
                .Kurztext = col_Str(row, "Kurztext")
                .Langtext = col_Str(row, "Langtext")
                .VPE = col_dbl(row, "VPE")
                ' The column name ME differs from the property name pME, matching the name
                ' Mob_AuftragPosDT writes.
                .pME = col_Str(row, "ME")
                .Menge = col_dbl(row, "Menge")
                .EK = col_dbl(row, "EK")
                .Aufschlag = col_dbl(row, "Aufschlag")
                .VK = col_dbl(row, "VK")
                .KzGesperrt = col_bool(row, "KzGesperrt")
                .FormelID = col_int(row, "FormelID")
                .a = col_dbl(row, "a")
                .b = col_dbl(row, "b")
                .c = col_dbl(row, "c")
                .d = col_dbl(row, "d")

                .Zeile = col_Str(row, "Zeile")
                .WerkzeugNr = col_Str(row, "WerkzeugNr")
                .PosZusWerte = col_Str(row, "PosZusWerte")
                .PosStatusAbarbeitung = col_Str(row, "PosStatusAbarbeitung")

                Me.FillOK = True

            End With

        Catch ex As Exception
            msgError(ex)
        End Try

        Return Me.FillOK

    End Function

End Class
