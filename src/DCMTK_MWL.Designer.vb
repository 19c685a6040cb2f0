<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DCMTK_MWL
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DataGridView_MWL = New System.Windows.Forms.DataGridView()
        Me.Button_Uebernehmen = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Process_QueryMWL = New System.Diagnostics.Process()
        Me.Button_ShowRawData = New System.Windows.Forms.Button()
        Me.TextBox_Arguments = New System.Windows.Forms.TextBox()
        Me.TextBox_PatientName = New System.Windows.Forms.TextBox()
        Me.Label_PatientName = New System.Windows.Forms.Label()
        Me.Label_PatientID = New System.Windows.Forms.Label()
        Me.TextBox_PatientID = New System.Windows.Forms.TextBox()
        Me.Label_AccessionNumber = New System.Windows.Forms.Label()
        Me.TextBox_AccessionNumber = New System.Windows.Forms.TextBox()
        Me.Label_RequestedProcedureID = New System.Windows.Forms.Label()
        Me.TextBox_RequestedProcedureID = New System.Windows.Forms.TextBox()
        Me.Label_ScheduledStationAEtitle = New System.Windows.Forms.Label()
        Me.TextBox_ScheduledStationAEtitle = New System.Windows.Forms.TextBox()
        Me.Label_Modality = New System.Windows.Forms.Label()
        Me.TextBox_Modality = New System.Windows.Forms.TextBox()
        Me.Label_ScheduledProcedureStepStartDate = New System.Windows.Forms.Label()
        Me.TextBox_ScheduledProcedureStepStartDate = New System.Windows.Forms.TextBox()
        CType(Me.DataGridView_MWL, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridView_MWL
        '
        Me.DataGridView_MWL.AllowUserToAddRows = False
        Me.DataGridView_MWL.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_MWL.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView_MWL.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView_MWL.Location = New System.Drawing.Point(16, 15)
        Me.DataGridView_MWL.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DataGridView_MWL.Name = "DataGridView_MWL"
        Me.DataGridView_MWL.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_MWL.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView_MWL.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_MWL.Size = New System.Drawing.Size(1024, 446)
        Me.DataGridView_MWL.TabIndex = 22
        '
        'Button_Uebernehmen
        '
        Me.Button_Uebernehmen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Uebernehmen.Location = New System.Drawing.Point(633, 649)
        Me.Button_Uebernehmen.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_Uebernehmen.Name = "Button_Uebernehmen"
        Me.Button_Uebernehmen.Size = New System.Drawing.Size(184, 32)
        Me.Button_Uebernehmen.TabIndex = 23
        Me.Button_Uebernehmen.Text = "Button1"
        Me.Button_Uebernehmen.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Cancel.Location = New System.Drawing.Point(825, 649)
        Me.Button_Cancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(213, 32)
        Me.Button_Cancel.TabIndex = 24
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'Process_QueryMWL
        '
        Me.Process_QueryMWL.StartInfo.Domain = ""
        Me.Process_QueryMWL.StartInfo.LoadUserProfile = False
        Me.Process_QueryMWL.StartInfo.Password = Nothing
        Me.Process_QueryMWL.StartInfo.StandardErrorEncoding = Nothing
        Me.Process_QueryMWL.StartInfo.StandardOutputEncoding = Nothing
        Me.Process_QueryMWL.StartInfo.UserName = ""
        Me.Process_QueryMWL.SynchronizingObject = Me
        '
        'Button_ShowRawData
        '
        Me.Button_ShowRawData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_ShowRawData.Location = New System.Drawing.Point(16, 649)
        Me.Button_ShowRawData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Button_ShowRawData.Name = "Button_ShowRawData"
        Me.Button_ShowRawData.Size = New System.Drawing.Size(137, 32)
        Me.Button_ShowRawData.TabIndex = 25
        Me.Button_ShowRawData.Text = "Show raw data"
        Me.Button_ShowRawData.UseVisualStyleBackColor = True
        Me.Button_ShowRawData.Visible = False
        '
        'TextBox_Arguments
        '
        Me.TextBox_Arguments.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox_Arguments.Location = New System.Drawing.Point(16, 617)
        Me.TextBox_Arguments.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_Arguments.Name = "TextBox_Arguments"
        Me.TextBox_Arguments.Size = New System.Drawing.Size(1023, 22)
        Me.TextBox_Arguments.TabIndex = 26
        Me.TextBox_Arguments.Visible = False
        '
        'TextBox_PatientName
        '
        Me.TextBox_PatientName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox_PatientName.Location = New System.Drawing.Point(193, 463)
        Me.TextBox_PatientName.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_PatientName.Name = "TextBox_PatientName"
        Me.TextBox_PatientName.Size = New System.Drawing.Size(275, 22)
        Me.TextBox_PatientName.TabIndex = 28
        '
        'Label_PatientName
        '
        Me.Label_PatientName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label_PatientName.AutoSize = True
        Me.Label_PatientName.Location = New System.Drawing.Point(12, 466)
        Me.Label_PatientName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_PatientName.Name = "Label_PatientName"
        Me.Label_PatientName.Size = New System.Drawing.Size(107, 17)
        Me.Label_PatientName.TabIndex = 29
        Me.Label_PatientName.Text = "Patient's Name:"
        '
        'Label_PatientID
        '
        Me.Label_PatientID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label_PatientID.AutoSize = True
        Me.Label_PatientID.Location = New System.Drawing.Point(12, 498)
        Me.Label_PatientID.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_PatientID.Name = "Label_PatientID"
        Me.Label_PatientID.Size = New System.Drawing.Size(73, 17)
        Me.Label_PatientID.TabIndex = 31
        Me.Label_PatientID.Text = "Patient ID:"
        '
        'TextBox_PatientID
        '
        Me.TextBox_PatientID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox_PatientID.Location = New System.Drawing.Point(193, 495)
        Me.TextBox_PatientID.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_PatientID.Name = "TextBox_PatientID"
        Me.TextBox_PatientID.Size = New System.Drawing.Size(275, 22)
        Me.TextBox_PatientID.TabIndex = 30
        '
        'Label_AccessionNumber
        '
        Me.Label_AccessionNumber.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label_AccessionNumber.AutoSize = True
        Me.Label_AccessionNumber.Location = New System.Drawing.Point(12, 530)
        Me.Label_AccessionNumber.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_AccessionNumber.Name = "Label_AccessionNumber"
        Me.Label_AccessionNumber.Size = New System.Drawing.Size(130, 17)
        Me.Label_AccessionNumber.TabIndex = 33
        Me.Label_AccessionNumber.Text = "Accession Number:"
        '
        'TextBox_AccessionNumber
        '
        Me.TextBox_AccessionNumber.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox_AccessionNumber.Location = New System.Drawing.Point(193, 527)
        Me.TextBox_AccessionNumber.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_AccessionNumber.Name = "TextBox_AccessionNumber"
        Me.TextBox_AccessionNumber.Size = New System.Drawing.Size(275, 22)
        Me.TextBox_AccessionNumber.TabIndex = 32
        '
        'Label_RequestedProcedureID
        '
        Me.Label_RequestedProcedureID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label_RequestedProcedureID.AutoSize = True
        Me.Label_RequestedProcedureID.Location = New System.Drawing.Point(12, 562)
        Me.Label_RequestedProcedureID.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_RequestedProcedureID.Name = "Label_RequestedProcedureID"
        Me.Label_RequestedProcedureID.Size = New System.Drawing.Size(168, 17)
        Me.Label_RequestedProcedureID.TabIndex = 35
        Me.Label_RequestedProcedureID.Text = "Requested Procedure ID:"
        '
        'TextBox_RequestedProcedureID
        '
        Me.TextBox_RequestedProcedureID.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextBox_RequestedProcedureID.Location = New System.Drawing.Point(193, 559)
        Me.TextBox_RequestedProcedureID.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_RequestedProcedureID.Name = "TextBox_RequestedProcedureID"
        Me.TextBox_RequestedProcedureID.Size = New System.Drawing.Size(275, 22)
        Me.TextBox_RequestedProcedureID.TabIndex = 34
        '
        'Label_ScheduledStationAEtitle
        '
        Me.Label_ScheduledStationAEtitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_ScheduledStationAEtitle.AutoSize = True
        Me.Label_ScheduledStationAEtitle.Location = New System.Drawing.Point(496, 530)
        Me.Label_ScheduledStationAEtitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_ScheduledStationAEtitle.Name = "Label_ScheduledStationAEtitle"
        Me.Label_ScheduledStationAEtitle.Size = New System.Drawing.Size(181, 17)
        Me.Label_ScheduledStationAEtitle.TabIndex = 41
        Me.Label_ScheduledStationAEtitle.Text = "Scheduled Station AE-Title:"
        '
        'TextBox_ScheduledStationAEtitle
        '
        Me.TextBox_ScheduledStationAEtitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox_ScheduledStationAEtitle.Location = New System.Drawing.Point(764, 527)
        Me.TextBox_ScheduledStationAEtitle.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_ScheduledStationAEtitle.Name = "TextBox_ScheduledStationAEtitle"
        Me.TextBox_ScheduledStationAEtitle.Size = New System.Drawing.Size(275, 22)
        Me.TextBox_ScheduledStationAEtitle.TabIndex = 40
        '
        'Label_Modality
        '
        Me.Label_Modality.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Modality.AutoSize = True
        Me.Label_Modality.Location = New System.Drawing.Point(496, 498)
        Me.Label_Modality.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Modality.Name = "Label_Modality"
        Me.Label_Modality.Size = New System.Drawing.Size(64, 17)
        Me.Label_Modality.TabIndex = 39
        Me.Label_Modality.Text = "Modality:"
        '
        'TextBox_Modality
        '
        Me.TextBox_Modality.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox_Modality.Location = New System.Drawing.Point(764, 495)
        Me.TextBox_Modality.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_Modality.Name = "TextBox_Modality"
        Me.TextBox_Modality.Size = New System.Drawing.Size(275, 22)
        Me.TextBox_Modality.TabIndex = 38
        '
        'Label_ScheduledProcedureStepStartDate
        '
        Me.Label_ScheduledProcedureStepStartDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_ScheduledProcedureStepStartDate.AutoSize = True
        Me.Label_ScheduledProcedureStepStartDate.Location = New System.Drawing.Point(496, 466)
        Me.Label_ScheduledProcedureStepStartDate.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_ScheduledProcedureStepStartDate.Name = "Label_ScheduledProcedureStepStartDate"
        Me.Label_ScheduledProcedureStepStartDate.Size = New System.Drawing.Size(254, 17)
        Me.Label_ScheduledProcedureStepStartDate.TabIndex = 37
        Me.Label_ScheduledProcedureStepStartDate.Text = "Scheduled Procedure Step Start Date::"
        '
        'TextBox_ScheduledProcedureStepStartDate
        '
        Me.TextBox_ScheduledProcedureStepStartDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox_ScheduledProcedureStepStartDate.Location = New System.Drawing.Point(764, 463)
        Me.TextBox_ScheduledProcedureStepStartDate.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TextBox_ScheduledProcedureStepStartDate.Name = "TextBox_ScheduledProcedureStepStartDate"
        Me.TextBox_ScheduledProcedureStepStartDate.Size = New System.Drawing.Size(275, 22)
        Me.TextBox_ScheduledProcedureStepStartDate.TabIndex = 36
        '
        'DCMTK_MWL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1055, 693)
        Me.Controls.Add(Me.DataGridView_MWL)
        Me.Controls.Add(Me.Label_ScheduledStationAEtitle)
        Me.Controls.Add(Me.TextBox_ScheduledStationAEtitle)
        Me.Controls.Add(Me.Label_Modality)
        Me.Controls.Add(Me.TextBox_Modality)
        Me.Controls.Add(Me.Label_ScheduledProcedureStepStartDate)
        Me.Controls.Add(Me.TextBox_ScheduledProcedureStepStartDate)
        Me.Controls.Add(Me.Label_RequestedProcedureID)
        Me.Controls.Add(Me.TextBox_RequestedProcedureID)
        Me.Controls.Add(Me.Label_AccessionNumber)
        Me.Controls.Add(Me.TextBox_AccessionNumber)
        Me.Controls.Add(Me.Label_PatientID)
        Me.Controls.Add(Me.TextBox_PatientID)
        Me.Controls.Add(Me.Label_PatientName)
        Me.Controls.Add(Me.TextBox_PatientName)
        Me.Controls.Add(Me.TextBox_Arguments)
        Me.Controls.Add(Me.Button_ShowRawData)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_Uebernehmen)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.Name = "DCMTK_MWL"
        Me.Text = "DCMTK_MWL"
        CType(Me.DataGridView_MWL, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView_MWL As System.Windows.Forms.DataGridView
    Friend WithEvents Button_Uebernehmen As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents Process_QueryMWL As System.Diagnostics.Process
    Friend WithEvents Button_ShowRawData As System.Windows.Forms.Button
    Friend WithEvents TextBox_Arguments As System.Windows.Forms.TextBox
    Friend WithEvents Label_RequestedProcedureID As System.Windows.Forms.Label
    Friend WithEvents TextBox_RequestedProcedureID As System.Windows.Forms.TextBox
    Friend WithEvents Label_AccessionNumber As System.Windows.Forms.Label
    Friend WithEvents TextBox_AccessionNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label_PatientID As System.Windows.Forms.Label
    Friend WithEvents TextBox_PatientID As System.Windows.Forms.TextBox
    Friend WithEvents Label_PatientName As System.Windows.Forms.Label
    Friend WithEvents TextBox_PatientName As System.Windows.Forms.TextBox
    Friend WithEvents Label_ScheduledStationAEtitle As System.Windows.Forms.Label
    Friend WithEvents TextBox_ScheduledStationAEtitle As System.Windows.Forms.TextBox
    Friend WithEvents Label_Modality As System.Windows.Forms.Label
    Friend WithEvents TextBox_Modality As System.Windows.Forms.TextBox
    Friend WithEvents Label_ScheduledProcedureStepStartDate As System.Windows.Forms.Label
    Friend WithEvents TextBox_ScheduledProcedureStepStartDate As System.Windows.Forms.TextBox
End Class
