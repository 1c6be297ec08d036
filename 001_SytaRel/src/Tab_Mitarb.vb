' Reads single employee values by number. Each method swallows or reports exceptions and returns a
' fallback value ("" or 0), never throwing.
Option Compare Text
Public Class Tab_Mitarb
    Inherits Tab_Mitarb_Base

   Public Sub New()
   End Sub

   Public Sub New(_Nr As Integer)
      MyBase.New(_Nr)
   End Sub

   ''' <summary>
   ''' Returns Matchcode with every round bracket removed, e.g. "Meier (Lager)" becomes "Meier
   ''' Lager". Any exception is swallowed silently, and the result is "".
   ''' </summary>
   Public Function getMitarbText() As String
      Const fn As String = "Function Tab_Mitarb.getMatchcode "
      Dim ret As String = ""
      Try
         ret = Matchcode
         ret = Replace(ret, "(", "")
         ret = Replace(ret, ")", "")
      Catch ex As Exception
      End Try
      Return ret
   End Function

   ''' <summary>
   ''' Builds a Tab_Mitarb for Nr through the base constructor and returns its LohnGrp. If that
   ''' throws, the error goes to msgError and 0 is returned.
   ''' </summary>
   Public Shared Function GetLohnGrp(Nr As Integer) As Integer
      Dim fn As String = "Function Tab_Mitarb.GetLohnGrp " & Nr
      Dim ret As Integer = 0
      Try
         Dim Mitarb As New Tab_Mitarb(Nr)
         ret = Mitarb.LohnGrp
      Catch ex As Exception
         msgError(ex)
      End Try
      Return ret
   End Function

   ''' <summary>
   ''' Same pattern as GetLohnGrp, but returns Name1, or "" after a reported exception.
   ''' </summary>
   Public Shared Function GetName1(Nr As Integer) As String
      Dim fn As String = "Function Tab_Mitarb.GetName1 " & Nr
      Dim ret As String = ""
      Try
         Dim Mitarb As New Tab_Mitarb(Nr)
         ret = Mitarb.Name1
      Catch ex As Exception
         msgError(ex)
      End Try
      Return ret
   End Function


End Class
