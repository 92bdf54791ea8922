<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Surface
    Inherits System.Windows.Forms.Form
#Region "Windows 窗体设计器生成的代码"

    '窗体重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。 
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Surface))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s = New System.Windows.Forms.CheckBox()
        Me.CheckBox_SameFileIdentifier_FullFile = New System.Windows.Forms.CheckBox()
        Me.CheckBox_SameFileIdentifier_First64K = New System.Windows.Forms.CheckBox()
        Me.CheckBox_SameFileIdentifier_Path = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier = New System.Windows.Forms.RadioButton()
        Me.RadioButton_CreateTimeAndCharCaseHandling_Target = New System.Windows.Forms.RadioButton()
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source = New System.Windows.Forms.RadioButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.RadioButton_DifferentFileHandling_CopyNew = New System.Windows.Forms.RadioButton()
        Me.RadioButton_DifferentFileHandling_Backup = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox_SourceDir = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox_TargetDir = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox_NewDir = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox_BackupDir = New System.Windows.Forms.TextBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox_ExceptionalDir = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBox_LogPath = New System.Windows.Forms.TextBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button_Analyze = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBox_Filters = New System.Windows.Forms.TextBox()
        Me.Button_Apply = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextBox_Result = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label_ProgressBarStatus = New System.Windows.Forms.Label()
        Me.TextBox_PreCopy = New System.Windows.Forms.TextBox()
        Me.TextBox_PostCopy = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.CheckBox_PreserveDeleted = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s)
        Me.GroupBox1.Controls.Add(Me.CheckBox_SameFileIdentifier_FullFile)
        Me.GroupBox1.Controls.Add(Me.CheckBox_SameFileIdentifier_First64K)
        Me.GroupBox1.Controls.Add(Me.CheckBox_SameFileIdentifier_Path)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(190, 122)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "相同文件判据"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(92, 44)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(91, 61)
        Me.Label13.TabIndex = 5
        Me.Label13.Text = "模糊修改时间3s，以较早的为准(我的文件有0-2s偏差，怀疑是病毒作怪)"
        '
        'CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s
        '
        Me.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.AutoSize = True
        Me.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.Location = New System.Drawing.Point(73, 45)
        Me.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.Name = "CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s"
        Me.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.Size = New System.Drawing.Size(15, 14)
        Me.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.TabIndex = 3
        Me.CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s.UseVisualStyleBackColor = True
        '
        'CheckBox_SameFileIdentifier_FullFile
        '
        Me.CheckBox_SameFileIdentifier_FullFile.AutoSize = True
        Me.CheckBox_SameFileIdentifier_FullFile.Location = New System.Drawing.Point(8, 89)
        Me.CheckBox_SameFileIdentifier_FullFile.Name = "CheckBox_SameFileIdentifier_FullFile"
        Me.CheckBox_SameFileIdentifier_FullFile.Size = New System.Drawing.Size(72, 16)
        Me.CheckBox_SameFileIdentifier_FullFile.TabIndex = 2
        Me.CheckBox_SameFileIdentifier_FullFile.Text = "全部内容"
        Me.CheckBox_SameFileIdentifier_FullFile.UseVisualStyleBackColor = True
        '
        'CheckBox_SameFileIdentifier_First64K
        '
        Me.CheckBox_SameFileIdentifier_First64K.AutoSize = True
        Me.CheckBox_SameFileIdentifier_First64K.Location = New System.Drawing.Point(8, 67)
        Me.CheckBox_SameFileIdentifier_First64K.Name = "CheckBox_SameFileIdentifier_First64K"
        Me.CheckBox_SameFileIdentifier_First64K.Size = New System.Drawing.Size(78, 16)
        Me.CheckBox_SameFileIdentifier_First64K.TabIndex = 1
        Me.CheckBox_SameFileIdentifier_First64K.Text = "首64K内容"
        Me.CheckBox_SameFileIdentifier_First64K.UseVisualStyleBackColor = True
        '
        'CheckBox_SameFileIdentifier_Path
        '
        Me.CheckBox_SameFileIdentifier_Path.AutoSize = True
        Me.CheckBox_SameFileIdentifier_Path.Location = New System.Drawing.Point(8, 44)
        Me.CheckBox_SameFileIdentifier_Path.Name = "CheckBox_SameFileIdentifier_Path"
        Me.CheckBox_SameFileIdentifier_Path.Size = New System.Drawing.Size(48, 16)
        Me.CheckBox_SameFileIdentifier_Path.TabIndex = 0
        Me.CheckBox_SameFileIdentifier_Path.Text = "路径"
        Me.CheckBox_SameFileIdentifier_Path.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(185, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "（除文件名、大小、修改时间外）"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier)
        Me.GroupBox2.Controls.Add(Me.RadioButton_CreateTimeAndCharCaseHandling_Target)
        Me.GroupBox2.Controls.Add(Me.RadioButton_CreateTimeAndCharCaseHandling_Source)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 141)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(190, 92)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "创建时间和文件名大小写处理"
        '
        'RadioButton_CreateTimeAndCharCaseHandling_Earlier
        '
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.AutoSize = True
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.Checked = True
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.Location = New System.Drawing.Point(6, 67)
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.Name = "RadioButton_CreateTimeAndCharCaseHandling_Earlier"
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.Size = New System.Drawing.Size(59, 16)
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.TabIndex = 2
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.TabStop = True
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.Text = "较早的"
        Me.RadioButton_CreateTimeAndCharCaseHandling_Earlier.UseVisualStyleBackColor = True
        '
        'RadioButton_CreateTimeAndCharCaseHandling_Target
        '
        Me.RadioButton_CreateTimeAndCharCaseHandling_Target.AutoSize = True
        Me.RadioButton_CreateTimeAndCharCaseHandling_Target.Location = New System.Drawing.Point(5, 44)
        Me.RadioButton_CreateTimeAndCharCaseHandling_Target.Name = "RadioButton_CreateTimeAndCharCaseHandling_Target"
        Me.RadioButton_CreateTimeAndCharCaseHandling_Target.Size = New System.Drawing.Size(83, 16)
        Me.RadioButton_CreateTimeAndCharCaseHandling_Target.TabIndex = 1
        Me.RadioButton_CreateTimeAndCharCaseHandling_Target.Text = "目标文件的"
        Me.RadioButton_CreateTimeAndCharCaseHandling_Target.UseVisualStyleBackColor = True
        '
        'RadioButton_CreateTimeAndCharCaseHandling_Source
        '
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source.AutoSize = True
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source.Location = New System.Drawing.Point(6, 21)
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source.Name = "RadioButton_CreateTimeAndCharCaseHandling_Source"
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source.Size = New System.Drawing.Size(71, 16)
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source.TabIndex = 0
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source.TabStop = True
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source.Text = "源文件的"
        Me.RadioButton_CreateTimeAndCharCaseHandling_Source.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CheckBox_PreserveDeleted)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.RadioButton_DifferentFileHandling_CopyNew)
        Me.GroupBox3.Controls.Add(Me.RadioButton_DifferentFileHandling_Backup)
        Me.GroupBox3.Location = New System.Drawing.Point(210, 13)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(190, 220)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "非相同文件处理"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(28, 119)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(146, 67)
        Me.Label12.TabIndex = 3
        Me.Label12.Text = "复制源文件到" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "更新文件夹" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(已修改、修改时间异常、新增文件)"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(28, 19)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(146, 86)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "移动目标文件到" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "备份文件夹" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(已修改、已删除文件)、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "异常文件夹" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(修改时间异常文件)"
        '
        'RadioButton_DifferentFileHandling_CopyNew
        '
        Me.RadioButton_DifferentFileHandling_CopyNew.AutoSize = True
        Me.RadioButton_DifferentFileHandling_CopyNew.Location = New System.Drawing.Point(8, 119)
        Me.RadioButton_DifferentFileHandling_CopyNew.Name = "RadioButton_DifferentFileHandling_CopyNew"
        Me.RadioButton_DifferentFileHandling_CopyNew.Size = New System.Drawing.Size(14, 13)
        Me.RadioButton_DifferentFileHandling_CopyNew.TabIndex = 1
        Me.RadioButton_DifferentFileHandling_CopyNew.UseVisualStyleBackColor = True
        '
        'RadioButton_DifferentFileHandling_Backup
        '
        Me.RadioButton_DifferentFileHandling_Backup.AutoSize = True
        Me.RadioButton_DifferentFileHandling_Backup.Checked = True
        Me.RadioButton_DifferentFileHandling_Backup.Location = New System.Drawing.Point(8, 19)
        Me.RadioButton_DifferentFileHandling_Backup.Name = "RadioButton_DifferentFileHandling_Backup"
        Me.RadioButton_DifferentFileHandling_Backup.Size = New System.Drawing.Size(14, 13)
        Me.RadioButton_DifferentFileHandling_Backup.TabIndex = 0
        Me.RadioButton_DifferentFileHandling_Backup.TabStop = True
        Me.RadioButton_DifferentFileHandling_Backup.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 250)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "源文件夹"
        '
        'TextBox_SourceDir
        '
        Me.TextBox_SourceDir.Location = New System.Drawing.Point(13, 266)
        Me.TextBox_SourceDir.Name = "TextBox_SourceDir"
        Me.TextBox_SourceDir.Size = New System.Drawing.Size(344, 21)
        Me.TextBox_SourceDir.TabIndex = 3
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(363, 264)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(37, 23)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 290)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 12)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "目标文件夹"
        '
        'TextBox_TargetDir
        '
        Me.TextBox_TargetDir.Location = New System.Drawing.Point(12, 306)
        Me.TextBox_TargetDir.Name = "TextBox_TargetDir"
        Me.TextBox_TargetDir.Size = New System.Drawing.Size(344, 21)
        Me.TextBox_TargetDir.TabIndex = 5
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(362, 304)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(37, 23)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "..."
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 330)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(173, 12)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "更新文件夹（最好放在目标盘）"
        '
        'TextBox_NewDir
        '
        Me.TextBox_NewDir.Enabled = False
        Me.TextBox_NewDir.Location = New System.Drawing.Point(12, 346)
        Me.TextBox_NewDir.Name = "TextBox_NewDir"
        Me.TextBox_NewDir.Size = New System.Drawing.Size(344, 21)
        Me.TextBox_NewDir.TabIndex = 7
        '
        'Button3
        '
        Me.Button3.Enabled = False
        Me.Button3.Location = New System.Drawing.Point(362, 344)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(37, 23)
        Me.Button3.TabIndex = 8
        Me.Button3.Text = "..."
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 370)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(173, 12)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "备份文件夹（最好放在目标盘）"
        '
        'TextBox_BackupDir
        '
        Me.TextBox_BackupDir.Location = New System.Drawing.Point(12, 386)
        Me.TextBox_BackupDir.Name = "TextBox_BackupDir"
        Me.TextBox_BackupDir.Size = New System.Drawing.Size(344, 21)
        Me.TextBox_BackupDir.TabIndex = 9
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(362, 384)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(37, 23)
        Me.Button4.TabIndex = 10
        Me.Button4.Text = "..."
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 410)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(173, 12)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "异常文件夹（最好放在目标盘）"
        '
        'TextBox_ExceptionalDir
        '
        Me.TextBox_ExceptionalDir.Location = New System.Drawing.Point(12, 426)
        Me.TextBox_ExceptionalDir.Name = "TextBox_ExceptionalDir"
        Me.TextBox_ExceptionalDir.Size = New System.Drawing.Size(344, 21)
        Me.TextBox_ExceptionalDir.TabIndex = 11
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(362, 424)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(37, 23)
        Me.Button5.TabIndex = 12
        Me.Button5.Text = "..."
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 450)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(53, 12)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "日志文件"
        '
        'TextBox_LogPath
        '
        Me.TextBox_LogPath.Location = New System.Drawing.Point(12, 466)
        Me.TextBox_LogPath.Name = "TextBox_LogPath"
        Me.TextBox_LogPath.Size = New System.Drawing.Size(344, 21)
        Me.TextBox_LogPath.TabIndex = 13
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(362, 464)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(37, 23)
        Me.Button6.TabIndex = 14
        Me.Button6.Text = "..."
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button_Analyze
        '
        Me.Button_Analyze.Location = New System.Drawing.Point(620, 636)
        Me.Button_Analyze.Name = "Button_Analyze"
        Me.Button_Analyze.Size = New System.Drawing.Size(75, 23)
        Me.Button_Analyze.TabIndex = 17
        Me.Button_Analyze.Text = "可行性分析"
        Me.Button_Analyze.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(11, 492)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(191, 12)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "排除列表(可以使用通配符*、?、#)"
        '
        'TextBox_Filters
        '
        Me.TextBox_Filters.Location = New System.Drawing.Point(13, 507)
        Me.TextBox_Filters.MaxLength = 2147483647
        Me.TextBox_Filters.Multiline = True
        Me.TextBox_Filters.Name = "TextBox_Filters"
        Me.TextBox_Filters.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Filters.Size = New System.Drawing.Size(386, 124)
        Me.TextBox_Filters.TabIndex = 15
        '
        'Button_Apply
        '
        Me.Button_Apply.Enabled = False
        Me.Button_Apply.Location = New System.Drawing.Point(706, 636)
        Me.Button_Apply.Name = "Button_Apply"
        Me.Button_Apply.Size = New System.Drawing.Size(75, 23)
        Me.Button_Apply.TabIndex = 18
        Me.Button_Apply.Text = "开始"
        Me.Button_Apply.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(414, 432)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 12)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "运行报告"
        '
        'TextBox_Result
        '
        Me.TextBox_Result.Location = New System.Drawing.Point(415, 447)
        Me.TextBox_Result.MaxLength = 2147483647
        Me.TextBox_Result.Multiline = True
        Me.TextBox_Result.Name = "TextBox_Result"
        Me.TextBox_Result.ReadOnly = True
        Me.TextBox_Result.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Result.Size = New System.Drawing.Size(366, 183)
        Me.TextBox_Result.TabIndex = 16
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(10, 641)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(593, 12)
        Me.Label10.TabIndex = 12
        Me.Label10.Text = "本软件以现状提供，不承担任何担保。请自担风险。因为误用或其他任何原因造成的数据丢失，本人概不负责。"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(416, 382)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(365, 23)
        Me.ProgressBar1.TabIndex = 13
        '
        'Label_ProgressBarStatus
        '
        Me.Label_ProgressBarStatus.AutoSize = True
        Me.Label_ProgressBarStatus.Location = New System.Drawing.Point(413, 364)
        Me.Label_ProgressBarStatus.Name = "Label_ProgressBarStatus"
        Me.Label_ProgressBarStatus.Size = New System.Drawing.Size(107, 12)
        Me.Label_ProgressBarStatus.TabIndex = 19
        Me.Label_ProgressBarStatus.Text = "ProgressBarStatus"
        '
        'TextBox_PreCopy
        '
        Me.TextBox_PreCopy.Location = New System.Drawing.Point(416, 28)
        Me.TextBox_PreCopy.MaxLength = 2147483647
        Me.TextBox_PreCopy.Multiline = True
        Me.TextBox_PreCopy.Name = "TextBox_PreCopy"
        Me.TextBox_PreCopy.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_PreCopy.Size = New System.Drawing.Size(365, 140)
        Me.TextBox_PreCopy.TabIndex = 20
        Me.TextBox_PreCopy.Text = resources.GetString("TextBox_PreCopy.Text")
        '
        'TextBox_PostCopy
        '
        Me.TextBox_PostCopy.Location = New System.Drawing.Point(416, 202)
        Me.TextBox_PostCopy.MaxLength = 2147483647
        Me.TextBox_PostCopy.Multiline = True
        Me.TextBox_PostCopy.Name = "TextBox_PostCopy"
        Me.TextBox_PostCopy.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_PostCopy.Size = New System.Drawing.Size(365, 140)
        Me.TextBox_PostCopy.TabIndex = 20
        Me.TextBox_PostCopy.Text = "REM 在这里输入复制后执行的批处理"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(413, 13)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(215, 12)
        Me.Label14.TabIndex = 22
        Me.Label14.Text = "PreCopy批处理(在可行性分析之前进行)"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(414, 187)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(185, 12)
        Me.Label15.TabIndex = 22
        Me.Label15.Text = "PostCopy批处理(复制成功后进行)"
        '
        'CheckBox_PreserveDeleted
        '
        Me.CheckBox_PreserveDeleted.AutoSize = True
        Me.CheckBox_PreserveDeleted.Location = New System.Drawing.Point(8, 195)
        Me.CheckBox_PreserveDeleted.Name = "CheckBox_PreserveDeleted"
        Me.CheckBox_PreserveDeleted.Size = New System.Drawing.Size(108, 16)
        Me.CheckBox_PreserveDeleted.TabIndex = 4
        Me.CheckBox_PreserveDeleted.Text = "保留已删除文件"
        Me.CheckBox_PreserveDeleted.UseVisualStyleBackColor = True
        '
        'Surface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 666)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TextBox_PostCopy)
        Me.Controls.Add(Me.TextBox_PreCopy)
        Me.Controls.Add(Me.Label_ProgressBarStatus)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TextBox_Result)
        Me.Controls.Add(Me.TextBox_Filters)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Button_Apply)
        Me.Controls.Add(Me.Button_Analyze)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TextBox_LogPath)
        Me.Controls.Add(Me.TextBox_ExceptionalDir)
        Me.Controls.Add(Me.TextBox_BackupDir)
        Me.Controls.Add(Me.TextBox_NewDir)
        Me.Controls.Add(Me.TextBox_TargetDir)
        Me.Controls.Add(Me.TextBox_SourceDir)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Surface"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "文件复制器"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox_SameFileIdentifier_FullFile As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_SameFileIdentifier_First64K As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_SameFileIdentifier_Path As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_CreateTimeAndCharCaseHandling_Earlier As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_CreateTimeAndCharCaseHandling_Target As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_CreateTimeAndCharCaseHandling_Source As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox_SourceDir As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox_TargetDir As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox_NewDir As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox_BackupDir As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBox_ExceptionalDir As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox_LogPath As System.Windows.Forms.TextBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button_Analyze As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Filters As System.Windows.Forms.TextBox
    Friend WithEvents Button_Apply As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBox_Result As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton_DifferentFileHandling_CopyNew As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_DifferentFileHandling_Backup As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_SameFileIdentifier_CorrectWriteTimeOffsetIn2s As System.Windows.Forms.CheckBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label_ProgressBarStatus As System.Windows.Forms.Label
    Friend WithEvents TextBox_PreCopy As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_PostCopy As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_PreserveDeleted As System.Windows.Forms.CheckBox

#End Region

End Class
