Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports ExportDialog = PatientDataManagement.Export
Imports Settings = PatientDataManagement.Main

''' <summary>Export and e-mail (issue 8). The patient Muster with one examination is there already.</summary>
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

    ''' <summary>Export dialog: anonymous to the folder "export", then to the single file "export/one.U12".</summary>
    Public Shared Sub ExportFolderAndOneFile(main As Form)
        Dim m = CType(main, Program)
        SelectPatientWithExams(m)
        Dim sFolder As String = Path.Combine(Environment.CurrentDirectory, "export")
        Directory.CreateDirectory(sFolder)
        Launcher.OnDialog = Sub(f)
                                Dim d = CType(f, ExportDialog)
                                d.TextBox_Path.Text = sFolder
                                d.RadioButton_Folder.PerformClick()
                                d.CheckBox_ArnoNym.Checked = True
                                d.OK_Button.PerformClick()
                            End Sub
        m.btn_Export.PerformClick()
        SelectPatientWithExams(m)
        Launcher.OnDialog = Sub(f)
                                Dim d = CType(f, ExportDialog)
                                d.RadioButton_U12.PerformClick()
                                d.TextBox_Path.Text = Path.Combine(sFolder, "one.U12")
                                d.CheckBox_ArnoNym.Checked = False
                                d.OK_Button.PerformClick()
                            End Sub
        m.btn_Export.PerformClick()
    End Sub

End Class
