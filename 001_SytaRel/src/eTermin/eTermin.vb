' Holds the fields of an appointment booking request, and turns a JSON reply into a small result
' object. Appointment_Post is a plain property bag with no logic, filled by the caller.
' Appointment_Post_Resp.FromJson parses the reply text and copies six named values into strings
' through modAf.jObj_getStr. Parse failures are swallowed, so callers always get an object back.
Namespace eTermin

''' <summary>
''' Every member is an auto-property with no validation or defaults beyond the type's own, so
''' Strings start as Nothing, Integers as 0 and Booleans as False until the caller sets them.
''' </summary>
Public class Appointment_Post
  Public Property calendarname As string
  Public Property servicesabb As string
  Public Property servicesinclsgtext As string
  Public Property servicestext As string
  Public Property calendarid As integer
  ''' <summary>
  ''' End is a reserved word in Visual Basic, so the brackets keep the property named end; start and
  ''' end are plain strings, so their date format is entirely up to whoever fills them.
  ''' </summary>
  Public Property [end] As string
  Public Property start As string
  Public Property additional1 As string
  Public Property additional2 As string
  Public Property additional3 As string
  Public Property additional4 As string
  Public Property additional5 As string
  Public Property additional6 As string
  Public Property additional7 As string
  Public Property additional8 As string
  Public Property additional9 As string
  Public Property additional10 As string
  Public Property additional11 As string
  Public Property additional12 As string
  Public Property additional13 As string
  Public Property additional14 As string
  Public Property additional15 As string
  Public Property additional16 As string
  Public Property additional17 As string
  Public Property additional18 As string
  Public Property additional19 As string
  Public Property additional20 As string
  Public Property agbaccepted As boolean
  Public Property appointmentreminderhours As integer
  Public Property appointmentreminderhours2 As integer
  Public Property birthday As string
  Public Property blacklist As integer
  Public Property bookerinfo As string
  Public Property bookingtype As string
  Public Property bookingurl As string
  Public Property calselid As integer
  Public Property canceldeadline As integer
  Public Property capacity As integer
  Public Property capmaxused As integer
  Public Property capused As boolean
  Public Property checkexist As boolean
  Public Property city As string
  Public Property company As string
  Public Property confirmappointment As integer
  Public Property confirmtime As integer
  Public Property customernumber As string
  Public Property dataprivacyaccepted As boolean
  Public Property email As string
  Public Property emailm As integer
  Public Property feedbackpermissionaccepted As boolean
  Public Property firstname As string
  Public Property language As string
  Public Property lastname As string
  Public Property lnm As integer
  Public Property location As string
  Public Property manualconfirmed As integer
  Public Property newsletter As boolean
  Public Property notes As string
  Public Property notificationmsg As boolean
  Public Property phone As string
  ''' <summary>
  ''' Prices and vat are Integers, so fractional amounts cannot be held here.
  ''' </summary>
  Public Property pricegross As integer
  Public Property pricenet As integer
  Public Property recurrenceparentid As string
  Public Property recurrencerule As string
  Public Property salutation As string
  Public Property sendemail As boolean
  Public Property services As string
  Public Property sms As boolean
  Public Property street As string
  Public Property sync As boolean
  Public Property title As string
  Public Property vat As integer
  Public Property zip As string
End Class

''' <summary>
''' Every reply value, including Status, is kept as a string with no conversion.
''' </summary>
Public class Appointment_Post_Resp
  Public Property ID As string
  Public Property IID As string
  Public Property IIDE As string
  Public Property Status As string
  Public Property StatusMsg As string
  Public Property AdditionalInformation As string

  Public Shared Function FromJson(ByVal sJson As string) As Appointment_Post_Resp

    ' Created before the Try so that the function never returns Nothing; on any failure the caller
    ' sees properties left as Nothing instead of an exception.
    Dim loRet As Appointment_Post_Resp = New Appointment_Post_Resp()
    Try
      ' Parse throws for malformed text, for a root that is not a JSON object, and for Nothing
      ' input, and each of these ends in the empty Catch.
      Dim joCls As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(sJson)
      If joCls IsNot Nothing Then
        ' Keys are read one at a time, so if a read throws, fields assigned before it stay set and
        ' the rest remain Nothing.
        loRet.ID = modAf.jObj_getStr(joCls, "ID")
        loRet.IID = modAf.jObj_getStr(joCls, "IID")
        loRet.IIDE = modAf.jObj_getStr(joCls, "IIDE")
        loRet.Status = modAf.jObj_getStr(joCls, "Status")
        loRet.StatusMsg = modAf.jObj_getStr(joCls, "StatusMsg")
        loRet.AdditionalInformation = modAf.jObj_getStr(joCls, "AdditionalInformation")
      End If
    Catch ex As Exception

    End Try

    Return loRet
  End Function
End Class
End Namespace
