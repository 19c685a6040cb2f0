<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailDialog
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label_To = New System.Windows.Forms.Label()
        Me.ComboBox_To = New System.Windows.Forms.ComboBox()
        Me.Label_Subject = New System.Windows.Forms.Label()
        Me.TextBox_Subject = New System.Windows.Forms.TextBox()
        Me.TextBox_Body = New System.Windows.Forms.TextBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_To
        '
        Me.Label_To.Location = New System.Drawing.Point(12, 15)
        Me.Label_To.Name = "Label_To"
        Me.Label_To.Size = New System.Drawing.Size(70, 13)
        Me.Label_To.Text = "To:"
        '
        'ComboBox_To
        '
        Me.ComboBox_To.Location = New System.Drawing.Point(88, 12)
        Me.ComboBox_To.Name = "ComboBox_To"
        Me.ComboBox_To.Size = New System.Drawing.Size(384, 21)
        Me.ComboBox_To.TabIndex = 0
        '
        'Label_Subject
        '
        Me.Label_Subject.Location = New System.Drawing.Point(12, 42)
        Me.Label_Subject.Name = "Label_Subject"
        Me.Label_Subject.Size = New System.Drawing.Size(70, 13)
        Me.Label_Subject.Text = "Subject:"
        '
        'TextBox_Subject
        '
        Me.TextBox_Subject.Location = New System.Drawing.Point(88, 39)
        Me.TextBox_Subject.Name = "TextBox_Subject"
        Me.TextBox_Subject.Size = New System.Drawing.Size(384, 20)
        Me.TextBox_Subject.TabIndex = 1
        '
        'TextBox_Body
        '
        Me.TextBox_Body.Location = New System.Drawing.Point(12, 68)
        Me.TextBox_Body.Multiline = True
        Me.TextBox_Body.Name = "TextBox_Body"
        Me.TextBox_Body.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_Body.Size = New System.Drawing.Size(460, 180)
        Me.TextBox_Body.TabIndex = 2
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(250, 258)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(108, 23)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(364, 258)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(108, 23)
        Me.Cancel_Button.TabIndex = 4
        Me.Cancel_Button.Text = "Cancel"
        '
        'EmailDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 291)
        Me.Controls.Add(Me.Label_To)
        Me.Controls.Add(Me.ComboBox_To)
        Me.Controls.Add(Me.Label_Subject)
        Me.Controls.Add(Me.TextBox_Subject)
        Me.Controls.Add(Me.TextBox_Body)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EmailDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Email"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label_To As System.Windows.Forms.Label
    Friend WithEvents ComboBox_To As System.Windows.Forms.ComboBox
    Friend WithEvents Label_Subject As System.Windows.Forms.Label
    Friend WithEvents TextBox_Subject As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_Body As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
