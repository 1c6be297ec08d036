' Holds a flat snapshot of one order's key fields, copied from the order record of a document
' type, together with the wage group those fields point to. The constructor that takes type and
' number calls Read. Read sends "BuO_auftrag" orders to Read_Buo and every other type to
' Read_Normal. Both set Belegart, Nr and NoMatch, and on a match they copy fields and load
' tabLohnGrp. Option Compare Text makes the type check case-insensitive, so "BUO_AUFTRAG" also
' takes the BuO path.
Option Compare Text

Public Class hwAuftragInfo
    Public Property NoMatch As Boolean = False
    Public Property Belegart As String = ""
    Public Property Nr As Long = 0
    Public Property KundenNr As Long = 0
    Public Property ObjID As Long = 0
    Public Property Objekt As String = ""
    ''' <summary>
    ''' These are the values of an instance that has not been read. Wage groups start at 1.
    ''' </summary>
    Public Property ProjektID As Long = 1
    Public Property MitarbNr As Long = 0
    Public Property MitarbNrMobil As Long = 0
    Public Property StatusAbarbeitung As String = ""
    Public Property KzUebernommen As Integer = 0
    Public Property AutoNumStep As Long
    Public Property Kostenstelle As String = ""
    Public Property LohnHptGrp As Integer = 1
    Public Property LohnGrp As Integer = 1
    Public Property MwST As Double = 0
    Public Property AufschlagMasch As Double = 0
    Public Property AufschlagFremd As Double = 0
    Public Property IsProjekt As Boolean = True

    ''' <summary>
    ''' Created with the instance and refilled from LohnHptGrp and LohnGrp by each Read that finds a
    ''' match.
    ''' </summary>
    Public Property tabLohnGrp As New Tab_LohnGrp

    Public Sub New()
    End Sub
    Public Sub New(_Belegart As String, _Nr As Long)
        Dim sFcn As String = "Sub hwAufragInfo.new " & Belegart & " " & Nr
        Try
            Belegart = _Belegart
            Nr = _Nr

            Read(Belegart, Nr)
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' The Boolean Not NoMatch is returned as text, "True" or "False".
    ''' </summary>
    Public Function Read(_belegart As String, _Nr As Long) As String
        Dim sFcn As String = "Function hwAufragInfo.Read " & Belegart & " " & _Nr

        Try
            If _belegart = "BuO_auftrag" Then
                Read_Buo(_belegart, _Nr)
            Else
                Read_Normal(_belegart, _Nr)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try


        Return Not NoMatch
    End Function

    Public Function Read_Normal(_belegart As String, _Nr As Long) As String
        Dim sFcn As String = "Function hwAufragInfo.Read " & Belegart & " " & _Nr

        Try
            Belegart = _belegart
            Nr = _Nr

            ' Nr must fit in Integer for this constructor. A larger value overflows, is logged
            ' and sets NoMatch.
            Dim tabAuf As New Tab_Auftrag(Belegart, Nr)
            NoMatch = tabAuf.NoMatch
            If Not tabAuf.NoMatch Then
                KundenNr = tabAuf.KundenNr
                ObjID = tabAuf.ObjID
                Objekt = tabAuf.Objekt
                MitarbNr = tabAuf.MitarbNr
                StatusAbarbeitung = tabAuf.StatusAbarbeitung
                Kostenstelle = tabAuf.Kostenstelle
                MitarbNrMobil = tabAuf.MitarbNrMobil
                ProjektID = tabAuf.ProjektID
                LohnHptGrp = tabAuf.LohnHptGrp
                MwST = tabAuf.MwSt
                LohnGrp = tabAuf.LohnGrp
                KzUebernommen = tabAuf.Kzuebernommen
                AutoNumStep = tabAuf.AutoNumStep
                AufschlagMasch = tabAuf.AufschlagMasch
                AufschlagFremd = tabAuf.AufschlagFremd

                ' Uses the same threshold as Tab_Auftrag.IsProjekt: a ProjektID of 11 or more
                ' marks a project.
                If ProjektID > 10 Then
                    IsProjekt = True
                Else
                    IsProjekt = False
                End If
                tabLohnGrp.Read(LohnHptGrp, LohnGrp)
            End If

        Catch ex As Exception
            ' Any failure, including the Integer overflow noted above, marks the info as not
            ' found.
            NoMatch = True
            msgError(ex, "")
        End Try


        Return Not NoMatch
    End Function

    Public Function Read_Buo(_belegart As String, _Nr As Long) As String
        Dim sFcn As String = "Function hwAufragInfo.Read " & Belegart & " " & _Nr

        Try
            Belegart = _belegart
            Nr = _Nr

            Dim tabAuf As New Tab_BuO_Auftrag(Nr)
            NoMatch = tabAuf.NoMatch
            If Not tabAuf.NoMatch Then
                KundenNr = tabAuf.KundenNr
                ObjID = tabAuf.ObjID
                Objekt = tabAuf.Objekt
                MitarbNr = tabAuf.MitarbNr
                StatusAbarbeitung = tabAuf.StatusAbarbeitung
                Kostenstelle = tabAuf.Kostenstelle
                MitarbNrMobil = tabAuf.MitarbNrMobil
                ' BuO orders get fixed values of 1 here, so IsProjekt always ends False. MwST, the
                ' surcharges, KzUebernommen and AutoNumStep are not copied and keep their earlier
                ' values.
                ProjektID = 1
                LohnHptGrp = 1
                LohnGrp = 1

                If ProjektID > 10 Then
                    IsProjekt = True
                Else
                    IsProjekt = False
                End If
                tabLohnGrp.Read(LohnHptGrp, LohnGrp)
            End If

        Catch ex As Exception
            NoMatch = True
            msgError(ex, "")
        End Try


        Return Not NoMatch
    End Function
End Class
