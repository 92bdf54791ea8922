' Mirrors a source folder tree onto a target folder in two phases. AnalyzeFeasibility scans both
' trees into DataTables, pairs files and folders into ordered action lists and checks free disk
' space, and Apply then carries those actions out. Pairing first matches equal relative paths and,
' unless the Path flag is set, then pairs leftovers by name, with files also needing equal length
' and content; whatever is still unmatched becomes a delete or a create. Both phases write to an
' optional log and run a user batch script. Both Set methods and then AnalyzeFeasibility must run
' on the same instance before Apply, because Apply reads the lists that analysis builds. Option
' Compare Text makes the = and Like operators on strings ignore letter case.
Option Compare Text
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.FileIO

Public Class FileCopy
#Region "Parameters"
    ''' <summary>
    ''' Bit flags tested one at a time with And, so several can be combined, for example Path Or
    ''' First64K.
    ''' </summary>
    Enum SameFileIdentifierOption
        ''' <summary>
        ''' When set, files and folders are paired only by identical relative path. When clear,
        ''' GenerateMappingTable also pairs leftovers by name, and files must also match in length.
        ''' </summary>
        Path = &H1
        ''' <summary>
        ''' After length and write time agree, compares up to the first 65536 bytes of each pair.
        ''' </summary>
        First64K = &H2
        ''' <summary>
        ''' Compares every byte. IsSameFile checks this bit before First64K, so FullFile wins when
        ''' both are set.
        ''' </summary>
        FullFile = &H4
        ''' <summary>
        ''' Lets write times differ by up to three seconds either way. It also lets SetWriteTime
        ''' copy an earlier source write time onto a Same target.
        ''' </summary>
        CorrectWriteTimeOffsetIn2s = &H8
    End Enum

    ''' <summary>
    ''' Chooses whose path spelling and creation time a paired target ends up with.
    ''' </summary>
    Enum CreateTimeAndCharCaseHandlingOption
        ''' <summary>
        ''' Always take the source's relative path and creation time.
        ''' </summary>
        Source = 0
        ''' <summary>
        ''' Keep the target's file name and creation time. Files are still moved under the source's
        ''' folder path.
        ''' </summary>
        Target = 1
        ''' <summary>
        ''' Take the source's values only when the source was created strictly earlier, and
        ''' otherwise behave as Target.
        ''' </summary>
        Earlier = 2
    End Enum

    ''' <summary>
    ''' Backup moves replaced and deleted targets aside. CopyNew leaves the target as it is and
    ''' copies refreshed, reverted and created files into NewDir, so it is sized against NewDir in
    ''' the space report.
    ''' </summary>
    Enum DifferentFileHandlingOption
        ''' <summary>
        ''' Refresh and Delete targets go to BackupDir, Revert targets go to ExceptionalDir, and new
        ''' content is written into TargetDir itself.
        ''' </summary>
        Backup = 0
        ''' <summary>
        ''' Same pairs are still renamed and retimed inside TargetDir, exactly as in Backup mode.
        ''' </summary>
        CopyNew = 1
    End Enum
#End Region

#Region "Variables"
    ''' <summary>
    ''' The write-time tolerance used when CorrectWriteTimeOffsetIn2s is set.
    ''' </summary>
    Private Shared TimeSpan3s As New TimeSpan(3 * TimeSpan.TicksPerSecond)
#End Region

#Region "Properties and Members"
    ''' <summary>
    ''' Flag set read by IsSameFile, by SetWriteTime and by the name-based pairing passes.
    ''' </summary>
    Public SameFileIdentifier As SameFileIdentifierOption
    ''' <summary>
    ''' Read by SetTimeNameAndMove for files and by SetTimeNameAndMoveDir for paired folders.
    ''' </summary>
    Public CreateTimeAndCharCaseHandling As CreateTimeAndCharCaseHandlingOption
    ''' <summary>
    ''' Decides whether NewDir, or BackupDir together with ExceptionalDir, is validated, sized and
    ''' written.
    ''' </summary>
    Public DifferentFileHandling As DifferentFileHandlingOption
    ''' <summary>
    ''' When True, unmatched targets get no Delete action, so they stay in TargetDir and are left
    ''' out of the space figures.
    ''' </summary>
    Public PreserveDeleted As Boolean

    ''' <summary>
    ''' Root folders. The scan tables and the actions hold paths relative to these roots, joined
    ''' back with FileNameHandle.GetPath.
    ''' </summary>
    Public SourceDir As String
    Public TargetDir As String
    Public NewDir As String
    Public BackupDir As String
    ''' <summary>
    ''' Receives targets displaced by Revert, that is, targets whose write time was at least as new
    ''' as the differing source.
    ''' </summary>
    Public ExceptionalDir As String
    ''' <summary>
    ''' An empty path turns logging off completely.
    ''' </summary>
    Public LogPath As String

    ''' <summary>
    ''' Like patterns tested against each relative path. A match skips that file, or a folder
    ''' together with its whole subtree. For example, bin skips the top-level folder bin but not
    ''' sub\bin, while *.tmp skips .tmp files at any depth. The array must not be Nothing, because
    ''' IsMatchFilter loops over it.
    ''' </summary>
    Public Filters As String()
#End Region

#Region "ProgressEventHandler"
    ''' <summary>
    ''' Value is a fraction from 0 to 1. Status carries a phase title or the current path, and is
    ''' Nothing when only the fraction changes.
    ''' </summary>
    Public Delegate Sub ProgressEventHandler(ByVal Value As Double, ByVal Status As String)
#End Region

#Region "Basic Procedures"
    ''' <summary>
    ''' Stores the matching and handling choices. Call it before AnalyzeFeasibility.
    ''' </summary>
    Public Sub SetFileCopyOption(ByVal SameFileIdentifier As SameFileIdentifierOption, ByVal CreateTimeAndCharCaseHandling As CreateTimeAndCharCaseHandlingOption, ByVal DifferentFileHandling As DifferentFileHandlingOption, ByVal PreserveDeleted As Boolean)
        Me.SameFileIdentifier = SameFileIdentifier
        Me.CreateTimeAndCharCaseHandling = CreateTimeAndCharCaseHandling
        Me.DifferentFileHandling = DifferentFileHandling
        Me.PreserveDeleted = PreserveDeleted
    End Sub

    ''' <summary>
    ''' Stores the folders, the log path and the filters. An empty Filters array excludes nothing.
    ''' </summary>
    Public Sub SetFileCopyParameter(ByVal SourceDir As String, ByVal TargetDir As String, ByVal NewDir As String, ByVal BackupDir As String, ByVal ExceptionalDir As String, ByVal LogPath As String, ByVal Filters As String())
        Me.SourceDir = SourceDir
        Me.TargetDir = TargetDir
        Me.NewDir = NewDir
        Me.BackupDir = BackupDir
        Me.ExceptionalDir = ExceptionalDir
        Me.LogPath = LogPath

        Me.Filters = Filters
    End Sub
#End Region

#Region "Log"
    ''' <summary>
    ''' Holds the open writer between LogOpen and LogClose. At all other times it is Nothing, which
    ''' turns every Log method into a no-op.
    ''' </summary>
    Protected LogFile As StreamWriter

    ''' <summary>
    ''' Append False starts a fresh log for an analysis run, and True lets Apply add to that same
    ''' file. The log's folder is created first because StreamWriter does not create missing
    ''' directories.
    ''' </summary>
    Public Sub LogOpen(ByVal Append As Boolean)
        If LogPath = "" Then Exit Sub
        If FileNameHandle.GetFileDirectory(LogPath) <> "" AndAlso Not Directory.Exists(FileNameHandle.GetFileDirectory(LogPath)) Then Directory.CreateDirectory(FileNameHandle.GetFileDirectory(LogPath))
        LogFile = New StreamWriter(LogPath, Append, Encoding.Default)
    End Sub

#Region "LogWriteLine, LogWrite"
    ''' <summary>
    ''' These overloads mirror StreamWriter's Write and WriteLine, including composite items such as
    ''' {0}. They do nothing while no log is open.
    ''' </summary>
    Public Sub LogWriteLine()
        If Not LogFile Is Nothing Then LogFile.WriteLine()
    End Sub

    Public Sub LogWriteLine(ByVal s As String)
        If Not LogFile Is Nothing Then LogFile.WriteLine(s)
    End Sub

    Public Sub LogWriteLine(ByVal s As String, ByVal arg0 As Object)
        If Not LogFile Is Nothing Then LogFile.WriteLine(s, arg0)
    End Sub

    Public Sub LogWriteLine(ByVal s As String, ByVal arg0 As Object, ByVal arg1 As Object)
        If Not LogFile Is Nothing Then LogFile.WriteLine(s, arg0, arg1)
    End Sub

    Public Sub LogWrite(ByVal s As String)
        If Not LogFile Is Nothing Then LogFile.Write(s)
    End Sub

    Public Sub LogWrite(ByVal s As String, ByVal arg0 As Object)
        If Not LogFile Is Nothing Then LogFile.Write(s, arg0)
    End Sub

    Public Sub LogWrite(ByVal s As String, ByVal arg0 As Object, ByVal arg1 As Object)
        If Not LogFile Is Nothing Then LogFile.Write(s, arg0, arg1)
    End Sub
#End Region

    ''' <summary>
    ''' Resetting the field makes later Log calls do nothing and allows LogOpen to be called again.
    ''' </summary>
    Public Sub LogClose()
        If Not LogFile Is Nothing Then LogFile.Close()
        LogFile = Nothing
    End Sub
#End Region

#Region "AnalyzeFeasibility"
    ''' <summary>
    ''' Runs the PreCopy script, checks and creates the needed folders, builds the file and folder
    ''' action lists and writes a space report. Output is set to the PreCopy section early; on
    ''' success it is replaced by the script output followed by the report. Any exception is written
    ''' to the log, the log is closed, and the exception is rethrown.
    ''' </summary>
    Public Sub AnalyzeFeasibility(ByVal PreCopyCmds As String(), ByRef Output As String, Optional ChangeProgress As ProgressEventHandler = Nothing)
        Try
            LogOpen(False)

            LogWriteLine("----------------")
            ' Stamps the run with the local time and the UTC offset in hours. For example, a +8
            ' hour zone prints +8 and a -5.5 hour zone prints -5.5.
            LogWriteLine(Now & " " & TimeZone.CurrentTimeZone.GetUtcOffset(Now).TotalHours.ToString("+##.#;-##.#"))

            LogWriteLine("------PreCopy批处理------")
            Dim PreCopyCmdsReport As String = ExecuteCmds("PreCopy.cmd", PreCopyCmds)
            Output = "------PreCopy批处理------" & Environment.NewLine & PreCopyCmdsReport
            ' Pumps the UI message loop so the form can update before the long scan starts.
            Windows.Forms.Application.DoEvents()

            LogWriteLine("------可行性报告------")

            ' Only the source folder must already exist. Every other needed folder is created
            ' here, during analysis, before any file is copied.
            If SourceDir = "" Then Throw New InvalidDataException("源文件夹路径不正确。")
            If Not Directory.Exists(SourceDir) Then Throw New InvalidDataException("源文件夹不存在。")
            LogWriteLine("源文件夹 {0}", SourceDir)

            If TargetDir = "" Then Throw New InvalidDataException("目标文件夹路径不正确。")
            If Not Directory.Exists(TargetDir) Then Directory.CreateDirectory(TargetDir)
            LogWriteLine("目标文件夹 {0}", TargetDir)

            ' The required folders follow the handling mode and match the folders Apply later
            ' writes to.
            If DifferentFileHandling = DifferentFileHandlingOption.Backup Then
                If BackupDir = "" Then Throw New InvalidDataException("备份文件夹路径不正确。")
                If Not Directory.Exists(BackupDir) Then Directory.CreateDirectory(BackupDir)
                LogWriteLine("备份文件夹 {0}", BackupDir)

                If ExceptionalDir = "" Then Throw New InvalidDataException("异常文件夹路径不正确。")
                If Not Directory.Exists(ExceptionalDir) Then Directory.CreateDirectory(ExceptionalDir)
                LogWriteLine("异常文件夹 {0}", ExceptionalDir)
            Else
                If NewDir = "" Then Throw New InvalidDataException("更新文件夹路径不正确。")
                If Not Directory.Exists(NewDir) Then Directory.CreateDirectory(NewDir)
                LogWriteLine("更新文件夹 {0}", NewDir)
            End If

            LogWriteLine()

            ' The scan tables must be filled before mapping, because GenerateMappingTable consumes
            ' their rows.
            GenerateDataTable(ChangeProgress)

            LogWriteLine("------文件映射表------")
            GenerateMappingTable(ChangeProgress)

            Dim Report As New StringBuilder

            Report.AppendLine("------可行性报告------")
            ' CalculateDiskSpace appends the size lines and returns False when any involved drive
            ' lacks space. The verdict is appended after those lines.
            If CalculateDiskSpace(Report) Then
                Report.AppendLine()
                Report.AppendLine("可行")
            Else
                Report.AppendLine()
                Report.AppendLine("不可行")
            End If

            Report.AppendLine()
            Report.AppendLine("请自行确保所有需要写操作的磁盘可写。")
            Report.AppendLine()
            Report.AppendLine("请自行确保所有涉及的文件的句柄已经释放。")
            Report.AppendLine("可使用Unlocker之类的软件确认。")
            Report.AppendLine()
            Report.AppendLine("请关掉杀毒软件，防止杀毒软件删除文件导致错误。")

            LogWriteLine(Report.ToString)

            LogWriteLine("----------------")

            LogClose()

            ' Unlike the early value, the final Output has no PreCopy heading.
            Output = PreCopyCmdsReport + Report.ToString
            Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            ' The exception text is logged before the writer closes. Throw then rethrows the same
            ' exception with its original stack trace.
            LogWriteLine()
            LogWriteLine(ex.ToString)


            LogClose()

            Throw
        End Try
    End Sub
#End Region

#Region "GenerateDataTable, GenerateMappingTable"
    ''' <summary>
    ''' Ordered list of file actions. CalculateDiskSpace sizes it and Apply executes it in this
    ''' order.
    ''' </summary>
    Protected MappingTable As List(Of ActionFile)
    ''' <summary>
    ''' Folder actions. Apply runs them only after every file action is done.
    ''' </summary>
    Protected MappingTableDirs As List(Of ActionDir)

    ''' <summary>
    ''' Scan tables keyed on the relative Path with CaseSensitive False, so both the key and Select
    ''' compare paths without regard to letter case.
    ''' </summary>
    Protected SourceDirs As DataTable
    Protected TargetDirs As DataTable
    ''' <summary>
    ''' Working tables. GenerateMappingTable removes each paired row, so the rows that remain become
    ''' Delete or Create actions; both tables are set to Nothing afterwards.
    ''' </summary>
    Protected Source As DataTable
    Protected Target As DataTable

    ''' <summary>
    ''' Creates the four scan tables and fills them while reporting fixed progress steps, for
    ''' example 0.55 once the source files are read. WriteTime holds LastWriteTimeUtc.ToBinary, so
    ''' it compares as a Long and converts back with Date.FromBinary.
    ''' </summary>
    Protected Sub GenerateDataTable(Optional ChangeProgress As ProgressEventHandler = Nothing)
        SourceDirs = New DataTable
        SourceDirs.CaseSensitive = False
        SourceDirs.Columns.Add("Name", GetType(String))
        SourceDirs.Columns.Add("Path", GetType(String))
        SourceDirs.PrimaryKey = New DataColumn() {SourceDirs.Columns("Path")}

        TargetDirs = New DataTable
        TargetDirs.CaseSensitive = False
        TargetDirs.Columns.Add("Name", GetType(String))
        TargetDirs.Columns.Add("Path", GetType(String))
        TargetDirs.PrimaryKey = New DataColumn() {TargetDirs.Columns("Path")}

        Source = New DataTable
        Source.CaseSensitive = False
        Source.Columns.Add("Name", GetType(String))
        Source.Columns.Add("Length", GetType(Long))
        Source.Columns.Add("WriteTime", GetType(Long))
        Source.Columns.Add("Path", GetType(String))
        Source.PrimaryKey = New DataColumn() {Source.Columns("Path")}

        Target = New DataTable
        Target.CaseSensitive = False
        Target.Columns.Add("Name", GetType(String))
        Target.Columns.Add("Length", GetType(Long))
        Target.Columns.Add("WriteTime", GetType(Long))
        Target.Columns.Add("Path", GetType(String))
        Target.PrimaryKey = New DataColumn() {Target.Columns("Path")}

        If Not ChangeProgress Is Nothing Then ChangeProgress.Invoke(0, "生成文件信息表(1/2)")

        ' The folder scans take the first tenth of the bar, the source files run up to 0.55, and
        ' the target files take the rest.
        AddDirToSourceDirs(SourceDir)
        If Not ChangeProgress Is Nothing Then ChangeProgress.Invoke(0.05, Nothing)
        AddDirToTargetDirs(TargetDir)
        If Not ChangeProgress Is Nothing Then ChangeProgress.Invoke(0.1, Nothing)
        AddDirToSource(SourceDir)
        If Not ChangeProgress Is Nothing Then ChangeProgress.Invoke(0.55, Nothing)
        AddDirToTarget(TargetDir)

        If Not ChangeProgress Is Nothing Then ChangeProgress.Invoke(1, Nothing)
    End Sub

    ''' <summary>
    ''' Pairs rows in passes. The first pass pairs identical relative paths. Unless the Path flag is
    ''' set, a second pass pairs files with the same name and length whose content passes
    ''' IsSameFile. Leftover targets become Delete, unless PreserveDeleted is set, and leftover
    ''' sources become Create. The same passes then run over folders, matching by name alone in the
    ''' second pass. Progress counts two per pair and one per leftover against the total row count.
    ''' </summary>
    Protected Sub GenerateMappingTable(Optional ChangeProgress As ProgressEventHandler = Nothing)
        Dim Current As Integer = 0
        ' This is the row total before pairing. Under PreserveDeleted, unmatched targets are never
        ' counted, so the final fraction stays below 1 whenever such targets remain.
        Dim Total As Integer = Source.Rows.Count + Target.Rows.Count

        If Not ChangeProgress Is Nothing Then ChangeProgress.Invoke(0, "生成文件映射表(2/2)")

        MappingTable = New List(Of ActionFile)

        Dim i As Integer = 0
        ' The index advances only when nothing is removed, because Rows.Remove shifts the next row
        ' into position i.
        Do While i < Source.Rows.Count
            Dim s As DataRow = Source.Rows(i)
            ' In Select filter syntax the path is a single-quoted literal, so Escape doubles any
            ' quote inside it.
            Dim matches As DataRow() = Target.Select(String.Format("Path = '{0}'", Escape(CStr(s("Path")))))
            ' No target has this path, so the row is left for the later passes.
            If matches Is Nothing OrElse matches.Length = 0 Then
                i += 1
            ElseIf matches.Length = 1 Then
                Dim d As DataRow = matches(0)
                Dim a As ActionFile
                '取相同路径完全匹配项中已匹配的
                If IsSameFile(s, d) Then
                    a = New ActionFile(s, d, ActionTypeEnum.Same)
                    LogWriteLine("Same {0} -> {1}", a.Source.Path, a.Target.Path)
                    MappingTable.Add(a)
                ElseIf Date.FromBinary(s("WriteTime")) > Date.FromBinary(d("WriteTime")) Then
                    a = New ActionFile(s, d, ActionTypeEnum.Refresh)
                    LogWriteLine("Refresh {0} -> {1}", a.Source.Path, a.Target.Path)
                    MappingTable.Add(a)
                Else
                    a = New ActionFile(s, d, ActionTypeEnum.Revert)
                    LogWriteLine("Revert {0} -> {1}", a.Source.Path, a.Target.Path)
                    MappingTable.Add(a)
                End If
                Source.Rows.Remove(s)
                Target.Rows.Remove(d)
                If Not ChangeProgress Is Nothing Then
                    Current += 2
                    ChangeProgress((Current / Total), Nothing)
                End If
            Else
                ' Path is the primary key, so Select can return at most one row. This branch
                ' guards that rule.
                Throw New InvalidOperationException()
            End If
        Loop

        '取相同名称匹配大小完全匹配项中已匹配的
        If (SameFileIdentifier And SameFileIdentifierOption.Path) = 0 Then
            i = 0
            Do While i < Source.Rows.Count
                Dim s As DataRow = Source.Rows(i)
                Dim matches As DataRow() = Target.Select(String.Format("Name = '{0}' AND Length = {1}", Escape(CStr(s("Name"))), s("Length")))
                If matches Is Nothing OrElse matches.Length = 0 Then
                    i += 1
                Else
                    ' Several targets can share a name and length. GetBestFitted picks the one
                    ' whose path shares the most segments with the source.
                    Dim d As DataRow = GetBestFitted(s, matches)
                    Dim a As ActionFile
                    If IsSameFile(s, d) Then
                        a = New ActionFile(s, d, ActionTypeEnum.Same)
                        LogWriteLine("Same {0} -> {1}", a.Source.Path, a.Target.Path)
                        MappingTable.Add(a)
                        Source.Rows.Remove(s)
                        Target.Rows.Remove(d)
                        If Not ChangeProgress Is Nothing Then
                            Current += 2
                            ChangeProgress((Current / Total), Nothing)
                        End If
                    Else
                        ' The candidate failed IsSameFile, so this source stays unpaired and later
                        ' becomes Create. The candidate can still be claimed by another source.
                        i += 1
                    End If
                End If
            Loop
        End If

        ' Leftover targets are listed in table order. Under PreserveDeleted they get no action at
        ' all.
        If Not PreserveDeleted Then
            For Each d As DataRow In Target.Rows
                Dim a As New ActionFile(Nothing, d, ActionTypeEnum.Delete)
                LogWriteLine("Delete NULL -> {0}", a.Target.Path)
                MappingTable.Add(a)
                If Not ChangeProgress Is Nothing Then
                    Current += 1
                    ChangeProgress((Current / Total), Nothing)
                End If
            Next
        End If

        ' Leftover sources, including any whose name match failed the content checks.
        For Each s As DataRow In Source.Rows
            Dim a As New ActionFile(s, Nothing, ActionTypeEnum.Create)
            LogWriteLine("Create {0} -> NULL", a.Source.Path)
            MappingTable.Add(a)
            If Not ChangeProgress Is Nothing Then
                Current += 1
                ChangeProgress((Current / Total), Nothing)
            End If
        Next

        ' Once the working tables are dropped, MappingTable is the only record of the file scan.
        Source = Nothing
        Target = Nothing

        LogWriteLine("----")

        ' Folder pairing repeats the file passes without sizes or content, so every match here
        ' counts as Same.
        MappingTableDirs = New List(Of ActionDir)
        i = 0
        Do While i < SourceDirs.Rows.Count
            Dim s As DataRow = SourceDirs.Rows(i)
            Dim matches As DataRow() = TargetDirs.Select(String.Format("Path = '{0}'", Escape(CStr(s("Path")))))
            If matches Is Nothing OrElse matches.Length = 0 Then
                i += 1
            ElseIf matches.Length = 1 Then
                Dim d As DataRow = matches(0)
                Dim a As New ActionDir(s, d, ActionTypeEnum.Same)
                LogWriteLine("Same {0} -> {1}", a.Source.Path, a.Target.Path)
                MappingTableDirs.Add(a)
                SourceDirs.Rows.Remove(s)
                TargetDirs.Rows.Remove(d)
            Else
                Throw New InvalidOperationException()
            End If
        Loop

        If (SameFileIdentifier And SameFileIdentifierOption.Path) = 0 Then
            '取相同名称项中已匹配的
            i = 0
            Do While i < SourceDirs.Rows.Count
                Dim s As DataRow = SourceDirs.Rows(i)
                ' Matching is by name alone, so two folders both called bin in different places
                ' can pair, with GetBestFitted choosing among the candidates.
                Dim matches As DataRow() = TargetDirs.Select(String.Format("Name = '{0}'", Escape(CStr(s("Name")))))
                If matches Is Nothing OrElse matches.Length = 0 Then
                    i += 1
                Else
                    Dim d As DataRow = GetBestFitted(s, matches)
                    Dim a As New ActionDir(s, d, ActionTypeEnum.Same)
                    LogWriteLine("Same {0} -> {1}", a.Source.Path, a.Target.Path)
                    MappingTableDirs.Add(a)
                    SourceDirs.Rows.Remove(s)
                    TargetDirs.Rows.Remove(d)
                End If
            Loop
        End If

        ' Folder rows were added child before parent, so Delete actions list deeper folders first
        ' and DoActionDirectory can empty a parent after its children.
        If Not PreserveDeleted Then
            For Each d As DataRow In TargetDirs.Rows
                Dim a As New ActionDir(Nothing, d, ActionTypeEnum.Delete)
                LogWriteLine("Delete NULL -> {0}", a.Target.Path)
                MappingTableDirs.Add(a)
            Next
        End If

        ' Create actions keep the same child-first order.
        For Each s As DataRow In SourceDirs.Rows
            Dim a As New ActionDir(s, Nothing, ActionTypeEnum.Create)
            LogWriteLine("Create {0} -> NULL", a.Source.Path)
            MappingTableDirs.Add(a)
        Next

        SourceDirs = Nothing
        TargetDirs = Nothing
    End Sub

    ''' <summary>
    ''' Tries each pattern in turn with Like. Under Option Compare Text the test ignores case, so
    ''' *.TMP also matches a.tmp.
    ''' </summary>
    Protected Function IsMatchFilter(ByVal s As String) As Boolean
        For Each i As String In Filters
            If s Like i Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Recurses before adding the row, so every subfolder is recorded ahead of its parent. A
    ''' filtered folder is skipped together with its whole subtree. Each row holds the folder's own
    ''' name and its path relative to SourceDir.
    ''' </summary>
    Protected Sub AddDirToSourceDirs(ByVal Path As String)
        For Each d As String In System.IO.Directory.GetDirectories(Path)
            If IsMatchFilter(FileNameHandle.GetRelativePath(d, SourceDir)) Then Continue For
            AddDirToSourceDirs(d)
            SourceDirs.Rows.Add(FileNameHandle.GetFileName(FileNameHandle.GetRelativePath(d, SourceDir)), FileNameHandle.GetRelativePath(d, SourceDir))
            Windows.Forms.Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Same walk as AddDirToSourceDirs, but relative to TargetDir.
    ''' </summary>
    Protected Sub AddDirToTargetDirs(ByVal Path As String)
        For Each d As String In System.IO.Directory.GetDirectories(Path)
            If IsMatchFilter(FileNameHandle.GetRelativePath(d, TargetDir)) Then Continue For
            AddDirToTargetDirs(d)
            TargetDirs.Rows.Add(FileNameHandle.GetFileName(FileNameHandle.GetRelativePath(d, TargetDir)), FileNameHandle.GetRelativePath(d, TargetDir))
            Windows.Forms.Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Adds this folder's files, then recurses into the subfolders that are not filtered. The Name
    ''' column holds the bare file name used by the name-and-length pass.
    ''' </summary>
    Protected Sub AddDirToSource(ByVal Path As String)
        For Each s As String In System.IO.Directory.GetFiles(Path)
            If IsMatchFilter(FileNameHandle.GetRelativePath(s, SourceDir)) Then Continue For
            Dim i As New FileInfo(s)
            ' Calling DoEvents for each file keeps the form responsive during long scans.
            Windows.Forms.Application.DoEvents()
            Source.Rows.Add(FileNameHandle.GetFileName(s), i.Length, i.LastWriteTimeUtc.ToBinary, FileNameHandle.GetRelativePath(s, SourceDir))
        Next
        For Each d As String In System.IO.Directory.GetDirectories(Path)
            If IsMatchFilter(FileNameHandle.GetRelativePath(d, SourceDir)) Then Continue For
            AddDirToSource(d)
        Next
    End Sub

    ''' <summary>
    ''' Mirror of AddDirToSource for the target tree.
    ''' </summary>
    Protected Sub AddDirToTarget(ByVal Path As String)
        For Each s As String In System.IO.Directory.GetFiles(Path)
            If IsMatchFilter(FileNameHandle.GetRelativePath(s, TargetDir)) Then Continue For
            Dim i As New FileInfo(s)
            Windows.Forms.Application.DoEvents()
            Target.Rows.Add(FileNameHandle.GetFileName(s), i.Length, i.LastWriteTimeUtc.ToBinary, FileNameHandle.GetRelativePath(s, TargetDir))
        Next
        For Each d As String In System.IO.Directory.GetDirectories(Path)
            If IsMatchFilter(FileNameHandle.GetRelativePath(d, TargetDir)) Then Continue For
            AddDirToTarget(d)
        Next
    End Sub

    ''' <summary>
    ''' Checks from cheapest to dearest: length, then write time, then optional content. With the
    ''' tolerance flag, 10:00:00 against 10:00:02 passes while 10:00:00 against 10:00:04 fails. A
    ''' gap of exactly three seconds passes, because the tests use &gt;. With no content flag set,
    ''' equal length and write time are enough.
    ''' </summary>
    Protected Function IsSameFile(ByVal Source As DataRow, ByVal Target As DataRow) As Boolean
        If Source("Length") <> Target("Length") Then Return False
        If (SameFileIdentifier And SameFileIdentifierOption.CorrectWriteTimeOffsetIn2s) <> 0 Then
            Dim SourceWriteTime As Long = CLng(Source("WriteTime"))
            Dim TargetWriteTime As Long = CLng(Target("WriteTime"))
            If SourceWriteTime <> TargetWriteTime Then
                Dim SourceWriteDateTime As Date = Date.FromBinary(SourceWriteTime)
                Dim TargetWriteDateTime As Date = Date.FromBinary(TargetWriteTime)
                If SourceWriteDateTime - TargetWriteDateTime > TimeSpan3s Then Return False
                If TargetWriteDateTime - SourceWriteDateTime > TimeSpan3s Then Return False
            End If
        ElseIf Source("WriteTime") <> Target("WriteTime") Then
            Return False
        End If
        If (SameFileIdentifier And SameFileIdentifierOption.FullFile) <> 0 Then
            ' Reads both files one byte at a time over the whole length. The lengths already
            ' match, so both streams end together. A zero-length pair runs no iterations and
            ' counts as the same file.
            Using fs As New FileStream(FileNameHandle.GetPath(SourceDir, CStr(Source("Path"))), FileMode.Open, FileAccess.Read, FileShare.Read), ft As New FileStream(FileNameHandle.GetPath(TargetDir, CStr(Target("Path"))), FileMode.Open, FileAccess.Read, FileShare.Read)
                For i As Long = 0 To fs.Length - 1
                    If fs.ReadByte <> ft.ReadByte Then Return False
                Next
            End Using
            Return True
        ElseIf (SameFileIdentifier And SameFileIdentifierOption.First64K) <> 0 Then
            Using fs As New FileStream(FileNameHandle.GetPath(SourceDir, CStr(Source("Path"))), FileMode.Open, FileAccess.Read, FileShare.Read), ft As New FileStream(FileNameHandle.GetPath(TargetDir, CStr(Target("Path"))), FileMode.Open, FileAccess.Read, FileShare.Read)
                ' The upper bound is the smaller of the last index and 65535. For example, a
                ' 100-byte file compares 100 bytes and a 1 MB file compares 65536.
                For i As Integer = 0 To Math.Min(fs.Length - 1, 65535)
                    If fs.ReadByte <> ft.ReadByte Then Return False
                Next
            End Using
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Scores each candidate by how many of its path segments also appear, ignoring case, among the
    ''' source's segments. The highest score wins, and ties go to the earliest candidate. For source
    ''' a\b\x.txt, candidate c\x.txt scores 1 and a\c\x.txt scores 2. Repeated segments each count,
    ''' so a\a\x.txt scores 3.
    ''' </summary>
    Protected Function GetBestFitted(ByVal s As DataRow, ByVal d As DataRow()) As DataRow
        If d.GetLength(0) = 1 Then Return d(0)

        Dim ss As String = CStr(s("Path"))
        ' Forward slashes become backslashes before splitting, so both separators are treated
        ' alike.
        ss = ss.Replace("/", "\")
        Dim ds As String() = ss.Split(New Char() {"\"c})
        ' This dictionary is used only as a case-insensitive set of the source's segments; its
        ' values are never read.
        Dim dict As New Dictionary(Of String, Object)(StringComparer.InvariantCultureIgnoreCase)
        For Each i As String In ds
            If Not dict.ContainsKey(i) Then dict.Add(i, Nothing)
        Next

        Dim r(d.GetUpperBound(0)) As Integer
        For j As Integer = 0 To d.GetUpperBound(0)
            Dim dd As String = CStr(d(j)("Path"))
            dd = dd.Replace("/", "\")
            Dim dds As String() = dd.Split(New Char() {"\"c})
            For Each k As String In dds
                If dict.ContainsKey(k) Then
                    r(j) += 1
                End If
            Next
        Next

        ' Starting at -1 makes sure the first candidate is chosen even when every score is 0.
        Dim maxr As Integer = -1
        Dim max As Integer = -1
        For j As Integer = 0 To d.GetUpperBound(0)
            If r(j) > maxr Then
                maxr = r(j)
                max = j
            End If
        Next
        Return d(max)
    End Function

    ''' <summary>
    ''' Doubles single quotes for DataTable.Select literals, so O'Neil.txt becomes O''Neil.txt.
    ''' </summary>
    Protected Function Escape(ByVal Source As String) As String
        Return Source.Replace("'", "''")
    End Function
#End Region

#Region "CalculateDiskSpace"
    ''' <summary>
    ''' Totals the space each drive needs for the planned actions, appends the breakdown and a check
    ''' per drive to s, and returns False if any drive's available free space is below its need.
    ''' Sizes are rounded up to whole clusters of the drive the data lands on. Same files are
    ''' reported at their raw length and need no new space.
    ''' </summary>
    Protected Function CalculateDiskSpace(ByVal s As StringBuilder) As Boolean
        Dim SameSize As Long = 0
        Dim NewDirAdditionalSize As Long = 0
        Dim NewFileSize As Long = 0

        Dim BackupSize As Long = 0
        Dim ExceptionalSize As Long = 0

        ' In Backup mode, the target drive loses each replaced or deleted target's clusters and
        ' gains the source's. The old target's clusters move to the backup or exceptional drive.
        ' For example, with 4096-byte clusters, refreshing a 5000-byte file with a 9000-byte one
        ' adds 12288 minus 8192, that is 4096, to the target drive and 8192 to the backup drive.
        If DifferentFileHandling = DifferentFileHandlingOption.Backup Then
            Dim TargetClusterSize As Long = ClusterSize(GetDrive(TargetDir))
            Dim BackupClusterSize As Long = ClusterSize(GetDrive(BackupDir))
            Dim ExceptionalClusterSize As Long = ClusterSize(GetDrive(ExceptionalDir))
            For Each ff As ActionFile In MappingTable
                Select Case ff.ActionType
                    Case ActionTypeEnum.Same
                        SameSize += ff.Source.Length
                    Case ActionTypeEnum.Refresh
                        NewDirAdditionalSize -= GetSizeOnDisk(ff.Target.Length, TargetClusterSize)
                        BackupSize += GetSizeOnDisk(ff.Target.Length, BackupClusterSize)
                        NewDirAdditionalSize += GetSizeOnDisk(ff.Source.Length, TargetClusterSize)
                    Case ActionTypeEnum.Revert
                        NewDirAdditionalSize -= GetSizeOnDisk(ff.Target.Length, TargetClusterSize)
                        ExceptionalSize += GetSizeOnDisk(ff.Target.Length, ExceptionalClusterSize)
                        NewDirAdditionalSize += GetSizeOnDisk(ff.Source.Length, TargetClusterSize)
                    Case ActionTypeEnum.Delete
                        NewDirAdditionalSize -= GetSizeOnDisk(ff.Target.Length, TargetClusterSize)
                        BackupSize += GetSizeOnDisk(ff.Target.Length, BackupClusterSize)
                    Case ActionTypeEnum.Create
                        NewDirAdditionalSize += GetSizeOnDisk(ff.Source.Length, TargetClusterSize)
                End Select
            Next
            s.AppendLine(String.Format("相同文件空间占用：{0}", GetSizeString(SameSize)))
            s.AppendLine(String.Format("目标文件新增空间占用：{0}", GetSizeString(NewDirAdditionalSize)))
            s.AppendLine(String.Format("备份文件新增空间占用：{0}", GetSizeString(BackupSize)))
            s.AppendLine(String.Format("异常文件新增空间占用：{0}", GetSizeString(ExceptionalSize)))
        Else
            ' In CopyNew mode the target is untouched, so only NewDir grows, by every Refresh,
            ' Revert and Create source. Delete costs nothing, and the target line reports 0.
            Dim TargetClusterSize As Long = ClusterSize(GetDrive(TargetDir))
            Dim NewDirClusterSize As Long = ClusterSize(GetDrive(NewDir))
            For Each ff As ActionFile In MappingTable
                Select Case ff.ActionType
                    Case ActionTypeEnum.Same
                        SameSize += ff.Source.Length
                    Case ActionTypeEnum.Refresh
                        NewFileSize += GetSizeOnDisk(ff.Source.Length, NewDirClusterSize)
                    Case ActionTypeEnum.Revert
                        NewFileSize += GetSizeOnDisk(ff.Source.Length, NewDirClusterSize)
                    Case ActionTypeEnum.Delete
                    Case ActionTypeEnum.Create
                        NewFileSize += GetSizeOnDisk(ff.Source.Length, NewDirClusterSize)
                End Select
            Next
            s.AppendLine(String.Format("相同文件空间占用：{0}", GetSizeString(SameSize)))
            s.AppendLine(String.Format("目标文件新增空间占用：{0}", GetSizeString(NewDirAdditionalSize)))
            s.AppendLine(String.Format("新增文件新增空间占用：{0}", GetSizeString(NewFileSize)))
        End If

        ' Distinct drive letters in order of first use, target first. Folders on the same drive
        ' add into one slot, so a target and a backup folder both on D give D the sum.
        Dim l As New List(Of Char)
        l.Add(GetDrive(TargetDir))
        If DifferentFileHandling = DifferentFileHandlingOption.Backup Then
            If Not l.Contains(GetDrive(BackupDir)) Then l.Add(GetDrive(BackupDir))
            If Not l.Contains(GetDrive(ExceptionalDir)) Then l.Add(GetDrive(ExceptionalDir))
        Else
            If Not l.Contains(GetDrive(NewDir)) Then l.Add(GetDrive(NewDir))
        End If
        Dim a(l.Count - 1) As Long

        ' A negative target need, where deletions free more space than copies take, always passes
        ' the free-space check.
        a(l.IndexOf(GetDrive(TargetDir))) += NewDirAdditionalSize
        If DifferentFileHandling = DifferentFileHandlingOption.Backup Then
            a(l.IndexOf(GetDrive(BackupDir))) += BackupSize
            a(l.IndexOf(GetDrive(ExceptionalDir))) += ExceptionalSize
        Else
            a(l.IndexOf(GetDrive(NewDir))) += NewFileSize
        End If

        Dim ok As Boolean = True

        For i As Integer = 0 To l.Count - 1
            s.AppendLine(String.Format("{0}盘需要空间 {1}", l(i), GetSizeString(a(i))))
            ' DriveInfo is built from the bare drive letter.
            Dim di As New DriveInfo(l(i))
            Dim FreeSpace As Long = di.AvailableFreeSpace
            If FreeSpace >= a(i) Then
                s.AppendLine(String.Format("{0}盘剩余空间 {1}", l(i), GetSizeString(FreeSpace)))
            Else
                s.AppendLine(String.Format("{0}盘剩余空间 {1} 不足", l(i), GetSizeString(FreeSpace)))
                ok = False
            End If
        Next

        Return ok
    End Function

    ''' <summary>
    ''' Takes the drive from the first character. A letter is upper-cased, and a leading dot
    ''' resolves to the drive of the application's startup folder. Anything else, such as an empty
    ''' string or a path starting with a backslash, raises InvalidDataException.
    ''' </summary>
    Protected Function GetDrive(ByVal Path As String) As String
        If Path = "" Then Throw New InvalidDataException
        Dim s As Char = Path.Chars(0)
        If Char.IsLetter(s) Then
            Return Char.ToUpper(s)
        ElseIf s = "." Then
            Return Char.ToUpper(Windows.Forms.Application.StartupPath.Chars(0))
        Else
            Throw New InvalidDataException
        End If
    End Function

    ''' <summary>
    ''' Computes the cluster size in bytes from the Win32 GetDiskFreeSpace call on the drive root.
    ''' If the call fails, the outputs stay 0, and that 0 later makes GetSizeOnDisk's integer
    ''' division throw.
    ''' </summary>
    Protected Function ClusterSize(ByVal Drive As Char) As Long
        Dim SectorsPerCluster As Integer
        Dim BytesPerSector As Integer
        Dim NumberOfFreeClusters As Integer
        Dim TotalNumberOfClusters As Integer

        Dim DrivePath As String
        DrivePath = Char.ToLower(Drive) & ":\"

        GetDiskFreeSpace(DrivePath, SectorsPerCluster, BytesPerSector, NumberOfFreeClusters, TotalNumberOfClusters)

        Return SectorsPerCluster * BytesPerSector
    End Function

    ''' <summary>
    ''' Rounds Length up to whole clusters. For example, 5000 bytes on 4096-byte clusters gives
    ''' ((5000+4095)\4096)*4096 = 8192, and a length of 0 stays 0.
    ''' </summary>
    Public Function GetSizeOnDisk(ByVal Length As Long, ByVal ClusterSize As Long) As Long
        Return ((Length + ClusterSize - 1) \ ClusterSize) * ClusterSize
    End Function

    ''' <summary>
    ''' Formats a byte count in binary units. Below 1 KB it prints bytes. In the KB range the
    ''' magnitude is rounded up, so 1500 gives 2KB and -1500 gives -2KB. Larger units are rounded to
    ''' two decimals, so 1572864 gives 1.5MB.
    ''' </summary>
    Public Function GetSizeString(ByVal i As Long) As String
        If Math.Abs(i) < 1024 Then Return i & "B"
        If Math.Abs(i) < 1048576 Then Return (Math.Sign(i) * ((Math.Abs(i) + 1024 - 1) \ 1024)) & "KB"
        If Math.Abs(i) < 1073741824 Then Return Math.Round(i / 1048576, 2) & "MB"
        If Math.Abs(i) < 1099511627776 Then Return Math.Round(i / 1073741824, 2) & "GB"
        Return Math.Round(i / 1099511627776, 2) & "TB"
    End Function

    ''' <summary>
    ''' ANSI Win32 import. The four results come back through the ByRef Integer arguments.
    ''' </summary>
    Private Declare Function GetDiskFreeSpace Lib "kernel32" Alias "GetDiskFreeSpaceA" (ByVal lpRootPathName As String, ByRef lpSectorsPerCluster As Integer, ByRef lpBytesPerSector As Integer, ByRef lpNumberOfFreeClusters As Integer, ByRef lpTotalNumberOfClusters As Integer) As Integer
#End Region

#Region "Apply"
    ''' <summary>
    ''' Executes the analysed plan: every file action in MappingTable order, then every folder
    ''' action, then the PostCopy script. It appends to the log that AnalyzeFeasibility started. On
    ''' an exception the log records it and closes, and the exception is rethrown, so any later
    ''' actions and the PostCopy script do not run.
    ''' </summary>
    Public Sub Apply(ByVal PostCopyCmds As String(), ByRef Output As String, Optional ChangeProgress As ProgressEventHandler = Nothing)
        Try
            LogOpen(True)

            LogWriteLine("----------------")
            LogWriteLine(Now & " " & TimeZone.CurrentTimeZone.GetUtcOffset(Now).TotalHours.ToString("+##.#;-##.#"))

            LogWriteLine("----执行报告----")
            LogWriteLine("")

            Dim total As Long = 0
            Dim current As Long = 0

            ' A first pass totals weights so the bar moves by work rather than by count. Copies
            ' weigh 20, while Same and Delete weigh 1. For example, 10 Same and 2 Create actions
            ' give a total of 50, and each copy moves the bar by 0.4.
            If Not ChangeProgress Is Nothing Then
                ChangeProgress.Invoke(0, "")

                For Each f As ActionFile In MappingTable
                    Select Case f.ActionType
                        Case ActionTypeEnum.Same
                            current += 1
                        Case ActionTypeEnum.Delete
                            current += 1
                        Case ActionTypeEnum.Refresh
                            current += 20
                        Case ActionTypeEnum.Revert
                            current += 20
                        Case ActionTypeEnum.Create
                            current += 20
                    End Select
                Next

                total = current
                current = 0
            End If

            ' The weights here must match the first pass exactly, or the fraction will not finish
            ' at 1.
            For Each f As ActionFile In MappingTable
                DoActionFile(f)
                If Not ChangeProgress Is Nothing Then
                    Select Case f.ActionType
                        Case ActionTypeEnum.Same
                            current += 1
                        Case ActionTypeEnum.Delete
                            current += 1
                        Case ActionTypeEnum.Refresh
                            current += 20
                        Case ActionTypeEnum.Revert
                            current += 20
                        Case ActionTypeEnum.Create
                            current += 20
                    End Select
                    ' A Create action has no target, so its source path is shown instead.
                    If f.Target Is Nothing Then
                        ChangeProgress.Invoke(current / total, f.Source.Path)
                    Else
                        ChangeProgress.Invoke(current / total, f.Target.Path)
                    End If

                End If
            Next

            LogWriteLine("----")

            ' Folders come after files. A Delete needs the folder already emptied by the file
            ' moves, and a Create may find its folder already made by a copy.
            For Each f As ActionDir In MappingTableDirs
                DoActionDirectory(f)
            Next

            LogWriteLine("--------PostCopy批处理--------")
            ' Output is replaced by the PostCopy section alone.
            Output = "--------PostCopy批处理--------" & Environment.NewLine & ExecuteCmds("PostCopy.cmd", PostCopyCmds)
            LogWriteLine("----------------")
            LogClose()
        Catch ex As Exception
            LogWriteLine()
            LogWriteLine(ex.ToString)


            LogClose()

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Performs one file action. Creation times are read before anything moves, because
    ''' RemoveAndBackup takes the target away from its path.
    ''' </summary>
    Protected Sub DoActionFile(ByVal a As ActionFile)
        Dim SourceCreationTimeUtc As Date
        If Not a.Source Is Nothing Then SourceCreationTimeUtc = File.GetCreationTimeUtc(FileNameHandle.GetPath(SourceDir, a.Source.Path))
        Dim TargetCreationTimeUtc As Date
        If Not a.Target Is Nothing Then TargetCreationTimeUtc = File.GetCreationTimeUtc(FileNameHandle.GetPath(TargetDir, a.Target.Path))

        Dim NewTargetPath As String = Nothing

        Select Case a.ActionType
            Case ActionTypeEnum.Same
                LogWrite("Same {0} -> {1}", a.Source.Path, a.Target.Path)
                ' Same first aligns the write time when the tolerance flag allows it, then renames
                ' and retimes the file. Passing True keeps the target's creation time in the
                ' Target branch.
                SetWriteTime(a.Target.Path, a.Source.WriteTime, a.Target.WriteTime)
                SetTimeNameAndMove(a.Source.Path, a.Target.Path, SourceCreationTimeUtc, TargetCreationTimeUtc, True)
            Case ActionTypeEnum.Refresh
                LogWrite("Refresh {0} -> {1}", a.Source.Path, a.Target.Path)
                ' The old target is moved aside first, so File.Copy, which does not overwrite,
                ' can place the new copy at the same path. CopyNew leaves the target as it is
                ' and copies the source into NewDir under the source's relative path.
                RemoveAndBackup(a.Target.Path, a.ActionType)
                NewTargetPath = If(DifferentFileHandling = DifferentFileHandlingOption.CopyNew, FileNameHandle.GetPath(NewDir, a.Source.Path), FileNameHandle.GetPath(TargetDir, a.Target.Path))
                If Not Directory.Exists(FileNameHandle.GetFileDirectory(NewTargetPath)) Then Directory.CreateDirectory(FileNameHandle.GetFileDirectory(NewTargetPath))
                File.Copy(FileNameHandle.GetPath(SourceDir, a.Source.Path), NewTargetPath)
                ' Only in Backup mode does the fresh copy sit at the target path, so only then is
                ' it renamed and given a creation time.
                If DifferentFileHandling = DifferentFileHandlingOption.Backup Then SetTimeNameAndMove(a.Source.Path, a.Target.Path, SourceCreationTimeUtc, TargetCreationTimeUtc)
            Case ActionTypeEnum.Revert
                LogWrite("Revert {0} -> {1}", a.Source.Path, a.Target.Path)
                ' Revert differs from Refresh only in sending the old target to ExceptionalDir.
                RemoveAndBackup(a.Target.Path, a.ActionType)
                NewTargetPath = If(DifferentFileHandling = DifferentFileHandlingOption.CopyNew, FileNameHandle.GetPath(NewDir, a.Source.Path), FileNameHandle.GetPath(TargetDir, a.Target.Path))
                If Not Directory.Exists(FileNameHandle.GetFileDirectory(NewTargetPath)) Then Directory.CreateDirectory(FileNameHandle.GetFileDirectory(NewTargetPath))
                File.Copy(FileNameHandle.GetPath(SourceDir, a.Source.Path), NewTargetPath)
                If DifferentFileHandling = DifferentFileHandlingOption.Backup Then SetTimeNameAndMove(a.Source.Path, a.Target.Path, SourceCreationTimeUtc, TargetCreationTimeUtc)
            Case ActionTypeEnum.Delete
                LogWrite("Delete NULL -> {0}", a.Target.Path)
                ' In CopyNew mode this call does nothing, so the target file stays where it is.
                RemoveAndBackup(a.Target.Path, a.ActionType)
            Case ActionTypeEnum.Create
                LogWrite("Create {0} -> NULL", a.Source.Path)
                ' Create copies into NewDir or TargetDir under the source's relative path.
                NewTargetPath = FileNameHandle.GetPath(If(DifferentFileHandling = DifferentFileHandlingOption.CopyNew, NewDir, TargetDir), a.Source.Path)
                If Not Directory.Exists(FileNameHandle.GetFileDirectory(NewTargetPath)) Then Directory.CreateDirectory(FileNameHandle.GetFileDirectory(NewTargetPath))
                File.Copy(FileNameHandle.GetPath(SourceDir, a.Source.Path), NewTargetPath)
                ' The source's creation time is applied to the copy. A read-only copy has the bit
                ' cleared for the change and restored afterwards.
                Dim fa As FileAttributes = File.GetAttributes(NewTargetPath)
                If (fa And FileAttributes.ReadOnly) Then
                    File.SetAttributes(NewTargetPath, fa And Not FileAttributes.ReadOnly)
                    File.SetCreationTimeUtc(NewTargetPath, SourceCreationTimeUtc)
                    File.SetAttributes(NewTargetPath, fa Or FileAttributes.ReadOnly)
                Else
                    File.SetCreationTimeUtc(NewTargetPath, SourceCreationTimeUtc)
                End If
        End Select

        ' Ends the action's log line, so a line without this marker shows where a failure stopped.
        LogWriteLine(" !OK")
    End Sub

    ''' <summary>
    ''' Acts only when the tolerance flag is set and the source is older. It sets the target's write
    ''' time back to the source's, so that exact comparisons agree later. For example, source
    ''' 10:00:00 and target 10:00:02 leave the target at 10:00:00. A read-only target has the bit
    ''' lifted for the change.
    ''' </summary>
    Protected Sub SetWriteTime(ByVal TargetPath As String, ByVal SourceWriteTime As Date, ByVal TargetWriteTime As Date)
        If (SameFileIdentifier And SameFileIdentifierOption.CorrectWriteTimeOffsetIn2s) <> 0 AndAlso SourceWriteTime < TargetWriteTime Then
            Dim tp As String = FileNameHandle.GetPath(TargetDir, TargetPath)
            Dim fa As FileAttributes = File.GetAttributes(tp)
            If (fa And FileAttributes.ReadOnly) Then
                File.SetAttributes(tp, fa And Not FileAttributes.ReadOnly)
                File.SetLastWriteTimeUtc(tp, SourceWriteTime)
                File.SetAttributes(tp, fa Or FileAttributes.ReadOnly)
            Else
                File.SetLastWriteTimeUtc(tp, SourceWriteTime)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves a target file to its final spelling and sets its creation time. In the source case the
    ''' file goes to the source's relative path and takes the source's creation time. Otherwise it
    ''' keeps its own file name under the source's folder path, so source Docs\Report.TXT with
    ''' target docs\report.txt gives Docs\report.txt. For Refresh and Revert, where Same is False,
    ''' the moved file is the fresh copy, so it gets back the creation time of the file it replaced.
    ''' </summary>
    Protected Sub SetTimeNameAndMove(ByVal SourcePath As String, ByVal TargetPath As String, ByVal SourceCreateTime As Date, ByVal TargetCreateTime As Date, Optional ByVal Same As Boolean = False)
        Dim NewTargetPath As String = Nothing

        If CreateTimeAndCharCaseHandling = CreateTimeAndCharCaseHandlingOption.Source OrElse (CreateTimeAndCharCaseHandling = CreateTimeAndCharCaseHandlingOption.Earlier AndAlso SourceCreateTime < TargetCreateTime) Then
            NewTargetPath = FileNameHandle.GetPath(TargetDir, SourcePath) '标准路径
            ' The source's folder may not exist yet in the target tree, for example when a file
            ' was moved into a new folder.
            If Not Directory.Exists(FileNameHandle.GetFileDirectory(NewTargetPath)) Then Directory.CreateDirectory(FileNameHandle.GetFileDirectory(NewTargetPath))
            File.Move(FileNameHandle.GetPath(TargetDir, TargetPath), NewTargetPath)

            Dim fa As FileAttributes = File.GetAttributes(NewTargetPath)
            If (fa And FileAttributes.ReadOnly) Then
                File.SetAttributes(NewTargetPath, fa And Not FileAttributes.ReadOnly)
                File.SetCreationTimeUtc(NewTargetPath, SourceCreateTime)
                File.SetAttributes(NewTargetPath, fa Or FileAttributes.ReadOnly)
            Else
                File.SetCreationTimeUtc(NewTargetPath, SourceCreateTime)
            End If

        Else
            NewTargetPath = FileNameHandle.GetPath(TargetDir, FileNameHandle.GetPath(FileNameHandle.GetFileDirectory(SourcePath), FileNameHandle.GetFileName(TargetPath))) '保存大小写的夹夹子夹里的文件名.后缀名格式
            If Not Directory.Exists(FileNameHandle.GetFileDirectory(NewTargetPath)) Then Directory.CreateDirectory(FileNameHandle.GetFileDirectory(NewTargetPath)) '目标文件所在文件夹在原来的目标文件夹下不存在时创建
            File.Move(FileNameHandle.GetPath(TargetDir, TargetPath), NewTargetPath) '移动文件

            If Not Same Then
                Dim fa As FileAttributes = File.GetAttributes(NewTargetPath)
                If (fa And FileAttributes.ReadOnly) Then
                    File.SetAttributes(NewTargetPath, fa And Not FileAttributes.ReadOnly)
                    File.SetCreationTimeUtc(NewTargetPath, TargetCreateTime)
                    File.SetAttributes(NewTargetPath, fa Or FileAttributes.ReadOnly)
                Else
                    File.SetCreationTimeUtc(NewTargetPath, TargetCreateTime)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Refresh and Delete move the target to BackupDir, and Revert moves it to ExceptionalDir,
    ''' keeping the relative path. A file already at that spot is sent to the Recycle Bin first
    ''' so the move does not fail. Other action types, and CopyNew, do nothing.
    ''' </summary>
    Protected Sub RemoveAndBackup(ByVal TargetPath As String, ByVal Type As ActionTypeEnum)
        If DifferentFileHandling = DifferentFileHandlingOption.CopyNew Then Exit Sub

        Select Case Type
            Case ActionTypeEnum.Refresh, ActionTypeEnum.Delete
                ' File.Move does not create folders, so the backup folder is created first.
                If Not Directory.Exists(FileNameHandle.GetFileDirectory(FileNameHandle.GetPath(BackupDir, TargetPath))) Then Directory.CreateDirectory(FileNameHandle.GetFileDirectory(FileNameHandle.GetPath(BackupDir, TargetPath)))
                If File.Exists(FileNameHandle.GetPath(BackupDir, TargetPath)) Then My.Computer.FileSystem.DeleteFile(FileNameHandle.GetPath(BackupDir, TargetPath), UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
                File.Move(FileNameHandle.GetPath(TargetDir, TargetPath), FileNameHandle.GetPath(BackupDir, TargetPath))
            Case ActionTypeEnum.Revert
                If Not Directory.Exists(FileNameHandle.GetFileDirectory(FileNameHandle.GetPath(ExceptionalDir, TargetPath))) Then Directory.CreateDirectory(FileNameHandle.GetFileDirectory(FileNameHandle.GetPath(ExceptionalDir, TargetPath)))
                If File.Exists(FileNameHandle.GetPath(ExceptionalDir, TargetPath)) Then My.Computer.FileSystem.DeleteFile(FileNameHandle.GetPath(ExceptionalDir, TargetPath), UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
                File.Move(FileNameHandle.GetPath(TargetDir, TargetPath), FileNameHandle.GetPath(ExceptionalDir, TargetPath))
        End Select
    End Sub

    ''' <summary>
    ''' Performs one folder action. As in DoActionFile, creation times are read up front.
    ''' </summary>
    Protected Sub DoActionDirectory(ByVal a As ActionDir)
        Dim SourceCreationTimeUtc As Date
        If Not a.Source Is Nothing Then SourceCreationTimeUtc = Directory.GetCreationTimeUtc(FileNameHandle.GetPath(SourceDir, a.Source.Path))
        Dim TargetCreationTimeUtc As Date
        If Not a.Target Is Nothing Then TargetCreationTimeUtc = Directory.GetCreationTimeUtc(FileNameHandle.GetPath(TargetDir, a.Target.Path))

        Select Case a.ActionType
            Case ActionTypeEnum.Same
                LogWrite("Same {0} -> {1}", a.Source.Path, a.Target.Path)
                SetTimeNameAndMoveDir(a.Source.Path, a.Target.Path, SourceCreationTimeUtc, TargetCreationTimeUtc)
            Case ActionTypeEnum.Delete
                LogWrite("Delete NULL -> {0}", a.Target.Path)
                If DifferentFileHandling = DifferentFileHandlingOption.CopyNew Then Exit Select
                ' A deleted folder is mirrored in BackupDir with the target's creation time. The
                ' target folder is then removed only if it holds no files and no subfolders, so a
                ' folder that still holds filtered files stays.
                If Not Directory.Exists(FileNameHandle.GetPath(BackupDir, a.Target.Path)) Then Directory.CreateDirectory(FileNameHandle.GetPath(BackupDir, a.Target.Path))
                Directory.SetCreationTimeUtc(FileNameHandle.GetPath(BackupDir, a.Target.Path), TargetCreationTimeUtc)
                Dim TargetPath As String = FileNameHandle.GetPath(TargetDir, a.Target.Path)
                Dim SubFiles As String() = Directory.GetFiles(TargetPath)
                Dim SubDirs As String() = Directory.GetDirectories(TargetPath)
                ' Both emptiness tests must pass, which leaves the recursive flag with nothing to
                ' remove.
                If SubFiles Is Nothing OrElse SubFiles.Length = 0 Then If SubDirs Is Nothing OrElse SubDirs.Length = 0 Then Directory.Delete(TargetPath, True)
            Case ActionTypeEnum.Create
                LogWrite("Create {0} -> NULL", a.Source.Path)
                ' The directory may already exist if a file copy created it. Its creation time
                ' is still set from the source. CopyNew creates it in NewDir.
                Dim NewPath As String = FileNameHandle.GetPath(If(DifferentFileHandling = DifferentFileHandlingOption.CopyNew, NewDir, TargetDir), a.Source.Path)
                If Not Directory.Exists(NewPath) Then Directory.CreateDirectory(NewPath)
                Directory.SetCreationTimeUtc(NewPath, SourceCreationTimeUtc)
        End Select

        LogWriteLine(" !OK")
    End Sub

    ''' <summary>
    ''' Acts only in the source case: it makes sure a folder with the source's spelling exists and
    ''' gives it the source's creation time. Unlike the file version, nothing is moved, and in the
    ''' target case the folder is left as it is.
    ''' </summary>
    Protected Sub SetTimeNameAndMoveDir(ByVal SourcePath As String, ByVal TargetPath As String, ByVal SourceCreateTime As Date, ByVal TargetCreateTime As Date)
        Dim NewTargetPath As String = Nothing

        If CreateTimeAndCharCaseHandling = CreateTimeAndCharCaseHandlingOption.Source OrElse (CreateTimeAndCharCaseHandling = CreateTimeAndCharCaseHandlingOption.Earlier AndAlso SourceCreateTime < TargetCreateTime) Then
            NewTargetPath = FileNameHandle.GetPath(TargetDir, SourcePath)
            If Not Directory.Exists(NewTargetPath) Then Directory.CreateDirectory(NewTargetPath)

            ' File.GetAttributes also reads a folder's attributes, so the read-only bit is lifted
            ' around the time change just as for files.
            Dim fa As FileAttributes = File.GetAttributes(NewTargetPath)
            If (fa And FileAttributes.ReadOnly) Then
                File.SetAttributes(NewTargetPath, fa And Not FileAttributes.ReadOnly)
                Directory.SetCreationTimeUtc(NewTargetPath, SourceCreateTime)
                File.SetAttributes(NewTargetPath, fa Or FileAttributes.ReadOnly)
            Else
                Directory.SetCreationTimeUtc(NewTargetPath, SourceCreateTime)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes Cmds into a batch file in the startup folder, preceded by set lines for SrcDir,
    ''' TarDir, NewDir, BakDir and ExcDir. It runs the file without a window and returns its
    ''' standard output, which is also logged. If every line is blank, or starts with REM or ::
    ''' after leading spaces, nothing runs and an empty string is returned.
    ''' </summary>
    Public Function ExecuteCmds(ByVal Name As String, ByVal Cmds As String()) As String
        Dim IsAllBlank As Boolean = True
        For Each cmd As String In Cmds
            If cmd.Trim <> "" Then
                ' String.StartsWith is not affected by Option Compare Text, so only upper-case REM
                ' followed by a space counts as a comment.
                If cmd.TrimStart.StartsWith("REM ") Then Continue For
                If cmd.TrimStart.StartsWith(":: ") Then Continue For
                IsAllBlank = False
            End If
        Next
        If IsAllBlank Then Return ""

        Dim sb As New StringBuilder
        ' Echo stays off while the folder variables are set and is then turned on, so the user's
        ' commands are echoed into the captured output.
        sb.AppendLine("@echo off")
        sb.AppendLine("@set ""SrcDir=" & SourceDir & """")
        sb.AppendLine("@set ""TarDir=" & TargetDir & """")
        sb.AppendLine("@set ""NewDir=" & NewDir & """")
        sb.AppendLine("@set ""BakDir=" & BackupDir & """")
        sb.AppendLine("@set ""ExcDir=" & ExceptionalDir & """")
        sb.AppendLine("@echo on")
        For Each ss As String In Cmds
            sb.AppendLine(ss)
        Next
        ' Changing to the startup folder means the bare file Name is both written and started
        ' there.
        ChDir(Windows.Forms.Application.StartupPath)
        Dim fs As New StreamWriter(Name, False, Encoding.Default)
        fs.WriteLine(sb.ToString)
        fs.Close()
        Dim p As New Process
        p.StartInfo.FileName = Name
        p.StartInfo.RedirectStandardInput = True
        p.StartInfo.RedirectStandardOutput = True
        p.StartInfo.UseShellExecute = False
        p.StartInfo.CreateNoWindow = True
        p.Start()

        ' Keeps the UI pumping for a second before the blocking read.
        Delay(1)

        ' Output is read to the end before WaitForExit, so the process never waits on a full
        ' output pipe.
        Dim s As String = p.StandardOutput.ReadToEnd
        LogWriteLine(s)
        p.WaitForExit()
        ' The temporary batch file is removed once the process has exited.
        File.Delete(Name)
        Return s
    End Function

    ''' <summary>
    ''' Busy-waits for the given number of seconds while pumping messages, so the form stays
    ''' responsive. A value of 0 or less returns at once.
    ''' </summary>
    Public Shared Sub Delay(ByVal DelaySeconds As Double)
        Dim start As Stopwatch = Stopwatch.StartNew
        Do While start.Elapsed.TotalSeconds < DelaySeconds
            Windows.Forms.Application.DoEvents()
        Loop
    End Sub
#End Region
End Class
