<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MoveExam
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label_Source = New System.Windows.Forms.Label()
        Me.Label_SourceInfo = New System.Windows.Forms.Label()
        Me.DataGridView_PatientList = New System.Windows.Forms.DataGridView()
        Me.Label_ExamInfo = New System.Windows.Forms.Label()
        Me.Label_Exam = New System.Windows.Forms.Label()
        Me.Label_TargetInfo = New System.Windows.Forms.Label()
        Me.Label_Target = New System.Windows.Forms.Label()
        CType(Me.DataGridView_PatientList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(12, 458)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(167, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(472, 458)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(87, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'Label_Source
        '
        Me.Label_Source.AutoSize = True
        Me.Label_Source.Location = New System.Drawing.Point(12, 16)
        Me.Label_Source.Name = "Label_Source"
        Me.Label_Source.Size = New System.Drawing.Size(39, 13)
        Me.Label_Source.TabIndex = 2
        Me.Label_Source.Text = "Label1"
        '
        'Label_SourceInfo
        '
        Me.Label_SourceInfo.AutoSize = True
        Me.Label_SourceInfo.Location = New System.Drawing.Point(128, 16)
        Me.Label_SourceInfo.Name = "Label_SourceInfo"
        Me.Label_SourceInfo.Size = New System.Drawing.Size(39, 13)
        Me.Label_SourceInfo.TabIndex = 3
        Me.Label_SourceInfo.Text = "Label2"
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
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView_PatientList.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView_PatientList.Location = New System.Drawing.Point(12, 103)
        Me.DataGridView_PatientList.MultiSelect = False
        Me.DataGridView_PatientList.Name = "DataGridView_PatientList"
        Me.DataGridView_PatientList.ReadOnly = True
        Me.DataGridView_PatientList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DataGridView_PatientList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_PatientList.Size = New System.Drawing.Size(547, 339)
        Me.DataGridView_PatientList.TabIndex = 4
        '
        'Label_ExamInfo
        '
        Me.Label_ExamInfo.AutoSize = True
        Me.Label_ExamInfo.Location = New System.Drawing.Point(128, 31)
        Me.Label_ExamInfo.MaximumSize = New System.Drawing.Size(0, 25)
        Me.Label_ExamInfo.Name = "Label_ExamInfo"
        Me.Label_ExamInfo.Size = New System.Drawing.Size(39, 13)
        Me.Label_ExamInfo.TabIndex = 6
        Me.Label_ExamInfo.Text = "Label2"
        '
        'Label_Exam
        '
        Me.Label_Exam.AutoSize = True
        Me.Label_Exam.Location = New System.Drawing.Point(12, 31)
        Me.Label_Exam.Name = "Label_Exam"
        Me.Label_Exam.Size = New System.Drawing.Size(39, 13)
        Me.Label_Exam.TabIndex = 5
        Me.Label_Exam.Text = "Label1"
        '
        'Label_TargetInfo
        '
        Me.Label_TargetInfo.AutoSize = True
        Me.Label_TargetInfo.Location = New System.Drawing.Point(128, 62)
        Me.Label_TargetInfo.Name = "Label_TargetInfo"
        Me.Label_TargetInfo.Size = New System.Drawing.Size(39, 13)
        Me.Label_TargetInfo.TabIndex = 8
        Me.Label_TargetInfo.Text = "Label2"
        '
        'Label_Target
        '
        Me.Label_Target.AutoSize = True
        Me.Label_Target.Location = New System.Drawing.Point(12, 62)
        Me.Label_Target.Name = "Label_Target"
        Me.Label_Target.Size = New System.Drawing.Size(39, 13)
        Me.Label_Target.TabIndex = 7
        Me.Label_Target.Text = "Label1"
        '
        'MoveExam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(571, 493)
        Me.Controls.Add(Me.Label_TargetInfo)
        Me.Controls.Add(Me.Label_Target)
        Me.Controls.Add(Me.Label_ExamInfo)
        Me.Controls.Add(Me.Label_Exam)
        Me.Controls.Add(Me.DataGridView_PatientList)
        Me.Controls.Add(Me.Label_SourceInfo)
        Me.Controls.Add(Me.Label_Source)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MoveExam"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MoveExam"
        CType(Me.DataGridView_PatientList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label_Source As System.Windows.Forms.Label
    Friend WithEvents Label_SourceInfo As System.Windows.Forms.Label
    Friend WithEvents DataGridView_PatientList As System.Windows.Forms.DataGridView
    Friend WithEvents Label_ExamInfo As System.Windows.Forms.Label
    Friend WithEvents Label_Exam As System.Windows.Forms.Label
    Friend WithEvents Label_TargetInfo As System.Windows.Forms.Label
    Friend WithEvents Label_Target As System.Windows.Forms.Label
End Class
