''' <summary>
''' Mob_ArtSetPos only passes a DataSet or DataRow on to its base class constructors, while
''' Mob_ArtSetPosDT collects such objects in an in-memory table. Its constructor builds a 21-column
''' "ArtSetPos" DataTable, and each AddRow call copies one object's properties into a new row. Rows
''' can only be added once dt has been built, so callers should check OK first. If dt is missing or
''' lacks a column, AddRow hits an exception inside its own Try and returns False instead of
''' throwing.
''' </summary>
Public Class Mob_ArtSetPos
    Inherits Mob_ArtSetPos_Base

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Both overloads only hand their argument on, so all reading of the data happens in the base
    ''' class.
    ''' </summary>
    Public Sub New(ByRef ds As DataSet)
        MyBase.New(ds)
    End Sub

    Public Sub New(ByRef row As DataRow)
        MyBase.New(row)
    End Sub


End Class

Public Class Mob_ArtSetPosDT

    ''' <summary>
    ''' True only when Create_DataTable got through every column without an exception.
    ''' </summary>
    Public Property OK As Boolean = False   ' Flag, ob Datatable erzeugt wurde
    Public Property dt As DataTable

    Public Sub New()
        Try
            OK = Create_DataTable()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Assigns a fresh table on every call, so calling it again drops any rows already added
    ''' through AddRow.
    ''' </summary>
    Public Function Create_DataTable() As Boolean
        Dim fncN As String = "Function MobArtSetPosDT.Create "
        Dim RetVal As Boolean = False

        Try
            dt = New DataTable("ArtSetPos")

            ' These column names must match the keys used in AddRow exactly. IDs use Int32,
            ' quantities and prices use Double, and all other columns are strings.
            dt.Columns.Add("PosID", Type.GetType("System.Int32"))
            dt.Columns.Add("PosGUID", Type.GetType("System.String"))
            dt.Columns.Add("SetNr", Type.GetType("System.String"))
            dt.Columns.Add("PosNrInt", Type.GetType("System.Int32"))
            dt.Columns.Add("PosNr", Type.GetType("System.String"))
            dt.Columns.Add("PosArt", Type.GetType("System.String"))
            dt.Columns.Add("IdentNr", Type.GetType("System.String"))
            dt.Columns.Add("Kurztext", Type.GetType("System.String"))
            dt.Columns.Add("Langtext", Type.GetType("System.String"))
            dt.Columns.Add("VPE", Type.GetType("System.Double"))
            ' AddRow fills this column from the pME property.
            dt.Columns.Add("ME", Type.GetType("System.String"))
            dt.Columns.Add("Menge", Type.GetType("System.Double"))
            dt.Columns.Add("EK", Type.GetType("System.Double"))
            dt.Columns.Add("Aufschlag", Type.GetType("System.Double"))
            dt.Columns.Add("VK", Type.GetType("System.Double"))
            dt.Columns.Add("FormelID", Type.GetType("System.Int32"))
            dt.Columns.Add("a", Type.GetType("System.Double"))
            dt.Columns.Add("b", Type.GetType("System.Double"))
            dt.Columns.Add("c", Type.GetType("System.Double"))
            dt.Columns.Add("d", Type.GetType("System.Double"))
            dt.Columns.Add("Zeile", Type.GetType("System.String"))

            RetVal = True
        Catch ex As Exception
            ' The failure goes to both logs, and the caller only sees the False return value.
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", fncN, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' The row is added to dt only after all 21 assignments succeed, so a value that cannot be
    ''' converted to its column type leaves dt unchanged and returns False.
    ''' </summary>
    Public Function AddRow(ByVal mobArtSetPos As Mob_ArtSetPos) As Boolean
        Dim fncN As String = "Function MobArtSetPosDT.Add "
        Dim RetVal As Boolean = False

        Try
            ' Neue Zeile erstellen
            Dim newRow As DataRow = dt.NewRow()
            newRow("PosID") = mobArtSetPos.PosID
            newRow("PosGUID") = mobArtSetPos.PosGUID
            newRow("SetNr") = mobArtSetPos.SetNr
            newRow("PosNrInt") = mobArtSetPos.PosNrInt
            newRow("PosNr") = mobArtSetPos.PosNr
            newRow("PosArt") = mobArtSetPos.PosArt
            newRow("IdentNr") = mobArtSetPos.IdentNr
            newRow("Kurztext") = mobArtSetPos.Kurztext
            newRow("Langtext") = mobArtSetPos.Langtext
            newRow("VPE") = mobArtSetPos.VPE
            newRow("ME") = mobArtSetPos.pME
            newRow("Menge") = mobArtSetPos.Menge
            newRow("EK") = mobArtSetPos.EK
            newRow("Aufschlag") = mobArtSetPos.Aufschlag
            newRow("VK") = mobArtSetPos.VK
            newRow("FormelID") = mobArtSetPos.FormelID
            newRow("a") = mobArtSetPos.a
            newRow("b") = mobArtSetPos.b
            newRow("c") = mobArtSetPos.c
            newRow("d") = mobArtSetPos.d
            newRow("Zeile") = mobArtSetPos.Zeile

            ' Neue Zeile zur DataTable hinzufügen
            dt.Rows.Add(newRow)

            ' Reached only after the row is in dt.
            RetVal = True
        Catch ex As Exception
            WriteErrorLog(ex, ex.Message & " " & ex.StackTrace)
            cWSLog.WriteLog("", fncN, "", 1, ex.Message, ex.StackTrace)
        End Try

        Return RetVal
    End Function

End Class
