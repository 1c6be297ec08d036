' Builds an Appointment_Put_Resp from JSON response text by reading six string fields, each by its
' key, through jObj_getStr.
Imports Newtonsoft.Json.Linq
Imports SH_WS_SharedServices.modAf

Namespace eTermin
    Public Class Appointment_Put_Resp
        Public Property ID As String
        Public Property IID As String
        Public Property IIDE As String
        Public Property Status As String
        Public Property StatusMsg As String
        Public Property AdditionalInformation As String

        Public Shared Function FromJson(sJson As String) As Appointment_Put_Resp
            Dim R = New Appointment_Put_Resp()
            ' JObject.Parse throws on malformed text or a top-level array. The empty Catch
            ' swallows that, so the caller always gets an object whose fields stay Nothing, or
            ' keep whatever was read before the failure.
            Try
                Dim jsonObj As JObject = JObject.Parse(sJson)
                If (jsonObj Is Nothing = False) Then
                    R.ID = jObj_getStr(jsonObj, "ID")
                    R.IID = jObj_getStr(jsonObj, "IID")
                    R.IIDE = jObj_getStr(jsonObj, "IIDE")
                    R.Status = jObj_getStr(jsonObj, "Status")
                    R.StatusMsg = jObj_getStr(jsonObj, "StatusMsg")
                    R.AdditionalInformation = jObj_getStr(jsonObj, "AdditionalInformation")
                End If
            Catch ex As Exception

            End Try

            Return R
        End Function
    End Class
End Namespace
