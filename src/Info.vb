' Dialog that shows sInfoText in TextBox_Info when it loads and copies every edit back into
' sInfoText, so a caller can set the field before showing the form and read it after it closes; OK
' and Cancel close it with the matching DialogResult.
Partial Public Class Info
    Public sInfoText As String = ""

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub Info_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBox_Info.Text = sInfoText
    End Sub
    Private Sub TextBox_Info_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_Info.KeyPress
        'Strg + A -> Alles markieren
        If e.KeyChar = ChrW(1) Then
            TextBox_Info.SelectAll()
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox_Info_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Info.TextChanged
        sInfoText = TextBox_Info.Text
    End Sub
End Class
