<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Export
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
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GroupBox_Target = New System.Windows.Forms.GroupBox()
        Me.Label_RequiredMemory = New System.Windows.Forms.Label()
        Me.ComboBox_AdditionalExport = New System.Windows.Forms.ComboBox()
        Me.RadioButton_Additional = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Email = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Unit = New System.Windows.Forms.RadioButton()
        Me.RadioButton_U12 = New System.Windows.Forms.RadioButton()
        Me.Button_PathSelect = New System.Windows.Forms.Button()
        Me.Label_Path = New System.Windows.Forms.Label()
        Me.TextBox_Path = New System.Windows.Forms.TextBox()
        Me.RadioButton_Folder = New System.Windows.Forms.RadioButton()
        Me.CheckBox_IncludeBitmaps = New System.Windows.Forms.CheckBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel_ExportCount = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel_Export = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar_Export = New System.Windows.Forms.ToolStripProgressBar()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.SerialPort_Export = New System.IO.Ports.SerialPort(Me.components)
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.Process_MinetiaMC = New System.Diagnostics.Process()
        Me.CheckBox_ArnoNym = New System.Windows.Forms.CheckBox()
        Me.TextBox_AnonymStart = New System.Windows.Forms.TextBox()
        Me.Label_AnonymStart = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox_Target.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 61.53846!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 38.46154!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(494, 182)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(195, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(113, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(123, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'GroupBox_Target
        '
        Me.GroupBox_Target.Controls.Add(Me.Label_RequiredMemory)
        Me.GroupBox_Target.Controls.Add(Me.ComboBox_AdditionalExport)
        Me.GroupBox_Target.Controls.Add(Me.RadioButton_Additional)
        Me.GroupBox_Target.Controls.Add(Me.RadioButton_Email)
        Me.GroupBox_Target.Controls.Add(Me.RadioButton_Unit)
        Me.GroupBox_Target.Controls.Add(Me.RadioButton_U12)
        Me.GroupBox_Target.Controls.Add(Me.Button_PathSelect)
        Me.GroupBox_Target.Controls.Add(Me.Label_Path)
        Me.GroupBox_Target.Controls.Add(Me.TextBox_Path)
        Me.GroupBox_Target.Controls.Add(Me.RadioButton_Folder)
        Me.GroupBox_Target.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox_Target.Name = "GroupBox_Target"
        Me.GroupBox_Target.Size = New System.Drawing.Size(680, 143)
        Me.GroupBox_Target.TabIndex = 1
        Me.GroupBox_Target.TabStop = False
        Me.GroupBox_Target.Text = "GroupBox1"
        '
        'Label_RequiredMemory
        '
        Me.Label_RequiredMemory.Location = New System.Drawing.Point(252, 115)
        Me.Label_RequiredMemory.Name = "Label_RequiredMemory"
        Me.Label_RequiredMemory.Size = New System.Drawing.Size(414, 17)
        Me.Label_RequiredMemory.TabIndex = 14
        Me.Label_RequiredMemory.Text = "Label1"
        Me.Label_RequiredMemory.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboBox_AdditionalExport
        '
        Me.ComboBox_AdditionalExport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_AdditionalExport.Enabled = False
        Me.ComboBox_AdditionalExport.FormattingEnabled = True
        Me.ComboBox_AdditionalExport.Location = New System.Drawing.Point(109, 112)
        Me.ComboBox_AdditionalExport.Name = "ComboBox_AdditionalExport"
        Me.ComboBox_AdditionalExport.Size = New System.Drawing.Size(109, 21)
        Me.ComboBox_AdditionalExport.TabIndex = 13
        '
        'RadioButton_Additional
        '
        Me.RadioButton_Additional.AutoSize = True
        Me.RadioButton_Additional.Location = New System.Drawing.Point(13, 113)
        Me.RadioButton_Additional.Name = "RadioButton_Additional"
        Me.RadioButton_Additional.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_Additional.TabIndex = 11
        Me.RadioButton_Additional.TabStop = True
        Me.RadioButton_Additional.Text = "RadioButton3"
        Me.RadioButton_Additional.UseVisualStyleBackColor = True
        '
        'RadioButton_Email
        '
        Me.RadioButton_Email.AutoSize = True
        Me.RadioButton_Email.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton_Email.Location = New System.Drawing.Point(13, 44)
        Me.RadioButton_Email.Name = "RadioButton_Email"
        Me.RadioButton_Email.Size = New System.Drawing.Size(102, 17)
        Me.RadioButton_Email.TabIndex = 8
        Me.RadioButton_Email.TabStop = True
        Me.RadioButton_Email.Text = "RadioButton3"
        Me.RadioButton_Email.UseVisualStyleBackColor = True
        '
        'RadioButton_Unit
        '
        Me.RadioButton_Unit.AutoSize = True
        Me.RadioButton_Unit.Location = New System.Drawing.Point(13, 90)
        Me.RadioButton_Unit.Name = "RadioButton_Unit"
        Me.RadioButton_Unit.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_Unit.TabIndex = 10
        Me.RadioButton_Unit.TabStop = True
        Me.RadioButton_Unit.Text = "RadioButton3"
        Me.RadioButton_Unit.UseVisualStyleBackColor = True
        '
        'RadioButton_U12
        '
        Me.RadioButton_U12.AutoSize = True
        Me.RadioButton_U12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton_U12.Location = New System.Drawing.Point(13, 23)
        Me.RadioButton_U12.Name = "RadioButton_U12"
        Me.RadioButton_U12.Size = New System.Drawing.Size(102, 17)
        Me.RadioButton_U12.TabIndex = 7
        Me.RadioButton_U12.TabStop = True
        Me.RadioButton_U12.Text = "RadioButton2"
        Me.RadioButton_U12.UseVisualStyleBackColor = True
        '
        'Button_PathSelect
        '
        Me.Button_PathSelect.Location = New System.Drawing.Point(642, 19)
        Me.Button_PathSelect.Name = "Button_PathSelect"
        Me.Button_PathSelect.Size = New System.Drawing.Size(24, 20)
        Me.Button_PathSelect.TabIndex = 11
        Me.Button_PathSelect.Text = "..."
        '
        'Label_Path
        '
        Me.Label_Path.AutoSize = True
        Me.Label_Path.Location = New System.Drawing.Point(165, 23)
        Me.Label_Path.Name = "Label_Path"
        Me.Label_Path.Size = New System.Drawing.Size(39, 13)
        Me.Label_Path.TabIndex = 12
        Me.Label_Path.Text = "Label1"
        Me.Label_Path.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TextBox_Path
        '
        Me.TextBox_Path.Location = New System.Drawing.Point(252, 19)
        Me.TextBox_Path.Name = "TextBox_Path"
        Me.TextBox_Path.Size = New System.Drawing.Size(384, 20)
        Me.TextBox_Path.TabIndex = 10
        '
        'RadioButton_Folder
        '
        Me.RadioButton_Folder.AutoSize = True
        Me.RadioButton_Folder.Location = New System.Drawing.Point(13, 67)
        Me.RadioButton_Folder.Name = "RadioButton_Folder"
        Me.RadioButton_Folder.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_Folder.TabIndex = 9
        Me.RadioButton_Folder.TabStop = True
        Me.RadioButton_Folder.Text = "RadioButton1"
        Me.RadioButton_Folder.UseVisualStyleBackColor = True
        '
        'CheckBox_IncludeBitmaps
        '
        Me.CheckBox_IncludeBitmaps.AutoSize = True
        Me.CheckBox_IncludeBitmaps.Checked = True
        Me.CheckBox_IncludeBitmaps.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_IncludeBitmaps.Location = New System.Drawing.Point(12, 161)
        Me.CheckBox_IncludeBitmaps.Name = "CheckBox_IncludeBitmaps"
        Me.CheckBox_IncludeBitmaps.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_IncludeBitmaps.TabIndex = 2
        Me.CheckBox_IncludeBitmaps.Text = "CheckBox1"
        Me.CheckBox_IncludeBitmaps.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel_ExportCount, Me.ToolStripStatusLabel_Export, Me.ToolStripProgressBar_Export})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 225)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(705, 22)
        Me.StatusStrip1.TabIndex = 6
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel_ExportCount
        '
        Me.ToolStripStatusLabel_ExportCount.AutoSize = False
        Me.ToolStripStatusLabel_ExportCount.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel_ExportCount.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel_ExportCount.Name = "ToolStripStatusLabel_ExportCount"
        Me.ToolStripStatusLabel_ExportCount.Size = New System.Drawing.Size(100, 17)
        '
        'ToolStripStatusLabel_Export
        '
        Me.ToolStripStatusLabel_Export.AutoSize = False
        Me.ToolStripStatusLabel_Export.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel_Export.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel_Export.Name = "ToolStripStatusLabel_Export"
        Me.ToolStripStatusLabel_Export.Size = New System.Drawing.Size(200, 17)
        Me.ToolStripStatusLabel_Export.Text = "ToolStripStatusLabel1"
        '
        'ToolStripProgressBar_Export
        '
        Me.ToolStripProgressBar_Export.Name = "ToolStripProgressBar_Export"
        Me.ToolStripProgressBar_Export.Size = New System.Drawing.Size(250, 16)
        Me.ToolStripProgressBar_Export.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'SaveFileDialog
        '
        Me.SaveFileDialog.DefaultExt = "U12"
        '
        'Process_MinetiaMC
        '
        Me.Process_MinetiaMC.StartInfo.Domain = ""
        Me.Process_MinetiaMC.StartInfo.LoadUserProfile = False
        Me.Process_MinetiaMC.StartInfo.Password = Nothing
        Me.Process_MinetiaMC.StartInfo.StandardErrorEncoding = Nothing
        Me.Process_MinetiaMC.StartInfo.StandardOutputEncoding = Nothing
        Me.Process_MinetiaMC.StartInfo.UserName = ""
        Me.Process_MinetiaMC.SynchronizingObject = Me
        '
        'CheckBox_ArnoNym
        '
        Me.CheckBox_ArnoNym.AutoSize = True
        Me.CheckBox_ArnoNym.Location = New System.Drawing.Point(12, 182)
        Me.CheckBox_ArnoNym.Name = "CheckBox_ArnoNym"
        Me.CheckBox_ArnoNym.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_ArnoNym.TabIndex = 7
        Me.CheckBox_ArnoNym.Text = "CheckBox1"
        Me.CheckBox_ArnoNym.UseVisualStyleBackColor = True
        '
        'TextBox_AnonymStart
        '
        Me.TextBox_AnonymStart.Location = New System.Drawing.Point(156, 180)
        Me.TextBox_AnonymStart.MaxLength = 8
        Me.TextBox_AnonymStart.Name = "TextBox_AnonymStart"
        Me.TextBox_AnonymStart.Size = New System.Drawing.Size(76, 20)
        Me.TextBox_AnonymStart.TabIndex = 8
        Me.TextBox_AnonymStart.Text = "00000000"
        '
        'Label_AnonymStart
        '
        Me.Label_AnonymStart.AutoSize = True
        Me.Label_AnonymStart.Location = New System.Drawing.Point(118, 183)
        Me.Label_AnonymStart.Name = "Label_AnonymStart"
        Me.Label_AnonymStart.Size = New System.Drawing.Size(32, 13)
        Me.Label_AnonymStart.TabIndex = 9
        Me.Label_AnonymStart.Text = "Start:"
        '
        'Export
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(705, 247)
        Me.Controls.Add(Me.Label_AnonymStart)
        Me.Controls.Add(Me.TextBox_AnonymStart)
        Me.Controls.Add(Me.CheckBox_ArnoNym)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.CheckBox_IncludeBitmaps)
        Me.Controls.Add(Me.GroupBox_Target)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Export"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dialog1"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox_Target.ResumeLayout(False)
        Me.GroupBox_Target.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox_Target As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox_IncludeBitmaps As System.Windows.Forms.CheckBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel_Export As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar_Export As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents RadioButton_Unit As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_U12 As System.Windows.Forms.RadioButton
    Friend WithEvents Button_PathSelect As System.Windows.Forms.Button
    Friend WithEvents Label_Path As System.Windows.Forms.Label
    Friend WithEvents TextBox_Path As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton_Folder As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Additional As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Email As System.Windows.Forms.RadioButton
    Friend WithEvents ComboBox_AdditionalExport As System.Windows.Forms.ComboBox
    Friend WithEvents Label_RequiredMemory As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents SerialPort_Export As System.IO.Ports.SerialPort
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Process_MinetiaMC As System.Diagnostics.Process
    Friend WithEvents CheckBox_ArnoNym As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripStatusLabel_ExportCount As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TextBox_AnonymStart As TextBox
    Friend WithEvents Label_AnonymStart As Label
End Class
