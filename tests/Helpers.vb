Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' The tests share the startup folder, its FileCopier.ini and the current folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    Public ReadOnly T0 As New Date(2024, 1, 1, 12, 0, 0, DateTimeKind.Utc)

    ''' <summary>
    ''' Moves to the startup folder, where the code writes its files and resolves "." paths,
    ''' and gives a new empty folder there.
    ''' </summary>
    Function NewFolder(ByVal Name As String) As String
        ChDir(Application.StartupPath)
        Dim Folder As String = "./" & Name
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Sub MakeFile(ByVal FileName As String, ByVal Text As String, ByVal WriteTimeUtc As Date)
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        File.WriteAllText(FileName, Text)
        File.SetLastWriteTimeUtc(FileName, WriteTimeUtc)
    End Sub

    Function NewFileCopy(ByVal Root As String, Optional ByVal Identifier As FileCopy.SameFileIdentifierOption = 0, Optional ByVal Handling As FileCopy.CreateTimeAndCharCaseHandlingOption = FileCopy.CreateTimeAndCharCaseHandlingOption.Earlier, Optional ByVal PreserveDeleted As Boolean = False, Optional ByVal Filters As String() = Nothing) As FileCopy
        Dim f As New FileCopy
        f.SetFileCopyOption(Identifier, Handling, FileCopy.DifferentFileHandlingOption.Backup, PreserveDeleted)
        f.SetFileCopyParameter(Root & "/src", Root & "/tgt", Root & "/new", Root & "/bak", Root & "/exc", Root & "/log/log.txt", If(Filters, New String() {}))
        Return f
    End Function

    ''' <summary>
    ''' Runs the analysis with no PreCopy batch and returns the log it wrote.
    ''' </summary>
    Function Analyze(ByVal f As FileCopy) As String
        Dim Output As String = Nothing
        f.AnalyzeFeasibility(New String() {}, Output)
        Return File.ReadAllText(f.LogPath)
    End Function

    Sub Apply(ByVal f As FileCopy)
        Dim Output As String = Nothing
        f.Apply(New String() {}, Output)
    End Sub

    ''' <summary>
    ''' One file for each action: same, refresh (source newer), revert (source older), gone
    ''' (target only) and sub/new (source only), and a folder only the target has.
    ''' </summary>
    Sub MakePlanFolders(ByVal Root As String)
        MakeFile(Root & "/src/same.txt", "same", T0)
        MakeFile(Root & "/tgt/same.txt", "same", T0)
        MakeFile(Root & "/src/refresh.txt", "new source", T0.AddHours(1))
        MakeFile(Root & "/tgt/refresh.txt", "old target", T0)
        MakeFile(Root & "/src/revert.txt", "old source", T0.AddHours(-1))
        MakeFile(Root & "/tgt/revert.txt", "new target", T0)
        MakeFile(Root & "/tgt/gone.txt", "gone", T0)
        MakeFile(Root & "/src/sub/new.txt", "new", T0)
        Directory.CreateDirectory(Root & "/tgt/olddir")
    End Sub
End Module
