Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Each test opens a real Surface window from the startup folder, where FileCopier.ini is saved and
''' read back.
''' </summary>
Public Class SurfaceTests
    Private Function NewSurface() As Surface
        ' Moving to the startup folder first makes relative paths resolve there, as in Helpers.
        ChDir(Application.StartupPath)
        Dim s As New Surface
        s.Show()
        Return s
    End Function

    <Fact>
    Public Sub WindowStartsAndTheHandlingChoiceSwitchesTheFolderBoxes()
        ' Deleting the settings file makes the window start from its designer defaults.
        File.Delete(Path.Combine(Application.StartupPath, "FileCopier.ini"))
        Using s As Surface = NewSurface()
            Assert.Equal("文件复制器", s.Text)
            Assert.Equal("REM 在这里输入复制前执行的批处理", s.TextBox_PreCopy.Text)
            s.RadioButton_DifferentFileHandling_CopyNew.Checked = True
            ' CopyNew enables only the new-folder box and its button. Backup enables the backup
            ' and exception boxes and their buttons instead.
            Assert.True(s.TextBox_NewDir.Enabled AndAlso s.Button3.Enabled)
            Assert.False(s.TextBox_BackupDir.Enabled OrElse s.Button4.Enabled OrElse s.TextBox_ExceptionalDir.Enabled OrElse s.Button5.Enabled)
            s.RadioButton_DifferentFileHandling_Backup.Checked = True
            Assert.False(s.TextBox_NewDir.Enabled OrElse s.Button3.Enabled)
            Assert.True(s.TextBox_BackupDir.Enabled AndAlso s.Button4.Enabled AndAlso s.TextBox_ExceptionalDir.Enabled AndAlso s.Button5.Enabled)
            s.Close()
        End Using
    End Sub

    <Fact>
    Public Sub SettingsSavedToFileCopierIniComeBackOnTheNextStart()
        File.Delete(Path.Combine(Application.StartupPath, "FileCopier.ini"))
        Dim Boxes As String() = {"TextBox_SourceDir", "TextBox_TargetDir", "TextBox_NewDir", "TextBox_BackupDir", "TextBox_ExceptionalDir", "TextBox_LogPath"}
        Using s As Surface = NewSurface()
            ' Without FileCopier.ini the designer's defaults stand.
            Assert.True(s.RadioButton_CreateTimeAndCharCaseHandling_Earlier.Checked AndAlso s.RadioButton_DifferentFileHandling_Backup.Checked)
            Assert.Equal("REM 在这里输入复制后执行的批处理", s.TextBox_PostCopy.Text)

            s.CheckBox_SameFileIdentifier_Path.Checked = True
            s.CheckBox_SameFileIdentifier_FullFile.Checked = True
            s.RadioButton_CreateTimeAndCharCaseHandling_Target.Checked = True
            s.RadioButton_DifferentFileHandling_CopyNew.Checked = True
            s.CheckBox_PreserveDeleted.Checked = True
            For Each b As String In Boxes
                ' Each value has a leading "./", a backslash, quotes, "=" and a trailing space.
                ' These are what INI's quoting, escaping and trimming must carry through.
                CType(s.Controls(b), TextBox).Text = "./dir \ """ & b & """ = x "
            Next
            ' The multi-line texts carry CRLF breaks, a line with "=", and blank leading and
            ' trailing lines, all escaped by WriteValue.
            s.TextBox_Filters.Text = "*.tmp" & vbCrLf & "  cache=1"
            s.TextBox_PreCopy.Text = "echo ""%SrcDir%""" & vbCrLf & "echo two"
            s.TextBox_PostCopy.Text = vbCrLf & " echo after " & vbCrLf
            s.SaveOpt()
            s.Close()
        End Using
        ' TrimStart removes a byte-order mark, if one is present, before checking that the file
        ' opens with the comment block.
        Assert.StartsWith("/*", File.ReadAllText(Path.Combine(Application.StartupPath, "FileCopier.ini")).TrimStart(ChrW(&HFEFF)))

        Using s As Surface = NewSurface()
            ' Every choice comes back unchanged on the next start, including the First64K and
            ' tolerance boxes, which were left unchecked.
            Assert.True(s.CheckBox_SameFileIdentifier_Path.Checked AndAlso s.CheckBox_SameFileIdentifier_FullFile.Checked)
            Assert.False(s.CheckBox_SameFileIdentifier_First64K.Checked OrElse s.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.Checked)
            Assert.True(s.RadioButton_CreateTimeAndCharCaseHandling_Target.Checked)
            Assert.True(s.RadioButton_DifferentFileHandling_CopyNew.Checked)
            Assert.True(s.CheckBox_PreserveDeleted.Checked)
            For Each b As String In Boxes
                Assert.Equal("./dir \ """ & b & """ = x ", CType(s.Controls(b), TextBox).Text)
            Next
            Assert.Equal("*.tmp" & vbCrLf & "  cache=1", s.TextBox_Filters.Text)
            Assert.Equal("echo ""%SrcDir%""" & vbCrLf & "echo two", s.TextBox_PreCopy.Text)
            Assert.Equal(vbCrLf & " echo after " & vbCrLf, s.TextBox_PostCopy.Text)
            s.Close()
        End Using
    End Sub
End Class
