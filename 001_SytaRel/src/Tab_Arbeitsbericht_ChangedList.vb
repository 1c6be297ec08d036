''' <summary>
''' Concrete list type whose one constructor passes the filter and sort order to the base class,
''' which loads the rows.
''' </summary>
Public Class Tab_Arbeitsbericht_ChangedList
    Inherits Tab_Arbeitsbericht_ChangedList_Base


    Public Sub New(sFilter As String, Optional sOrderBy As String = "")
        MyBase.New(sFilter, sOrderBy)
    End Sub

End Class
