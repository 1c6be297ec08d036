''' <summary>
''' Passes the filter and optional ordering directly to Tab_eTermin_MitarbList_Base's constructor.
''' </summary>
Public Class Tab_eTermin_MitarbList
    Inherits Global.SytaRel.Tab_eTermin_MitarbList_Base
    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub
End Class
