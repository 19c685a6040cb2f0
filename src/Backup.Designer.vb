<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Backup
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox_Backup = New System.Windows.Forms.GroupBox()
        Me.CheckBox_IncludeCCD = New System.Windows.Forms.CheckBox()
        Me.Button_Backup = New System.Windows.Forms.Button()
        Me.RadioButton_ChangedData = New System.Windows.Forms.RadioButton()
        Me.RadioButton_AllData = New System.Windows.Forms.RadioButton()
        Me.Button_Restore = New System.Windows.Forms.Button()
        Me.Label_BackupPath = New System.Windows.Forms.Label()
        Me.TextBox_BackupPath = New System.Windows.Forms.TextBox()
        Me.Button_BackupPath = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Label_FreeSpace = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel_Backup = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar_Backup = New System.Windows.Forms.ToolStripProgressBar()
        Me.GroupBox_Restore = New System.Windows.Forms.GroupBox()
        Me.GroupBox_Backup.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox_Restore.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox_Backup
        '
        Me.GroupBox_Backup.Controls.Add(Me.CheckBox_IncludeCCD)
        Me.GroupBox_Backup.Controls.Add(Me.Button_Backup)
        Me.GroupBox_Backup.Controls.Add(Me.RadioButton_ChangedData)
        Me.GroupBox_Backup.Controls.Add(Me.RadioButton_AllData)
        Me.GroupBox_Backup.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox_Backup.Name = "GroupBox_Backup"
        Me.GroupBox_Backup.Size = New System.Drawing.Size(274, 143)
        Me.GroupBox_Backup.TabIndex = 0
        Me.GroupBox_Backup.TabStop = False
        Me.GroupBox_Backup.Text = "GroupBox1"
        '
        'CheckBox_IncludeCCD
        '
        Me.CheckBox_IncludeCCD.AutoSize = True
        Me.CheckBox_IncludeCCD.Checked = True
        Me.CheckBox_IncludeCCD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_IncludeCCD.Location = New System.Drawing.Point(16, 70)
        Me.CheckBox_IncludeCCD.Name = "CheckBox_IncludeCCD"
        Me.CheckBox_IncludeCCD.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_IncludeCCD.TabIndex = 2
        Me.CheckBox_IncludeCCD.Text = "CheckBox1"
        Me.CheckBox_IncludeCCD.UseVisualStyleBackColor = True
        '
        'Button_Backup
        '
        Me.Button_Backup.Location = New System.Drawing.Point(16, 104)
        Me.Button_Backup.Name = "Button_Backup"
        Me.Button_Backup.Size = New System.Drawing.Size(123, 24)
        Me.Button_Backup.TabIndex = 3
        Me.Button_Backup.Text = "Button1"
        Me.Button_Backup.UseVisualStyleBackColor = True
        '
        'RadioButton_ChangedData
        '
        Me.RadioButton_ChangedData.AutoSize = True
        Me.RadioButton_ChangedData.Checked = True
        Me.RadioButton_ChangedData.Location = New System.Drawing.Point(16, 47)
        Me.RadioButton_ChangedData.Name = "RadioButton_ChangedData"
        Me.RadioButton_ChangedData.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_ChangedData.TabIndex = 1
        Me.RadioButton_ChangedData.TabStop = True
        Me.RadioButton_ChangedData.Text = "RadioButton2"
        Me.RadioButton_ChangedData.UseVisualStyleBackColor = True
        '
        'RadioButton_AllData
        '
        Me.RadioButton_AllData.AutoSize = True
        Me.RadioButton_AllData.Location = New System.Drawing.Point(16, 24)
        Me.RadioButton_AllData.Name = "RadioButton_AllData"
        Me.RadioButton_AllData.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_AllData.TabIndex = 0
        Me.RadioButton_AllData.Text = "RadioButton1"
        Me.RadioButton_AllData.UseVisualStyleBackColor = True
        '
        'Button_Restore
        '
        Me.Button_Restore.Location = New System.Drawing.Point(14, 100)
        Me.Button_Restore.Name = "Button_Restore"
        Me.Button_Restore.Size = New System.Drawing.Size(124, 24)
        Me.Button_Restore.TabIndex = 2
        Me.Button_Restore.Text = "Button2"
        Me.Button_Restore.UseVisualStyleBackColor = True
        '
        'Label_BackupPath
        '
        Me.Label_BackupPath.AutoSize = True
        Me.Label_BackupPath.Location = New System.Drawing.Point(12, 177)
        Me.Label_BackupPath.Name = "Label_BackupPath"
        Me.Label_BackupPath.Size = New System.Drawing.Size(39, 13)
        Me.Label_BackupPath.TabIndex = 2
        Me.Label_BackupPath.Text = "Label1"
        '
        'TextBox_BackupPath
        '
        Me.TextBox_BackupPath.Location = New System.Drawing.Point(119, 174)
        Me.TextBox_BackupPath.Name = "TextBox_BackupPath"
        Me.TextBox_BackupPath.ReadOnly = True
        Me.TextBox_BackupPath.Size = New System.Drawing.Size(205, 20)
        Me.TextBox_BackupPath.TabIndex = 3
        '
        'Button_BackupPath
        '
        Me.Button_BackupPath.Location = New System.Drawing.Point(327, 174)
        Me.Button_BackupPath.Name = "Button_BackupPath"
        Me.Button_BackupPath.Size = New System.Drawing.Size(31, 20)
        Me.Button_BackupPath.TabIndex = 4
        Me.Button_BackupPath.Text = "..."
        Me.Button_BackupPath.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(474, 215)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(110, 24)
        Me.Button_Cancel.TabIndex = 5
        Me.Button_Cancel.Text = "Button3"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'Label_FreeSpace
        '
        Me.Label_FreeSpace.Location = New System.Drawing.Point(360, 177)
        Me.Label_FreeSpace.Name = "Label_FreeSpace"
        Me.Label_FreeSpace.Size = New System.Drawing.Size(224, 17)
        Me.Label_FreeSpace.TabIndex = 6
        Me.Label_FreeSpace.Text = "Label1"
        Me.Label_FreeSpace.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel_Backup, Me.ToolStripProgressBar_Backup})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 259)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(596, 22)
        Me.StatusStrip1.TabIndex = 7
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel_Backup
        '
        Me.ToolStripStatusLabel_Backup.AutoSize = False
        Me.ToolStripStatusLabel_Backup.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel_Backup.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel_Backup.Name = "ToolStripStatusLabel_Backup"
        Me.ToolStripStatusLabel_Backup.Size = New System.Drawing.Size(250, 17)
        Me.ToolStripStatusLabel_Backup.Text = "ToolStripStatusLabel1"
        '
        'ToolStripProgressBar_Backup
        '
        Me.ToolStripProgressBar_Backup.Name = "ToolStripProgressBar_Backup"
        Me.ToolStripProgressBar_Backup.Size = New System.Drawing.Size(250, 16)
        Me.ToolStripProgressBar_Backup.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'GroupBox_Restore
        '
        Me.GroupBox_Restore.Controls.Add(Me.Button_Restore)
        Me.GroupBox_Restore.Location = New System.Drawing.Point(309, 16)
        Me.GroupBox_Restore.Name = "GroupBox_Restore"
        Me.GroupBox_Restore.Size = New System.Drawing.Size(274, 138)
        Me.GroupBox_Restore.TabIndex = 8
        Me.GroupBox_Restore.TabStop = False
        Me.GroupBox_Restore.Text = "GroupBox1"
        '
        'Backup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(596, 281)
        Me.Controls.Add(Me.GroupBox_Restore)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Label_FreeSpace)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_BackupPath)
        Me.Controls.Add(Me.TextBox_BackupPath)
        Me.Controls.Add(Me.Label_BackupPath)
        Me.Controls.Add(Me.GroupBox_Backup)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(604, 308)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(604, 308)
        Me.Name = "Backup"
        Me.Text = "Backup"
        Me.GroupBox_Backup.ResumeLayout(False)
        Me.GroupBox_Backup.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox_Restore.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents GroupBox_Backup As GroupBox
    Friend WithEvents Button_Backup As Button
    Friend WithEvents CheckBox_IncludeCCD As CheckBox
    Friend WithEvents RadioButton_ChangedData As RadioButton
    Friend WithEvents RadioButton_AllData As RadioButton
    Friend WithEvents Button_Restore As Button
    Friend WithEvents Label_BackupPath As Label
    Friend WithEvents TextBox_BackupPath As TextBox
    Friend WithEvents Button_BackupPath As Button
    Friend WithEvents Button_Cancel As Button
    Friend WithEvents Label_FreeSpace As Label
    Friend WithEvents FolderBrowserDialog As FolderBrowserDialog
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel_Backup As ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar_Backup As ToolStripProgressBar
    Friend WithEvents GroupBox_Restore As GroupBox
End Class
