''' <summary>
''' Modal picker where the caller fills the list with addEntry and sets two labels with setPatient
''' and setInfo, then reads selectedDatabaseName after the dialog returns OK.
''' </summary>
Public Class Dialog_SelectDatabase

    Public selectedDatabaseName As String = ""

    Private Sub Dialog_SelectDatabase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboBox_Database.DropDownStyle = ComboBoxStyle.DropDownList

    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        ' The choice is stored only on OK, so after Cancel this field keeps its earlier value,
        ' which is empty by default.
        Me.selectedDatabaseName = CStr(ComboBox_Database.SelectedItem)
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    Public Sub setPatient(info As String)
        Label_DetailInfo.Text = info
    End Sub
    Public Sub setInfo(info As String)
        Label_Info.Text = info
    End Sub
    Public Sub addEntry(item As String)
        ComboBox_Database.Items.Add(item)
        ' Each add resets the selection to index 0, so the first item added stays preselected.
        ComboBox_Database.SelectedIndex = 0
    End Sub
End Class
