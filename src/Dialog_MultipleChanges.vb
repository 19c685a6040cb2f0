''' <summary>
''' Confirmation dialog whose two buttons set OK or Cancel as the dialog result and close it, so the
''' caller can branch on the outcome.
''' </summary>
Public Class Dialog_MultipleChanges

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
