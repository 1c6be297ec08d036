' Stand-in for the eTermin REST API (the real service can't be reached here): answers on
' http://127.0.0.1:<port>/ the calls SytaRel's Cmd19_eTermin makes: GET calendar[?calendarid=],
' POST/PUT/DELETE appointment (data in the query string), GET appointment?calendarid=&start=[&bycreationdate=true]
' and GET appointmentsync?synctoken=. Arguments: [port, default 8744] [data folder, default ./etermindata].
' Every request needs the headers publickey, salt and signature = Base64(HMACSHA256(key UTF-8 privatekey,
' data UTF-8 salt)); the private key comes from <data>/keys.json {"<publickey>": "<privatekey>"}, else 401.
' Data: <data>/etermin.json {"Calendars": [{"CalendarID", "CalendarName"}], "Appointments": [...], "NextID", "Seq"},
' written with calendar 1 at start if missing. Every write stamps the appointment with the next change number (SyncKey)
' and SyncStatus I/U/D (deleted ones stay as D); appointmentsync lists those with SyncKey >= synctoken and
' answers the next number in the SyncToken header. POST answers {"ID": ExternalID (a GUID), "IID": ID, "Status": 200};
' PUT finds the appointment by ?id=<ExternalID>, DELETE by ?appid=<ID>; unknown ones give 404.
Module eTerminServer
    Dim DataDir As String
    ' query parameter -> appointment field
    ReadOnly Fld As New Dictionary(Of String, String) From {{"start", "StartDateTime"}, {"end", "EndDateTime"}, {"calendarid", "CalendarID"},
        {"notes", "Notes"}, {"street", "Street"}, {"zip", "ZIP"}, {"city", "Town"}, {"lastname", "LastName"}, {"phone", "Phone"},
        {"additional1", "Additional1"}, {"additional2", "Additional2"}, {"email", "Email"}}

    Sub Main(args As String())
        Dim port = If(args.Length > 0, args(0), "8744")
        DataDir = Path.GetFullPath(If(args.Length > 1, args(1), "etermindata"))
        Directory.CreateDirectory(DataDir)
        Dim df = Path.Combine(DataDir, "etermin.json")
        If Not File.Exists(df) Then File.WriteAllText(df, "{""Calendars"":[{""CalendarID"":1,""CalendarName"":""Kalender 1""}],""Appointments"":[],""NextID"":1,""Seq"":1}")
        Dim l As New HttpListener
        l.Prefixes.Add("http://127.0.0.1:" & port & "/")
        l.Start()
        Console.WriteLine("eTermin stand-in on http://127.0.0.1:" & port & "/, data in " & DataDir)
        Do
            Dim c = l.GetContext(), body = "", tok As String = Nothing, code As Integer
            Try
                code = Answer(c.Request, body, tok)
            Catch ex As Exception
                code = 400 : body = ex.Message
            End Try
            Console.WriteLine(c.Request.HttpMethod & " " & c.Request.RawUrl & " -> " & code)
            Try
                If tok IsNot Nothing Then c.Response.AddHeader("SyncToken", tok)
                c.Response.StatusCode = code
                c.Response.ContentType = If(code = 200, "application/json; charset=utf-8", "text/plain; charset=utf-8")
                Dim b = Encoding.UTF8.GetBytes(body)
                c.Response.OutputStream.Write(b, 0, b.Length)
                c.Response.Close()
            Catch ex As Exception ' e.g. mono has already answered 411 itself
            End Try
        Loop
    End Sub

    Function Answer(rq As HttpListenerRequest, ByRef body As String, ByRef tok As String) As Integer
        If rq.HttpMethod <> "GET" And rq.Headers("Content-Length") Is Nothing And rq.Headers("Transfer-Encoding") Is Nothing Then body = "Length Required" : Return 411
        Dim kf = Path.Combine(DataDir, "keys.json"), priv As String = Nothing, salt = rq.Headers("salt")
        If File.Exists(kf) AndAlso rq.Headers("publickey") IsNot Nothing Then priv = JObject.Parse(File.ReadAllText(kf)).Value(Of String)(rq.Headers("publickey"))
        If priv Is Nothing OrElse salt Is Nothing OrElse rq.Headers("signature") <>
            Convert.ToBase64String(New HMACSHA256(Encoding.UTF8.GetBytes(priv)).ComputeHash(Encoding.UTF8.GetBytes(salt))) Then
            body = "Unauthorized: invalid publickey or signature" : Return 401
        End If
        Dim q As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim i = rq.RawUrl.IndexOf("?"c)
        If i >= 0 Then
            For Each p In rq.RawUrl.Substring(i + 1).Split("&"c)
                Dim kv = p.Replace("+", " ").Split(New Char() {"="c}, 2)
                If kv(0) <> "" Then q(Uri.UnescapeDataString(kv(0))) = Uri.UnescapeDataString(If(kv.Length > 1, kv(1), ""))
            Next
        End If
        Dim df = Path.Combine(DataDir, "etermin.json")
        Dim db = JObject.Parse(File.ReadAllText(df))
        Dim apps = CType(db("Appointments"), JArray), a As JObject = Nothing
        Dim qv = Function(k As String) If(q.ContainsKey(k), q(k), "")

        Select Case rq.HttpMethod & " " & rq.Url.AbsolutePath.Trim("/"c).ToLower
            Case "GET calendar"
                body = New JArray(db("Calendars").Where(Function(x) qv("calendarid") = "" Or CStr(x("CalendarID")) = qv("calendarid"))).ToString
                Return 200
            Case "GET appointment"
                Dim k = If(qv("bycreationdate") = "true", "CreationDate", "StartDateTime")
                body = New JArray(apps.Where(Function(x) CStr(x("SyncStatus")) <> "D" And (qv("calendarid") = "" Or CStr(x("CalendarID")) = qv("calendarid")) And
                    String.CompareOrdinal(CStr(x(k)), qv("start")) >= 0)).ToString
                Return 200
            Case "GET appointmentsync"
                Dim t = If(IsNumeric(qv("synctoken")), CLng(qv("synctoken")), 0)
                body = New JArray(apps.Where(Function(x) CLng(x("SyncKey")) >= t).OrderBy(Function(x) CLng(x("SyncKey")))).ToString
                tok = CStr(db("Seq"))
                Return 200
            Case "POST appointment"
                If Not db("Calendars").Any(Function(x) CStr(x("CalendarID")) = qv("calendarid")) Then body = "calendar not found" : Return 400
                If qv("start") = "" Or qv("end") = "" Then body = "start and end required" : Return 400
                a = New JObject
                For Each k In ("ExternalID BookingDate CreationDate Title FirstName Birthday Salutation CustomerNumber SummaryCalDav RecurrenceRule RecurrenceParentID " &
                    "RecurrenceID AttachmentLink1 AttachmentLink2 AttachmentLink3 AttachmentLink4 AttachmentLink5 AttachmentLink6 Location " & String.Join(" ", Fld.Values)).Split(" "c)
                    a(k) = ""
                Next
                For Each k In "ID Status Sequence MultiAppID SyncKey ManualConfirmed CalendarsSyncReadOnly".Split(" "c) : a(k) = 0 : Next
                a("LinkedMaster") = False : a("BlockedApp") = False
                a("ID") = db("NextID") : db("NextID") = CInt(db("NextID")) + 1
                a("ExternalID") = Guid.NewGuid.ToString
                a("BookingDate") = Date.Now.ToString("yyyy-MM-dd") : a("CreationDate") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                apps.Add(a)
            Case "PUT appointment"
                a = apps.FirstOrDefault(Function(x) CStr(x("SyncStatus")) <> "D" And CStr(x("ExternalID")) = qv("id"))
            Case "DELETE appointment" ' deleting a deleted one again answers 200 and changes nothing
                a = apps.FirstOrDefault(Function(x) CStr(x("ID")) = qv("appid"))
                If a IsNot Nothing AndAlso CStr(a("SyncStatus")) = "D" Then body = Reply(a) : Return 200
            Case Else
                body = "unknown call" : Return 404
        End Select
        If a Is Nothing Then body = "appointment not found" : Return 404
        a("SyncStatus") = If(rq.HttpMethod = "POST", "I", If(rq.HttpMethod = "PUT", "U", "D"))
        If rq.HttpMethod <> "DELETE" Then
            For Each kv In q.Where(Function(x) Fld.ContainsKey(x.Key.ToLower))
                Dim k = Fld(kv.Key.ToLower)
                If k = "CalendarID" Then
                    a(k) = CInt(kv.Value)
                ElseIf k.EndsWith("DateTime") Then
                    a(k) = Date.Parse(kv.Value, Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss.fff")
                Else
                    a(k) = kv.Value
                End If
            Next
        End If
        a("SyncKey") = db("Seq") : db("Seq") = CLng(db("Seq")) + 1
        File.WriteAllText(df, db.ToString)
        body = Reply(a)
        Return 200
    End Function

    Function Reply(a As JObject) As String
        Return New JObject From {{"ID", a("ExternalID")}, {"IID", a("ID")}, {"IIDE", ""}, {"Status", 200}, {"StatusMsg", "OK"}, {"AdditionalInformation", ""}}.ToString
    End Function
End Module
