Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports ImportDialog = PatientDataManagement.Import

''' <summary>Import, bulk import, automatic import and backup.</summary>
Partial Public Class Scenarios

    ''' <summary>
    ''' Hands the Import dialog to act once its Load has ended (Load lets messages run, so the
    ''' dialog is up before its lists are).
    ''' </summary>
    Private Shared Sub OnImport(act As Action(Of ImportDialog))
        Launcher.OnDialog = Sub(f)
                                Dim imp = TryCast(f, ImportDialog)
                                If imp Is Nothing Then Exit Sub
                                Dim loaded As FieldInfo = GetType(ImportDialog).GetField("m_boolFormLoaded", BindingFlags.NonPublic Or BindingFlags.Instance)
                                Dim wait As New Timer With {.Interval = 100}
                                AddHandler wait.Tick, Sub()
                                                          If Not CBool(loaded.GetValue(imp)) Then Exit Sub
                                                          wait.Stop()
                                                          ' An exception here would leave the modal loop without closing the
                                                          ' dialog (Mono), so it is reported and the dialog closed.
                                                          Try
                                                              act(imp)
                                                          Catch ex As Exception
                                                              Console.Error.WriteLine(ex)
                                                              imp.Close()
                                                          End Try
                                                      End Sub
                                wait.Start()
                            End Sub
    End Sub

    ''' <summary>
    ''' Import dialog: after chooseSource (if any; else the folder of the settings), both listed
    ''' patients are imported with OK.
    ''' </summary>
    Private Shared Sub ImportTwo(main As Form, Optional chooseSource As Action(Of ImportDialog) = Nothing)
        Dim m = CType(main, Program)
        Dim iListed As Integer = -1
        OnImport(Sub(imp)
                     If chooseSource IsNot Nothing Then chooseSource(imp)
                     iListed = imp.DataGridView_PatientList.Rows.Count
                     imp.OK_Button.PerformClick()
                 End Sub)
        m.btn_Import.PerformClick()
        Application.DoEvents()
        Assert.Equal(2, iListed)
        Assert.Equal(2, m.DataGridView_Patients.Rows.Count)
    End Sub

    ''' <summary>Import dialog on the folder of the settings.</summary>
    Public Shared Sub ImportFolder(main As Form)
        ImportTwo(main)
    End Sub

    ''' <summary>
    ''' Search in the import list (typing starts Timer_Search, F3 goes on, Match case), then Ignore
    ''' ID and Remove source are set and all listed patients are imported.
    ''' </summary>
    Public Shared Sub ImportSearchIgnoreIdRemoveSource(main As Form)
        Dim m = CType(main, Program)
        Dim found As New List(Of String)
        OnImport(Sub(imp)
                     Dim Selected = Function() CStr(imp.DataGridView_PatientList.SelectedRows(0).Cells("LastName").Value)
                     Dim WaitSearch = Sub() WaitFor(Function() Not imp.Timer_Search.Enabled)
                     imp.TextBox_Search.Text = "cramer"
                     WaitSearch()
                     found.Add(Selected())
                     imp.CheckBox_GrossKlein.Checked = True
                     WaitSearch()
                     found.Add(Selected())
                     imp.CheckBox_GrossKlein.Checked = False
                     imp.TextBox_Search.Text = "r"
                     WaitSearch()
                     found.Add(Selected())
                     Raise(imp.TextBox_Search, "OnKeyUp", New KeyEventArgs(Keys.F3))
                     found.Add(Selected())
                     imp.DataGridView_PatientList.SelectAll()
                     imp.CheckBox_IgnoreID.Checked = True
                     Raise(imp.CheckBox_RemoveSource, "OnClick", EventArgs.Empty)
                     imp.OK_Button.PerformClick()
                 End Sub)
        m.btn_Import.PerformClick()
        Application.DoEvents()
        ' "cramer" finds Cramer; with Match case it finds nothing and the selection stays; "r" finds
        ' the first row holding an R (Cramer, listed first), F3 the next one.
        Assert.Equal({"Cramer", "Cramer", "Cramer", "Adler"}, found.ToArray())
        Assert.Equal(3, m.DataGridView_Patients.Rows.Count)
    End Sub

    ''' <summary>The one patient listed, its fourth examination alone chosen, imported with Ignore ID.</summary>
    Public Shared Sub ImportOneExam(main As Form)
        Dim m = CType(main, Program)
        OnImport(Sub(imp)
                     imp.DataGridView_Examinations.ClearSelection()
                     imp.DataGridView_Examinations.Rows.Cast(Of DataGridViewRow).Single(Function(r) CInt(r.Cells("Index").Value) = 4).Selected = True
                     imp.CheckBox_IgnoreID.Checked = True
                     imp.OK_Button.PerformClick()
                 End Sub)
        m.btn_Import.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The U12 source: the file the dialog is given is unpacked, listed and imported.</summary>
    Public Shared Sub ImportU12(main As Form)
        ImportFile(main, Path.GetFullPath("SOURCE.U12"))
    End Sub

    ''' <summary>The same source with a CSV list of patients.</summary>
    Public Shared Sub ImportCsv(main As Form)
        ImportFile(main, Path.GetFullPath("LIST.CSV"))
    End Sub

    ''' <summary>The file source given a file, as the U12 command line gives it; both patients listed and imported.</summary>
    Private Shared Sub ImportFile(main As Form, sFile As String)
        ImportTwo(main, Sub(imp)
                            imp.sAutoImportU12file = sFile
                            imp.RadioButton_U12.PerformClick()
                        End Sub)
    End Sub

    ''' <summary>A ZIP source stops at the zip library's licence refusal; the dialog is then cancelled.</summary>
    Public Shared Sub ImportZipRefused(main As Form)
        Dim m = CType(main, Program)
        Dim sError As String = ""
        OnImport(Sub(imp)
                     imp.sAutoImportU12file = Path.GetFullPath("SOURCE.ZIP")
                     Try
                         imp.RadioButton_U12.PerformClick()
                     Catch ex As System.ComponentModel.LicenseException
                         sError = ex.Message
                     End Try
                     imp.Cancel_Button.PerformClick()
                 End Sub)
        m.btn_Import.PerformClick()
        Application.DoEvents()
        Assert.Contains("not licensed", sError)
        Assert.Equal(0, m.DataGridView_Patients.Rows.Count)
    End Sub

    ''' <summary>
    ''' The USB control unit (port "USB PARK"): its list is read, Lang (number 26) is deleted on
    ''' the unit with Del, and the first is imported.
    ''' </summary>
    Public Shared Sub ImportUsbUnit(main As Form)
        Dim m = CType(main, Program)
        Dim listed As New List(Of Integer)
        OnImport(Sub(imp)
                     imp.RadioButton_Unit.PerformClick()
                     listed.Add(imp.DataGridView_PatientList.Rows.Count)
                     If listed(0) = 0 Then
                         imp.Cancel_Button.PerformClick()
                         Exit Sub
                     End If
                     imp.DataGridView_PatientList.ClearSelection()
                     imp.DataGridView_PatientList.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("LastName").Value) = "Lang").Selected = True
                     Raise(imp.DataGridView_PatientList, "OnKeyUp", New KeyEventArgs(Keys.Delete))
                     listed.Add(imp.DataGridView_PatientList.Rows.Count)
                     imp.DataGridView_PatientList.SelectAll()
                     imp.DataGridView_Examinations.ClearSelection()
                     imp.OK_Button.PerformClick()
                 End Sub)
        m.btn_Import.PerformClick()
        Application.DoEvents()
        ' Forms left over are finalized now: Mono's finalizer fails on them once WinForms has shut down.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        File.WriteAllText("listed.txt", String.Join(",", listed))
    End Sub

    ''' <summary>Ctrl+click on Import: the bulk import dialog imports every subfolder of the settings' folder.</summary>
    Public Shared Sub BulkImport(main As Form)
        Dim m = CType(main, Program)
        Dim sSource As String = ""
        Launcher.OnDialog = Sub(f)
                                Dim bulk = CType(f, Global.PatientDataManagement.frm_BulkImport)
                                sSource = bulk.TextBox_Source.Text
                                bulk.Button_Import.PerformClick()
                            End Sub
        HoldCtrl(True)
        m.btn_Import.PerformClick()
        HoldCtrl(False)
        Application.DoEvents()
        Assert.Equal(Path.GetFullPath("BULK"), sSource)
        Assert.Equal(3, m.DataGridView_Patients.Rows.Count)
    End Sub

    ''' <summary>Waits (up to 30 s) for the automatic import to bring the two waiting patients into the list.</summary>
    Public Shared Sub AutoImport(main As Form)
        Dim m = CType(main, Program)
        WaitFor(Function() m.DataGridView_Patients.Rows.Count = 2)
        Assert.Equal(2, m.DataGridView_Patients.Rows.Count)
        Assert.True(m.Timer_CorvisAutoImport.Enabled)
    End Sub

    ''' <summary>Backup dialog: all data saved into its folder (the settings' import/export folder).</summary>
    Public Shared Sub BackupAll(main As Form)
        Dim m = CType(main, Program)
        Launcher.OnDialog = Sub(f)
                                Dim b = CType(f, Global.PatientDataManagement.Backup)
                                b.RadioButton_AllData.Checked = True
                                b.Button_Backup.PerformClick()
                            End Sub
        m.Button_Backup.PerformClick()
    End Sub

    ''' <summary>Backup dialog: restore from its folder into the database and the list.</summary>
    Public Shared Sub BackupRestore(main As Form)
        Dim m = CType(main, Program)
        Launcher.OnDialog = Sub(f) CType(f, Global.PatientDataManagement.Backup).Button_Restore.PerformClick()
        m.Button_Backup.PerformClick()
        Application.DoEvents()
        Assert.Equal(2, m.DataGridView_Patients.Rows.Count)
    End Sub

    ''' <summary>
    ''' The serial hand-held unit (port ttyUSB0, a pseudo-terminal): its transfer key is pressed
    ''' (trigger file), the unit option reads all its patients, OK imports them.
    ''' </summary>
    Public Shared Sub ImportSerialUnit(main As Form)
        ImportTwo(main, Sub(imp)
                            File.WriteAllText("transfer", "")
                            imp.RadioButton_Unit.PerformClick()
                        End Sub)
    End Sub

End Class
