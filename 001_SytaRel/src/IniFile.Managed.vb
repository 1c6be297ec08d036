Option Explicit On
Option Strict On
Imports System.IO

''' <summary>
''' The profile functions of kernel32 exist only on Windows; elsewhere (Mono on Linux) IniFile
''' reads and writes the file itself, with the same rules: sections and keys ignore case, a
''' missing key gives the default, a Nothing value removes the key, a Nothing key the section.
''' </summary>
Partial Public Class IniFile

    ''' <summary>
    ''' Evaluated once per process; only PlatformID.Win32NT counts as Windows.
    ''' </summary>
    Private Shared ReadOnly OnWindows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT

    ''' <summary>
    ''' Scans the lines in order while tracking the current section header; the first key line in a
    ''' matching section wins and later duplicates are ignored, otherwise DefaultValue comes back.
    ''' </summary>
    Private Function ProfileRead(Section As String, Key As String, DefaultValue As String, BufferSize As Integer) As String
        Dim sValue As String = DefaultValue
        Dim sCurrent As String = Nothing
        For Each sLine As String In File.ReadAllLines(Path, Text.Encoding.Default)
            Dim t As String = sLine.Trim()
            If t.StartsWith("[") AndAlso t.EndsWith("]") Then
                ' Before the first header sCurrent is Nothing, so key lines there match no named
                ' section.
                sCurrent = t.Substring(1, t.Length - 2).Trim()
            ElseIf String.Equals(sCurrent, Section, StringComparison.OrdinalIgnoreCase) AndAlso t.Contains("=") AndAlso Not t.StartsWith(";") Then
                ' The key is the trimmed text before the first '=', the value everything after it:
                ' 'a = b=c' gives key a and value b=c.
                If String.Equals(t.Substring(0, t.IndexOf("="c)).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then
                    sValue = t.Substring(t.IndexOf("="c) + 1).Trim()
                    ' Strips one pair of enclosing double quotes; a value made of a single quote
                    ' character is kept.
                    If sValue.Length > 1 AndAlso sValue.StartsWith("""") AndAlso sValue.EndsWith("""") Then sValue = sValue.Substring(1, sValue.Length - 2)
                    Exit For
                End If
            End If
        Next
        ' As with the API, longer values are cut to BufferSize - 1 characters.
        If sValue.Length > BufferSize - 1 Then sValue = sValue.Substring(0, Math.Max(0, BufferSize - 1))
        Return sValue
    End Function

    ''' <summary>
    ''' Rewrites the whole file: locates the section header and the next header after it, then edits
    ''' only within that span.
    ''' </summary>
    Private Function ProfileWrite(Section As String, Key As String, Value As String) As Boolean
        Dim lines As New List(Of String)(File.ReadAllLines(Path, Text.Encoding.Default))
        Dim iSection As Integer = -1
        Dim iEnd As Integer = lines.Count
        For i As Integer = 0 To lines.Count - 1
            Dim t As String = lines(i).Trim()
            If t.StartsWith("[") AndAlso t.EndsWith("]") Then
                ' iEnd becomes the next header after the match, or stays lines.Count; if a section
                ' name repeats, only its first occurrence is touched.
                If iSection >= 0 Then iEnd = i : Exit For
                If String.Equals(t.Substring(1, t.Length - 2).Trim(), Section, StringComparison.OrdinalIgnoreCase) Then iSection = i
            End If
        Next
        If Key Is Nothing Then
            If iSection >= 0 Then lines.RemoveRange(iSection, iEnd - iSection)
        Else
            Dim iKey As Integer = -1
            For i As Integer = iSection + 1 To iEnd - 1
                If iSection >= 0 AndAlso lines(i).Contains("=") AndAlso String.Equals(lines(i).Substring(0, lines(i).IndexOf("="c)).Trim(), Key, StringComparison.OrdinalIgnoreCase) Then iKey = i : Exit For
            Next
            If Value Is Nothing Then
                If iKey >= 0 Then lines.RemoveAt(iKey)
            ElseIf iKey >= 0 Then
                ' Rewritten as Key=Value, without spacing or quotes, in the caller's spelling of
                ' Key.
                lines(iKey) = Key & "=" & Value
            ElseIf iSection >= 0 Then
                ' Inserted before the next header, so it lands after any blank lines that end the
                ' section.
                lines.Insert(iEnd, Key & "=" & Value)
            Else
                lines.Add("[" & Section & "]")
                lines.Add(Key & "=" & Value)
            End If
        End If
        File.WriteAllLines(Path, lines, Text.Encoding.Default)
        ' True whenever no exception occurs; IO errors propagate to the caller.
        Return True
    End Function

End Class
