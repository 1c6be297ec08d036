' Stand-in for Google.Apis.Calendar.v3 (not served by NuGet here): the members SytaRel's Cmd14_GoogleCal
' calls, working on events kept as JSON files in %GOOGLECAL_STUB_DIR%\<calendar id>\<event id>.json
' (default: folder "googlecal" beside this assembly). The credential is accepted, not used. Every write
' stamps the event with the calendar's next change number ("seq"); a sync token is such a number.
Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Services
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization

Namespace Google.Apis.Calendar.v3
    Public Class CalendarService
        Inherits BaseClientService
        Public Class Scope
            Public Const CalendarEvents As String = "https://www.googleapis.com/auth/calendar.events"
        End Class
        Public ReadOnly Property Events As New EventsResource
        Public Sub New(initializer As Initializer)
            MyBase.New(initializer)
        End Sub
        Public Overrides ReadOnly Property Name As String = "calendar"
        Public Overrides ReadOnly Property BaseUri As String = "https://www.googleapis.com/calendar/v3/"
        Public Overrides ReadOnly Property BasePath As String = "calendar/v3/"
        Public Overrides ReadOnly Property Features As IList(Of String) = New String() {}
    End Class

    Public Class EventsResource
        Private Shared ReadOnly Lck As New Object
        Private Shared ReadOnly Js As New JsonSerializerSettings With {.ContractResolver = New CamelCasePropertyNamesContractResolver, .Formatting = Formatting.Indented, .NullValueHandling = NullValueHandling.Ignore}

        Public Class Request(Of T)
            Private ReadOnly F As Func(Of T)
            Friend Sub New(f As Func(Of T))
                Me.F = f
            End Sub
            Public Function Execute() As T
                SyncLock Lck
                    Return F()
                End SyncLock
            End Function
        End Class

        Public Class ListRequest
            Private ReadOnly Cal As String
            Public Property SyncToken As String
            Public Property TimeMinDateTimeOffset As DateTimeOffset?
            Public Property UpdatedMin As DateTime?
            Public Property ShowDeleted As Boolean?
            Public Property MaxResults As Integer?
            Friend Sub New(cal As String)
                Me.Cal = cal
            End Sub
            ' Changes after the token (cancelled ones too), else events ending after TimeMin and updated
            ' since UpdatedMin, cancelled ones only with ShowDeleted; oldest change first. The next token
            ' is the last change returned, so a list cut by MaxResults goes on from there.
            Public Function Execute() As Events
                SyncLock Lck
                    ' A sync token issued by Google is an opaque string and would fail Long.Parse
                    ' here; only tokens made by this stub parse.
                    Dim all = EventsResource.All(Cal), tok = If(SyncToken Is Nothing, -1L, Long.Parse(SyncToken))
                    ' TimeMin and UpdatedMin are applied even together with a sync token, whereas
                    ' Google rejects those parameters when a sync token is given.
                    Dim q = all.Where(Function(e) e.Seq > tok AndAlso
                        (e.Status <> "cancelled" OrElse tok >= 0 OrElse ShowDeleted.GetValueOrDefault()) AndAlso
                        (TimeMinDateTimeOffset Is Nothing OrElse e.End?.DateTime Is Nothing OrElse e.End.DateTime.Value > TimeMinDateTimeOffset.Value.LocalDateTime) AndAlso
                        (UpdatedMin Is Nothing OrElse e.Updated.GetValueOrDefault() >= UpdatedMin.Value)).OrderBy(Function(e) e.Seq).ToList()
                    Dim n = If(MaxResults, 250)
                    ' NextSyncToken is set on every page and no page token exists; Google returns
                    ' a page token while results remain and gives the sync token only on the last
                    ' page.
                    Dim last = If(q.Count > n, q(n - 1).Seq, all.Select(Function(e) e.Seq).DefaultIfEmpty().Max())
                    Return New Events With {.Items = q.Take(n).ToList(), .NextSyncToken = last.ToString()}
                End SyncLock
            End Function
        End Class

        Public Function List(calendarId As String) As ListRequest
            Return New ListRequest(calendarId)
        End Function
        Public Function [Get](calendarId As String, eventId As String) As Request(Of [Event])
            Return New Request(Of [Event])(Function() Load(calendarId, eventId))
        End Function
        Public Function Insert(body As [Event], calendarId As String) As Request(Of [Event])
            ' An Insert whose Id already exists overwrites that file, where Google answers 409
            ' Conflict.
            Return New Request(Of [Event])(Function() Save(calendarId, body, If(body.Id, Guid.NewGuid().ToString("N")), If(body.Status, "confirmed")))
        End Function
        Public Function Update(body As [Event], calendarId As String, eventId As String) As Request(Of [Event])
            Return New Request(Of [Event])(Function() Save(calendarId, body, Load(calendarId, eventId).Id, If(body.Status, "confirmed")))
        End Function
        ' Deleting marks the event cancelled; a second delete fails like Google's 410.
        Public Function Delete(calendarId As String, eventId As String) As Request(Of String)
            Return New Request(Of String)(Function()
                                              Dim ev = Load(calendarId, eventId)
                                              If ev.Status = "cancelled" Then Throw New GoogleApiException("calendar", "Resource has been deleted") With {.HttpStatusCode = Net.HttpStatusCode.Gone}
                                              Save(calendarId, ev, ev.Id, "cancelled")
                                              Return ""
                                          End Function)
        End Function

        Private Shared Function Dir(cal As String) As String
            Dim root = Environment.GetEnvironmentVariable("GOOGLECAL_STUB_DIR")
            If String.IsNullOrEmpty(root) Then root = Path.Combine(Path.GetDirectoryName(GetType(EventsResource).Assembly.Location), "googlecal")
            Return Directory.CreateDirectory(Path.Combine(root, cal)).FullName
        End Function
        Private Shared Function All(cal As String) As List(Of [Event])
            Return Directory.GetFiles(Dir(cal), "*.json").Select(Function(f) JsonConvert.DeserializeObject(Of [Event])(File.ReadAllText(f), Js)).ToList()
        End Function
        Private Shared Function Load(cal As String, id As String) As [Event]
            Dim f = Path.Combine(Dir(cal), id & ".json")
            If Not File.Exists(f) Then Throw New GoogleApiException("calendar", "Not Found") With {.HttpStatusCode = Net.HttpStatusCode.NotFound}
            Return JsonConvert.DeserializeObject(Of [Event])(File.ReadAllText(f), Js)
        End Function
        ' Writes a copy of ev under id with the next change number and the change time (ms, like Google).
        Private Shared Function Save(cal As String, ev As [Event], id As String, status As String) As [Event]
            ev = JsonConvert.DeserializeObject(Of [Event])(JsonConvert.SerializeObject(ev, Js), Js)
            Dim f = Path.Combine(Dir(cal), id & ".json"), t = DateTime.Now.Ticks
            ev.Id = id
            ev.Status = status
            ' HtmlLink points to the event's JSON file, not to a calendar web page as it does in
            ' Google.
            ev.HtmlLink = New Uri(f).AbsoluteUri
            ev.Seq = All(cal).Select(Function(e) e.Seq).DefaultIfEmpty().Max() + 1
            ev.Updated = New DateTime(t - t Mod TimeSpan.TicksPerMillisecond, DateTimeKind.Local)
            File.WriteAllText(f, JsonConvert.SerializeObject(ev, Js))
            Return ev
        End Function
    End Class
End Namespace

Namespace Google.Apis.Calendar.v3.Data
    Public Class [Event]
        Public Property Id As String
        Public Property Status As String
        Public Property Summary As String
        Public Property Description As String
        Public Property Start As EventDateTime
        Public Property [End] As EventDateTime
        Public Property HtmlLink As String
        Public Property Updated As DateTime?
        Public Property Recurrence As IList(Of String)
        <JsonProperty("seq")> Friend Property Seq As Long
    End Class
    Public Class EventDateTime
        Public Property DateTime As DateTime?
    End Class
    Public Class Events
        Public Property Items As IList(Of [Event])
        Public Property NextSyncToken As String
    End Class
End Namespace
