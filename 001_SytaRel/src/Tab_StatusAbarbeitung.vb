' Maps between a status and its numbered master status using the inherited table reader.
' getStatusByMaster reads by master status and returns the status, while isMobilEditable builds an
' instance from a status and tests its master status.
Option Compare Text
Option Strict Off
Option Explicit On

Imports SytaRel.modSonst
Imports SytaRel.modDB

Public Class Tab_StatusAbarbeitung
    Inherits Tab_StatusAbarbeitung_Base

    Public Const MASTER_STATUS_ANGELEGT As String = "01 Angelegt"
    Public Const MASTER_STATUS_BEAUFTRAGT As String = "02 Beauftragt"
    Public Const MASTER_STATUS_NICHT_ABGESCHLOSSEN = "03 Nicht abgeschlossen"
    Public Const MASTER_STATUS_ABGESCHOSSEN = "04 Abgeschlossen"
    Public Const MASTER_STATUS_BERECHNET = "05 Berechnet"

    Public Sub New()
        'parameterless constructor
        MyBase.New()
    End Sub

    Public Sub New(ByVal _Status As String)
        MyBase.New(_Status)
    End Sub

    ''' <summary>
    ''' Returns the Status of the row read for this master status, or an empty string when nothing
    ''' matches or the read throws. The value goes through SQL_Literal before it is quoted into the
    ''' filter.
    ''' </summary>
    Public Function getStatusByMaster(ByVal sMasterstatus As String) As String
        Dim sFilter As String
        Dim sFunc As String = "Function Tab_StatusAbarbeitung.Read " & sMasterstatus
        Dim sRet As String = ""

        Try
            sFilter = "Masterstatus = '" & SQL_Literal(sMasterstatus, dbProjekt) & "'"
            ReadByFilter(sFilter, "")

            If (Not NoMatch) Then
                sRet = Status
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return sRet
    End Function

    Public Shared Function isMobilEditable(ByVal sStatus As String) As Boolean
        Dim bResult As Boolean = False

        Try
            '//hole dir Masterstatus auf Basis des sStatus
            Dim oStatAbart As New Tab_StatusAbarbeitung(sStatus)

            ' Master statuses 01 to 04 give True, while 05 Berechnet, any other text and any error
            ' give False. Option Compare Text makes these matches case-insensitive.
            Select Case oStatAbart.Masterstatus
                Case MASTER_STATUS_ANGELEGT, MASTER_STATUS_BEAUFTRAGT, MASTER_STATUS_NICHT_ABGESCHLOSSEN, MASTER_STATUS_ABGESCHOSSEN
                    bResult = True
                Case Else
                    bResult = False
            End Select

        Catch ex As Exception
            msgError(ex, "")
        End Try

        Return bResult
    End Function

End Class
