' Handles the form's command-line start modes, rebuilds its language-dependent texts, records the
' window position and toggles the new-patient buttons. ManageCommandLine drives the shared Import
' dialog for both a restore and a U12 file import. It first swaps GLB_Settings.bExportFormat and
' sImportExportPath to values for that job, shows the dialog and then puts the saved values back,
' so the user's own settings survive. RefreshTexte must reload the language file before any text
' is read, and it renames grid columns only when the matching data binding has been flagged as
' working.
Imports System.IO
Imports System.IO.Ports

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form


    'Variables for internal use

    Private Function ParseDICOM(ByVal sTextRaw As String) As String()
        ' Splits the input at each quote-backslash-quote separator, and each piece keeps its quote
        ' characters. For example, "A"\"B" finds the separator at position 3, so the first piece
        ' is "A" with its closing quote. The rest is taken from position 5, which gives "B" with
        ' its opening quote, and the result is {"A", "B"}.
        Dim intPosEnd As Integer
        Dim intTabCount As Integer
        Dim sText As String
        ' Starts with two elements. With no separator the whole input goes into element 0 and
        ' element 1 stays Nothing, and with n separators the array grows to n+1 pieces.
        Dim sDICOM(1) As String

        intTabCount = 0
        sDICOM(0) = ""
        Do
            intPosEnd = InStr(sTextRaw, Chr(34) + "\" + Chr(34))

            If intPosEnd > 0 Then
                sText = Mid$(sTextRaw, 1, intPosEnd)
                ' Skipping intPosEnd+1 characters drops only the first quote and the backslash, so
                ' the remainder still begins with the second quote.
                sTextRaw = Mid$(sTextRaw, intPosEnd + 2)

                If sTextRaw <> "" Then

                    intTabCount = intTabCount + 1
                    ReDim Preserve sDICOM(intTabCount)
                    sDICOM(intTabCount - 1) = sText

                End If

            End If
        Loop Until intPosEnd = 0
        ' The text left after the last separator always becomes the final element.
        sDICOM(intTabCount) = sTextRaw
        Return sDICOM

    End Function

    ''' <summary>
    ''' Returns True when the caller should close the application after the command-line work is
    ''' done. ":RESTORE" always ends in an exit, while a U12 import exits only when the setting
    ''' boolCloseAppAfterImportU12 asks for it.
    ''' </summary>
    Private Function ManageCommandLine() As Boolean
        Dim bExitApp As Boolean = False

        ' Restore mode takes the source path from the second argument.
        If GLB_CommandLine.sArg(1) = ":RESTORE" Then
            Dim bytExportFormatTemp As Byte
            Dim sImportFileTemp As String

            ' The user's export format and path are kept here because the dialog reads them from
            ' the global settings.
            bytExportFormatTemp = GLB_Settings.bExportFormat
            sImportFileTemp = GLB_Settings.sImportExportPath

            ' The dialog is pointed at the database in use and its main data folder before it is
            ' shown.
            Import.setDatabaseIndex(GLB_Settings.iUsedDatabaseIndex)
            Import.GLB_sPatientFolder = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath

            GLB_Settings.bExportFormat = 0
            GLB_Settings.sImportExportPath = GLB_CommandLine.sArg(2)

            ' Mode value 1 is set only on this restore path. The U12 path instead hands the dialog
            ' a file through sAutoImportU12file.
            Import.bytModus = 1
            If Import.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'Restore satisfactory
            Else
                'Restore annulled; do nothing
            End If

            ' Both branches above are empty, so the saved settings come back whether the dialog
            ' was confirmed or cancelled.
            GLB_Settings.bExportFormat = bytExportFormatTemp
            GLB_Settings.sImportExportPath = sImportFileTemp

            bExitApp = True
        End If
        ' Matches any first argument whose last three characters are U12 in any letter case, so a
        ' file path ending in .u12 is enough. ":RESTORE" ends in ORE, so the two branches never
        ' both run.
        If Microsoft.VisualBasic.Right(GLB_CommandLine.sArg(1), 3).ToUpper() = "U12" Then
            'Import of Ultrasound 12 MHz file
            Dim bytExportFormatTemp As Byte
            Dim sImportFileTemp As String

            bytExportFormatTemp = GLB_Settings.bExportFormat
            sImportFileTemp = GLB_Settings.sImportExportPath

            Import.setDatabaseIndex(GLB_Settings.iUsedDatabaseIndex)
            Import.GLB_sPatientFolder = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath
            ' The import uses sTempPath as its working path and export format 1, unlike the
            ' restore, which uses format 0.
            GLB_Settings.sImportExportPath = sTempPath
            GLB_Settings.bExportFormat = 1

            Import.sAutoImportU12file = GLB_CommandLine.sArg(1)
            If Import.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'Import satisfactory
            End If
            GLB_Settings.bExportFormat = bytExportFormatTemp
            GLB_Settings.sImportExportPath = sImportFileTemp

            bExitApp = GLB_Settings.boolCloseAppAfterImportU12
            If Not bExitApp Then
                ' When the app stays open, the patient list is rebound to the file just imported.
                ' DoEvents lets the form process pending messages before the examination view is
                ' refreshed, and again afterwards.
                ResetDataBinding(Import.sLastImportedFile)
                Application.DoEvents()
                UpdateExaminationView(False)
                Application.DoEvents()
            End If
        End If
        Return bExitApp
    End Function


    ''' <summary>
    ''' The language ID and file name are set first, and then GetLangLabel and ReadLanguage run in
    ''' that order, before any Language.T call. Otherwise the labels would be built from the
    ''' previous language.
    ''' </summary>
    Private Sub RefreshTexte()
        Dim index As Integer

        Language.iLanguageID = GLB_Settings.iLanguage
        Language.sLanguageFileName = GLB_sGoDir & "\go.net"
        Language.GetLangLabel()
        Language.ReadLanguage()

        Me.Text = Devices.OEM_VENDORNAME & "  -  " & Language.T(1000, "Patient Data Management")

        Label_Sex.Text = Language.T(4007, "Sex") + ":"
        lbl_LastName.Text = Language.T(2102, "Last name:")
        lbl_FirstName.Text = Language.T(2103, "First name:")
        lbl_DOB.Text = Language.T(2104, "Dat. o. B:")
        lbl_ID.Text = Language.T(2105, "ID Number:")

        btn_NewPatient.Text = Language.T(3306, "New")
        btn_ClearPatient.Text = Language.T(3305, "Clear")
        btn_SavePatient.Text = Language.T(3307, "Save")
        btn_Search.Text = Language.T(3324, "Search")
        btn_Cancel.Text = Language.T(1761, "Cancel")
        btn_SearchCSV.Text = Language.T(1763, "Search by csv")

        fr_Patient.Text = Language.T(3301, "Patient:")
        lbl_Patientlist.Text = Language.T(3308, "Patient list:")

        fr_Functions.Text = Language.T(3315, "Functions:")
        btn_Settings.Text = Language.T(3317, "Settings")
        Button_Backup.Text = Language.T(3318, "Backup")

        btn_Ende.Text = Language.T(3319, "End")

        btn_RenamePatient.Text = Language.T(3313, "Change")
        btn_Import.Text = Language.T(3309, "Import")
        btn_Export.Text = Language.T(3310, "Export")
        btn_ExportMinetia.Text = Language.T(3310, "Export") & " " & GLB_Settings.sMinetiaName
        btn_MinetiaWipeDB.Text = "Wipe Database"
        btn_DeletePatient.Text = Language.T(3314, "Delete Patient")

        Label_Examinations.Text = Language.T(2709, "Previous examinations:")
        btn_DeleteExamination.Text = Language.T(3322, "Delete exam.")

        CheckBox_ExtendedSearch.Text = Language.T(3325, "Extended")
        CheckBox_InvertResult.Text = Language.T(3326, "Invert result")
        Label_ExamDate.Text = Language.T(1849, "Exam.date") & ":"
        Label_Device.Text = Language.T(1851, "Device") & ":"
        Label_Eye.Text = Language.T(1852, "Eye") & ":"
        Label_UntTyp.Text = Language.T(1854, "Type of exam.") & ":"
        Label_InfoText.Text = Language.T(1853, "Infotext") & ":"
        Label_Result.Text = Language.T(1855, "Result") & ":"

        ComboBox_Eye.Items.Clear()
        ComboBox_Eye.Items.Add("")
        ComboBox_Eye.Items.Add(Language.T(701, "Left"))
        ComboBox_Eye.Items.Add(Language.T(702, "Right"))
        ComboBox_Eye.Items.Add(Language.T(707, "Binocular"))
        ComboBox_Eye.Items.Add(Language.T(703, "L. C. lens"))
        ComboBox_Eye.Items.Add(Language.T(704, "R. C. lens"))
        ComboBox_Eye.Items.Add(Language.T(705, "L. Power"))
        ComboBox_Eye.Items.Add(Language.T(706, "R. Power"))
        ComboBox_Eye.SelectedIndex = 0

        ComboBox_Sex.Items.Clear()
        ComboBox_Sex.Items.Add(Language.T(4010, "unknown"))
        ComboBox_Sex.Items.Add(Language.T(4008, "male"))
        ComboBox_Sex.Items.Add(Language.T(4009, "female"))
        ComboBox_Sex.Items.Add(Language.T(4011, "other"))
        ComboBox_Sex.SelectedIndex = 0

        'Language for lists
        If GLB_boolDatabaseBindingOK = True Then
            ' Grid columns exist only after a successful binding, so this block is guarded by
            ' GLB_boolDatabaseBindingOK.
            DataGridView_Patients.Columns("Sex").DefaultCellStyle.NullValue = Language.T(4010, "unknown")
            DataGridView_Patients.Columns("Sex").HeaderText = Language.T(4007, "Sex")
            DataGridView_Patients.Columns("LastName").HeaderText = Language.T(4003, "Lastname")
            DataGridView_Patients.Columns("FirstName").HeaderText = Language.T(4004, "Firstname")
            DataGridView_Patients.Columns("DateOfBirth").HeaderText = Language.T(4005, "Date of birth")
            DataGridView_Patients.Columns("ExternalID").HeaderText = Language.T(4006, "ID")
            ' Index runs from 1 to 5, so columns 6 to 10 take the five user-defined patient
            ' comment captions. This depends on the grid's column order and not on column names.
            For index = 1 To 5
                DataGridView_Patients.Columns(index + 5).HeaderText = GLB_Settings.sPatientComment(index)
            Next index


            DataGridView_ExaminationList.Columns("ExamDate").HeaderText = Language.T(1850, "Date")
            DataGridView_ExaminationList.Columns("ExamTime").HeaderText = Language.T(1858, "Time")
            DataGridView_ExaminationList.Columns("Device").HeaderText = Language.T(1851, "Device")
            DataGridView_ExaminationList.Columns("Eye").HeaderText = Language.T(1852, "Eye")
            DataGridView_ExaminationList.Columns("ExamTyp").HeaderText = Language.T(1854, "Type of exam.")
            DataGridView_ExaminationList.Columns("InfoTxt").HeaderText = Language.T(1853, "Infotext")
            DataGridView_ExaminationList.Columns("Result").HeaderText = Language.T(1855, "Result")
            DataGridView_ExaminationList.Columns("Correction").HeaderText = Language.T(1856, "Correction")
            DataGridView_ExaminationList.Columns("Index").HeaderText = Language.T(1857, "#")
            DataGridView_ExaminationList.Columns("DeviceID").HeaderText = "DeviceID"
        End If
        If GLB_boolDatabaseBindingSearchOK = True Then
            DataGridView_SearchList.Columns("LastName").HeaderText = Language.T(4003, "Lastname")
            DataGridView_SearchList.Columns("FirstName").HeaderText = Language.T(4004, "Firstname")
            DataGridView_SearchList.Columns("DateOfBirth").HeaderText = Language.T(4005, "Date of birth")
            DataGridView_SearchList.Columns("ExternalID").HeaderText = Language.T(4006, "ID")
            DataGridView_SearchList.Columns("Sex").HeaderText = Language.T(4007, "Sex")
            DataGridView_SearchList.Columns("ExternalID").HeaderText = Language.T(4006, "ID")
            ' Same position rule as the patient grid: columns 6 to 10 of the search list take the
            ' five comment captions.
            For index = 1 To 5
                DataGridView_SearchList.Columns(index + 5).HeaderText = GLB_Settings.sPatientComment(index)
            Next index
            DataGridView_SearchList.Columns("DateOfExam").HeaderText = Language.T(1850, "Date")
            DataGridView_SearchList.Columns("DeviceNumber").HeaderText = Language.T(1851, "Device")
            DataGridView_SearchList.Columns("Eye").HeaderText = Language.T(1852, "Eye")
            DataGridView_SearchList.Columns("ExamTyp").HeaderText = Language.T(1854, "Type of exam.")
            DataGridView_SearchList.Columns("Comment").HeaderText = Language.T(1853, "Infotext")
            DataGridView_SearchList.Columns("Result").HeaderText = Language.T(1855, "Result")
            DataGridView_SearchList.Columns("Correction").HeaderText = Language.T(1856, "Correction")
            DataGridView_SearchList.Columns("ExamIndex").HeaderText = Language.T(1857, "#")
        End If


        Label_Option1.Text = GLB_Settings.sPatientComment(1) + ":"
        Label_Option2.Text = GLB_Settings.sPatientComment(2) + ":"
        Label_Option3.Text = GLB_Settings.sPatientComment(3) + ":"
        Label_Option4.Text = GLB_Settings.sPatientComment(4) + ":"
        Label_Option5.Text = GLB_Settings.sPatientComment(5) + ":"
        ToolTip1.SetToolTip(DateTimePicker_DOB, "")
        ToolTip1.SetToolTip(DateTimePicker_DOB2, Language.T(3501, "Date of birth - upper limit"))
        ToolTip1.SetToolTip(DateTimePicker_ExamDate, Language.T(3502, "Examinationdate - lower limit"))
        ToolTip1.SetToolTip(DateTimePicker_ExamDate2, Language.T(3503, "Examinationdate - upper limit"))

        'Language for datenbank-combobox
        Dim ianzeige As Integer
        ComboBox_DataBase.Items.Clear()
        ' An empty name for database 0 is replaced with "Standard" in the settings themselves, not
        ' only in the list.
        If GLB_Settings.OcuDB(0).sDatabaseName = "" Then
            GLB_Settings.OcuDB(0).sDatabaseName = "Standard"
        End If
        ' Covers indices 0 through MAX_DB_COUNT, inclusive. Disabled databases are skipped, so
        ' list positions can differ from database indices. For example, if databases 0 and 2 are
        ' enabled and 2 is in use, they become items 0 and 1, and ianzeige = 1 is selected.
        For index = 0 To Settings.MAX_DB_COUNT
            If GLB_Settings.OcuDB(index).boolEnabled = True Then
                ianzeige = ComboBox_DataBase.Items.Add(GLB_Settings.OcuDB(index).sDatabaseName)
                If GLB_Settings.iUsedDatabaseIndex = index Then
                    ComboBox_DataBase.SelectedIndex = ianzeige
                End If
            End If
        Next
        GroupBox_PatientFilter.Text = Language.T(4100, "Show Patients with exams of")
        RadioButton_ExamFilterDay.Text = Language.T(4102, "Today")
        RadioButton_ExamFilterWeek.Text = Language.T(4103, "Last week")
        RadioButton_ExamFilterMonth.Text = Language.T(4104, "Last month")
        RadioButton_ExamFilterAll.Text = Language.T(4101, "All times")
    End Sub

    Private Sub PatientDataManagement_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Move
        ' The position is not stored while boolStartUpCondition is set, so placing the window
        ' during startup does not overwrite the saved left, top and state values.
        If Not boolStartUpCondition Then
            GLB_Settings.iMainWindowLeft = Me.Left
            GLB_Settings.iMainWindowTop = Me.Top
            GLB_Settings.iMainWindowState = Me.WindowState
        End If
    End Sub

    ''' <summary>
    ''' The Clear button follows the requested visibility only when boolAllowStartWithoutPatient is
    ''' set. Otherwise it stays hidden even when visible is True.
    ''' </summary>
    Private Sub setNewPatientVisible(ByVal visible As Boolean)
        btn_NewPatient.Visible = visible
        If GLB_Settings.boolAllowStartWithoutPatient Then
            btn_ClearPatient.Visible = visible
        Else
            btn_ClearPatient.Visible = False
        End If
    End Sub
End Class
