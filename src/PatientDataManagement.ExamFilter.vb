' Lets the user choose the patient exam filter and clear the patient entry area. Each radio-button
' handler writes a fixed index into the shared settings (0 all, 1 day, 2 week, 3 month) and
' refreshes the list with that index, so the choice is kept in Main.GLB_Settings rather than on
' the form. The structures and enums below give the shapes used for patient data, call modes, sex
' codes and save status.
Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

#Region "Constructor / Deconstructor"

    Private Sub RadioButton_ExamFilterAll_Click(sender As Object, e As EventArgs) Handles RadioButton_ExamFilterAll.Click
        ' Acts only when the button ends up checked, and the refresh argument is read back from
        ' settings, so the list and the stored index stay in step.
        If RadioButton_ExamFilterAll.Checked = True Then
            Main.GLB_Settings.iPatientFilterIndex = 0
            Me.RefreshPatientList(Main.GLB_Settings.iPatientFilterIndex, -1)
        End If
    End Sub

    Private Sub RadioButton_ExamFilterDay_Click(sender As Object, e As EventArgs) Handles RadioButton_ExamFilterDay.Click
        If RadioButton_ExamFilterDay.Checked = True Then
            Main.GLB_Settings.iPatientFilterIndex = 1
            Me.RefreshPatientList(Main.GLB_Settings.iPatientFilterIndex, -1)
        End If
    End Sub

    Private Sub RadioButton_ExamFilterWeek_Click(sender As Object, e As EventArgs) Handles RadioButton_ExamFilterWeek.Click
        If RadioButton_ExamFilterWeek.Checked = True Then
            Main.GLB_Settings.iPatientFilterIndex = 2
            Me.RefreshPatientList(Main.GLB_Settings.iPatientFilterIndex, -1)
        End If
    End Sub

    Private Sub RadioButton_ExamFilterMonth_Click(sender As Object, e As EventArgs) Handles RadioButton_ExamFilterMonth.Click
        If RadioButton_ExamFilterMonth.Checked = True Then
            Main.GLB_Settings.iPatientFilterIndex = 3
            Me.RefreshPatientList(Main.GLB_Settings.iPatientFilterIndex, -1)
        End If
    End Sub

#End Region
#Region "Functions"

    Private Sub ClearPatient()
        'Eingabebereich löschen
        Me.ComboBox_Sex.SelectedIndex = 0
        Me.ed_LastName.Text = ""
        Me.ed_FirstName.Text = ""
        ' The picker cannot be blank, so it falls back to today while the DOB text box is emptied.
        Me.DateTimePicker_DOB.Value = Date.Today
        Me.TextBox_DOB.Text = ""
        Me.ed_ID.Text = ""
        Me.TextBox_Option1.Text = ""
        Me.TextBox_Option2.Text = ""
        Me.TextBox_Option3.Text = ""
        Me.TextBox_Option4.Text = ""
        Me.TextBox_Option5.Text = ""
    End Sub

    Private Sub btn_ClearPatient_Click(sender As Object, e As EventArgs) Handles btn_ClearPatient.Click
        'Datensatz abwählen
        Me.DataGridView_Patients.ClearSelection()
        'Eingabebereich löschen
        Me.ClearPatient()
    End Sub


    Private Structure DefaultPat
        Public Enabled As Boolean
        Public boolStartNormal As Boolean
        Public sLastname As String
        Public sFirstname As String
        Public sID As String
        Public dDOB As Date
        Public bDevice As Byte
        Public sComment1 As String
        Public sComment2 As String
        Public sComment3 As String
        Public sComment4 As String
        Public sComment5 As String
        Public dateExamPointer As Date
        Public sSex As String
        Public sDICOM As String
        Public sCommand As String
        Public sCommandArgs As String
    End Structure

    ''' <summary>
    ''' Values start at 1, so a MODE variable left at its default of 0 matches no member.
    ''' </summary>
    Public Enum MODE As Byte
        CALLALL = 1
        CALCALL = 2
        TESTALL = 3
        UPDATEALL = 4
        REASSIGNALL = 5
        EXPORTALL = 6
        DICOMALL = 7
    End Enum

    ''' <summary>
    ''' iCodePage has the same type as in GDTsatz, whose constructor sets it to 1252.
    ''' </summary>
    Public Structure Patient
        Public sFirstName As String
        Public sLastName As String
        Public dDOB As Date
        Public sID As String
        Public sComment1 As String
        Public sComment2 As String
        Public sComment3 As String
        Public sComment4 As String
        Public sComment5 As String
        Public bSex As Byte
        Public iCodePage As Int32
        Public sMWLRawInfo As String
        Public sScheduledStationAETitle As String
    End Structure

    ''' <summary>
    ''' UNKNOWN is 0, the default value of any unset SEX field.
    ''' </summary>
    Public Enum SEX As Byte
        UNKNOWN = 0
        MALE = 1
        FEMALE = 2
        OTHER = 3
    End Enum

    ''' <summary>
    ''' AddNew is 0, so an unset SaveStatus means a new record is being added.
    ''' </summary>
    Private Enum SaveStatus As Integer
        AddNew = 0
        Rename = 1
    End Enum
#End Region

End Class
