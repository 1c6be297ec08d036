''' <summary>
''' Adds a shared GetDataTable to the inherited class: a throwaway instance supplies TableName,
''' dbAdressen fills a DataTable from SELECT * FROM MitarbBuero plus the filter, and errors yield
''' Nothing.
''' </summary>
Public Class Tab_MitarbBuero
    Inherits Tab_MitarbBuero_Base

    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(_Buero As String)
        MyBase.New(_Buero)
    End Sub

    Public Shared Function GetDataTable(sFilter As String) As DataTable

        Dim dt As DataTable = Nothing
        Try
            Dim tabDef As New Tab_MitarbBuero
            Dim sSQL As String = "SELECT * FROM MitarbBuero"

            dt = dbAdressen.FillDataTable(tabDef.TableName, sSQL, sFilter, "")
        Catch ex As Exception
            msgError(ex)
            Return Nothing
        End Try

        Return dt
    End Function

End Class
