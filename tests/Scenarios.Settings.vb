Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports SettingsForm = PatientDataManagement.Settings
Imports Globals = PatientDataManagement.Main

''' <summary>Settings dialog, languages, layout and exit.</summary>
Partial Public Class Scenarios

    ''' <summary>
    ''' Resolves the name against the working directory at the time of the call, so the paths saved
    ''' by SettingsSaveAllTabs match the ones SettingsReadBackThenCancel expects only when both
    ''' starts use the same working directory.
    ''' </summary>
    Private Shared Function Here(sName As String) As String
        Return Path.Combine(Environment.CurrentDirectory, sName)
    End Function

    ''' <summary>Marks in done.txt that a checking scenario got to its end: a start that fails before the
    ''' main window ends the run without an error and without running the scenario.</summary>
    Private Shared Sub Done(sName As String)
        ' The relative file name lands in the working directory, and each call adds one line, so a
        ' scenario that reaches its end twice is listed twice.
        File.AppendAllText("done.txt", sName & Environment.NewLine)
    End Sub

    ''' <summary>Opens the settings dialog with btn_Settings and does act in it; act ends it with Save or Cancel.</summary>
    Private Shared Sub InSettings(m As Program, act As Action(Of SettingsForm))
        ' Set inside the dialog's callback and read only after the click that showed the dialog
        ' has returned; an assertion that fails inside act surfaces here, wrapped, instead of
        ' being lost in the dialog's message loop.
        Dim failure As Exception = Nothing
        Launcher.OnDialog = Sub(f As Form)
                                Dim s = TryCast(f, SettingsForm)
                                ' The handler runs for every dialog shown during the click;
                                ' anything other than the settings form is left alone.
                                If s Is Nothing Then Exit Sub
                                ' Later, outside the timer tick, so that message boxes the dialog shows get answered.
                                s.BeginInvoke(CType(Sub()
                                                        Try
                                                            act(s)
                                                        Catch ex As Exception
                                                            failure = ex
                                                            ' Without this cancel the modal settings dialog
                                                            ' would stay open after a failed act, and
                                                            ' btn_Settings.PerformClick would not return.
                                                            If s.Visible Then s.btn_Settings_Cancel.PerformClick()
                                                        End Try
                                                    End Sub, MethodInvoker))
                            End Sub
        m.btn_Settings.PerformClick()
        ' Cleared so that a later dialog in the same scenario is not handed to this act.
        Launcher.OnDialog = Nothing
        If failure IsNot Nothing Then Throw New Exception("in the settings dialog", failure)
    End Sub

    ''' <summary>Fills a value on every tab of the settings dialog and saves; the device set there
    ''' (the stand-in) then adds an examination.</summary>
    Public Shared Sub SettingsSaveAllTabs(main As Form)
        ' These five folders are created before the dialog is filled; clinic, scratch, dev3 and
        ' the export folder in the last tab are only typed as paths and are not made here.
        For Each sDir In {"gdt", "hl7in", "hl7out", "auto", "backup"}
            Directory.CreateDirectory(Here(sDir))
        Next
        Dim m = CType(main, Program)
        ' Muster is saved first, so the examination produced by the device at the end has a
        ' patient that the examination list can show.
        TypePatient(m, "Muster", "Max", "02.03.1961", "ID42")
        InSettings(m,
            Sub(s)
                s.CheckBox_AutoCase.Checked = False
                s.TextBox_Comment1.Text = "Insurance"
                s.CheckBox_MandatoryComment1.Checked = True
                ' A second database: its name is typed into the combo box, enabling it makes its folders.
                s.ComboBox_Database.SelectedIndex = 1
                s.ComboBox_Database.Text = "Clinic"
                ' Setting Text from code does not raise TextUpdate, which Windows Forms raises
                ' only for typing, so the protected OnTextUpdate is called through reflection to
                ' make the dialog take the typed name as a new database.
                GetType(ComboBox).GetMethod("OnTextUpdate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(s.ComboBox_Database, {EventArgs.Empty})
                s.ed_DatabasePath.Text = Here("clinic")
                s.ed_MaindataPath.Text = Here("clinic/clinic.DAT")
                s.ed_MainPicturePath.Text = Here("clinic/clinic.BMP")
                s.CheckBox_DatabaseEnabled.Checked = True
                s.ed_TempPath.Text = Here("scratch")
                ' Index 2 is the third entry; SettingsReadBackThenCancel expects aDeviceRanking(1)
                ' = 3 after the restart, so this choice becomes device 3 in the first ranking
                ' slot.
                s.cb_Devices.SelectedIndex = 2
                s.chk_DeviceActive.Checked = True
                s.ed_DeviceFilename.Text = Here("dev3/run.exe")
                s.ed_DataPath.Text = Here("dev3")
                s.TextBox_BackupPath.Text = Here("backup")
                s.CheckBox_BackupActive.Checked = True
                s.ComboBox_ImportExportFormat.SelectedIndex = 0
                s.CheckBox_ImportIgnoreID.Checked = True
                s.TextBox_GDTinput.Text = Here("gdt")
                s.CheckBox_GDTenable.Checked = True
                s.TextBox_HL7input.Text = Here("hl7in")
                s.TextBox_HL7output.Text = Here("hl7out")
                s.CheckBox_HL7enable.Checked = True
                s.TextBox_CorvisAutoImport.Text = Here("auto")
                s.RadioButton_EmailSMTP.Checked = True
                s.TextBox_EmailSMTPServer.Text = "127.0.0.1"
                s.TextBox_EMailSMTPUser.Text = "doc"
                ' SettingsReadBackThenCancel compares this text character for character, so saving
                ' and loading must return the masked value unchanged.
                s.MaskedTextBox_EMailSMTPPwd.Text = "Geheim-42!-zwei-Bloecke-lang"
                s.TextBox_EmailFrom.Text = "doc@example.org"
                s.CheckBox_DICOM_MWL.Checked = True
                s.TextBox_DICOM_MWL_Parameter.Text = "-W 127.0.0.1 3320 -aec MWL -aet DEV"
                s.CheckBox_Activate_Minetia.Checked = True
                s.TextBox_Minetia_KundenNummer.Text = "K-77"
                s.TextBox_Minetia_ExportFolder.Text = Here("minetia")
                s.btn_Settings_Save.PerformClick()
            End Sub)
        ' The click starts the device set up above; WaitFor polls until the examination list has
        ' exactly one row and the main window is enabled.
        m.btn_Device1.PerformClick()
        WaitFor(Function() m.DataGridView_ExaminationList.Rows.Count = 1 AndAlso m.Enabled)
    End Sub

    ''' <summary>After a restart the dialog shows what SettingsSaveAllTabs saved; a change is then cancelled.</summary>
    Public Shared Sub SettingsReadBackThenCancel(main As Form)
        Dim m = CType(main, Program)
        ' The MWL button on the main window is visible because CheckBox_DICOM_MWL was saved
        ' checked.
        Assert.True(m.Button_CheckMWL.Visible)
        Assert.Contains("Clinic", m.ComboBox_DataBase.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        ' Slot 1 of the ranking holds 3, the device chosen with cb_Devices index 2 in
        ' SettingsSaveAllTabs.
        Assert.Equal(3, Globals.GLB_Settings.aDeviceRanking(1))
        InSettings(m,
            Sub(s)
                Assert.False(s.CheckBox_AutoCase.Checked)
                Assert.Equal("Insurance", s.TextBox_Comment1.Text)
                Assert.True(s.CheckBox_MandatoryComment1.Checked)
                ' Choosing index 1 loads the second database's fields into the path boxes; without
                ' it they would show the first database.
                s.ComboBox_Database.SelectedIndex = 1
                Assert.Equal(Here("clinic"), s.ed_DatabasePath.Text)
                Assert.True(s.CheckBox_DatabaseEnabled.Checked)
                ' The temporary path comes back with "\TMP_FILE" appended: Here("scratch") was
                ' typed and Here("scratch") & "\TMP_FILE" is read.
                Assert.Equal(Here("scratch") & "\TMP_FILE", s.ed_TempPath.Text)
                ' As with the database, the device fields show the chosen entry only after this
                ' selection.
                s.cb_Devices.SelectedIndex = 2
                Assert.True(s.chk_DeviceActive.Checked)
                Assert.Equal(Here("dev3/run.exe"), s.ed_DeviceFilename.Text)
                Assert.Equal(Here("backup"), s.TextBox_BackupPath.Text)
                Assert.True(s.CheckBox_BackupActive.Checked)
                Assert.Equal(0, s.ComboBox_ImportExportFormat.SelectedIndex)
                Assert.True(s.CheckBox_ImportIgnoreID.Checked)
                Assert.Equal(Here("gdt"), s.TextBox_GDTinput.Text)
                Assert.True(s.CheckBox_GDTenable.Checked)
                Assert.Equal(Here("hl7out"), s.TextBox_HL7output.Text)
                Assert.True(s.CheckBox_HL7enable.Checked)
                Assert.Equal(Here("auto"), s.TextBox_CorvisAutoImport.Text)
                Assert.True(s.RadioButton_EmailSMTP.Checked)
                Assert.Equal("127.0.0.1", s.TextBox_EmailSMTPServer.Text)
                Assert.Equal("doc", s.TextBox_EMailSMTPUser.Text)
                Assert.Equal("Geheim-42!-zwei-Bloecke-lang", s.MaskedTextBox_EMailSMTPPwd.Text)
                Assert.Equal("doc@example.org", s.TextBox_EmailFrom.Text)
                ' A control on a tab page that is not shown reports Visible as False, so the DICOM
                ' tab is brought forward before the group box is checked.
                s.TabControl_Settings.SelectedTab = s.TabPage_DICOM
                Assert.True(s.GroupBox_DICOM_MWL.Visible)
                Assert.True(s.CheckBox_DICOM_MWL.Checked)
                Assert.Equal("-W 127.0.0.1 3320 -aec MWL -aet DEV", s.TextBox_DICOM_MWL_Parameter.Text)
                Assert.True(s.CheckBox_Activate_Minetia.Checked)
                Assert.Equal("K-77", s.TextBox_Minetia_KundenNummer.Text)
                Assert.Equal(Here("minetia"), s.TextBox_Minetia_ExportFolder.Text)
                ' The change is made and then dropped with Cancel, which also closes the dialog so
                ' InSettings can return.
                s.TextBox_Comment1.Text = "Changed"
                s.btn_Settings_Cancel.PerformClick()
            End Sub)
        ' Reached only if InSettings returned without an exception, so the name in done.txt means
        ' every check inside the dialog passed.
        Done("SettingsReadBackThenCancel")
    End Sub

    ''' <summary>Chooses the language of go.net.l07 in the settings dialog and saves.</summary>
    Public Shared Sub SettingsChooseLanguage7(main As Form)
        Dim m = CType(main, Program)
        InSettings(m,
            Sub(s)
                Dim names = s.cb_Sprache.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray()
                ' Exactly two languages, in this order; index 1 below is the second one.
                Assert.Equal({"English", "ESPERANTO"}, names)
                s.cb_Sprache.SelectedIndex = 1
                ' The dialog's own buttons switch language as soon as the entry is chosen, before
                ' anything is saved.
                Assert.Equal("Konservi", s.btn_Settings_Save.Text)
                s.btn_Settings_Save.PerformClick()
            End Sub)
        ' After saving, the main window has been relabelled in the chosen language too.
        Assert.Equal("Agordoj", m.btn_Settings.Text)
    End Sub

    ''' <summary>The main window starts in the language of go.net.l07.</summary>
    Public Shared Sub EndButtonSaysFino(main As Form)
        ' Checked right after a fresh start, so the label comes from the language saved by
        ' SettingsChooseLanguage7.
        Assert.Equal("Fino", CType(main, Program).btn_Ende.Text)
        Done("EndButtonSaysFino")
    End Sub

    ''' <summary>Changes the first patient option in the settings dialog and saves.</summary>
    Public Shared Sub SettingsSaveComment(main As Form)
        InSettings(CType(main, Program),
            Sub(s)
                ' The settings this start reads must already hold "Before" in the first comment
                ' field.
                Assert.Equal("Before", s.TextBox_Comment1.Text)
                s.TextBox_Comment1.Text = "After"
                s.btn_Settings_Save.PerformClick()
            End Sub)
    End Sub

    Public Shared Sub CommentIsBefore(main As Form)
        ' sPatientComment(1) is the value loaded at the start, the same field the dialog shows as
        ' TextBox_Comment1.
        Assert.Equal("Before", Globals.GLB_Settings.sPatientComment(1))
        Done("CommentIsBefore")
    End Sub

    ''' <summary>Resizes the window, splitter, a column and the import dialog, then ends with btn_Ende.</summary>
    Public Shared Sub LayoutChangedThenEnd(main As Form)
        Dim m = CType(main, Program)
        ' The window is put in the Normal state before Bounds is set, so the rectangle sizes the
        ' window as shown and LayoutIsBack can compare it exactly.
        m.WindowState = FormWindowState.Normal
        m.Bounds = New Drawing.Rectangle(20, 30, 900, 700)
        m.SplitContainer_Main.SplitterDistance = 300
        m.DataGridView_Patients.Columns("LastName").Width = 150
        ' The import dialog opens a file dialog at once; that is cancelled, then the import dialog is moved and cancelled.
        Dim import As Global.PatientDataManagement.Import = Nothing
        ' Declared first and assigned afterwards so that the lambda can queue itself again.
        Dim moveAndCancel As MethodInvoker = Nothing
        moveAndCancel = Sub()
                            ' While the file dialog is open on top, the import dialog is disabled;
                            ' the delegate queues itself again and waits until the import dialog
                            ' is enabled.
                            If Not import.Enabled Then import.BeginInvoke(moveAndCancel) : Return
                            import.Location = New Drawing.Point(120, 110)
                            import.Cancel_Button.PerformClick()
                        End Sub
        Launcher.OnDialog = Sub(f As Form)
                                If TypeOf f Is Global.PatientDataManagement.Import Then
                                    import = CType(f, Global.PatientDataManagement.Import)
                                    import.BeginInvoke(moveAndCancel)
                                Else
                                    ' Any other dialog, here the file dialog, is closed by setting
                                    ' DialogResult to Cancel once its message loop is running.
                                    f.BeginInvoke(CType(Sub() f.DialogResult = DialogResult.Cancel, MethodInvoker))
                                End If
                            End Sub
        m.btn_Import.PerformClick()
        Launcher.OnDialog = Nothing
        ' Ends the program; LayoutIsBack checks after the next start that bounds, splitter, column
        ' width and import position were kept.
        m.btn_Ende.PerformClick()
    End Sub

    Public Shared Sub LayoutIsBack(main As Form)
        Dim m = CType(main, Program)
        Assert.Equal(New Drawing.Rectangle(20, 30, 900, 700), m.Bounds)
        Assert.Equal(300, m.SplitContainer_Main.SplitterDistance)
        Assert.Equal(150, m.DataGridView_Patients.Columns("LastName").Width)
        ' The import dialog's position is kept in the settings as two separate integers.
        Assert.Equal(New Drawing.Point(120, 110), New Drawing.Point(Globals.GLB_Settings.iImportPosX, Globals.GLB_Settings.iImportPosY))
        Done("LayoutIsBack")
    End Sub

End Class
