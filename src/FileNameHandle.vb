''' <summary>
''' Path helpers that take "\" and "/" alike, so Windows paths and the "/" paths Mono's
''' Directory.GetFiles returns both work. Joined paths use the platform's separator.
''' </summary>
Public Class FileNameHandle
    Private Shared Separators As Char() = New Char() {"\"c, "/"c}

    ''' <summary>
    ''' FullPath lies below BaseDir. Example: "C:\src\a\b.txt" and "C:\src" give "a\b.txt".
    ''' </summary>
    Public Shared Function GetRelativePath(ByVal FullPath As String, ByVal BaseDir As String) As String
        Return FullPath.Substring(BaseDir.Length).TrimStart(Separators)
    End Function

    Public Shared Function GetPath(ByVal Dir As String, ByVal Name As String) As String
        If Dir = "" Then Return Name
        Return Dir.TrimEnd(Separators) & IO.Path.DirectorySeparatorChar & Name.TrimStart(Separators)
    End Function

    Public Shared Function GetFileName(ByVal Path As String) As String
        Return Path.Substring(Path.LastIndexOfAny(Separators) + 1)
    End Function

    ''' <summary>
    ''' The folder part with its trailing separator, or "" for a bare name.
    ''' </summary>
    Public Shared Function GetFileDirectory(ByVal Path As String) As String
        Return Path.Substring(0, Path.LastIndexOfAny(Separators) + 1)
    End Function
End Class
