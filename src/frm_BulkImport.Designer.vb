<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_BulkImport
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
        Me.Button_Import = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.ProgressBar_BulkImport = New System.Windows.Forms.ProgressBar()
        Me.GroupBox_Source = New System.Windows.Forms.GroupBox()
        Me.Button_SelectFolder = New System.Windows.Forms.Button()
        Me.TextBox_Source = New System.Windows.Forms.TextBox()
        Me.Label_SourceFolder = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog_Source = New System.Windows.Forms.FolderBrowserDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel_Info = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GroupBox_Options = New System.Windows.Forms.GroupBox()
        Me.CheckBox_IdentifyPatientWithID = New System.Windows.Forms.CheckBox()
        Me.CheckBox_IDfromPath = New System.Windows.Forms.CheckBox()
        Me.GroupBox_Source.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox_Options.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button_Import
        '
        Me.Button_Import.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Import.Location = New System.Drawing.Point(385, 265)
        Me.Button_Import.Name = "Button_Import"
        Me.Button_Import.Size = New System.Drawing.Size(117, 23)
        Me.Button_Import.TabIndex = 0
        Me.Button_Import.Text = "Import"
        Me.Button_Import.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Cancel.Location = New System.Drawing.Point(508, 265)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(121, 23)
        Me.Button_Cancel.TabIndex = 1
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'ProgressBar_BulkImport
        '
        Me.ProgressBar_BulkImport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar_BulkImport.Location = New System.Drawing.Point(12, 220)
        Me.ProgressBar_BulkImport.Name = "ProgressBar_BulkImport"
        Me.ProgressBar_BulkImport.Size = New System.Drawing.Size(617, 25)
        Me.ProgressBar_BulkImport.TabIndex = 2
        '
        'GroupBox_Source
        '
        Me.GroupBox_Source.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_Source.Controls.Add(Me.Button_SelectFolder)
        Me.GroupBox_Source.Controls.Add(Me.TextBox_Source)
        Me.GroupBox_Source.Controls.Add(Me.Label_SourceFolder)
        Me.GroupBox_Source.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox_Source.Name = "GroupBox_Source"
        Me.GroupBox_Source.Size = New System.Drawing.Size(617, 76)
        Me.GroupBox_Source.TabIndex = 3
        Me.GroupBox_Source.TabStop = False
        Me.GroupBox_Source.Text = "Source"
        '
        'Button_SelectFolder
        '
        Me.Button_SelectFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_SelectFolder.Location = New System.Drawing.Point(578, 33)
        Me.Button_SelectFolder.Name = "Button_SelectFolder"
        Me.Button_SelectFolder.Size = New System.Drawing.Size(33, 20)
        Me.Button_SelectFolder.TabIndex = 2
        Me.Button_SelectFolder.Text = "..."
        Me.Button_SelectFolder.UseVisualStyleBackColor = True
        '
        'TextBox_Source
        '
        Me.TextBox_Source.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox_Source.Location = New System.Drawing.Point(64, 33)
        Me.TextBox_Source.Name = "TextBox_Source"
        Me.TextBox_Source.Size = New System.Drawing.Size(506, 20)
        Me.TextBox_Source.TabIndex = 1
        '
        'Label_SourceFolder
        '
        Me.Label_SourceFolder.AutoSize = True
        Me.Label_SourceFolder.Location = New System.Drawing.Point(19, 36)
        Me.Label_SourceFolder.Name = "Label_SourceFolder"
        Me.Label_SourceFolder.Size = New System.Drawing.Size(39, 13)
        Me.Label_SourceFolder.TabIndex = 0
        Me.Label_SourceFolder.Text = "Folder:"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel_Info})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 291)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(641, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel_Info
        '
        Me.ToolStripStatusLabel_Info.Name = "ToolStripStatusLabel_Info"
        Me.ToolStripStatusLabel_Info.Size = New System.Drawing.Size(0, 17)
        '
        'GroupBox_Options
        '
        Me.GroupBox_Options.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_Options.Controls.Add(Me.CheckBox_IdentifyPatientWithID)
        Me.GroupBox_Options.Controls.Add(Me.CheckBox_IDfromPath)
        Me.GroupBox_Options.Location = New System.Drawing.Point(12, 105)
        Me.GroupBox_Options.Name = "GroupBox_Options"
        Me.GroupBox_Options.Size = New System.Drawing.Size(616, 79)
        Me.GroupBox_Options.TabIndex = 5
        Me.GroupBox_Options.TabStop = False
        Me.GroupBox_Options.Text = "Options"
        '
        'CheckBox_IdentifyPatientWithID
        '
        Me.CheckBox_IdentifyPatientWithID.AutoSize = True
        Me.CheckBox_IdentifyPatientWithID.Location = New System.Drawing.Point(22, 29)
        Me.CheckBox_IdentifyPatientWithID.Name = "CheckBox_IdentifyPatientWithID"
        Me.CheckBox_IdentifyPatientWithID.Size = New System.Drawing.Size(154, 17)
        Me.CheckBox_IdentifyPatientWithID.TabIndex = 1
        Me.CheckBox_IdentifyPatientWithID.Text = "Identify Patient with ID only"
        Me.CheckBox_IdentifyPatientWithID.UseVisualStyleBackColor = True
        '
        'CheckBox_IDfromPath
        '
        Me.CheckBox_IDfromPath.AutoSize = True
        Me.CheckBox_IDfromPath.Location = New System.Drawing.Point(22, 52)
        Me.CheckBox_IDfromPath.Name = "CheckBox_IDfromPath"
        Me.CheckBox_IDfromPath.Size = New System.Drawing.Size(145, 17)
        Me.CheckBox_IDfromPath.TabIndex = 0
        Me.CheckBox_IDfromPath.Text = "Get IDs from Path (GARSAVIK)"
        Me.CheckBox_IDfromPath.UseVisualStyleBackColor = True
        Me.CheckBox_IDfromPath.Visible = False
        '
        'frm_BulkImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(641, 313)
        Me.Controls.Add(Me.GroupBox_Options)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.GroupBox_Source)
        Me.Controls.Add(Me.ProgressBar_BulkImport)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_Import)
        Me.Name = "frm_BulkImport"
        Me.Text = "Bulk Import"
        Me.GroupBox_Source.ResumeLayout(False)
        Me.GroupBox_Source.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox_Options.ResumeLayout(False)
        Me.GroupBox_Options.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Button_Import As Button
    Friend WithEvents Button_Cancel As Button
    Friend WithEvents ProgressBar_BulkImport As ProgressBar
    Friend WithEvents GroupBox_Source As GroupBox
    Friend WithEvents Label_SourceFolder As Label
    Friend WithEvents FolderBrowserDialog_Source As FolderBrowserDialog
    Friend WithEvents Button_SelectFolder As Button
    Friend WithEvents TextBox_Source As TextBox
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel_Info As ToolStripStatusLabel
    Friend WithEvents GroupBox_Options As GroupBox
    Friend WithEvents CheckBox_IDfromPath As CheckBox
    Friend WithEvents CheckBox_IdentifyPatientWithID As CheckBox
End Class
