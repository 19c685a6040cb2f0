Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports ExportDialog = PatientDataManagement.Export
Imports PdmMain = PatientDataManagement.Main
Imports MailFormat = PatientDataManagement.Mail.Format

''' <summary>Export and e-mail. The patient Muster with one examination is there already.</summary>
Partial Public Class Scenarios

    ''' <summary>Selects the first patient and waits until its examination list is read from its file.</summary>
    Private Shared Sub SelectPatientWithExams(m As Program)
        m.DataGridView_Patients.ClearSelection()
        m.DataGridView_Patients.CurrentCell = m.DataGridView_Patients.Rows(0).Cells("LastName")
        m.DataGridView_Patients.Rows(0).Selected = True
        Dim until As Date = Date.Now.AddSeconds(20)
        While m.DataGridView_ExaminationList.Rows.Count = 0 AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.True(m.DataGridView_ExaminationList.Rows.Count > 0, "no examination listed")
    End Sub

    ''' <summary>Selects the patient, opens the export dialog and lets fill choose and click.</summary>
    Private Shared Sub ExportSelected(m As Program, fill As Action(Of ExportDialog))
        SelectPatientWithExams(m)
        Launcher.OnDialog = Sub(f) fill(CType(f, ExportDialog))
        m.btn_Export.PerformClick()
    End Sub

    ''' <summary>Export dialog: anonymous to the folder "export", then to the single file "export/one.U12".</summary>
    Public Shared Sub ExportFolderAndOneFile(main As Form)
        Dim m = CType(main, Program)
        Dim sFolder As String = Path.Combine(Environment.CurrentDirectory, "export")
        Directory.CreateDirectory(sFolder)
        ExportSelected(m, Sub(d)
                              d.TextBox_Path.Text = sFolder
                              d.RadioButton_Folder.PerformClick()
                              d.CheckBox_ArnoNym.Checked = True
                              d.OK_Button.PerformClick()
                          End Sub)
        ExportSelected(m, Sub(d)
                              d.RadioButton_U12.PerformClick()
                              d.TextBox_Path.Text = Path.Combine(sFolder, "one.U12")
                              d.CheckBox_ArnoNym.Checked = False
                              d.OK_Button.PerformClick()
                          End Sub)
    End Sub

    ''' <summary>Export dialog, Other: PeriData, then GDT, each through the device program.</summary>
    Public Shared Sub ExportPeriDataAndGdt(main As Form)
        For Each iIndex In {0, 1}
            ExportSelected(CType(main, Program), Sub(d)
                                                     d.RadioButton_Additional.PerformClick()
                                                     d.ComboBox_AdditionalExport.SelectedIndex = iIndex
                                                     d.OK_Button.PerformClick()
                                                 End Sub)
        Next
    End Sub

    ''' <summary>Export dialog: to the control unit (USB).</summary>
    Public Shared Sub ExportToUnit(main As Form)
        ExportSelected(CType(main, Program), Sub(d)
                                                 d.RadioButton_Unit.PerformClick()
                                                 d.OK_Button.PerformClick()
                                             End Sub)
    End Sub

    ''' <summary>Export dialog: all patients to the control unit on the serial port, once the unit's key is pressed.</summary>
    Public Shared Sub ExportAllToSerialUnit(main As Form)
        Dim m = CType(main, Program)
        m.DataGridView_Patients.SelectAll()
        Launcher.OnDialog = Sub(f)
                                Dim d = CType(f, ExportDialog)
                                File.WriteAllText("transfer", "receive")
                                d.RadioButton_Unit.PerformClick()
                                d.OK_Button.PerformClick()
                            End Sub
        m.btn_Export.PerformClick()
    End Sub

    ''' <summary>
    ''' E-mail from the export dialog (MAPI format): it stops where the zip library refuses.
    ''' Behind that check, ExportToEmail sends the U12 it left in the temp folder by MAPI
    ''' (ocu32ext.exe) and by SMTP (EmailDialog, to doctor@localhost). Ctrl+click on Export (mail
    ''' chosen files) stops at the same check; behind it the chosen file goes by MAPI with the
    ''' text that lists the files.
    ''' </summary>
    Public Shared Sub ExportByMail(main As Form)
        Dim m = CType(main, Program)
        PdmMain.GLB_Settings.bEmailFormat = MailFormat.MAPI
        Dim dialog As ExportDialog = Nothing
        ExportSelected(m, Sub(d)
                              dialog = d
                              d.RadioButton_Email.PerformClick()
                              ' Under Mono an exception from a user's click ends the program;
                              ' from this timer it comes here, and the dialog is cancelled.
                              Dim ex = Assert.Throws(Of System.ComponentModel.LicenseException)(Sub() d.OK_Button.PerformClick())
                              Assert.Contains("not licensed", ex.Message)
                              d.DialogResult = DialogResult.Cancel
                          End Sub)

        Dim sFile As String = Path.GetFullPath(Directory.GetFiles("tmp_file", "*.U12").Single())
        Assert.True(dialog.ExportToEmail(sFile), "MAPI")

        PdmMain.GLB_Settings.bEmailFormat = MailFormat.SMTP
        PdmMain.GLB_Settings.sEmailSMTPServer = "127.0.0.1"
        PdmMain.GLB_Settings.sEmailSMTPFrom = "pdm@localhost"
        PdmMain.GLB_Settings.boolEmailSMTPUseCredentials = True
        PdmMain.GLB_Settings.sEmailSMTPUser = "pdm"
        PdmMain.GLB_Settings.sEmailSMTPPwd = "secret"
        Launcher.OnDialog = Sub(f)
                                Dim d = CType(f, Global.PatientDataManagement.EmailDialog)
                                d.ComboBox_To.Text = "doctor@localhost"
                                d.OK_Button.PerformClick()
                            End Sub
        Assert.True(dialog.ExportToEmail(sFile), "SMTP")

        ' Ctrl+click on Export: the file chosen is zipped first, and the zip library refuses.
        PdmMain.GLB_Settings.bEmailFormat = MailFormat.MAPI
        m.OpenFileDialog_SendFile.InitialDirectory = Path.GetDirectoryName(sFile)
        Launcher.OnDialog = Sub(f)
                                ' The file dialog's combo boxes, top down: folder, file name, file type.
                                AllControls(f).OfType(Of ComboBox)().OrderBy(Function(c) c.Top).ElementAt(1).Text = Path.GetFileName(sFile)
                                AllControls(f).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                            End Sub
        HoldCtrl(True)
        Try
            Assert.Throws(Of System.ComponentModel.LicenseException)(Sub() m.btn_Export.PerformClick())
        Finally
            HoldCtrl(False)
        End Try
        Assert.True(New ExportDialog().ExportToEmail(sFile, True, {sFile}), "MAPI, chosen files")
    End Sub


    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(child) AllControls(child).Concat({child}))
    End Function

    ''' <summary>
    ''' With the Minetia settings made (in memory, as the settings dialog leaves them) and the
    ''' window laid out anew, the Minetia export writes its U12 file, then stops where the zip
    ''' library refuses.
    ''' </summary>
    Public Shared Sub ExportMinetia(main As Form)
        Dim m = CType(main, Program)
        Directory.CreateDirectory("minetia")
        With PdmMain.GLB_Settings
            .boolMinetiaAktiv = True
            .sMinetiaEmailSender = "pdm@localhost"
            .sMinetiaKundenNummer = "1234567"
            .sMinetiaExportFolder = Path.GetFullPath("minetia")
            .boolMinetiaAnonymizeData = True
        End With
        m.Width += 1
        SelectPatientWithExams(m)
        Assert.True(m.btn_ExportMinetia.Visible)
        Dim ex = Assert.Throws(Of System.ComponentModel.LicenseException)(Sub() m.btn_ExportMinetia.PerformClick())
        Assert.Contains("not licensed", ex.Message)
    End Sub

End Class
