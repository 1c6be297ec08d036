''' <summary>
''' Adds a shared database version lookup on top of the inherited record class. GetDBVersion creates
''' an instance with the key DBVersion, which loads that row through the base constructor, and
''' returns its Value. When that row is missing, the result is whatever Value the base leaves; if an
''' exception reaches GetDBVersion, it goes to msgError and an empty string is returned.
''' </summary>
Public Class Tab_pptProjekt

    Inherits Tab_pptProjekt_Base

    '-------------------------------------------------------------------------------------
    ' constructor
    '-------------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()        ' Konstruktor Oberklasse ausführen
    End Sub

    '-------------------------------------------------------------------------------------
    ' constructor mit Ppt 
    '-------------------------------------------------------------------------------------
    Public Sub New(ByVal _Ppt As String)
        MyBase.New(_Ppt)    ' Konstruktor Oberklasse ausführen
    End Sub


    'Spezifische Funktionen + Sub's
    '-------------------------------------
    '  Datenbankversion heraus finden 
    Public Shared Function GetDBVersion() As String
        Dim sReturn As String = ""

        Try
            Dim appAccInfo As New Tab_pptProjekt("DBVersion")
            sReturn = appAccInfo.Value
        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return sReturn
    End Function

End Class
