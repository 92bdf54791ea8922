Imports System.IO
Imports Xunit

Public Class FileCopyTests
    <Fact>
    Public Sub AnalysisPlansEachActionAndReportsSpacePerDrive()
        Dim Root As String = NewFolder("analysis")
        MakePlanFolders(Root)
        Dim f As FileCopy = NewFileCopy(Root)
        Dim Output As String = Nothing
        f.AnalyzeFeasibility(New String() {"REM nothing to run"}, Output)

        Dim Log As String = File.ReadAllText(f.LogPath)
        ' Each pairing is logged as action, source path, arrow and target path, with NULL for the
        ' missing side; gone.txt exists only in tgt, so its source is NULL. Paths use "/" because
        ' the scan under Mono returns them that way.
        For Each Line As String In {"Same same.txt -> same.txt", "Refresh refresh.txt -> refresh.txt", "Revert revert.txt -> revert.txt", "Delete NULL -> gone.txt", "Create sub/new.txt -> NULL", "Delete NULL -> olddir", "Create sub -> NULL"}
            Assert.Contains(Line, Log)
        Next
        ' Every folder is on the startup folder's drive, "/" under Mono.
        Assert.Contains("/盘需要空间", Output)
        Assert.Contains("/盘剩余空间", Output)
        ' The feasibility verdict starts a line of its own in the report.
        Assert.Contains(Environment.NewLine & "可行", Output)
        ' The whole report text is also written into the log.
        Assert.Contains(Output, Log)
        ' Under the Backup option the analysis already creates the backup and exception folders,
        ' before anything is applied.
        Assert.True(Directory.Exists(Root & "/bak") AndAlso Directory.Exists(Root & "/exc"))
    End Sub

    <Fact>
    Public Sub CopyNewChargesAndCopiesEveryChangeToTheNewFolder()
        Dim Root As String = NewFolder("copynew")
        MakePlanFolders(Root)
        Dim f As FileCopy = NewFileCopy(Root)
        ' Setting the property after NewFileCopy overrides the Backup choice it passed to
        ' SetFileCopyOption.
        f.DifferentFileHandling = FileCopy.DifferentFileHandlingOption.CopyNew
        Dim Output As String = Nothing
        f.AnalyzeFeasibility(New String() {}, Output)
        ' Under CopyNew the analysis creates the new folder and not the backup folder.
        Assert.True(Directory.Exists(Root & "/new"))
        Assert.False(Directory.Exists(Root & "/bak"))
        ' The added space is charged to the new folder. The target's figure stays at 0B, and no
        ' backup line is printed.
        Assert.Contains("目标文件新增空间占用：0B", Output)
        Assert.Contains("新增文件新增空间占用：", Output)
        Assert.DoesNotContain("备份", Output)

        ' The target stays as it is, and the source of each refreshed, reverted or created file
        ' is copied into the new folder.
        Apply(f)
        ' The new folder mirrors the source's relative paths, so sub/new.txt lands in new/sub.
        Assert.Equal("new source", File.ReadAllText(Root & "/new/refresh.txt"))
        Assert.Equal("old source", File.ReadAllText(Root & "/new/revert.txt"))
        Assert.Equal("new", File.ReadAllText(Root & "/new/sub/new.txt"))
        ' tgt still holds exactly its four original files, compared in sorted order. Even
        ' gone.txt, which only the target has, stays.
        Assert.Equal({"gone.txt", "refresh.txt", "revert.txt", "same.txt"}, Directory.GetFiles(Root & "/tgt").Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.True(Directory.Exists(Root & "/tgt/olddir"))
        Assert.False(Directory.Exists(Root & "/tgt/sub") OrElse Directory.Exists(Root & "/bak"))
    End Sub

    <Fact>
    Public Sub AnalysisRefusesAnEmptyOrMissingSourceFolder()
        Dim Root As String = NewFolder("nosource")
        Dim f As FileCopy = NewFileCopy(Root)
        Dim Output As String = Nothing
        ' A missing src folder and an empty SourceDir each raise InvalidDataException, with two
        ' different messages.
        Assert.Equal("源文件夹不存在。", Assert.Throws(Of InvalidDataException)(Sub() f.AnalyzeFeasibility(New String() {}, Output)).Message)
        f.SourceDir = ""
        Assert.Equal("源文件夹路径不正确。", Assert.Throws(Of InvalidDataException)(Sub() f.AnalyzeFeasibility(New String() {}, Output)).Message)
        ' The failure is recorded in the log as well as thrown.
        Assert.Contains("InvalidDataException", File.ReadAllText(f.LogPath))
    End Sub

    <Fact>
    Public Sub ApplyCarriesOutThePlanAndAppendsToTheLog()
        Dim Root As String = NewFolder("apply")
        MakePlanFolders(Root)
        Dim f As FileCopy = NewFileCopy(Root)
        ' Apply carries out the plan built by this analysis.
        Analyze(f)
        Apply(f)

        ' A refreshed file's older target goes to bak before the newer source replaces it. A
        ' reverted file's newer target goes to exc, and the older source replaces it.
        Assert.Equal("same", File.ReadAllText(Root & "/tgt/same.txt"))
        Assert.Equal("new source", File.ReadAllText(Root & "/tgt/refresh.txt"))
        Assert.Equal("old target", File.ReadAllText(Root & "/bak/refresh.txt"))
        Assert.Equal("old source", File.ReadAllText(Root & "/tgt/revert.txt"))
        Assert.Equal("new target", File.ReadAllText(Root & "/exc/revert.txt"))
        ' Target-only entries, both the file and olddir, are moved into bak rather than just
        ' removed.
        Assert.False(File.Exists(Root & "/tgt/gone.txt"))
        Assert.Equal("gone", File.ReadAllText(Root & "/bak/gone.txt"))
        Assert.Equal("new", File.ReadAllText(Root & "/tgt/sub/new.txt"))
        Assert.False(Directory.Exists(Root & "/tgt/olddir"))
        Assert.True(Directory.Exists(Root & "/bak/olddir"))
        Dim Log As String = File.ReadAllText(f.LogPath)
        ' The log is appended to: the analysis line remains, and the applied refresh line carries
        ' an "!OK" suffix.
        Assert.Contains("Create sub/new.txt -> NULL", Log)
        Assert.Contains("Refresh refresh.txt -> refresh.txt !OK", Log)
    End Sub

    <Fact>
    Public Sub ApplyReplacesAnEarlierBackup()
        Dim Root As String = NewFolder("rebackup")
        MakePlanFolders(Root)
        ' A file already at bak/refresh.txt must give way to the target's old copy.
        MakeFile(Root & "/bak/refresh.txt", "earlier backup", T0)
        Dim f As FileCopy = NewFileCopy(Root)
        Analyze(f)
        Apply(f)
        Assert.Equal("old target", File.ReadAllText(Root & "/bak/refresh.txt"))
    End Sub

    <Fact>
    Public Sub ApplyRunsWithoutALogPathAndAnalysisWithABareLogFileName()
        Dim Root As String = NewFolder("nolog")
        MakePlanFolders(Root)
        Dim f As FileCopy = NewFileCopy(Root)
        Analyze(f)
        ' The analysis closed its log, so a run with the path cleared writes to none.
        f.LogPath = ""
        Apply(f)
        Assert.Equal("new", File.ReadAllText(Root & "/tgt/sub/new.txt"))
        ' A bare name is a log in the current folder.
        f.LogPath = "nolog.txt"
        ' The Apply above created tgt/sub/new.txt, so the pair is now Same. The bare log name
        ' resolves in the current folder, which NewFolder set to the startup folder.
        Assert.Contains("Same sub/new.txt -> sub/new.txt", Analyze(f))
    End Sub

    <Fact>
    Public Sub PreserveDeletedKeepsWhatOnlyTheTargetHas()
        Dim Root As String = NewFolder("preserve")
        MakePlanFolders(Root)
        ' PreserveDeleted plans no Delete for target-only entries, so nothing is moved into bak
        ' either.
        Dim f As FileCopy = NewFileCopy(Root, PreserveDeleted:=True)
        Assert.DoesNotContain("Delete", Analyze(f))
        Apply(f)
        Assert.True(File.Exists(Root & "/tgt/gone.txt"))
        Assert.True(Directory.Exists(Root & "/tgt/olddir"))
        Assert.False(File.Exists(Root & "/bak/gone.txt"))
    End Sub

    <Fact>
    Public Sub MovedFilePairsByNameAndLengthOnlyWithoutThePathBit()
        Dim Root As String = NewFolder("moved")
        MakeFile(Root & "/src/sub/m.txt", "moved", T0)
        MakeFile(Root & "/tgt/m.txt", "moved", T0)
        MakeFile(Root & "/tgt/other/m.txt", "other", T0)

        ' With the Path bit the relative path is part of the identity, so sub/m.txt and m.txt do
        ' not pair. One side is created and the other deleted.
        Dim Log As String = Analyze(NewFileCopy(Root, FileCopy.SameFileIdentifierOption.Path))
        Assert.Contains("Create sub/m.txt -> NULL", Log)
        Assert.Contains("Delete NULL -> m.txt", Log)

        ' The source's creation time and names win, so the file moves into a folder that the
        ' target does not have yet.
        Dim f As FileCopy = NewFileCopy(Root, Handling:=FileCopy.CreateTimeAndCharCaseHandlingOption.Source)
        Log = Analyze(f)
        ' Without the Path bit the two m.txt files pair across folders as Same, and the leftover
        ' other/m.txt is deleted.
        Assert.Contains("Same sub/m.txt -> m.txt", Log)
        Assert.Contains("Delete NULL -> other/m.txt", Log)
        Apply(f)
        ' The target copy ends up under sub and is gone from the root.
        Assert.Equal("moved", File.ReadAllText(Root & "/tgt/sub/m.txt"))
        Assert.False(File.Exists(Root & "/tgt/m.txt"))
    End Sub

    <Fact>
    Public Sub TargetHandlingKeepsTheTargetsNameCase()
        Dim Root As String = NewFolder("case")
        MakeFile(Root & "/src/Name.txt", "x", T0)
        MakeFile(Root & "/tgt/name.txt", "x", T0)
        Dim f As FileCopy = NewFileCopy(Root, Handling:=FileCopy.CreateTimeAndCharCaseHandlingOption.Target)
        ' Under Target handling the pair keeps the target's lower-case name, so the folder holds
        ' only name.txt after Apply.
        Assert.Contains("Same Name.txt -> name.txt", Analyze(f))
        Apply(f)
        Assert.Equal({"name.txt"}, Directory.GetFiles(Root & "/tgt").Select(AddressOf Path.GetFileName))
    End Sub

    <Fact>
    Public Sub WriteTimesUpTo3sApartMatchOnlyWithTheToleranceBit()
        Dim Root As String = NewFolder("tolerance")
        MakeFile(Root & "/src/near.txt", "x", T0)
        MakeFile(Root & "/tgt/near.txt", "x", T0.AddSeconds(3))
        MakeFile(Root & "/src/far.txt", "x", T0.AddSeconds(4))
        MakeFile(Root & "/tgt/far.txt", "x", T0)

        ' Without the tolerance bit a 3 s gap already counts, and the source's earlier time makes
        ' near a Revert.
        Assert.Contains("Revert near.txt -> near.txt", Analyze(NewFileCopy(Root)))

        Dim f As FileCopy = NewFileCopy(Root, FileCopy.SameFileIdentifierOption.CorrectWriteTimeOffsetIn2s)
        ' With the tolerance bit the 3 s gap on near still matches. The 4 s gap on far does not,
        ' and far's newer source makes it a Refresh.
        Dim Log As String = Analyze(f)
        Assert.Contains("Same near.txt -> near.txt", Log)
        Assert.Contains("Refresh far.txt -> far.txt", Log)
        ' The target's write time is pulled back to the earlier source's.
        Apply(f)
        Assert.Equal(T0, File.GetLastWriteTimeUtc(Root & "/tgt/near.txt"))
    End Sub

    <Fact>
    Public Sub ContentChecksCompareTheFirst64KOrTheWholeFile()
        Dim Root As String = NewFolder("content")
        ' 70000 one-byte characters run past 64 KB (65536 bytes). early differs in its first byte
        ' and late only in its last.
        Dim Data As New String("a"c, 70000)
        MakeFile(Root & "/src/early.txt", Data, T0)
        MakeFile(Root & "/tgt/early.txt", "b" & Data.Substring(1), T0)
        MakeFile(Root & "/src/late.txt", Data, T0)
        MakeFile(Root & "/tgt/late.txt", Data.Substring(1) & "b", T0)

        ' With no content bits, equal length and write time make both pairs Same.
        Dim Log As String = Analyze(NewFileCopy(Root))
        Assert.Contains("Same early.txt -> early.txt", Log)
        Assert.Contains("Same late.txt -> late.txt", Log)

        ' First64K finds the difference in early but not the one in late, which lies beyond byte
        ' 65536.
        Log = Analyze(NewFileCopy(Root, FileCopy.SameFileIdentifierOption.First64K Or FileCopy.SameFileIdentifierOption.Path))
        Assert.Contains("Revert early.txt -> early.txt", Log)
        Assert.Contains("Same late.txt -> late.txt", Log)

        ' Past 2 GB the whole-file count no longer fits an Integer. The sparse pair differs in
        ' its first byte.
        For Each Side As String In {"src", "tgt"}
            Using fs As New FileStream(Root & "/" & Side & "/big.bin", FileMode.Create)
                fs.WriteByte(If(Side = "src", 1, 2))
                ' 2147483649 is 2^31 + 1, one byte past the largest Integer plus one. The file is
                ' sparse after its single marker byte.
                fs.SetLength(2147483649L)
            End Using
            File.SetLastWriteTimeUtc(Root & "/" & Side & "/big.bin", T0)
        Next
        ' FullFile compares whole files, so late.txt now differs too, and so does big.bin through
        ' its first byte.
        Log = Analyze(NewFileCopy(Root, FileCopy.SameFileIdentifierOption.FullFile Or FileCopy.SameFileIdentifierOption.Path))
        Assert.Contains("Revert late.txt -> late.txt", Log)
        Assert.Contains("Revert big.bin -> big.bin", Log)
    End Sub

    <Fact>
    Public Sub FiltersLeaveOutMatchingFilesAndWholeFolders()
        Dim Root As String = NewFolder("filters")
        MakeFile(Root & "/src/keep.txt", "x", T0)
        MakeFile(Root & "/src/skip.TMP", "x", T0)
        MakeFile(Root & "/src/cache/deep/a.txt", "x", T0)
        MakeFile(Root & "/tgt/cache/b.txt", "x", T0)

        ' "*.tmp" matches skip.TMP despite the case. The bare name "cache" drops that folder and
        ' everything below it, on both sides.
        Dim Log As String = Analyze(NewFileCopy(Root, Filters:={"*.tmp", "cache"}))
        Assert.Contains("Create keep.txt -> NULL", Log)
        Assert.DoesNotContain("skip", Log)
        Assert.DoesNotContain("cache", Log)
    End Sub

    <Fact>
    Public Sub ProgressStaysWithin0And1WhenFoldersPairByName()
        Dim Root As String = NewFolder("progress")
        Directory.CreateDirectory(Root & "/src/A/X")
        ' The X folders pair by name under differently named parents, which is the case this test
        ' bounds progress for.
        Directory.CreateDirectory(Root & "/tgt/B/X")
        Dim Values As New List(Of Double)
        Dim Output As String = Nothing
        Dim f As FileCopy = NewFileCopy(Root)
        ' The third argument is a progress callback given a value and a status; only the values
        ' are kept.
        f.AnalyzeFeasibility(New String() {}, Output, Sub(Value, Status) Values.Add(Value))
        Assert.Contains("Same A/X -> B/X", File.ReadAllText(f.LogPath))
        Assert.All(Values, Sub(v) Assert.InRange(v, 0, 1))
    End Sub

    <Fact>
    Public Sub BatchesRunBeforeAnalysisAndAfterApply()
        Dim Root As String = NewFolder("batch")
        MakeFile(Root & "/src/a.txt", "a", T0)
        Directory.CreateDirectory(Root & "/tgt")
        Dim f As FileCopy = NewFileCopy(Root)
        Dim Output As String = Nothing
        ' %TarDir% and %SrcDir% are replaced by the target and source folders. The batch's output
        ' reaches both Output and the log.
        f.AnalyzeFeasibility(New String() {"REM make a file", "echo made > %TarDir%/pre.txt", "echo source is %SrcDir%"}, Output)
        Assert.Contains("source is " & Root & "/src", Output)
        Assert.Contains("source is " & Root & "/src", File.ReadAllText(f.LogPath))
        ' The batch ran before the scan, so the file it made is in the plan.
        Assert.Contains("Delete NULL -> pre.txt", File.ReadAllText(f.LogPath))

        ' In the Apply batch, %BakDir% is replaced by the backup folder.
        f.Apply(New String() {"echo backup is %BakDir%"}, Output)
        Assert.Contains("backup is " & Root & "/bak", Output)
        ' A batch made only of REM, blank and "::" lines gives empty output.
        Assert.Equal("", f.ExecuteCmds("PostCopy.cmd", New String() {"REM nothing", "", ":: nothing"}))
    End Sub
End Class
