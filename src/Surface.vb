' Runs the main window of a file copy tool. On load it fills the check boxes, radio buttons and
' path boxes from an INI file, and it writes them back before each analysis and again on close.
' The Analyze button saves the settings, builds a fresh FileCopy from the current controls and
' runs its feasibility pass. The Apply button then reuses that same FileCopy object, so Analyze
' must run first. Both passes report progress through ProgressBar1_Change, and any exception is
' shown by the form's own MsgBox. Browse buttons fill the path boxes, and the different-file radio
' buttons enable only the folder boxes their mode uses.
Imports System.Windows.Forms
Imports System.IO

Public Class Surface
    ''' <summary>
    ''' Settings store created in LoadOpt and reused by SaveOpt, so LoadOpt must run before any
    ''' save.
    ''' </summary>
    Private Opt As INI
    Private INISettingNotice As String = "FileCopier初始化配置文件" & Environment.NewLine & "在不了解此文件用法的时候请不要编辑此文件。"
    ''' <summary>
    ''' Caption for error dialogs, captured from the form text at load.
    ''' </summary>
    Private Title As String

#Region "Get INI"
    Private Sub Surface_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Settings are loaded before Title is captured, so the controls already hold their saved
        ' values when the form first shows.
        LoadOpt()
        Title = Me.Text
        Label_ProgressBarStatus.Text = ""
    End Sub

    Private Sub Surface_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SaveOpt()
    End Sub
    Public Sub LoadOpt()
        ' The INI is opened by a relative file name, so it resolves against the current working
        ' directory at this moment.
        Opt = New INI("FileCopier.ini", True)

        ' Each call passes a property or control text as the target, and the read value lands
        ' there. Enum options therefore go through the property setters, which tick the matching
        ' check boxes and radio buttons.
        Opt.ReadValue("Option", "SameFileIdentifier", SameFileIdentifier)
        Opt.ReadValue("Option", "CreateTimeAndCharCaseHandling", CreateTimeAndCharCaseHandling)
        Opt.ReadValue("Option", "DifferentFileHandling", DifferentFileHandling)
        Opt.ReadValue("Option", "PreserveDeleted", CheckBox_PreserveDeleted.Checked)

        Opt.ReadValue("Parameter", "SourceDir", TextBox_SourceDir.Text)
        Opt.ReadValue("Parameter", "TargetDir", TextBox_TargetDir.Text)
        Opt.ReadValue("Parameter", "NewDir", TextBox_NewDir.Text)
        Opt.ReadValue("Parameter", "BackupDir", TextBox_BackupDir.Text)
        Opt.ReadValue("Parameter", "ExceptionalDir", TextBox_ExceptionalDir.Text)
        Opt.ReadValue("Parameter", "LogPath", TextBox_LogPath.Text)
        Opt.ReadValue("Parameter", "Filters", TextBox_Filters.Text)

        Opt.ReadValue("Parameter", "PreCopy", TextBox_PreCopy.Text)
        Opt.ReadValue("Parameter", "PostCopy", TextBox_PostCopy.Text)
    End Sub
    Public Sub SaveOpt()
        ' The browse dialogs may move the working directory, and the INI was opened by a relative
        ' name, so this puts the working directory back to the executable's folder before writing.
        ChDir(Application.StartupPath)

        ' Enum options are stored as their integer value, which LoadOpt later reads back through
        ' the same properties.
        Opt.WriteValue("Option", "SameFileIdentifier", CStr(CInt(SameFileIdentifier)), True)
        Opt.WriteValue("Option", "CreateTimeAndCharCaseHandling", CStr(CInt(CreateTimeAndCharCaseHandling)), True)
        Opt.WriteValue("Option", "DifferentFileHandling", CStr(CInt(DifferentFileHandling)), True)
        Opt.WriteValue("Option", "PreserveDeleted", CStr(CheckBox_PreserveDeleted.Checked), True)

        Opt.WriteValue("Parameter", "SourceDir", TextBox_SourceDir.Text, False)
        Opt.WriteValue("Parameter", "TargetDir", TextBox_TargetDir.Text, False)
        Opt.WriteValue("Parameter", "NewDir", TextBox_NewDir.Text, False)
        Opt.WriteValue("Parameter", "BackupDir", TextBox_BackupDir.Text, False)
        Opt.WriteValue("Parameter", "ExceptionalDir", TextBox_ExceptionalDir.Text, False)
        Opt.WriteValue("Parameter", "LogPath", TextBox_LogPath.Text, False)
        Opt.WriteValue("Parameter", "Filters", TextBox_Filters.Text, False)

        Opt.WriteValue("Parameter", "PreCopy", TextBox_PreCopy.Text, False)
        Opt.WriteValue("Parameter", "PostCopy", TextBox_PostCopy.Text, False)

        ' Writes the collected values after the notice header, so all WriteValue calls must come
        ' before this line.
        Opt.WriteToFile("/*" & Environment.NewLine & INISettingNotice & Environment.NewLine & "*/" & Environment.NewLine)
    End Sub
#End Region

#Region "MsgBox"
    ''' <summary>
    ''' Shadows the library MsgBox inside this form. The Interaction qualifier below is what reaches
    ''' the real dialog instead of recursing into this method.
    ''' </summary>
    Public Sub MsgBox(ByVal ex As Exception)
        Dim result As MsgBoxResult = Interaction.MsgBox(DebugTip & Environment.NewLine & Environment.NewLine & "http://blog.example/Contact.aspx?id=1" & Environment.NewLine & Environment.NewLine & ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.YesNo, Title)
        ' Answering Yes copies the contact address and the full exception text, stack trace
        ' included, to the clipboard.
        If result = MsgBoxResult.Yes Then
            My.Computer.Clipboard.SetText("http://blog.example/Contact.aspx?id=1" & Environment.NewLine & Environment.NewLine & ex.ToString)
        End If
    End Sub
    Private DebugTip As String = "程序出现错误，如果你确定它不应该出现，请通过下面的网址联系我。" & Environment.NewLine & "是否将网址和具体的错误信息复制到剪贴板？"
#End Region

#Region "Option"
    ''' <summary>
    ''' Combines the four check boxes into one flag value. For example, Path and FullFile ticked
    ''' gives Path Or FullFile.
    ''' </summary>
    Private Property SameFileIdentifier() As FileCopy.SameFileIdentifierOption
        Get
            ' Starts at the enum's zero value, so no ticked boxes yields zero.
            Dim result As FileCopy.SameFileIdentifierOption
            If CheckBox_SameFileIdentifier_Path.Checked Then result = result Or FileCopy.SameFileIdentifierOption.Path
            If CheckBox_SameFileIdentifier_First64K.Checked Then result = result Or FileCopy.SameFileIdentifierOption.First64K
            If CheckBox_SameFileIdentifier_FullFile.Checked Then result = result Or FileCopy.SameFileIdentifierOption.FullFile
            If CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.Checked Then result = result Or FileCopy.SameFileIdentifierOption.CorrectWriteTimeOffsetIn2s
            Return result
        End Get
        Set(ByVal value As FileCopy.SameFileIdentifierOption)
            ' Each box is ticked when its flag bit is set in value, because a nonzero And result
            ' converts to True. With value = Path Or FullFile, the First64K box gets zero and is
            ' cleared.
            CheckBox_SameFileIdentifier_Path.Checked = value And FileCopy.SameFileIdentifierOption.Path
            CheckBox_SameFileIdentifier_First64K.Checked = value And FileCopy.SameFileIdentifierOption.First64K
            CheckBox_SameFileIdentifier_FullFile.Checked = value And FileCopy.SameFileIdentifierOption.FullFile
            CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.Checked = value And FileCopy.SameFileIdentifierOption.CorrectWriteTimeOffsetIn2s
        End Set
    End Property
    Private Property CreateTimeAndCharCaseHandling() As FileCopy.CreateTimeAndCharCaseHandlingOption
        Get
            ' Checked in a fixed order. If no radio button is checked, the getter ends without a
            ' Return and yields the enum's default value.
            If RadioButton_CreateTimeAndCharCaseHandling_Source.Checked Then Return FileCopy.CreateTimeAndCharCaseHandlingOption.Source
            If RadioButton_CreateTimeAndCharCaseHandling_Target.Checked Then Return FileCopy.CreateTimeAndCharCaseHandlingOption.Target
            If RadioButton_CreateTimeAndCharCaseHandling_Earlier.Checked Then Return FileCopy.CreateTimeAndCharCaseHandlingOption.Earlier
        End Get
        Set(ByVal value As FileCopy.CreateTimeAndCharCaseHandlingOption)
            ' Values matching none of the three options leave every radio button as it was.
            If value = FileCopy.CreateTimeAndCharCaseHandlingOption.Source Then
                RadioButton_CreateTimeAndCharCaseHandling_Source.Checked = True
            ElseIf value = FileCopy.CreateTimeAndCharCaseHandlingOption.Target Then
                RadioButton_CreateTimeAndCharCaseHandling_Target.Checked = True
            ElseIf value = FileCopy.CreateTimeAndCharCaseHandlingOption.Earlier Then
                RadioButton_CreateTimeAndCharCaseHandling_Earlier.Checked = True
            End If
        End Set
    End Property
    Private Property DifferentFileHandling() As FileCopy.DifferentFileHandlingOption
        Get
            ' Yields the enum's default value when neither radio button is checked.
            If RadioButton_DifferentFileHandling_Backup.Checked Then Return FileCopy.DifferentFileHandlingOption.Backup
            If RadioButton_DifferentFileHandling_CopyNew.Checked Then Return FileCopy.DifferentFileHandlingOption.CopyNew
        End Get
        Set(ByVal value As FileCopy.DifferentFileHandlingOption)
            If value = FileCopy.DifferentFileHandlingOption.Backup Then
                RadioButton_DifferentFileHandling_Backup.Checked = True
            ElseIf value = FileCopy.DifferentFileHandlingOption.CopyNew Then
                RadioButton_DifferentFileHandling_CopyNew.Checked = True
            End If
        End Set
    End Property
#End Region

#Region "Main"
    ''' <summary>
    ''' Set only by Prepare, so it holds whatever settings were current at the last Analyze click.
    ''' </summary>
    Private FileCopy As FileCopy
    Private Function SeparateLines(ByVal s As String) As String()
        ' Empty text gives an empty array rather than one empty entry.
        If s = "" Then Return New String() {}
        ' CRLF is first folded to LF, then outer line feeds are trimmed, then the text is split.
        ' "a\r\nb\r\n" becomes {"a","b"}, while a blank line in the middle, as in "a\n\nb", still
        ' gives an empty entry.
        Return s.Replace(vbCrLf, vbLf).Trim(vbLf).Split(vbLf)
    End Function
    Private Sub Prepare()
        FileCopy = New FileCopy
        ' Options must be read from the UI now, because Apply later uses this object without
        ' rereading the controls.
        FileCopy.SetFileCopyOption(SameFileIdentifier, CreateTimeAndCharCaseHandling, DifferentFileHandling, CheckBox_PreserveDeleted.Checked)
        FileCopy.SetFileCopyParameter(TextBox_SourceDir.Text, TextBox_TargetDir.Text, TextBox_NewDir.Text, TextBox_BackupDir.Text, TextBox_ExceptionalDir.Text, TextBox_LogPath.Text, SeparateLines(TextBox_Filters.Text))
    End Sub

    Private Sub Button_Analyze_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Analyze.Click
        Try
            ' Both buttons are disabled because ProgressBar1_Change calls DoEvents, which would
            ' otherwise let a second click start while work is running.
            Me.Button_Analyze.Enabled = False
            Me.Button_Apply.Enabled = False

            ' Saves first, so the settings used for this analysis are stored on disk even if the
            ' analysis throws.
            SaveOpt()
            Prepare()
            FileCopy.AnalyzeFeasibility(SeparateLines(TextBox_PreCopy.Text), TextBox_Result.Text, AddressOf ProgressBar1_Change)

            ' Shows a full bar for half a second, then empties the bar and clears the status
            ' label.
            ProgressBar1_Change(1)
            FileCopy.Delay(0.5)
            ProgressBar1_Change(0, "")

            Me.Button_Analyze.Enabled = True
            Me.Button_Apply.Enabled = True
        Catch ex As Exception
            ' The error path resets the bar and re-enables both buttons, so the form stays usable
            ' after a failure.
            MsgBox(ex)
            ProgressBar1_Change(0, "")
            Me.Button_Analyze.Enabled = True
            Me.Button_Apply.Enabled = True
        End Try
    End Sub

    Private Sub Button_Apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Apply.Click
        Try
            Me.Button_Analyze.Enabled = False
            Me.Button_Apply.Enabled = False

            ' Apply needs the FileCopy built by a prior Analyze click. Any option changed after
            ' that click is ignored until Analyze runs again.
            If FileCopy Is Nothing Then Throw New InvalidOperationException("没有进行可行性分析")
            FileCopy.Apply(SeparateLines(TextBox_PostCopy.Text), TextBox_Result.Text, AddressOf ProgressBar1_Change)

            ProgressBar1_Change(1)
            FileCopy.Delay(0.5)
            ProgressBar1_Change(0, "")

            Me.Button_Analyze.Enabled = True
            Me.Button_Apply.Enabled = True
        Catch ex As Exception
            MsgBox(ex)
            ProgressBar1_Change(0, "")
            Me.Button_Analyze.Enabled = True
            Me.Button_Apply.Enabled = True
        End Try
    End Sub


    Private Sub ProgressBar1_Change(ByVal Value As Double, Optional ByVal Status As String = Nothing)
        ' Value is a fraction from 0 to 1 scaled to the bar's percentage. For example, 0.37 sets
        ' the bar to 37.
        ProgressBar1.Value = CInt(Value * 100)
        ' Passing Nothing keeps the current status text, while an empty string clears it.
        If Status IsNot Nothing Then Label_ProgressBarStatus.Text = Status
        ' Processes pending window messages, so the bar repaints during long work on the UI
        ' thread.
        Application.DoEvents()
    End Sub
#End Region

#Region "Folder Browser"
    ''' <summary>
    ''' Each dialog is created on first use and then kept, so it remembers the folder chosen last
    ''' time.
    ''' </summary>
    Private fSourceDir As FolderBrowserDialog
    Private fTargetDir As FolderBrowserDialog
    Private fNewDir As FolderBrowserDialog
    Private fBackupDir As FolderBrowserDialog
    Private fExceptionalDir As FolderBrowserDialog
    Private fLogFile As SaveFileDialog

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        With TextBox_SourceDir
            If fSourceDir Is Nothing Then fSourceDir = New FolderBrowserDialog
            ' Trailing backslashes are trimmed before the existence check. The dialog opens at
            ' this folder only when it exists.
            Dim Dir As String = FileNameHandle.GetFileDirectory(.Text).TrimEnd("\"c)
            If IO.Directory.Exists(Dir) Then fSourceDir.SelectedPath = Dir
            If fSourceDir.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                .Text = fSourceDir.SelectedPath
            End If
        End With
        ' The dialog may change the working directory. It is put back here because the INI file is
        ' addressed by a relative name.
        My.Computer.FileSystem.CurrentDirectory = Application.StartupPath
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        With TextBox_TargetDir
            If fTargetDir Is Nothing Then fTargetDir = New FolderBrowserDialog
            Dim Dir As String = FileNameHandle.GetFileDirectory(.Text).TrimEnd("\"c)
            If IO.Directory.Exists(Dir) Then fTargetDir.SelectedPath = Dir
            If fTargetDir.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                .Text = fTargetDir.SelectedPath
            End If
        End With
        My.Computer.FileSystem.CurrentDirectory = Application.StartupPath
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        With TextBox_NewDir
            If fNewDir Is Nothing Then fNewDir = New FolderBrowserDialog
            Dim Dir As String = FileNameHandle.GetFileDirectory(.Text).TrimEnd("\"c)
            If IO.Directory.Exists(Dir) Then fNewDir.SelectedPath = Dir
            If fNewDir.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                .Text = fNewDir.SelectedPath
            End If
        End With
        My.Computer.FileSystem.CurrentDirectory = Application.StartupPath
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        With TextBox_BackupDir
            If fBackupDir Is Nothing Then fBackupDir = New FolderBrowserDialog
            Dim Dir As String = FileNameHandle.GetFileDirectory(.Text).TrimEnd("\"c)
            If IO.Directory.Exists(Dir) Then fBackupDir.SelectedPath = Dir
            If fBackupDir.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                .Text = fBackupDir.SelectedPath
            End If
        End With
        My.Computer.FileSystem.CurrentDirectory = Application.StartupPath
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        With TextBox_ExceptionalDir
            If fExceptionalDir Is Nothing Then fExceptionalDir = New FolderBrowserDialog
            Dim Dir As String = FileNameHandle.GetFileDirectory(.Text).TrimEnd("\"c)
            If IO.Directory.Exists(Dir) Then fExceptionalDir.SelectedPath = Dir
            If fExceptionalDir.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                .Text = fExceptionalDir.SelectedPath
            End If
        End With
        My.Computer.FileSystem.CurrentDirectory = Application.StartupPath
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        With TextBox_LogPath
            If fLogFile Is Nothing Then fLogFile = New SaveFileDialog
            ' Not trimmed here, because the whole text is used as the file name below. It is
            ' preset only when its folder exists.
            Dim Dir As String = FileNameHandle.GetFileDirectory(.Text)
            If IO.Directory.Exists(Dir) Then fLogFile.FileName = .Text
            ' The log file may not exist yet, and a new name must be accepted.
            fLogFile.CheckFileExists = False
            fLogFile.Filter = "*.txt|*.txt"
            If fLogFile.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                .Text = fLogFile.FileName
            End If
        End With
        My.Computer.FileSystem.CurrentDirectory = Application.StartupPath
    End Sub
#End Region

#Region "UI Refresh"

    Private Sub RadioButton_DifferentFileHandling_Backup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_DifferentFileHandling_Backup.CheckedChanged
        ' CheckedChanged also fires on the button being unchecked, so only the newly checked
        ' button acts. The setter used in LoadOpt triggers this too, which keeps the enabled boxes
        ' in line with loaded settings.
        If RadioButton_DifferentFileHandling_Backup.Checked Then
            ' Backup mode has no use for the new-file folder, only the backup and exceptional
            ' folders.
            TextBox_NewDir.Enabled = False
            Button3.Enabled = False

            TextBox_BackupDir.Enabled = True
            Button4.Enabled = True
            TextBox_ExceptionalDir.Enabled = True
            Button5.Enabled = True
        End If
    End Sub


    Private Sub RadioButton_DifferentFileHandling_CopyNew_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_DifferentFileHandling_CopyNew.CheckedChanged
        ' CopyNew mode is the mirror case: only the new-file folder and its browse button stay
        ' enabled.
        If RadioButton_DifferentFileHandling_CopyNew.Checked Then
            TextBox_NewDir.Enabled = True
            Button3.Enabled = True

            TextBox_BackupDir.Enabled = False
            Button4.Enabled = False
            TextBox_ExceptionalDir.Enabled = False
            Button5.Enabled = False
        End If
    End Sub
#End Region

End Class
