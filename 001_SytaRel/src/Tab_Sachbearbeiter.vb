''' <summary>
''' Adds to the base Sachbearbeiter record and list classes a shared lookup that reads one record by
''' exact name and returns its Tel value.
''' </summary>
Public Class Tab_Sachbearbeiter
  Inherits Tab_Sachbearbeiter_Base

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(_ID As Integer)
    MyBase.New(_ID)
  End Sub

  Public Shared Function GetTel_ByName(sName As String) As String
    Dim Fkt As String = "Function Tab_Sachbearbeiter.GetTel " & sName
    Dim sTel As String = ""
    Try
      ' The name goes through SQL_Literal for dbBlgEinst before it is wrapped in quotes.
      Dim sFilter As String = "Name = '" & SQL_Literal(sName, dbBlgEinst) & "'"
      Dim rec As New Tab_Sachbearbeiter
      rec.ReadByFilter(sFilter)
      sTel = rec.Tel
    Catch ex As Exception
      msgError(ex)
    End Try
    Return sTel
  End Function
End Class

Public Class Tab_SachbearbeiterList
  Inherits Tab_SachbearbeiterList_Base
  Public Sub New(sFilter As String, Optional ByVal sOrderBy As String = "")
    MyBase.New(sFilter, sOrderBy)
  End Sub
End Class
