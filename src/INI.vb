Imports System.IO
Imports System.Text

''' <summary>
''' The settings file: [Section] headers with Key=Value lines, after a "/* ... */" comment
''' block. Free text is written quoted, with "\", quotes and line breaks escaped, so it reads
''' back exactly.
''' </summary>
Public Class INI
    Private FileName As String
    ' A Dictionary enumerates in insertion order while nothing is removed, so sections and keys
    ' are written in the order of their first write.
    Private Sections As New Dictionary(Of String, Dictionary(Of String, String))

    ''' <summary>
    ''' With ReadFile set, an existing file is read. A missing file gives empty settings.
    ''' </summary>
    Public Sub New(ByVal FileName As String, ByVal ReadFile As Boolean)
        Me.FileName = FileName
        If Not ReadFile OrElse Not File.Exists(FileName) Then Exit Sub

        Dim Section As String = ""
        Dim InComment As Boolean = False
        For Each l As String In File.ReadAllLines(FileName, Encoding.Default)
            Dim s As String = l.Trim
            If s.StartsWith("/*") Then InComment = True
            If InComment Then
                If s.EndsWith("*/") Then InComment = False
                Continue For
            End If
            If s = "" Then Continue For
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                Section = s.Substring(1, s.Length - 2)
            ElseIf s.Contains("=") Then
                Dim Key As String = s.Substring(0, s.IndexOf("=")).Trim
                Dim Value As String = s.Substring(s.IndexOf("=") + 1).Trim
                If Value.Length >= 2 AndAlso Value.StartsWith("""") AndAlso Value.EndsWith("""") Then Value = Unescape(Value)
                SetValue(Section, Key, Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Value is left as passed where the key is not in the file.
    ''' </summary>
    Public Sub ReadValue(ByVal Section As String, ByVal Key As String, ByRef Value As String)
        If Sections.ContainsKey(Section) AndAlso Sections(Section).ContainsKey(Key) Then Value = Sections(Section)(Key)
    End Sub

    ''' <summary>
    ''' Plain values (numbers, True/False) are written as they are, free text quoted.
    ''' </summary>
    Public Sub WriteValue(ByVal Section As String, ByVal Key As String, ByVal Value As String, ByVal Plain As Boolean)
        If Not Plain Then Value = """" & Value.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n") & """"
        SetValue(Section, Key, Value)
    End Sub

    Public Sub WriteToFile(ByVal Header As String)
        Using w As New StreamWriter(FileName, False, Encoding.Default)
            w.Write(Header)
            For Each Section As KeyValuePair(Of String, Dictionary(Of String, String)) In Sections
                w.WriteLine("[{0}]", Section.Key)
                For Each Value As KeyValuePair(Of String, String) In Section.Value
                    w.WriteLine("{0}={1}", Value.Key, Value.Value)
                Next
                w.WriteLine()
            Next
        End Using
    End Sub

    Private Sub SetValue(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        If Not Sections.ContainsKey(Section) Then Sections.Add(Section, New Dictionary(Of String, String))
        Sections(Section)(Key) = Value
    End Sub

    ''' <summary>
    ''' Drops the quotes and undoes the escapes WriteValue made.
    ''' </summary>
    Private Shared Function Unescape(ByVal s As String) As String
        Dim sb As New StringBuilder
        Dim i As Integer = 1
        Do While i < s.Length - 1
            Dim c As Char = s(i)
            If c = "\"c Then
                i += 1
                c = s(i)
                If c = "r"c Then
                    c = vbCr
                ElseIf c = "n"c Then
                    c = vbLf
                End If
            End If
            sb.Append(c)
            i += 1
        Loop
        Return sb.ToString
    End Function
End Class
