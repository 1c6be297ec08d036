' Shared helpers for the rest of the program. They cover tolerant conversion of loosely typed
' values to strings, numbers, booleans and dates; SQL and JSON value formatting; line conversion
' between plain text and div-based HTML; small file and process wrappers; and price, surcharge and
' discount arithmetic built on the half-away-from-zero rounding in runden. Most functions catch
' their own errors and return a neutral default such as "", 0, the default Date or an empty
' JArray, so callers must treat those values as failure. c_str, c_lng and c_Date underlie most
' conversions, and the price functions chain r_div, r_VK and runden. Option Compare Text makes the
' =, Like, Select Case and InStr string comparisons here case-insensitive unless a call overrides
' it.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Newtonsoft.Json.Linq
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions

Module modAf


    ''' <summary>
    ''' Directory of the entry (startup) assembly, not of this module's assembly; AssemblyVersion
    ''' further down uses the executing assembly instead.
    ''' </summary>
    Public Function ApplicationPath() As String
        Return Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
    End Function

    ''' <summary>
    ''' Splits a packed colour integer into bytes with repeated Mod and \ by 256, lowest byte first,
    ''' and joins them in extraction order. For 65535 the bytes are 255, then 255, then 0, giving
    ''' "255,255,0". Bytes above the third are ignored.
    ''' </summary>
    Public Function RGB_Long2String(lColor As Long) As String
        Dim sColor As String = ""
        Try
            Dim iR, iG, iB As Integer
            iB = lColor Mod 256
            lColor = lColor \ 256
            iG = lColor Mod 256
            lColor = lColor \ 256
            iR = lColor Mod 256
            sColor = iB & "," & iG & "," & iR
        Catch ex As Exception

        End Try
        Return sColor
    End Function
    ''' <summary>
    ''' Rounds half away from zero by working on the absolute value and restoring the sign
    ''' afterwards. For -2.5 with decimals 0: the sign is -1, 2.5 + 0.5 = 3, Floor gives 3, and the
    ''' result is -3. The price functions below all round through here.
    ''' </summary>
    Function runden(value As Double, Optional decimals As Integer = 2) As Double
        Dim dRet As Double = 0
        Try
            Dim tmpStr As Integer = Math.Sign(value)
            value = Math.Abs(value)
            value *= 10 ^ decimals
            value += 0.5
            value = Math.Floor(value) / 10 ^ decimals
            dRet = tmpStr * value
        Catch ex As Exception

        End Try
        Return dRet

    End Function

    ''' <summary>
    ''' Blank or whitespace-only paths give False without touching the file system.
    ''' </summary>
    Public Function FileExists(FileFullPath As String) As Boolean
        If Trim(FileFullPath) = "" Then Return False
        Dim fi As New FileInfo(FileFullPath)
        Return fi.Exists
    End Function

    ''' <summary>
    ''' Option Compare Text makes the Case labels case-insensitive, so "ja" and "YES" count as True.
    ''' Anything not listed goes through the late-bound Boolean conversion of the original value, so
    ''' "2" gives True. A value that cannot be converted falls into the Catch and gives False.
    ''' </summary>
    Public Function c_bool(v) As Boolean
        Dim bRet As Boolean = False
        Try
            Dim s As String = c_str(v)

            Select Case s
                Case "Ja", "Yes", "True", "Wahr", "X", "J", "Y"
                    bRet = True
                Case "-1"
                    bRet = True
                Case "Nein", "No", "False", "unwahr", "O", "N", "0"
                    bRet = False
                Case "Null"
                    bRet = False

                Case Else
                    bRet = v

            End Select

        Catch ex As Exception

        End Try
        Return bRet

    End Function

    ''' <summary>
    ''' Overload for arbitrary values; v.ToString resolves to the String overload below. Nothing
    ''' throws in ToString and yields 0.
    ''' </summary>
    Public Function ExtractNum(ByVal v As Object) As Long
        Dim lRet As Long = 0
        Try
            lRet = ExtractNum(v.ToString)

        Catch ex As Exception

        End Try
        Return lRet

    End Function
    ''' <summary>
    ''' Culture-aware, case-insensitive equality. A Nothing first argument throws inside and gives
    ''' False, even when both arguments are Nothing.
    ''' </summary>
    Public Function strVergleich(s1 As String, s2 As String) As Boolean
        Dim bRet As Boolean = False
        Try
            bRet = s1.Equals(s2, StringComparison.CurrentCultureIgnoreCase)
        Catch ex As Exception

        End Try
        Return bRet

    End Function

    ''' <summary>
    ''' Removes only letters, so digits, signs and punctuation stay and must form a valid Int32.
    ''' "A1B2" gives 12 and "AB-12" gives -12. "12.5", or a value outside the Int32 range, fails
    ''' TryParse and gives 0.
    ''' </summary>
    Public Function ExtractNum(s As String) As Long
        Dim lRet As Long = 0
        Try
            Dim sb As New System.Text.StringBuilder()
            ' StringBuilders are better to build strings without unnecessary
            ' allocations over and over again.
            For Each c As Char In s ' Loop through all characters.
                If Char.IsLetter(c) = False Then
                    sb.Append(c)
                End If
            Next
            s = sb.ToString()
            Dim i As Integer
            Int32.TryParse(s, i)
            lRet = i

        Catch ex As Exception

        End Try
        Return lRet

    End Function

    ''' <summary>
    ''' Goes through c_lng, so fractions round the same way. A value outside the Integer range
    ''' raises an overflow that On Error Resume Next turns into 0.
    ''' </summary>
    Public Function c_int(v) As Integer
        On Error Resume Next
        c_int = CType(c_lng(v), Integer)

    End Function

    ''' <summary>
    ''' Keeps only the time of day and moves it onto 1899-12-30, the OLE Automation zero date, so
    ''' the result compares and stores as a pure time.
    ''' </summary>
    Public Function c_Time(d As Date) As Date?
        On Error Resume Next

        Dim Culture As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim dRet As Date? = New Date(1899, 12, 30, d.Hour, d.Minute, d.Second)
        Return dRet

    End Function
    ''' <summary>
    ''' The working set is converted to megabytes, and a full collection is forced only above
    ''' dMaxMB. Waiting for finalizers lets the objects they release be reclaimed by a later
    ''' collection.
    ''' </summary>
    Public Sub SpeicherCheck(dMaxMB As Integer)
        Try
            ' aktuelle Speicherauslastung abfragen
            Dim ausgelastet As Integer = c_int(Process.GetCurrentProcess().WorkingSet64 / 1024 / 1024)

            ' Speicherbereinigung durchführen
            If ausgelastet > dMaxMB Then
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End If
        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' c_Date returns the default Date on unparsable input, so a bad string gives midnight on the
    ''' base date rather than Nothing.
    ''' </summary>
    Public Function c_timeFromStr(sDate As String) As Date?
        Dim dRet As Date?
        Try
            Dim dTmp As Date = c_Date(sDate)
            dTmp = New Date(1899, 12, 30, dTmp.Hour, dTmp.Minute, dTmp.Second)
            dRet = dTmp
        Catch ex As Exception

        End Try
        Return dRet

    End Function

    ''' <summary>
    ''' Like c_Time but also drops the seconds, so 14:35:59 becomes 14:35:00 on 1899-12-30.
    ''' </summary>
    Public Function c_time_hhnn(dat As Date) As Date
        Dim dRet As Date
        Try
            dRet = New Date(1899, 12, 30, dat.Hour, dat.Minute, 0)
        Catch ex As Exception

        End Try
        Return dRet

    End Function
    ''' <summary>
    ''' Keeps the calendar day and sets the time to midnight.
    ''' </summary>
    Public Function c_DateOnly(dat As Date) As Date
        Dim dRet As Date
        Try
            dRet = New Date(dat.Year, dat.Month, dat.Day)
        Catch ex As Exception

        End Try
        Return dRet

    End Function

    ''' <summary>
    ''' CDate parses with the current culture. On failure the function keeps its default value, the
    ''' default Date.
    ''' </summary>
    Public Function c_Date(v) As Date
        On Error Resume Next
        c_Date = CDate(v)

    End Function
    ''' <summary>
    ''' Parses with the invariant culture and, by default, a day.month.year layout with a 24-hour
    ''' time. When parsing fails, TryParseExact leaves DateTime.MinValue in dRet, and that is what
    ''' is returned.
    ''' </summary>
    Public Function c_DateExact(sDate As String, Optional sFormat As String = "dd.MM.yyyy HH:mm:ss") As Date
        Dim dRet As Date = Nothing
        Try
            If Date.TryParseExact(sDate, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dRet) Then
            End If

        Catch ex As Exception

        End Try
        Return dRet

    End Function

    ''' <summary>
    ''' c_Date parses this ISO-style text, giving the first day of 1899 as a marker value.
    ''' </summary>
    Public Function GetNulldate() As Date
        On Error Resume Next

        GetNulldate = c_Date("1899-01-01")
    End Function

    ''' <summary>
    ''' Joins both values as text in the current culture and parses the result again. If the
    ''' combined text cannot be parsed, the default Date is returned.
    ''' </summary>
    Public Function c_DateAdd(dDate As Date, dTime As Date) As Date
        On Error Resume Next

        c_DateAdd = c_Date(dDate & " " & dTime)

    End Function
    ''' <summary>
    ''' DBNull gives Nothing. Otherwise the value must match "dd.MM.yyyy HH:mm:ss" in the invariant
    ''' culture, and only its time of day is kept, on the 1899-12-30 base date.
    ''' </summary>
    Public Function c_TimeJson(obj) As Date?
        On Error Resume Next


        Dim Culture As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim dRet As Date?

        If Not IsDBNull(obj) Then
            dRet = DateTime.ParseExact(obj.ToString, "dd.MM.yyyy HH:mm:ss", Culture)
            Dim dZeit As Date = dRet
            dZeit = New Date(1899, 12, 30, dZeit.Hour, dZeit.Minute, dZeit.Second)
            dRet = dZeit
        End If
        Return dRet
    End Function

    ''' <summary>
    ''' DBNull gives Nothing. The time is dropped by formatting the parsed value as a short date
    ''' string and converting that string back to a Date in the current culture.
    ''' </summary>
    Public Function c_DateJson(obj) As Date?
        On Error Resume Next

        Dim Culture As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim dRet As Date?
        If Not IsDBNull(obj) Then
            Dim dZeit As Date = DateTime.ParseExact(obj.ToString, "dd.MM.yyyy HH:mm:ss", Culture)
            Dim dDatum As Date = dZeit.ToShortDateString
            dRet = dDatum
        End If
        Return dRet
    End Function

    ''' <summary>
    ''' CLng rounds halves to even, so 2.5 gives 2 and 3.5 gives 4. Unconvertible input leaves 0.
    ''' </summary>
    Public Function c_lng(v) As Long
        On Error Resume Next
        c_lng = CLng(v)
    End Function
    ''' <summary>
    ''' Conversion errors and infinite results both map to 0, so callers never receive infinity from
    ''' here.
    ''' </summary>
    Public Function c_dbl(v) As Double
        Dim dRet As Double = 0
        Try

            dRet = CDbl(v)
            If Double.IsInfinity(dRet) Then dRet = 0
        Catch ex As Exception
            dRet = 0
        End Try

        Return dRet

    End Function
    ''' <summary>
    ''' Len accepts any value; Nothing gives 0.
    ''' </summary>
    Public Function c_len(v) As Long
        On Error Resume Next

        c_len = Len(v)

    End Function
    ''' <summary>
    ''' A negative length makes Left throw and gives "".
    ''' </summary>
    Public Function c_left(v As Object, iLen As Integer) As String
        Dim sRet As String = ""
        Try
            sRet = Left(c_str(v), iLen)
        Catch ex As Exception

        End Try
        Return sRet

    End Function
    ''' <summary>
    ''' Single-quoted literal in "yyyy-MM-dd HH:mm:ss" form, for direct insertion into MySQL
    ''' statements.
    ''' </summary>
    Public Function c_MySQLDateTime(d As Date) As String
        On Error Resume Next
        Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss") & "'"

    End Function
    ''' <summary>
    ''' Turns Access-style wildcards into SQL LIKE wildcards and square brackets into backticks, so
    ''' "Mü*er?" becomes "Mü%er_". "#", the Access single-digit wildcard, becomes "_", which matches
    ''' any single character.
    ''' </summary>
    Public Function c_MySQLFilter(vFilter) As String
        On Error Resume Next
        Dim sRet As String = c_str(vFilter)
        sRet = sRet.Replace("*", "%")
        sRet = sRet.Replace("?", "_")
        sRet = sRet.Replace("#", "_")
        sRet = sRet.Replace("[", "`")
        sRet = sRet.Replace("]", "`")

        Return sRet

    End Function

    ''' <summary>
    ''' Removes quote, bracket and backtick characters entirely rather than escaping them, so
    ''' "O'Neil" becomes "ONeil". Errors are reported through msgError and give "".
    ''' </summary>
    Public Function c_SQLValue(s As String) As String
        Dim sRet As String = ""
        Try
            s = c_str(s)
            s = s.Replace("'", "")
            s = s.Replace("""", "")
            s = s.Replace("[", "")
            s = s.Replace("]", "")
            s = s.Replace("`", "")
            sRet = s
        Catch ex As Exception
            msgError(ex, "")
            Return ""
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' A value that already starts with "#" is taken as a finished literal. Anything else is parsed
    ''' with c_Date and written as an Access/Jet literal #M/d/yyyy#. The escaped slash keeps "/"
    ''' literal instead of the culture's date separator.
    ''' </summary>
    Public Function c_sqlDate(v) As String
        Dim sRet As String = ""
        Try
            If Left(c_str(v), 1) = "#" Then
                sRet = c_str(v)
            Else
                sRet = Format(c_Date(v), "\#M\/d\/yyyy\#")
            End If
        Catch ex As Exception

        End Try

        c_sqlDate = sRet

    End Function
    ''' <summary>
    ''' Same #M/d/yyyy# literal for a typed Date, without the parse step.
    ''' </summary>
    Public Function c_sqlDate(d As Date) As String
        Dim sRet As String = ""
        Try
            sRet = d.ToString("\#M\/d\/yyyy\#")
        Catch ex As Exception

        End Try

        c_sqlDate = sRet

    End Function
    ''' <summary>
    ''' Access/Jet literal with the time in 24-hour form.
    ''' </summary>
    Public Function c_sqlDateTime(d As Date) As String
        Dim sRet As String = ""
        Try
            sRet = d.ToString("\#M\/d\/yyyy HH:mm:ss\#")
        Catch ex As Exception

        End Try

        c_sqlDateTime = sRet

    End Function
    ''' <summary>
    ''' Nothing makes ToString throw and gives ""; DBNull gives "" through its own ToString.
    ''' </summary>
    Public Function c_str(v) As String
        Dim sRet As String = ""
        Try

            sRet = v.ToString
        Catch ex As Exception

        End Try
        Return sRet

    End Function

    ''' <summary>
    ''' The negative lookahead matches each character outside the allowed set, and the + removes
    ''' whole runs of them. The allowed set is the printable ASCII range from space to tilde, the
    ''' listed umlauts and symbols, carriage return and line feed. Tabs and other control characters
    ''' are removed. Nothing input makes Replace throw and gives "".
    ''' </summary>
    Public Function strClean(strToclean)

        Dim strReturn As String = ""

        Try
            Dim strPattern As String = ""

            'Wenn alles entfernt werden soll, was nicht explizit erwünscht ist
            strPattern = "(?:(?![ -~äüöÄÜÖß@€©²³¼½¾Øø\r?\n])[\s\S])+"

            Dim rgx As New Regex(strPattern)
            strReturn = rgx.Replace(strToclean, "")

        Catch ex As Exception

        End Try

        Return strReturn

    End Function

#Region "Plaintext und Richtext"


    ''' <summary>
    ''' Trailing blanks are trimmed, then every line-break form is reduced to a single "|" marker so
    ''' the three variants are handled once. A literal "|" in the input is therefore also treated as
    ''' a line break.
    ''' </summary>
    Public Function plaintext_2HTMLFormat(s) As String
        Dim sRet As String = ""
        Try
            sRet = c_str(s)
            sRet = RTrim(sRet)
            sRet = Replace(sRet, vbCrLf, "|", , , vbTextCompare)
            sRet = Replace(sRet, vbCr, "|", , , vbTextCompare)
            sRet = Replace(sRet, vbLf, "|", , , vbTextCompare)

            ' With the HTMLRichtext setting on, each line becomes its own div: "a", CRLF, "b"
            ' turns into "<div>a</div>", CRLF, "<div>b</div>". Otherwise the markers are turned
            ' back into CRLF.
            If cEinst.HTMLRichtext Then
                sRet = Replace(sRet, "|", "</div>" & vbCrLf & "<div>", , , vbTextCompare)
                sRet = "<div>" & sRet & "</div>"
            Else
                sRet = Replace(sRet, "|", vbCrLf, , , vbTextCompare)
            End If

            sRet = c_str(sRet)

        Catch ex As Exception

        End Try
        Return sRet

    End Function
    ''' <summary>
    ''' Reverses plaintext_2HTMLFormat. Text without a div pair is returned unchanged; otherwise
    ''' only the part between the first "&lt;div&gt;" and the last "&lt;/div&gt;" is kept.
    ''' </summary>
    Public Function plaintext(txt As String) As String
        Dim sRet As String = ""
        Try

            Dim iFound As Integer = 0
            sRet = txt
            If sRet Like "*<div>*</div>*" Then
                iFound = InStr(sRet, "<div>")
                sRet = Mid(sRet, iFound + 5)
                iFound = InStrRev(sRet, "</div>")
                sRet = Left(sRet, iFound - 1)
                ' Source line breaks are dropped because in this HTML only div boundaries, list
                ' items and list ends mark lines. A few entities are decoded, and those boundaries
                ' then become "|" markers.
                sRet = sRet.Replace(vbCrLf, "")
                sRet = sRet.Replace(vbLf, "")
                sRet = sRet.Replace(vbCr, "")
                sRet = sRet.Replace("&nbsp;", " ")
                sRet = sRet.Replace("&amp;", "&")
                sRet = sRet.Replace("&quot;", """")
                sRet = sRet.Replace("&lt;", "<")
                sRet = sRet.Replace("&gt;", ">")
                sRet = sRet.Replace("<div> </div>", "|")
                sRet = sRet.Replace("</div><div>", "|")
                sRet = sRet.Replace("</div>|<div>", "||")
                sRet = sRet.Replace("</div><div align=right>", "|")
                sRet = sRet.Replace("</div><div align=center>", "|")
                sRet = sRet.Replace("<li>", "|")
                sRet = sRet.Replace("</ul>", "|")
                sRet = sRet.Replace("</ol>", "|")

                Dim etxt() As String
                Dim etxt2 As String
                ' Each marker-separated piece loses its remaining tags, and the pieces are joined
                ' with CRLF, so "<div>a</div><div>b</div>" gives "a", CRLF, "b". Leading empty
                ' pieces vanish because the Len test only starts joining once text has been
                ' collected. Empty pieces later on stay as blank lines.
                etxt = Split(sRet, "|", , CompareMethod.Text)
                sRet = ""

                For Each etxt2 In etxt
                    etxt2 = Regex.Replace(etxt2, "<.*?>", "")
                    If Len(sRet) Then
                        sRet = sRet & vbCrLf & etxt2

                    Else
                        sRet = etxt2
                    End If
                Next
            End If


        Catch ex As Exception

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' Tokeniser: returns the text before the first sTrennz, matched case-insensitively, and writes
    ''' the trimmed rest back into sText. With "a; b;c" and ";" the result is "a" and sText becomes
    ''' "b;c"; a second call yields "b". Without a separator the whole text is returned and sText
    ''' becomes "".
    ''' </summary>
    Public Function af_txtTrennen(ByRef sText As String, sTrennz As String) As String
        Dim sRest As String
        Dim sTeil As String
        Dim lStelle As Long

        Try
            sRest = sText
            lStelle = InStr(1, sRest, sTrennz, CompareMethod.Text)

            If lStelle <> 0 Then
                sTeil = Left(sRest, lStelle - 1)
                sRest = Mid(sRest, lStelle + Len(sTrennz))
            Else
                sTeil = sRest
                sRest = ""
            End If

            sText = Trim(sRest)
            af_txtTrennen = sTeil

        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' If the input is not valid Base64, the decode fails, On Error Resume Next skips the
    ''' assignment and the original text comes back unchanged. Bytes are read with Encoding.Default,
    ''' matching c_StrToBase64.
    ''' </summary>
    Public Function c_Base64ToStr(sText As String) As String
        On Error Resume Next

        Dim sret As String = sText
        Dim data As Byte() = Convert.FromBase64String(sText)
        sret = Encoding.Default.GetString(data)
        Return sret

    End Function


#End Region

#Region "Enum-Konvertierungen"

#Region "c_BelegNrPrefix"


    ''' <summary>
    ''' Unknown types give "", and Option Compare Text lets the Case labels match regardless of
    ''' case.
    ''' </summary>
    Public Function c_BelegNrPrefix(sBelegart As String) As String
        On Error Resume Next
        Select Case sBelegart
            Case "Auftrag"
                c_BelegNrPrefix = "A"
            Case "WaBericht"
                c_BelegNrPrefix = "W"
            Case Else
                c_BelegNrPrefix = ""
        End Select
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Form-style encoding: spaces become "+" and reserved characters become percent escapes.
    ''' </summary>
    Public Function c_UriStr(s As String) As String
        Dim sRet As String = ""
        Try
            sRet = WebUtility.UrlEncode(s)
        Catch ex As Exception

        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Strips braces, spaces and the literal word GUID. The match is case-sensitive, as
    ''' String.Replace is, so "{ABC-1}" and "GUID{ABC-1}" both give "ABC-1".
    ''' </summary>
    Public Function c_GUID2Str(vGUID) As String
        Dim sRet As String
        Try
            Dim sGuid As String = c_str(vGUID)
            sGuid = sGuid.Replace("{", "")
            sGuid = sGuid.Replace("}", "")
            sGuid = sGuid.Replace(" ", "")
            sGuid = sGuid.Replace("GUID", "")
            sRet = sGuid

        Catch ex As Exception

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' A missing key gives "". Scalar values come back without JSON quotes; objects and arrays come
    ''' back as formatted JSON text.
    ''' </summary>
    Public Function jObj_getStr(jObj As JObject, sKey As String) As String
        Dim sRet As String = ""
        Try
            If jObj.Item(sKey) IsNot Nothing Then
                sRet = jObj.Item(sKey).ToString
            End If
        Catch ex As Exception

        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Expects the c_DateExact default layout "dd.MM.yyyy HH:mm:ss". A missing key gives the
    ''' default Date and an unparsable value gives DateTime.MinValue, which is the same value.
    ''' </summary>
    Public Function jObj_getDate(jObj As JObject, sKey As String) As Date
        Dim dRet As Date
        Try
            If jObj.Item(sKey) IsNot Nothing Then
                Dim sDate As String = jObj.Item(sKey).ToString
                dRet = c_DateExact(sDate)

            End If
        Catch ex As Exception

        End Try
        Return dRet
    End Function

    ''' <summary>
    ''' Missing or non-numeric values give 0 through c_int.
    ''' </summary>
    Public Function jObj_getInt(jObj As JObject, sKey As String) As Integer
        Dim iRet As Integer = 0
        Try
            If jObj.Item(sKey) IsNot Nothing Then
                Dim sVal As String = jObj.Item(sKey).ToString
                iRet = c_int(sVal)

            End If
        Catch ex As Exception

        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Missing keys give 0. The text is converted with the current culture by c_dbl.
    ''' </summary>
    Public Function jObj_getdbl(jObj As JObject, sKey As String) As Double
        Dim dRet As Double = 0
        Try
            If jObj.Item(sKey) IsNot Nothing Then
                Dim sVal As String = jObj.Item(sKey).ToString
                dRet = c_dbl(sVal)

            End If
        Catch ex As Exception

        End Try
        Return dRet
    End Function
    ''' <summary>
    ''' The value's text goes through c_bool, so "Ja", "true" or "-1" count as True and a missing
    ''' key counts as False.
    ''' </summary>
    Public Function jObj_getBool(jObj As JObject, sKey As String) As Boolean
        Dim bRet As Boolean = False
        Try
            If jObj.Item(sKey) IsNot Nothing Then
                Dim sVal As String = jObj.Item(sKey).ToString
                bRet = c_bool(sVal)

            End If
        Catch ex As Exception

        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' With bAnsi the text is written with code page 1252. Otherwise File.WriteAllText uses UTF-8
    ''' without a byte order mark. Existing files are overwritten, and write errors are ignored.
    ''' </summary>
    Public Sub File_WriteAllText(sFilename As String, sText As String, Optional bAnsi As Boolean = False)
        Try
            If bAnsi Then
                Dim iso8859_1 As Encoding = System.Text.Encoding.GetEncoding(1252)
                File.WriteAllText(sFilename, sText, iso8859_1)
            Else
                File.WriteAllText(sFilename, sText)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Both parts are trimmed with str_Trim. An empty part yields the other alone; otherwise the
    ''' two are joined with an empty line between them. A non-zero lmaxLen cuts the result and
    ''' appends a note, so the text can end up longer than lmaxLen: with a limit of 5, "abc" and
    ''' "def" give "abc", CRLF, then the note.
    ''' </summary>
    Public Function str_sNLNLs(v1 As String, v2 As String, Optional lmaxLen As Integer = 0) As String
        On Error Resume Next
        Dim s1 As String = str_Trim(v1)
        Dim s2 As String = str_Trim(v2)
        Dim sret As String
        If Len(s1) Then
            If Len(s2) Then
                sret = s1 & vbNewLine & vbNewLine & s2
            Else
                sret = s1
            End If
        Else
            sret = s2
        End If

        If lmaxLen <> 0 Then
            If Len(sret) > lmaxLen Then
                sret = Left(sret, lmaxLen) & " ... #Text gekürzt " & lmaxLen & " Zeichen#"
            End If
        End If

        Return sret

    End Function
    ''' <summary>
    ''' Rebuilding the Date from its parts drops the fraction of a second rather than rounding it,
    ''' so 12:00:00.9 becomes 12:00:00.
    ''' </summary>
    Public Function c_DateRoundSec(v) As Date
        Try
            c_DateRoundSec = c_Date(v)
            c_DateRoundSec = New Date(c_DateRoundSec.Year, c_DateRoundSec.Month, c_DateRoundSec.Day, c_DateRoundSec.Hour, c_DateRoundSec.Minute, c_DateRoundSec.Second)

        Catch ex As Exception

        End Try
        Return c_DateRoundSec

    End Function

    ''' <summary>
    ''' Single-quoted, date-only literal for MySQL statements.
    ''' </summary>
    Public Function c_MySQLDate(d As Date) As String
        On Error Resume Next
        Return "'" & d.ToString("yyyy-MM-dd") & "'"

    End Function

    ''' <summary>
    ''' Returns Nothing, which as a Date is the default value DateTime.MinValue.
    ''' </summary>
    Public Function getDBNullDate() As Date
        Try
            Dim dbNullDate As Date = c_Date("1899-12-31")
        Catch ex As Exception

        End Try


        Return Nothing

    End Function

    ''' <summary>
    ''' Counterpart of c_Base64ToStr. Both use Encoding.Default, so text round-trips only for
    ''' characters that encoding can represent.
    ''' </summary>
    Public Function c_StrToBase64(sText As String) As String
        On Error Resume Next


        Dim byte1 As Byte() = System.Text.Encoding.Default.GetBytes(sText)
        Return Convert.ToBase64String(byte1)

    End Function

    ''' <summary>
    ''' sArgs holds "|"-separated name=value pairs. The name is matched with Like, so matching is
    ''' case-insensitive and wildcard characters in sWertName act as patterns. The loop does not
    ''' stop early, so the last match wins. The value is everything after the first "=", so "b=x=y"
    ''' yields "x=y". A missing name gives "".
    ''' </summary>
    Public Function sArgs_GetValue(sArgs As String, sWertName As String) As String
        On Error GoTo L1
        Dim sWert As String = ""
        Dim sArg() As String
        Dim i As Integer

        Dim iFound As Integer
        sArg = Split(sArgs, "|")

        For i = 0 To UBound(sArg)
            If sArg(i) Like sWertName & "=*" Then
                iFound = InStr(sArg(i), "=")
                If iFound Then
                    iFound = InStr(sArg(i), "=")
                    If iFound Then
                        sWert = Mid(sArg(i), iFound + 1)
                    End If
                End If
            End If
        Next

        sArgs_GetValue = sWert
        Exit Function
L0:
        Exit Function
' Any runtime error leaves through L0 and returns the function's default value.
L1:
        If Err.Number = 0 Then
            Resume Next
        End If
        Resume L0
        Resume

    End Function
    ''' <summary>
    ''' Updates or appends a pair in the same "|"-separated format. Every existing entry with the
    ''' name is overwritten. A successful call returns text ending in "|", because "a=1" becomes
    ''' "a=1|" before splitting.
    ''' </summary>
    Public Function sArgs_SetValue(sArgs As String, sWertName As String, sWert As String) As String
        On Error GoTo L1
        If Len(sArgs) Then
            If Right(sArgs, 1) <> "|" Then
                sArgs = sArgs & "|"
            End If
        End If

        Dim iImax As Integer
        Dim bFound As Integer
        Dim sArg() As String
        Dim i As Integer
        sArg = Split(sArgs, "|")
        iImax = UBound(sArg)
        If iImax < 0 Then
            iImax = 0
        Else

            For i = 0 To iImax
                If sArg(i) Like sWertName & "=*" Then
                    bFound = True
                    sArg(i) = sWertName & "=" & sWert
                End If
            Next
        End If

        ' The split ends with an empty element, and the new pair goes into that slot. Growing the
        ' array by one keeps a new empty last element, so adding b=2 to "a=1" gives "a=1|b=2|".
        ' For an empty sArgs, the single empty element is used and the result is "b=2|".
        If Not bFound Then
            ReDim Preserve sArg(iImax + 1)
            sArg(iImax) = sWertName & "=" & sWert
        End If
        sArgs = Join(sArg, "|")
        sArgs_SetValue = sArgs
L0:
        Exit Function
L1:
        If Err.Number = 0 Then
            Resume Next
        End If
        Resume L0

    End Function

    ''' <summary>
    ''' File.Exists itself returns False for invalid or inaccessible paths; the Catch is a further
    ''' guard.
    ''' </summary>
    Public Function File_isExist(sFullfilename As String) As Boolean

        Dim dict As New Dictionary(Of String, String)

        Try
            File_isExist = File.Exists(sFullfilename)
        Catch ex As Exception
            File_isExist = False
        End Try

    End Function

    ''' <summary>
    ''' Directory counterpart of File_isExist.
    ''' </summary>
    Public Function Path_isExist(sPath As String) As Boolean

        Dim dict As New Dictionary(Of String, String)

        Try
            Path_isExist = System.IO.Directory.Exists(sPath)
        Catch ex As Exception
            Path_isExist = False
        End Try

    End Function
    ''' <summary>
    ''' CreateDirectory also creates missing parent folders. True means the folder exists
    ''' afterwards; False means creation failed.
    ''' </summary>
    Public Function Path_Create(sPath As String) As Boolean

        Dim dict As New Dictionary(Of String, String)

        Try
            If Not System.IO.Directory.Exists(sPath) Then
                System.IO.Directory.CreateDirectory(sPath)
            End If

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Scans back from the end to the last separator and keeps what follows, so "C:\a\b.txt" gives
    ''' "b.txt". Backslashes take priority, and "/" is searched only when no backslash is present. A
    ''' separator only at the first position gives "", and text without a separator is returned
    ''' unchanged.
    ''' </summary>
    Public Function file_GetFilename(strPath As String) As String
        Dim dict As New Dictionary(Of String, String)

        Dim l As Long
        Try

            If InStr(strPath, "\") Then ' Pfadangabe
                l = Len(strPath)
                Do While Mid(strPath, l, 1) <> "\" And l > 0
                    l = l - 1
                Loop
                If l > 1 Then
                    strPath = Mid(strPath, l + 1)
                Else
                    strPath = ""
                End If
            ElseIf InStr(strPath, "/") Then ' Pfadangabe

                l = Len(strPath)
                Do While Mid(strPath, l, 1) <> "/" And l > 0
                    l = l - 1
                Loop
                If l > 1 Then
                    strPath = Mid(strPath, l + 1)
                Else
                    strPath = ""
                End If
            Else ' kein Pfad
            End If

            Return strPath

        Catch ex As Exception
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Returns the text after the last dot, without the dot, so "a.b.txt" gives "txt". No dot, or a
    ''' dot only at the first position as in ".ini", gives "".
    ''' </summary>
    Public Function File_GetExt(sFullFileName As String) As String
        Dim dict As New Dictionary(Of String, String)

        Try
            If InStr(sFullFileName, ".") Then ' Extension
                Dim l As Integer = Len(sFullFileName)
                Do While Mid(sFullFileName, l, 1) <> "." And l > 0
                    l = l - 1
                Loop
                If l > 1 Then
                    sFullFileName = Mid(sFullFileName, l + 1)
                Else
                    sFullFileName = ""
                End If
            Else ' keine Extension
                sFullFileName = ""
            End If
            File_GetExt = sFullFileName
        Catch ex As Exception
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Dir keeps its search state between calls, so Dir() continues the listing started with the
    ''' filter, and no other Dir call may run in between. The number of deleted files is returned,
    ''' also when an error ends the loop early.
    ''' </summary>
    Public Function Files_Delete(sFileFilter As String, sPath As String, iAbTageAlt As Integer) As Integer
        Dim iRet As Integer = 0
        Try
            Dim sTmp As String = Dir(c_path(sPath) & sFileFilter, vbNormal)
            While c_len(sTmp)
                Dim fi As New FileInfo(c_path(sPath) & sTmp)

                ' The cutoff is midnight of today minus iAbTageAlt days. With 7, files last
                ' written before the start of the day one week back are deleted.
                If fi.LastWriteTime < Date.Today.AddDays(iAbTageAlt * -1) Then
                    iRet = iRet + 1
                    fi.Delete() ' Loeschen
                End If


                sTmp = Dir()
            End While
        Catch ex As Exception

        End Try
        Files_Delete = iRet
    End Function

    ''' <summary>
    ''' File.Delete does not throw for a file that is already gone, so a missing file in an existing
    ''' folder also gives True.
    ''' </summary>
    Public Function File_Delete(sFileName As String) As Boolean
        Dim bRet As Boolean = False
        Try
            System.IO.File.Delete(sFileName)
            bRet = True
        Catch ex As Exception

        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Errors leave the default Date.
    ''' </summary>
    Public Function File_CreationTime(sFileName As String) As Date
        Dim dRet As Date
        Try
            Dim fi As New IO.FileInfo(sFileName)
            dRet = fi.CreationTime
        Catch ex As Exception
        End Try
        Return dRet
    End Function

    ''' <summary>
    ''' Strips both folder and extension, so "C:\dir\report.final.pdf" gives "report.final". Only
    ''' "\" counts as a folder separator here. A name whose only dot is the first character becomes
    ''' "".
    ''' </summary>
    Public Function File_GetName(strPath As String) As String
        Dim dict As New Dictionary(Of String, String)

        Dim l As Long
        Try

            ' Pfadangabe entfernen, falls vorhanden
            If InStr(strPath, "\") Then ' Pfadangabe
                l = Len(strPath)
                Do While Mid(strPath, l, 1) <> "\" And l > 0
                    l = l - 1
                Loop
                If l > 1 Then
                    strPath = Mid(strPath, l + 1)
                End If
            End If

            ' Extension entfernen, falls vorhanden
            If InStr(strPath, ".") Then ' Extension
                l = Len(strPath)
                Do While Mid(strPath, l, 1) <> "." And l > 0
                    l = l - 1
                Loop
                If l > 1 Then
                    strPath = Left(strPath, l - 1)
                Else
                    strPath = ""
                End If
            End If
            File_GetName = strPath

        Catch ex As Exception
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Lists every address of the local host, IPv4 and IPv6 alike, separated by "; ". Lookup errors
    ''' are reported and give "".
    ''' </summary>
    Public Function getIPAddress() As String
        Dim sRet As String = ""
        Try
            Dim strHostName As String = System.Net.Dns.GetHostName()
            Dim strIPAddress As IPHostEntry = Dns.GetHostEntry(strHostName)
            Dim arrIP As IPAddress() = strIPAddress.AddressList
            Dim i As Integer
            For i = 0 To arrIP.Length - 1
                If sRet = "" Then
                    sRet = sRet & arrIP(i).ToString
                Else
                    sRet = sRet & "; " & arrIP(i).ToString
                End If
            Next
        Catch ex As Exception
            msgError(ex, "")

        End Try
        Return sRet

    End Function

    ''' <summary>
    ''' Machine name as the VB My namespace reports it.
    ''' </summary>
    Function getHostname() As String
        getHostname = My.Computer.Name

    End Function
    ''' <summary>
    ''' Name of the user the process runs under.
    ''' </summary>
    Function getUser() As String
        getUser = System.Environment.UserName
    End Function

    ''' <summary>
    ''' Increments a code like an odometer, working from the right: digits run 0 to 9 and letters A
    ''' to Z, each wrapping and carrying to the left. "A9" gives "B0", "AZ" gives "BA", and "ZZ"
    ''' wraps to "AA" without growing. The input is upper-cased, and other characters are passed
    ''' over by the carry. A space reached by the carry becomes "1" or "A" depending on the
    ''' character to its right, so " 9" gives "10".
    ''' </summary>
    Function StrInc(s As String) As String
        Dim sRet As String = ""
        Try


            Dim i As Integer
            Dim bCont As Integer
            Dim t As String
            Dim sTmp As String

            sTmp = UCase(s)

            ' -1 is VB's True; the loop runs while a carry is pending and characters remain.
            bCont = -1 'True 
            i = Len(sTmp)

            Do While bCont And i > 0
                t = Mid(sTmp, i, 1)

                If IsNumeric(t) Then
                    If t <> "," Then
                        If t < "9" Then
                            t = Chr(Asc(t) + 1)
                            bCont = False
                        Else
                            t = "0"
                        End If
                    End If
                ElseIf t >= "A" And t <= "Z" Then
                    If t < "Z" Then
                        t = Chr(Asc(t) + 1)
                        bCont = False
                    Else
                        t = "A"
                    End If
                Else
                    If t = " " And bCont Then
                        t = IIf(IsNumeric(Mid(sTmp, i + 1, 1)), "1", "A")
                        bCont = False
                    End If
                End If

                Mid(sTmp, i, 1) = t
                i = i - 1
            Loop
            sRet = sTmp

        Catch ex As Exception
            msgError(ex, "")

        End Try
        Return sRet

    End Function
    ''' <summary>
    ''' Applies StrInc iStufen times, then left-pads with spaces to iLen. The padding gives later
    ''' increments room to grow without changing the length: "  99" becomes " 100" because the carry
    ''' turns a padding space into "1". StrIncLen("9", 3, 1) gives " 10".
    ''' </summary>
    Public Function StrIncLen(s, iLen, iStufen) As String
        Dim sRet As String = ""
        Try


            Dim i As Integer
            Dim t As String

            t = s
            For i = 1 To iStufen
                t = StrInc(t)
            Next

            Do While Len(t) < iLen
                t = " " & t
            Loop

            sRet = t

        Catch ex As Exception
            msgError(ex, "")

        End Try
        Return sRet

    End Function

    ''' <summary>
    ''' Returns the surcharge amount, not the new price: EK 80 at rate 25 gives 20.00.
    ''' </summary>
    Function r_Aufschlag(EK, aufschlagsatz) As Double
        Dim dRet As Double = 0
        Try
            dRet = runden(c_dbl(EK) * c_dbl(aufschlagsatz) / 100, 2)
        Catch ex As Exception

        End Try

        Return dRet

    End Function
    ''' <summary>
    ''' A divisor of zero, or one that c_dbl cannot convert, returns Fehlerwert instead of dividing.
    ''' So does any error during the late-bound division. r_div(1, 0, -1) gives -1.
    ''' </summary>
    Public Function r_div(Dividend, divisor, Fehlerwert) As Double
        Try
            If c_dbl(divisor) = 0 Then
                r_div = Fehlerwert
            Else
                r_div = Dividend / divisor
            End If
        Catch ex As Exception
            r_div = Fehlerwert
        End Try
    End Function

    ''' <summary>
    ''' RTrim removes spaces only; trailing LF+CR pairs and then CR+LF pairs are cut repeatedly.
    ''' Spaces in front of the removed line breaks stay, so "abc " followed by CRLF becomes "abc ".
    ''' </summary>
    Public Function str_Trim(s As String) As String
        On Error Resume Next


        Dim sRet As String

        sRet = RTrim(s)

        Do While Right(sRet, 2) = vbLf & vbCr
            sRet = Left(sRet, Len(sRet) - 2)
        Loop
        Do While Right(sRet, 2) = vbCr & vbLf
            sRet = Left(sRet, Len(sRet) - 2)
        Loop

        Return sRet

    End Function
    ''' <summary>
    ''' Reverses str_Verschluesseln: Base64 decoding followed by the same XOR with sKey, since
    ''' applying the XOR twice restores the text.
    ''' </summary>
    Function str_Entschluesseln(s As String, sKey As String) As String
        Dim sRet As String = ""
        Try
            s = c_Base64ToStr(s)
            sRet = CharXor(s, sKey)
        Catch ex As Exception

        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' XORs with sKey and then Base64-encodes, so the result is printable even when the XOR
    ''' produces control characters.
    ''' </summary>
    Function str_Verschluesseln(s As String, sKey As String) As String
        Dim sRet As String = ""
        Try
            s = CharXor(s, sKey)
            Return c_StrToBase64(s)
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Joins with one space. Nothing makes ToString fail and leaves that part as Nothing, which Len
    ''' treats as empty.
    ''' </summary>
    Public Function str_sLeers(v1 As String, v2 As String) As String
        On Error Resume Next
        Dim s1 As String = v1.ToString
        Dim s2 As String = v2.ToString
        If Len(s1) Then
            If Len(s2) Then
                str_sLeers = s1 & " " & s2
            Else
                str_sLeers = s1
            End If
        Else
            str_sLeers = s2
        End If


    End Function
    ''' <summary>
    ''' Like str_sLeers but with a caller-chosen separator, placed only when both parts are
    ''' non-empty.
    ''' </summary>
    Public Function str_sTrenners(v1 As String, sTrenner As String, v2 As String) As String
        On Error Resume Next
        Dim s1 As String = c_str(v1)
        Dim s2 As String = c_str(v2)
        If Len(s1) Then
            If Len(s2) Then
                str_sTrenners = s1 & sTrenner & s2
            Else
                str_sTrenners = s1
            End If
        Else
            str_sTrenners = s2
        End If


    End Function

    ''' <summary>
    ''' Single-line-break variant of str_sNLNLs, with the same trimming and truncation note.
    ''' </summary>
    Public Function str_sNLs(v1 As String, v2 As String, Optional lmaxLen As Integer = 0) As String
        On Error Resume Next
        Dim s1 As String = str_Trim(v1)
        Dim s2 As String = str_Trim(v2)
        Dim sret As String
        If Len(s1) Then
            If Len(s2) Then
                sret = s1 & vbNewLine & s2
            Else
                sret = s1
            End If
        Else
            sret = s2
        End If

        If lmaxLen <> 0 Then
            If Len(sret) > lmaxLen Then
                sret = Left(sret, lmaxLen) & " ... #Text gekürzt " & lmaxLen & " Zeichen#"
            End If
        End If

        Return sret

    End Function

    ''' <summary>
    ''' Rounds to cents, then pushes any positive fraction up to the next quarter: 1.3 gives 1.5,
    ''' 1.76 gives 2, and 1.25 and whole numbers stay unchanged. Negative values have a negative
    ''' fraction, match no Case and keep their two-decimal value, so -1.3 stays -1.3.
    ''' </summary>
    Public Function rundenStd25(vZahl) As Double
        Dim dRet As Double = 0
        Try
            Dim dVor As Double = runden(vZahl, 2)
            Dim lGanze As Long
            Dim dDez As Double
            lGanze = CLng(Fix(dVor))
            dDez = dVor - lGanze
            Select Case True
                Case dDez > 0.75
                    dDez = 1
                Case dDez > 0.5
                    dDez = 0.75
                Case dDez > 0.25
                    dDez = 0.5
                Case dDez > 0
                    dDez = 0.25
            End Select
            dRet = lGanze + dDez
        Catch ex As Exception
            msgError(ex, "")

        End Try
        Return dRet

    End Function


    ''' <summary>
    ''' Derives a surcharge rate from purchase and sales price. If the previous rate still
    ''' reproduces dVK after rounding to cents, it is kept: EK 3, VK 4.00 and old rate 33.33 keep
    ''' 33.33 instead of becoming 33.3333. Otherwise the rate is (VK / EK - 1) * 100 to four places,
    ''' so EK 80 and VK 100 give 25. An EK or VK of zero gives 0.
    ''' </summary>
    Public Function r_Zuschlsatz(dEK As Double, dVK As Double, Optional dOldAufschlag As Double = 0) As Double
        Dim dRet As Double = 0
        Try
            Dim dNewAufschlag As Double


            If r_VK(dEK, dOldAufschlag) = dVK Then
                dRet = dOldAufschlag
            Else
                dNewAufschlag = r_div(dVK, dEK, 0)

                If dNewAufschlag = 0 Then dRet = 0 Else dRet = runden((dNewAufschlag - 1) * 100, 4)
            End If
        Catch ex As Exception

        End Try
        Return dRet

    End Function
    ''' <summary>
    ''' Discount as a percentage of the gross price, to four decimal places: 200 and 150 give 25. A
    ''' gross price of zero gives 0 through r_div.
    ''' </summary>
    Public Function r_Rabattsatz(dBrutto As Double, dNetto As Double) As Double
        Dim dRet As Double = 0
        Try

            dRet = runden(r_div(dBrutto - dNetto, dBrutto, 0) * 100, 4)

        Catch ex As Exception

        End Try
        Return dRet

    End Function
    ''' <summary>
    ''' Returns 0 when the weight or the quotation is not positive. Otherwise the weight times the
    ''' quotation's excess over the base, times VPE, is divided by 100 and then by CuRel, and
    ''' rounded to cents. Weight 10, quotation 800, base 150, VPE 1 and CuRel 100 give 0.65. A CuRel
    ''' of zero gives 0.
    ''' </summary>
    Function r_CuAufschlag(CuNotierung As Double, CuBasis As Double, CuGewicht As Double, CuRel As Double, PE As Double, VPE As Double) As Double
        Dim dRet As Double = 0
        Try


            Dim iStellen As Integer = 2
            If iStellen = 0 Then iStellen = 2 ' VBA-Compatibility


            Select Case True
                Case CuGewicht <= 0

                Case CuNotierung <= 0

                Case Else
                    dRet = CuGewicht * (CuNotierung - CuBasis) * VPE / 100
                    dRet = runden(r_div(dRet, CuRel, 0), iStellen)
            End Select

        Catch ex As Exception
            Debugger.Break()
        End Try
        Return dRet

    End Function
    ''' <summary>
    ''' Only the discount amount is rounded to cents before subtracting: 19.99 at 10 % gives 19.99 -
    ''' 2.00 = 17.99.
    ''' </summary>
    Function r_Brutto2Netto(BruttoPreis As Double, Rabattsatz As Double) As Double
        Dim dRet As Double = 0
        Try
            dRet = BruttoPreis - runden(Rabattsatz / 100 * BruttoPreis, 2)
        Catch ex As Exception
            Debugger.Break()
        End Try
        Return dRet
    End Function
    ''' <summary>
    ''' Appends the separator unless the text already ends with it; the default is "\", and other
    ''' separators such as "/" can be passed. Empty input stays empty rather than becoming a lone
    ''' separator.
    ''' </summary>
    Function c_path(Path As Object, Optional sSlash As String = "") As String
        Dim sRet As String = ""
        Try
            Dim sTmp As String = c_str(Path)
            If Len(sTmp) Then
                If Len(sSlash) = 0 Then sSlash = "\"
                If Right(sTmp, 1) <> sSlash Then sTmp = sTmp & sSlash
            End If

            sRet = sTmp
        Catch ex As Exception

        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' Converts EW to FW with the factor 1.95583, but keeps a given FW when it converts back to EW
    ''' at cent precision, so rounding does not drift. EW 10 with FW 19.55 keeps 19.55, because
    ''' 19.55 / 1.95583 rounds to 10.00. FW 0 is replaced by 19.56.
    ''' </summary>
    Private Function cur_EW2FW(EW, FW) As Double
        Dim oldFW As Double = 0
        Try
            If runden(FW / 1.95583, 2) = EW Then
                oldFW = FW
            Else
                oldFW = runden(EW * 1.95583, 2)
            End If
            Return oldFW
        Catch ex As Exception
            GoTo L0
        End Try
L0:
        Return oldFW
    End Function

    ''' <summary>
    ''' Sales price is EK * (1 + rate / 100), rounded to cents, so EK 80 at rate 25 gives 100.00. An
    ''' EK of zero gives 0; unconvertible input is reported and gives 0.
    ''' </summary>
    Public Function r_VK(EK, Zuschlsatz) As Double
        Dim dRet As Double = 0
        Try


            Dim AufschlagsSatz As Double = CDbl(Zuschlsatz)
            Dim WertEK As Double = CDbl(EK)

            If WertEK <> 0 Then
                dRet = runden(WertEK * (1 + AufschlagsSatz / 100), 2)
            End If

        Catch ex As Exception
            msgError(ex, "")
        End Try
        Return dRet
    End Function

    ''' <summary>
    ''' Same calculation as r_Zuschlsatz, including keeping the old rate when it still reproduces
    ''' VK, but this version reports errors through msgError.
    ''' </summary>
    Function cal_ZuschlSatz(EK As Double, VK As Double, OldAufschlag As Double) As Double
        Dim dRet As Double = 0
        Try


            Dim NewAufschlag As Double
            Dim tmpEK As Double = EK
            Dim tmpVK As Double = VK
            If r_VK(tmpEK, OldAufschlag) = tmpVK Then
                dRet = OldAufschlag
            Else
                NewAufschlag = r_div(tmpVK, tmpEK, 0)

                If NewAufschlag = 0 Then dRet = 0 Else dRet = runden((NewAufschlag - 1) * 100, 4)
            End If
        Catch ex As Exception
            msgError(ex, "")

        End Try
        Return dRet

    End Function

    ''' <summary>
    ''' XORs each character code with the key's codes, cycling through the key: for "xyz" with key
    ''' "ab" the pairs are x with a, y with b, z with a. The inner loop walks the key once, and the
    ''' outer loop restarts it until the text ends. An empty key leaves the text unchanged. s is
    ''' passed by value, so the caller's string is not altered.
    ''' </summary>
    Public Function CharXor(s As String, sKey As String) As String
        Dim sRet As String = ""
        Try


            Dim v As Integer
            Dim w As Integer
            Dim z As Integer

            z = 0
            v = Len(s)
            w = Len(sKey)

            If w Then
                While z < v
                    Dim i As Integer = 0
                    While i < w
                        z = z + 1
                        i = i + 1
                        Mid(s, z, 1) = Chr(Asc(Mid(s, z, 1)) Xor Asc(Mid(sKey, i, 1)))
                        If z = v Then
                            Exit While
                        End If
                    End While
                End While
            End If
            sRet = s
        Catch ex As Exception

        End Try
        Return sRet
    End Function


    ''' <summary>
    ''' Replaces each of \ / : ? * ^ " &lt; &gt; | with sChar, or removes them when sChar is empty,
    ''' so "a:b?.txt" gives "ab.txt".
    ''' </summary>
    Public Function File_CleanName(sFilename As String, Optional sChar As String = "") As String
        Dim sRet As String = ""
        Try
            sRet = System.Text.RegularExpressions.Regex.Replace(sFilename, "[\\/:?*^""<>|]", sChar)

        Catch ex As Exception

        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Size in bytes. For a missing file, reading Length throws and the function returns Nothing,
    ''' which is 0.
    ''' </summary>
    Public Function File_GetSize(sFileName As String) As Long
        Try

            Dim fi As Long = c_lng(My.Computer.FileSystem.GetFileInfo(sFileName).Length)
            Return fi

        Catch ex As Exception

        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' CLng rounds the megabyte value to the nearest whole number, halves to even, so 1.5 MB gives
    ''' 2 and 2.5 MB also gives 2. Errors give 0.
    ''' </summary>
    Public Function File_GetSizeMB(sFileName As String) As Long
        Try

            Dim fi As Long = c_lng(My.Computer.FileSystem.GetFileInfo(sFileName).Length / 1024 / 1024)
            Return fi

        Catch ex As Exception

        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Errors leave the default Date.
    ''' </summary>
    Public Function File_LastWriteTime(sFileName As String) As Date
        Dim dRet As Date
        Try
            Dim fi As New System.IO.FileInfo(sFileName)


            dRet = fi.LastWriteTime
        Catch ex As Exception
        End Try
        Return dRet
    End Function



    ''' <summary>
    ''' Kilobyte version, with the same rounding as File_GetSizeMB.
    ''' </summary>
    Public Function File_GetSizeKB(sFileName As String) As Long
        Try
            Dim fi As Long = c_lng(My.Computer.FileSystem.GetFileInfo(sFileName).Length / 1024)
            Return fi

        Catch ex As Exception

        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Overwrites the file with the given encoding. Using flushes and closes the writer even on
    ''' failure, and True means the write completed.
    ''' </summary>
    Public Function File_Write(sFileName As String, sStreamText As String, encod As Encoding) As Boolean
        Dim bRet As Boolean = False
        Try
            Using sWriter As New StreamWriter(sFileName, False, encod)
                sWriter.Write(sStreamText)
            End Using
            bRet = True
        Catch ex As Exception

        End Try
        Return bRet

    End Function


    ''' <summary>
    ''' Version of the assembly that contains this module, which can differ from the entry assembly
    ''' used by ApplicationPath.
    ''' </summary>
    Function AssemblyVersion() As String
        Dim sRet As String = ""
        Try
            Dim name As AssemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName()
            sRet = name.Version.ToString
        Catch ex As Exception

        End Try
        Return sRet

    End Function

    ''' <summary>
    ''' Standard 36-character hyphenated form.
    ''' </summary>
    Public Function GUID_Create() As String
        Dim sRet As String = ""
        Try
            sRet = Guid.NewGuid.ToString

        Catch ex As Exception

        End Try
        Return sRet

    End Function

    ''' <summary>
    ''' Starts the program without waiting. Using only releases the Process handle; the started
    ''' program keeps running. Start errors are reported and return False.
    ''' </summary>
    Public Function shell(sFileEXE As String, sArguments As String) As Boolean
        Try

            Dim startInfo As New ProcessStartInfo()
            startInfo.FileName = sFileEXE
            startInfo.Arguments = sArguments
            Using proc As Process = Diagnostics.Process.Start(startInfo)
            End Using
            shell = True

        Catch ex As Exception
            msgError(ex, "")
        End Try
    End Function

    ''' <summary>
    ''' Blocks the calling thread until the program exits. Start errors give False without a report.
    ''' </summary>
    Public Function ShellAndWait(sFileEXE As String, sArguments As String) As Boolean

        Try

            Dim proc As Process

            Dim FSI As New ProcessStartInfo

            FSI.FileName = sFileEXE
            FSI.Arguments = sArguments

            proc = New Process
            proc.StartInfo = FSI
            proc.Start()
            proc.WaitForExit()
            proc.Dispose()
            ShellAndWait = True

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Sorts the objects by the token under sKey using the default comparer, which works for scalar
    ''' values; missing keys give Nothing and sort first. Any failure, such as a non-object element,
    ''' returns a new empty JArray rather than the input.
    ''' </summary>
    Public Function JArr_OrderBy(jArr As JArray, sKey As String, Optional bDesc As Boolean = False) As JArray
        Dim lRet As New JArray
        Try
            Dim ls As List(Of JObject) = jArr.ToObject(Of List(Of JObject))

            If bDesc Then
                ls = ls.OrderByDescending(Function(x) x(sKey)).ToList()
            Else
                ls = ls.OrderBy(Function(x) x(sKey)).ToList()
            End If

            lRet = JArray.FromObject(ls)

        Catch ex As Exception

        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' Compares the string forms of both keys, so numbers sort as text and "10" comes before "9".
    ''' bDesc reverses only the first key; ties are always broken in ascending order of sKey2.
    ''' Errors give an empty JArray.
    ''' </summary>
    Public Function JArr_OrderBy(jArr As JArray, sKey1 As String, sKey2 As String, Optional bDesc As Boolean = False) As JArray
        Dim lRet As New JArray
        Try
            If bDesc Then
                Dim ls As IOrderedEnumerable(Of JObject) = jArr.Cast(Of JObject)().OrderByDescending(Function(x) CStr(x(sKey1))).ThenBy(Function(x) CStr(x(sKey2)))
                lRet = New JArray(ls)
            Else
                Dim ls As IOrderedEnumerable(Of JObject) = jArr.Cast(Of JObject)().OrderBy(Function(x) CStr(x(sKey1))).ThenBy(Function(x) CStr(x(sKey2)))
                lRet = New JArray(ls)
            End If

        Catch ex As Exception

        End Try
        Return lRet
    End Function

    ''' <summary>
    ''' SelectToken treats sOldKey as a JSON path, so nested properties can be renamed. The property
    ''' is replaced in place, keeping its value and position, and the same object is returned. A
    ''' missing key, or a path to something other than a property's value such as an array element,
    ''' leaves the object unchanged.
    ''' </summary>
    Public Function JObj_RenameToken(jObj As JObject, sOldKey As String, sNewKey As String) As JObject
        Dim jRet As JObject = jObj
        Try
            ' JToken schreiben, ansonsten null (leer)
            Dim token As JToken = jObj.SelectToken(sOldKey)

            If token IsNot Nothing Then
                Dim property_ As JProperty = DirectCast(token.Parent, JProperty)
                Dim renamed As New JProperty(sNewKey, DirectCast(property_, JProperty).Value)
                property_.Replace(renamed)
            End If
        Catch ex As Exception

        End Try
        Return jRet

    End Function
    ''' <summary>
    ''' Looks the property up by exact name and parses its text into a new JArray. The result is
    ''' therefore detached from jObj, and a string property holding array JSON also works. A missing
    ''' property or non-array content gives an empty JArray.
    ''' </summary>
    Public Function JObj_GetArray(jObj As JObject, sName As String, sOrderBy As String) As JArray
        'Returns: Array
        Dim lRet As New JArray
        Try
            Dim jt As JToken
            jt = jObj.GetValue(sName)
            If c_len(jt.ToString) > 0 Then
                lRet = JArray.Parse(jt.ToString)
            End If

        Catch ex As Exception
        End Try
        Return lRet

    End Function

End Module
