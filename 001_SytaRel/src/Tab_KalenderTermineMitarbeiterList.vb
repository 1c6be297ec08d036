''' <summary>
''' Concrete list class that adds a constructor for loading every row of one KalID into Items.
''' </summary>
Public Class Tab_KalenderTermineMitarbeiterList
    Inherits Tab_KalenderTermineMitarbeiterList_Base

    Public Sub New(sFilter As String, sOrderBy As String)
        MyBase.New(sFilter, sOrderBy)
    End Sub
    Public Sub New(KalID As Integer)

        Try
            Dim sFilter = "KalID = " & KalID
            ' The implicit parameterless base constructor has already called DB_Check_Init before
            ' this Fill runs.
            Fill(sFilter)
        Catch ex As Exception

        End Try
    End Sub
End Class
