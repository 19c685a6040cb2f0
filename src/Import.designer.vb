Partial Class Import
    Inherits System.Windows.Forms.Form

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GroupBox_Source = New System.Windows.Forms.GroupBox()
        Me.TextBox_HHU = New System.Windows.Forms.TextBox()
        Me.RadioButton_Unit = New System.Windows.Forms.RadioButton()
        Me.RadioButton_U12 = New System.Windows.Forms.RadioButton()
        Me.Button_PathSelect = New System.Windows.Forms.Button()
        Me.Label_Path = New System.Windows.Forms.Label()
        Me.TextBox_Path = New System.Windows.Forms.TextBox()
        Me.RadioButton_Folder = New System.Windows.Forms.RadioButton()
        Me.CheckBox_RemoveSource = New System.Windows.Forms.CheckBox()
        Me.Label_PatientList = New System.Windows.Forms.Label()
        Me.Label_ExaminationList = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.DataGridView_Examinations = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStrip_Examinationview = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DataGridView_PatientList = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStrip_PatientView = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.StatusStrip_Import = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel_Counter = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel_Import = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar_Import = New System.Windows.Forms.ToolStripProgressBar()
        Me.SerialPort_Import = New System.IO.Ports.SerialPort(Me.components)
        Me.SplitContainer_PatExam = New System.Windows.Forms.SplitContainer()
        Me.Label_Search = New System.Windows.Forms.Label()
        Me.TextBox_Search = New System.Windows.Forms.TextBox()
        Me.CheckBox_GrossKlein = New System.Windows.Forms.CheckBox()
        Me.Timer_Search = New System.Windows.Forms.Timer(Me.components)
        Me.CheckBox_IgnoreID = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox_Source.SuspendLayout()
        CType(Me.DataGridView_Examinations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_PatientList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip_Import.SuspendLayout()
        Me.SplitContainer_PatExam.Panel1.SuspendLayout()
        Me.SplitContainer_PatExam.Panel2.SuspendLayout()
        Me.SplitContainer_PatExam.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(628, 502)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'GroupBox_Source
        '
        Me.GroupBox_Source.Controls.Add(Me.TextBox_HHU)
        Me.GroupBox_Source.Controls.Add(Me.RadioButton_Unit)
        Me.GroupBox_Source.Controls.Add(Me.RadioButton_U12)
        Me.GroupBox_Source.Controls.Add(Me.Button_PathSelect)
        Me.GroupBox_Source.Controls.Add(Me.Label_Path)
        Me.GroupBox_Source.Controls.Add(Me.TextBox_Path)
        Me.GroupBox_Source.Controls.Add(Me.RadioButton_Folder)
        Me.GroupBox_Source.Controls.Add(Me.CheckBox_RemoveSource)
        Me.GroupBox_Source.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox_Source.Name = "GroupBox_Source"
        Me.GroupBox_Source.Size = New System.Drawing.Size(767, 98)
        Me.GroupBox_Source.TabIndex = 1
        Me.GroupBox_Source.TabStop = False
        Me.GroupBox_Source.Text = "GroupBox1"
        '
        'TextBox_HHU
        '
        Me.TextBox_HHU.Location = New System.Drawing.Point(179, 19)
        Me.TextBox_HHU.Multiline = True
        Me.TextBox_HHU.Name = "TextBox_HHU"
        Me.TextBox_HHU.ReadOnly = True
        Me.TextBox_HHU.Size = New System.Drawing.Size(580, 66)
        Me.TextBox_HHU.TabIndex = 7
        Me.TextBox_HHU.Visible = False
        '
        'RadioButton_Unit
        '
        Me.RadioButton_Unit.AutoSize = True
        Me.RadioButton_Unit.Enabled = False
        Me.RadioButton_Unit.Location = New System.Drawing.Point(16, 68)
        Me.RadioButton_Unit.Name = "RadioButton_Unit"
        Me.RadioButton_Unit.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_Unit.TabIndex = 2
        Me.RadioButton_Unit.TabStop = True
        Me.RadioButton_Unit.Text = "RadioButton3"
        Me.RadioButton_Unit.UseVisualStyleBackColor = True
        '
        'RadioButton_U12
        '
        Me.RadioButton_U12.AutoSize = True
        Me.RadioButton_U12.Location = New System.Drawing.Point(16, 45)
        Me.RadioButton_U12.Name = "RadioButton_U12"
        Me.RadioButton_U12.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_U12.TabIndex = 1
        Me.RadioButton_U12.TabStop = True
        Me.RadioButton_U12.Text = "RadioButton2"
        Me.RadioButton_U12.UseVisualStyleBackColor = True
        '
        'Button_PathSelect
        '
        Me.Button_PathSelect.Location = New System.Drawing.Point(724, 20)
        Me.Button_PathSelect.Name = "Button_PathSelect"
        Me.Button_PathSelect.Size = New System.Drawing.Size(24, 20)
        Me.Button_PathSelect.TabIndex = 5
        Me.Button_PathSelect.Text = "..."
        '
        'Label_Path
        '
        Me.Label_Path.Location = New System.Drawing.Point(144, 23)
        Me.Label_Path.Name = "Label_Path"
        Me.Label_Path.Size = New System.Drawing.Size(105, 13)
        Me.Label_Path.TabIndex = 6
        Me.Label_Path.Text = "Label1"
        Me.Label_Path.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TextBox_Path
        '
        Me.TextBox_Path.Location = New System.Drawing.Point(255, 20)
        Me.TextBox_Path.Name = "TextBox_Path"
        Me.TextBox_Path.ReadOnly = True
        Me.TextBox_Path.Size = New System.Drawing.Size(464, 20)
        Me.TextBox_Path.TabIndex = 3
        '
        'RadioButton_Folder
        '
        Me.RadioButton_Folder.AutoSize = True
        Me.RadioButton_Folder.Location = New System.Drawing.Point(16, 22)
        Me.RadioButton_Folder.Name = "RadioButton_Folder"
        Me.RadioButton_Folder.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_Folder.TabIndex = 0
        Me.RadioButton_Folder.TabStop = True
        Me.RadioButton_Folder.Text = "RadioButton1"
        Me.RadioButton_Folder.UseVisualStyleBackColor = True
        '
        'CheckBox_RemoveSource
        '
        Me.CheckBox_RemoveSource.AutoSize = True
        Me.CheckBox_RemoveSource.Location = New System.Drawing.Point(255, 45)
        Me.CheckBox_RemoveSource.Name = "CheckBox_RemoveSource"
        Me.CheckBox_RemoveSource.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_RemoveSource.TabIndex = 20
        Me.CheckBox_RemoveSource.Text = "CheckBox1"
        Me.CheckBox_RemoveSource.UseVisualStyleBackColor = True
        '
        'Label_PatientList
        '
        Me.Label_PatientList.AutoSize = True
        Me.Label_PatientList.Location = New System.Drawing.Point(0, 8)
        Me.Label_PatientList.Name = "Label_PatientList"
        Me.Label_PatientList.Size = New System.Drawing.Size(39, 13)
        Me.Label_PatientList.TabIndex = 10
        Me.Label_PatientList.Text = "Label2"
        '
        'Label_ExaminationList
        '
        Me.Label_ExaminationList.AutoSize = True
        Me.Label_ExaminationList.Location = New System.Drawing.Point(0, 8)
        Me.Label_ExaminationList.Name = "Label_ExaminationList"
        Me.Label_ExaminationList.Size = New System.Drawing.Size(39, 13)
        Me.Label_ExaminationList.TabIndex = 11
        Me.Label_ExaminationList.Text = "Label3"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog1"
        '
        'DataGridView_Examinations
        '
        Me.DataGridView_Examinations.AllowUserToAddRows = False
        Me.DataGridView_Examinations.AllowUserToDeleteRows = False
        Me.DataGridView_Examinations.AllowUserToResizeRows = False
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_Examinations.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridView_Examinations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_Examinations.ContextMenuStrip = Me.ContextMenuStrip_Examinationview
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView_Examinations.DefaultCellStyle = DataGridViewCellStyle8
        Me.DataGridView_Examinations.Location = New System.Drawing.Point(3, 27)
        Me.DataGridView_Examinations.Name = "DataGridView_Examinations"
        Me.DataGridView_Examinations.ReadOnly = True
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_Examinations.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.DataGridView_Examinations.RowTemplate.Height = 24
        Me.DataGridView_Examinations.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_Examinations.Size = New System.Drawing.Size(369, 250)
        Me.DataGridView_Examinations.TabIndex = 12
        '
        'ContextMenuStrip_Examinationview
        '
        Me.ContextMenuStrip_Examinationview.Name = "ContextMenuStrip_Examinationview"
        Me.ContextMenuStrip_Examinationview.Size = New System.Drawing.Size(61, 4)
        '
        'DataGridView_PatientList
        '
        Me.DataGridView_PatientList.AllowUserToAddRows = False
        Me.DataGridView_PatientList.AllowUserToDeleteRows = False
        Me.DataGridView_PatientList.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_PatientList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView_PatientList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_PatientList.ContextMenuStrip = Me.ContextMenuStrip_PatientView
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView_PatientList.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView_PatientList.Location = New System.Drawing.Point(3, 27)
        Me.DataGridView_PatientList.Name = "DataGridView_PatientList"
        Me.DataGridView_PatientList.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_PatientList.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView_PatientList.RowTemplate.Height = 24
        Me.DataGridView_PatientList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_PatientList.Size = New System.Drawing.Size(370, 250)
        Me.DataGridView_PatientList.TabIndex = 13
        '
        'ContextMenuStrip_PatientView
        '
        Me.ContextMenuStrip_PatientView.Name = "ContextMenuStrip_PatientView"
        Me.ContextMenuStrip_PatientView.Size = New System.Drawing.Size(61, 4)
        '
        'StatusStrip_Import
        '
        Me.StatusStrip_Import.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel_Counter, Me.ToolStripStatusLabel_Import, Me.ToolStripProgressBar_Import})
        Me.StatusStrip_Import.Location = New System.Drawing.Point(0, 541)
        Me.StatusStrip_Import.Name = "StatusStrip_Import"
        Me.StatusStrip_Import.Size = New System.Drawing.Size(789, 26)
        Me.StatusStrip_Import.TabIndex = 14
        Me.StatusStrip_Import.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel_Counter
        '
        Me.ToolStripStatusLabel_Counter.AutoSize = False
        Me.ToolStripStatusLabel_Counter.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel_Counter.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel_Counter.Name = "ToolStripStatusLabel_Counter"
        Me.ToolStripStatusLabel_Counter.Size = New System.Drawing.Size(100, 21)
        '
        'ToolStripStatusLabel_Import
        '
        Me.ToolStripStatusLabel_Import.AutoSize = False
        Me.ToolStripStatusLabel_Import.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.ToolStripStatusLabel_Import.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel_Import.Name = "ToolStripStatusLabel_Import"
        Me.ToolStripStatusLabel_Import.Size = New System.Drawing.Size(250, 21)
        Me.ToolStripStatusLabel_Import.Text = "ToolStripStatusLabel1"
        '
        'ToolStripProgressBar_Import
        '
        Me.ToolStripProgressBar_Import.Name = "ToolStripProgressBar_Import"
        Me.ToolStripProgressBar_Import.Size = New System.Drawing.Size(250, 20)
        Me.ToolStripProgressBar_Import.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'SerialPort_Import
        '
        '
        'SplitContainer_PatExam
        '
        Me.SplitContainer_PatExam.Location = New System.Drawing.Point(12, 134)
        Me.SplitContainer_PatExam.Name = "SplitContainer_PatExam"
        '
        'SplitContainer_PatExam.Panel1
        '
        Me.SplitContainer_PatExam.Panel1.Controls.Add(Me.Label_PatientList)
        Me.SplitContainer_PatExam.Panel1.Controls.Add(Me.DataGridView_PatientList)
        '
        'SplitContainer_PatExam.Panel2
        '
        Me.SplitContainer_PatExam.Panel2.Controls.Add(Me.DataGridView_Examinations)
        Me.SplitContainer_PatExam.Panel2.Controls.Add(Me.Label_ExaminationList)
        Me.SplitContainer_PatExam.Size = New System.Drawing.Size(767, 300)
        Me.SplitContainer_PatExam.SplitterDistance = 367
        Me.SplitContainer_PatExam.TabIndex = 15
        '
        'Label_Search
        '
        Me.Label_Search.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label_Search.AutoSize = True
        Me.Label_Search.Location = New System.Drawing.Point(11, 510)
        Me.Label_Search.Name = "Label_Search"
        Me.Label_Search.Size = New System.Drawing.Size(39, 13)
        Me.Label_Search.TabIndex = 16
        Me.Label_Search.Text = "Label1"
        '
        'TextBox_Search
        '
        Me.TextBox_Search.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox_Search.Location = New System.Drawing.Point(74, 507)
        Me.TextBox_Search.Name = "TextBox_Search"
        Me.TextBox_Search.Size = New System.Drawing.Size(169, 20)
        Me.TextBox_Search.TabIndex = 17
        '
        'CheckBox_GrossKlein
        '
        Me.CheckBox_GrossKlein.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_GrossKlein.AutoSize = True
        Me.CheckBox_GrossKlein.Location = New System.Drawing.Point(267, 509)
        Me.CheckBox_GrossKlein.Name = "CheckBox_GrossKlein"
        Me.CheckBox_GrossKlein.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_GrossKlein.TabIndex = 18
        Me.CheckBox_GrossKlein.Text = "CheckBox1"
        Me.CheckBox_GrossKlein.UseVisualStyleBackColor = True
        '
        'Timer_Search
        '
        Me.Timer_Search.Interval = 500
        '
        'CheckBox_IgnoreID
        '
        Me.CheckBox_IgnoreID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_IgnoreID.AutoSize = True
        Me.CheckBox_IgnoreID.Location = New System.Drawing.Point(523, 509)
        Me.CheckBox_IgnoreID.Name = "CheckBox_IgnoreID"
        Me.CheckBox_IgnoreID.Size = New System.Drawing.Size(70, 17)
        Me.CheckBox_IgnoreID.TabIndex = 19
        Me.CheckBox_IgnoreID.Text = "Ignore ID"
        Me.CheckBox_IgnoreID.UseVisualStyleBackColor = True
        '
        'Import
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(789, 567)
        Me.Controls.Add(Me.CheckBox_IgnoreID)
        Me.Controls.Add(Me.TextBox_Search)
        Me.Controls.Add(Me.Label_Search)
        Me.Controls.Add(Me.CheckBox_GrossKlein)
        Me.Controls.Add(Me.SplitContainer_PatExam)
        Me.Controls.Add(Me.StatusStrip_Import)
        Me.Controls.Add(Me.GroupBox_Source)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(16, 38)
        Me.Name = "Import"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Import"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox_Source.ResumeLayout(False)
        Me.GroupBox_Source.PerformLayout()
        CType(Me.DataGridView_Examinations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_PatientList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip_Import.ResumeLayout(False)
        Me.StatusStrip_Import.PerformLayout()
        Me.SplitContainer_PatExam.Panel1.ResumeLayout(False)
        Me.SplitContainer_PatExam.Panel1.PerformLayout()
        Me.SplitContainer_PatExam.Panel2.ResumeLayout(False)
        Me.SplitContainer_PatExam.Panel2.PerformLayout()
        Me.SplitContainer_PatExam.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox_Source As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_Unit As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_U12 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Folder As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox_Path As System.Windows.Forms.TextBox
End Class
