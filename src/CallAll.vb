' Dialog that lets the user pick a batch mode for processing all examinations, plus a device, and
' keeps both choices in shared fields that stay readable after the form closes. The mode list
' shown depends on boolMasterMode, which is read only when the form loads. Each mode change
' updates sMode and the help text. Each device change maps the chosen item back to its index in
' the settings device array.
Imports VB = Microsoft.VisualBasic

Partial Public Class CallAll
    Public Shared sMode As String     'What to do
    ''' <summary>
    ''' Holds the 1-based position in aDevices, not the device's iNumber.
    ''' </summary>
    Public Shared iDevice As Integer  'Neu Einzulesendes device
    ''' <summary>
    ''' Set this before the form loads. When it is True, five extra modes are listed.
    ''' </summary>
    Public Shared boolMasterMode As Boolean = False

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CallAll_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Language.T(3109, "Automatic Examination Call")  'called all
        Cancel_Button.Text = Language.T(1761, "Cancel")
        'Fill the list with the possible modes
        '
        ComboBox_Mode.Items.Clear()
        'Initialisation mit Standard
        ComboBox_Mode.Items.Add("CALL-ALL")
        ' The master list reads CALL, CALC, TEST, UPDATE, REASSIGN, EXPORT, DICOM. Without master
        ' mode it is only CALL and EXPORT, so index 0 is always CALL-ALL.
        If boolMasterMode Then
            ComboBox_Mode.Items.Add("CALC-ALL")
            ComboBox_Mode.Items.Add("TEST-ALL")
            ComboBox_Mode.Items.Add("UPDATE-ALL")
            ComboBox_Mode.Items.Add("REASSIGN-ALL")
        End If
        ComboBox_Mode.Items.Add("EXPORT-ALL")
        If boolMasterMode Then
            ComboBox_Mode.Items.Add("DICOM-ALL")
        End If
        ' Moving the index from -1 to 0 raises the mode handler, which also fills the help text.
        ComboBox_Mode.SelectedIndex = 0
        sMode = "CALL-ALL"

        'DEVICES
        ComboBox_Device.Items.Clear()
        ' Only enabled devices are listed, so a list position and an array index can differ. For
        ' example, enabled entries 2 and 5 appear at list positions 0 and 1.
        For v = 1 To Devices.iDevicesCount
            If Main.GLB_Settings.Devices.aDevices(v).bEnabled Then 'nur diejenigen sind relevant, die unterstützt werden ! 
                ComboBox_Device.Items.Add(Main.GLB_Settings.Devices.aDevices(v))
            End If
        Next
        ' This raises the device handler, so iDevice starts at the first enabled device's array
        ' index.
        ComboBox_Device.SelectedIndex = 0
    End Sub

    Private Sub ComboBox_Mode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Mode.SelectedIndexChanged
        sMode = ComboBox_Mode.Items(ComboBox_Mode.SelectedIndex).ToString
        Select Case sMode
            Case "CALL-ALL"
                TextBox_Help.Text = Language.T(3110, "Calls all examinations of all patients. This can be used to generate CSV-files of all taken examinations. Current data set will be appended to already existing CSV-files.")
            Case "CALC-ALL"
                TextBox_Help.Text = Language.T(3111, "Calls all examinations of all patients and forces recalculation of measurement data. Results are stored as new examination.")
            Case "TEST-ALL"
                TextBox_Help.Text = Language.T(3112, "Calls all examinations of all patients and forces recalculation of measurement data. Results will not be saved.")
            Case "UPDATE-ALL"
                TextBox_Help.Text = Language.T(3113, "Calls all examinations of all patients and forces recalculation of measurement data. Old measurement values will be replaced.")

            Case "REASSIGN-ALL"
                TextBox_Help.Text = Language.T(3114, "Calls all examinations of all patients: Check if associated bitmaps are feasible.")

            Case "EXPORT-ALL"
                TextBox_Help.Text = Language.T(3115, "Calls all examinations of all patients: Examination results will be exported automatically.")

            Case "DICOM-ALL"
                TextBox_Help.Text = Language.T(3115, "Calls all examinations of all patients: Examination results will be exported automatically.")

            Case Else
                TextBox_Help.Text = ""
        End Select
    End Sub

    Private Sub ComboBox_Device_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Device.SelectedIndexChanged
        Dim i As Integer
        Dim dev As Devices.sDevice
        dev = CType(ComboBox_Device.SelectedItem, Devices.sDevice)
        ' The scan covers disabled entries too. If several entries share an iNumber, the last
        ' match sets iDevice.
        For i = 1 To Devices.iDevicesCount
            If dev.iNumber = Main.GLB_Settings.Devices.aDevices(i).iNumber Then
                iDevice = i
            End If
        Next
    End Sub

End Class
