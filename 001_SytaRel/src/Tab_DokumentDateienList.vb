''' <summary>
''' Passes the filter and optional sort order unchanged to the Tab_DokumentDateienList_Base
''' constructor.
''' </summary>
Public Class Tab_DokumentDateienList
    Inherits Tab_DokumentDateienList_Base


    Public Sub New(sFilter As String, Optional sOrderBy As String = "")

        MyBase.New(sFilter, sOrderBy)

    End Sub

End Class
