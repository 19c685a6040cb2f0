' Runs the start-up of the patient data management window and provides the patient list reload it
' and later code rely on. The Load handler goes through a fixed sequence: logging and vendor,
' command line, saved window layout, settings, window visibility, HL7 and GDT folder watchers,
' database files, a single-instance check, and the optional device scan. It then binds tblPatient
' through the shared GLB_objConn, GLB_objCmd and GLB_objDS objects and builds the examination
' table. Finally it runs any backup, default-patient or command-line work, and starts the timers.
' RefreshPatientList rebuilds the same shared connection, adapter and dataset with a date filter.
' AssignDeviceButtons maps the device ranking onto the nine device buttons.
Imports System.IO
Imports DBAccess.Db
Imports GDT
Imports HL7_4_NET
Imports Oculus.SQL_Database

Partial Public Class PatientDataManagement
    Inherits Form

    ''' <summary>
    ''' Steps depend on earlier ones. Settings must be read before the watchers and database paths
    ''' are used, and the patient binding must exist before columns are hidden or sorted. Several
    ''' branches end the application before the normal window is shown.
    ''' </summary>
    Private Sub PatientDataManagement_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sConString As String
        Dim boolAlreadyOpen As Boolean = False
        Dim boolTest1 As Boolean = False
        Dim boolBackupActive As Boolean = False
        Dim dColumnWidthRatio As Double

        ' The log goes under the user's application-data folder. AutoFlush writes each entry at
        ' once, so entries survive the abrupt End used later to terminate.
        My.Application.Log.DefaultFileLogWriter.BaseFileName = (Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "GO"))
        My.Application.Log.DefaultFileLogWriter.AutoFlush = True

        ' The vendor is chosen from a substring of the assembly name. LORLELIN is tested before
        ' PELLAVEL, and anything else falls back to OCULUS.
        If Reflection.Assembly.GetExecutingAssembly().FullName.Contains("GO_LORLELIN") = True Then
            Devices.OEM_VENDORNAME = "LORLELIN"
        Else
            If Reflection.Assembly.GetExecutingAssembly().FullName.Contains("GO_PELLAVEL") = True Then
                Devices.OEM_VENDORNAME = "Pellavel"
            Else
                Devices.OEM_VENDORNAME = "OCULUS"
            End If
        End If

        ' The vendor name chosen above is written into the log banner and later into message-box
        ' titles.
        Dim sVersionInfo As String = Devices.OEM_VENDORNAME & "  -  Patient Data Management Version " & sVersion
        LogInfoMessage("############################# " & sVersionInfo & " #############################")

        ' Only the LORLELIN branch changes GLB_boolLUSettings; every other vendor keeps its
        ' current value.
        If Devices.OEM_VENDORNAME = "LORLELIN" Then
            GLB_boolLUSettings = False
        End If

        'pathes
        sTempPath = Path.GetDirectoryName(Application.ExecutablePath) & "\tmp_file"
        ' sExePath anchors the empty database template and the list.pat.last copy used further
        ' down.
        sExePath = Path.GetDirectoryName(Application.ExecutablePath)

        'Commandline Arguments
        GLB_CommandLine.sRaw = Environment.CommandLine
        ' Later checks read GLB_CommandLine.sArg(1) and iArgCount, so the raw command line has to
        ' be evaluated before any of them.
        GLB_CommandLine.EvalRaw()
        ' InStr searches the whole raw command line, so the terminal-server flag may appear in any
        ' position. In that mode the working directory is left as the caller set it.
        If InStr(GLB_CommandLine.sRaw, ":TERMINALSERVER") <> 0 Then
            boolModeTerminalServer = True
        Else
            Environment.CurrentDirectory = sExePath
            boolModeTerminalServer = False
        End If


        Main.GLB_Settings.CheckGOXML()
        Main.GLB_Settings.ReadIniFile_MainWindowSize()
        ' The saved geometry is copied into locals right after reading the window-size section,
        ' before the later ini reads run.
        Dim tmp_MainWindowState As Integer = Main.GLB_Settings.iMainWindowState
        Dim tmp_MainWindowLeft As Integer = Main.GLB_Settings.iMainWindowLeft
        Dim tmp_MainWindowTop As Integer = Main.GLB_Settings.iMainWindowTop
        Dim tmp_MainWindowHeight As Integer = Main.GLB_Settings.iMainWindowHeight
        Dim tmp_MainWindowWidth As Integer = Main.GLB_Settings.iMainWindowWidth
        dColumnWidthRatio = Main.GLB_Settings.dMainSplitRatio

        ' The form is hidden while position, size and splitter are applied. The window state
        ' itself is set only after visibility has been decided.
        Hide()
        Me.Left = tmp_MainWindowLeft
        Me.Top = tmp_MainWindowTop
        Me.Height = tmp_MainWindowHeight
        Me.Width = tmp_MainWindowWidth
        ' The splitter is placed proportionally to the container width. For example, a width of
        ' 1000 with a ratio of 0.35 gives CInt(350.0) = 350 pixels.
        SplitContainer_Main.SplitterDistance = CInt(SplitContainer_Main.Width * dColumnWidthRatio)
        SetVendorLayout()

        Main.GLB_Settings.ReadIniFile()
        Main.CheckTempPath()
        Main.GLB_Settings.ReadIniFile_Import()
        InitMinetia()

        CheckDefaultPat()

        ' This creates the tmp_file folder beside the executable. sTempPath is replaced by the
        ' configured temp path a few steps later, so only this first folder is created here.
        If Not Directory.Exists(sTempPath) Then Directory.CreateDirectory(sTempPath)

        ' With a default patient configured, the window is shown only when bDevice is 0. Otherwise
        ' it stays hidden unless the command line needs it.
        If GLB_DefaultPat.Enabled Then
            If GLB_DefaultPat.bDevice = 0 Then Visible = True
        Else
            If CommandLineNeedsWindow() Then
                Visible = True
            Else
                ' Reached only when the first argument is :RESTORE or :DOBACKUP. iWriteIniMode is
                ' set to 1 for these hidden runs.
                Main.GLB_Settings.iWriteIniMode = 1
            End If
        End If
        ' DoEvents processes the pending show and layout messages before the window state changes.
        Application.DoEvents()
        ' Mono hangs showing a form inside Load whose state was set to Maximized while hidden, so
        ' the saved state is applied once the visibility is decided.
        Me.WindowState = CType(tmp_MainWindowState, FormWindowState)

        sTempPath = Main.GLB_Settings.sTempPath
        ' Because And is not short-circuiting, CheckDCMTK runs even when boolDCMTKenabled is
        ' False. The button appears only when both are True.
        If Main.GLB_Settings.boolDCMTKenabled And Main.GLB_Settings.CheckDCMTK() Then Button_CheckMWL.Visible = True

        Application.DoEvents()

        ' On Windows 9x the whole watcher and auto-import setup is skipped, leaving these
        ' components as the designer configured them.
        If Environment.OSVersion.Platform <> PlatformID.Win32Windows Then
            ' The path is assigned only for an existing folder. A missing folder switches HL7 off
            ' in the settings, so the watcher is then not enabled.
            If Directory.Exists(Main.GLB_Settings.sHL7inputPath) Then FileSystemWatcher_HL7.Path = Main.GLB_Settings.sHL7inputPath
            FileSystemWatcher_HL7.Filter = "*.*"
            If Not Directory.Exists(Main.GLB_Settings.sHL7inputPath) Then Main.GLB_Settings.boolHL7enabled = False
            If Main.GLB_Settings.boolHL7enabled Then
                FileSystemWatcher_HL7.EnableRaisingEvents = True
            Else
                FileSystemWatcher_HL7.EnableRaisingEvents = False
            End If

            ' GDT uses the same pattern as HL7, but its filter comes from the settings rather than
            ' matching every file.
            If Directory.Exists(Main.GLB_Settings.sGDTinputPath) Then FileSystemWatcher_GDT.Path = Main.GLB_Settings.sGDTinputPath
            If Not Directory.Exists(Main.GLB_Settings.sGDTinputPath) Then Main.GLB_Settings.boolGDTenabled = False
            FileSystemWatcher_GDT.Filter = Main.GLB_Settings.sGDTinputFilter
            If Main.GLB_Settings.boolGDTenabled Then FileSystemWatcher_GDT.EnableRaisingEvents = True Else FileSystemWatcher_GDT.EnableRaisingEvents = False
            Timer_CorvisAutoImport.Enabled = False
            ' The auto-import timer is first forced off. It runs only when its folder exists and
            ' the option is on, ticking every 8000 ms (8 seconds).
            If Directory.Exists(Main.GLB_Settings.sCorvisAutoImportPath) AndAlso Main.GLB_Settings.boolCorvisAutoImportEnable Then
                Timer_CorvisAutoImport.Interval = 8000
                Timer_CorvisAutoImport.Enabled = True
            End If

        End If

        ' When reinitialisation is requested, the FirstStart dialog runs and the list.pat
        ' comparison is skipped entirely.
        If Main.GLB_Settings.boolStartup_ReinitDatabase Then
            FirstStart.ShowDialog()
        Else
            ' Check database version and delete in case of change
            If (Main.GLB_Settings.boolCheckStartOldGO) Then
                ' A list.pat found in the data folder is moved to list.pat.last beside the
                ' executable: it is copied with overwrite, then deleted.
                If File.Exists(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\list.pat") Then
                    If File.Exists(sExePath & "\list.pat.last") Then
                        Dim fSystemInfoLast As New System.IO.FileInfo(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\list.pat")
                        Dim fSystemInfo As New System.IO.FileInfo(sExePath & "\list.pat.last")
                        ' fSystemInfoLast reads the data-folder file and fSystemInfo reads the
                        ' saved copy. Both lengths are taken before File.Copy overwrites that
                        ' copy.
                        Dim iLenghtNew As Integer = CInt(fSystemInfoLast.Length)
                        Dim iLenghtOld As Integer = CInt(fSystemInfo.Length)

                        File.Copy(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\list.pat", sExePath & "\list.pat.last", True)
                        File.Delete(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\list.pat")

                        ' Only the byte length is compared. For example, 4096 against 4352 bytes
                        ' prompts the user, and choosing OK reinitialises through FirstStart.
                        ' Equal lengths pass silently.
                        If iLenghtNew <> iLenghtOld Then
                            If MessageBox.Show(Language.T(2953, "Database has been changed with an old version of the patient data management. It will now be reinitialized."), Language.T(2955, "Database possibly changed"), MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK Then
                                FirstStart.ShowDialog()
                            End If
                        End If
                    Else
                        ' When no earlier copy exists, the file is moved without any prompt, so it
                        ' becomes the reference for the next start.
                        File.Copy(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\list.pat", sExePath & "\list.pat.last", True)
                        File.Delete(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\list.pat")
                    End If
                End If
            End If
        End If
        ' This runs after any reinitialisation but before the data folder is created. If the
        ' folder is still missing at this point, the watcher stays off for this run.
        EnableFileSystemWatcherDB()

        ' If creating the folder fails, the error is reported through ExceptionMessage and
        ' start-up continues.
        If Not Directory.Exists(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath) Then
            Try
                Directory.CreateDirectory(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath)
            Catch ex As Exception
                ExceptionMessage(ex, "Create Directory failed>" & Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "<", True)
            End Try
        End If

        If Not Directory.Exists(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath) Then
            Try
                Directory.CreateDirectory(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath)
                ' Convert2ShortPathName is called only when the bitmap folder had to be created,
                ' and only if creating it succeeded.
                Main.GLB_Settings.Convert2ShortPathName(Main.GLB_Settings.bool16bitCompatibility)
            Catch ex As Exception
                ExceptionMessage(ex, "Create Directory failed>" & Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath & "<", True)
            End Try
        End If


        'Startverzeichnis ermitteln
        GLB_sGoDir = System.Windows.Forms.Application.StartupPath

        ' The empty.mdb template is copied without overwrite, because the target is known to be
        ' missing. The FirstStart dialog then runs for the new database.
        If Not (File.Exists(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sDataBaseFile)) Then
            Try
                File.Copy(sExePath & "\empty.mdb", Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sDataBaseFile)
                Dim FS_Form As New FirstStart
                FS_Form.ShowDialog()
            Catch ex As Exception
                ExceptionMessage(ex, "FirstStart failed.", False)
            End Try
        End If

        setNewPatientVisible(True)
        RefreshTexte()


        ' This is the single-instance check. GetProcessesByName returns every process with this
        ' executable's name, and the current process is excluded by Id.
        Dim allGoFirstStartCases As Process() = Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName)
        Dim objProcess As Process = Process.GetCurrentProcess()
        boolAlreadyOpen = False
        ' Passing :IGNORE_GO_OPEN as the first argument bypasses the check.
        If GLB_CommandLine.sArg(1) <> ":IGNORE_GO_OPEN" Then
            For Each objProcess In allGoFirstStartCases
                If objProcess.Id <> Process.GetCurrentProcess().Id Then
                    If objProcess.ProcessName = Process.GetCurrentProcess().ProcessName Then
                        ' A message is shown for each other matching process found, and any match
                        ' leads to termination below.
                        MessageBox.Show(Language.T(1000, "Patient Data Management") & " " & Language.T(1001, "is already opened"), Language.T(1614, "A T T E N T I O N  !"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        boolAlreadyOpen = True
                    End If
                End If
            Next
        End If

        ' The :SCAN_DEVICES mode marks installed devices as enabled, saves the settings and then
        ' exits without showing the list.
        If GLB_CommandLine.sArg(1) = ":SCAN_DEVICES" Then
            For i As Integer = 1 To Devices.iDevicesCount
                Dim programfile As String
                programfile = Main.GLB_Settings.Devices.aDevices(i).sProgramFile
                ' A device is considered only when both its program file and its data folder
                ' exist.
                If File.Exists(programfile) Then
                    If Directory.Exists(Main.GLB_Settings.Devices.aDevices(i).sDataPath) Then
                        Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(programfile)
                        Dim version As Long
                        ' The file version is packed into one number. For example, 2.5.12 gives 2
                        ' * 1000000 + 5 * 1000 + 12 = 2005012. A file without version information
                        ' gives 0.
                        version = myFileVersionInfo.FileMajorPart * 1000000
                        version += myFileVersionInfo.FileMinorPart * 1000
                        version += myFileVersionInfo.FileBuildPart
                        Dim boolOK As Boolean = False
                        ' filter existing software devices
                        Select Case Main.GLB_Settings.Devices.aDevices(i).iNumber
                            Case 10
                                If version = 0 Then
                                    boolOK = True
                                End If
                            Case 16
                                If version = 0 Then
                                    boolOK = True
                                End If
                            Case 17
                                If version = 0 Then
                                    boolOK = True
                                End If
                            Case 19
                                If version = 0 Then
                                    boolOK = True
                                End If
                            Case 20
                                If version = 0 Then
                                    boolOK = True
                                End If
                            Case 29
                                If version > 0 Then
                                    boolOK = True
                                End If
                            Case 30
                                If version > 0 Then
                                    boolOK = True
                                End If
                            Case 31
                                If version > 0 Then
                                    boolOK = True
                                End If
                            Case 32
                                If version > 0 Then
                                    boolOK = True
                                End If
                            Case 33
                                If version > 0 Then
                                    boolOK = True
                                End If
                            Case Else
                                boolOK = True
                        End Select
                        ' The scan only switches devices on. Devices already enabled stay enabled
                        ' even if they fail the checks.
                        If boolOK Then
                            Main.GLB_Settings.Devices.aDevices(i).bEnabled = True
                        End If
                    End If
                End If
            Next

            Main.GLB_Settings.WriteIniFile()
            ' The settings are saved before boolAlreadyOpen is forced, so the scan mode always
            ' terminates through the block below.
            boolAlreadyOpen = True
        End If

        'Terminate program if only one instance allowed
        If boolAlreadyOpen Then
            ' The End statement stops the process immediately, so none of the remaining start-up
            ' code runs.
            Close()
            Application.Exit()
            End
        End If

        btn_Import.Visible = True
        btn_Export.Visible = True
        btn_DeletePatient.Visible = True
        btn_DeleteExamination.Visible = True
        Application.DoEvents()

        ' CheckFirstStart is called only for a start with no command-line arguments.
        If GLB_CommandLine.iArgCount = 0 Then
            CheckFirstStart()
        End If

        If Main.GLB_Settings.boolMasterMode Then
            TempPat.SyncDatabaseMaster()
        End If

        Dim fileDatabase As System.IO.FileInfo = New System.IO.FileInfo(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sDataBaseFile)
        Dim boolMDB As Boolean = Main.GLB_Settings.isMDBVariant(Main.GLB_Settings.iUsedDatabaseIndex)
        ' Server-style (non-MDB) databases skip the file-existence check. An MDB variant whose
        ' file is missing leaves boolTest1 False, which triggers the error message below.
        If fileDatabase.Exists Or Not boolMDB Then
            sConString = Main.GLB_Settings.getConnectionString(Main.GLB_Settings.iUsedDatabaseIndex)

            GLB_objConn = New System.Data.OleDb.OleDbConnection(sConString)
            GLB_objCmd = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM tblPatient ORDER BY FirstName ASC", GLB_objConn)

            GLB_objCmd.Fill(GLB_objDS, "tblPatient")
            ' The command builder derives insert, update and delete commands from the adapter's
            ' SELECT on tblPatient.
            GLB_objBuilder = New System.Data.OleDb.OleDbCommandBuilder(GLB_objCmd)

            DataGridView_Patients.DataSource = GLB_objDS
            DataGridView_Patients.DataMember = "tblPatient"
            boolTest1 = True

            GLB_boolDatabaseBindingOK = True
            ' The initial unfiltered fill is replaced by a reload using the saved filter index. No
            ' patient is passed, so it keeps whatever single row is selected.
            RefreshPatientList(Main.GLB_Settings.iPatientFilterIndex, -1)
        End If

        Dim ExamDateCol As DataColumn
        Dim DeviceCol As DataColumn
        Dim EyeCol As DataColumn
        Dim IndexCol As DataColumn
        Dim ExamTimeCol As DataColumn
        Dim ExamTypCol As DataColumn
        Dim InfoTxtCol As DataColumn
        Dim ResultCol As DataColumn
        Dim CorrectionCol As DataColumn
        Dim DeviceIDCol As DataColumn

        ' The column order defines positions 0 to 9. The visibility loop below addresses 0 to 8 by
        ' position, and DeviceID at position 9 is hidden by name.
        IndexCol = New DataColumn
        IndexCol.DataType = System.Type.GetType("System.Int32")
        IndexCol.ColumnName = "Index"

        ExamDateCol = New DataColumn
        ExamDateCol.DataType = System.Type.GetType("System.DateTime")
        ExamDateCol.ColumnName = "ExamDate"

        ExamTimeCol = New DataColumn
        ExamTimeCol.DataType = System.Type.GetType("System.DateTime")
        ExamTimeCol.ColumnName = "ExamTime"

        DeviceCol = New DataColumn
        DeviceCol.DataType = System.Type.GetType("System.String")
        DeviceCol.ColumnName = "Device"

        EyeCol = New DataColumn
        EyeCol.DataType = System.Type.GetType("System.String")
        EyeCol.ColumnName = "Eye"

        ExamTypCol = New DataColumn
        ExamTypCol.DataType = System.Type.GetType("System.String")
        ExamTypCol.ColumnName = "ExamTyp"

        InfoTxtCol = New DataColumn
        InfoTxtCol.DataType = System.Type.GetType("System.String")
        InfoTxtCol.ColumnName = "InfoTxt"

        ResultCol = New DataColumn
        ResultCol.DataType = System.Type.GetType("System.String")
        ResultCol.ColumnName = "Result"

        CorrectionCol = New DataColumn
        CorrectionCol.DataType = System.Type.GetType("System.String")
        CorrectionCol.ColumnName = "Correction"

        DeviceIDCol = New DataColumn
        DeviceIDCol.DataType = System.Type.GetType("System.Int32")
        DeviceIDCol.ColumnName = "DeviceID"

        objExaminations.Columns.Add(IndexCol)

        objExaminations.Columns.Add(ExamDateCol)
        objExaminations.Columns.Add(ExamTimeCol)
        objExaminations.Columns.Add(DeviceCol)
        objExaminations.Columns.Add(EyeCol)
        objExaminations.Columns.Add(ExamTypCol)
        objExaminations.Columns.Add(InfoTxtCol)
        objExaminations.Columns.Add(ResultCol)
        objExaminations.Columns.Add(CorrectionCol)
        objExaminations.Columns.Add(DeviceIDCol)
        DataGridView_ExaminationList.DataSource = objExaminations

        Try
            ' Any value other than "Ascending" sorts descending. An unknown column name makes
            ' Columns return Nothing, so Sort throws and the error is reported.
            If Main.GLB_Settings.sExamSortOrder = "Ascending" Then
                DataGridView_ExaminationList.Sort(DataGridView_ExaminationList.Columns(Main.GLB_Settings.sExamSortColumn), System.ComponentModel.ListSortDirection.Ascending)
            Else : DataGridView_ExaminationList.Sort(DataGridView_ExaminationList.Columns(Main.GLB_Settings.sExamSortColumn), System.ComponentModel.ListSortDirection.Descending)
            End If
        Catch ex As Exception
            ExceptionMessage(ex, "DB: Examorder failed.", True)
        End Try

        RefreshTexte()

        AssignDeviceButtons()


        ' The leading empty entry makes combo index k match device index k. For example, the first
        ' device, aDevices(1), sits at index 1.
        ComboBox_Device.Items.Add("")
        For i As Integer = 1 To Devices.iDevicesCount
            ComboBox_Device.Items.Add(Main.GLB_Settings.Devices.aDevices(i).sName)
        Next

        If boolTest1 = True Then
            GLB_boolDatabaseBindingOK = True
            GLB_boolExaminationColumnsCreated = True
            DataGridView_Patients.Columns("InternalID").Visible = False
            DataGridView_Patients.Columns("FileName").Visible = False
            ' Patient grid columns 1 to 10 take their visibility from myPatientViewItems by the
            ' same index. The two columns hidden by name just above are set first.
            For i As Integer = 1 To 10
                DataGridView_Patients.Columns(i).Visible = Main.GLB_Settings.myPatientViewItems(i).boolVisible
            Next
            Try
                If Main.GLB_Settings.sPatientSortOrder = "Ascending" Then
                    DataGridView_Patients.Sort(DataGridView_Patients.Columns(Main.GLB_Settings.sPatientSortColumn), System.ComponentModel.ListSortDirection.Ascending)
                Else : DataGridView_Patients.Sort(DataGridView_Patients.Columns(Main.GLB_Settings.sPatientSortColumn), System.ComponentModel.ListSortDirection.Descending)
                End If

            Catch ex As Exception
                ExceptionMessage(ex, "DB: PatientOrder failed.", True)
            End Try
        End If

        For i As Integer = 0 To 8
            DataGridView_ExaminationList.Columns(i).Visible = Main.GLB_Settings.myExaminationViewItems(i).boolVisible
        Next
        DataGridView_ExaminationList.Columns("DeviceID").Visible = False
        fr_Functions.Visible = True
        ' Calling the resize handler lays out the controls now that their visibility has been set.
        PatientDataManagement_Resize(sender, e)

        If Not boolTest1 Then MessageBox.Show(Language.T(4025, "Database does not exist."), Devices.OEM_VENDORNAME & "  -  " & Language.T(1000, "Patient Data Management"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        EnableElements()
        boolBackupActive = False
        If GLB_CommandLine.sArg(1) = ":DOBACKUP" Then
            Dim FS_Form As New Backup
            ' The array's upper bound is Rows.Count - 1, so an empty grid gives an empty array.
            ' Each element holds the FileName cell of one grid row, in order.
            Dim sPatientfiles(DataGridView_Patients.Rows.Count - 1) As String
            For i As Integer = 1 To DataGridView_Patients.Rows.Count
                sPatientfiles(i - 1) = CStr(DataGridView_Patients.Rows(i - 1).Cells("FileName").Value)
            Next
            ' The file list is assigned on the Backup class itself, while the folder and auto mode
            ' are set on this instance before the dialog runs.
            Backup.sPatientfiles = sPatientfiles
            FS_Form.sBackupFolder = Main.GLB_Settings.sBackupPath
            FS_Form.boolAutoBackup = True
            FS_Form.ShowDialog()
            boolBackupActive = True
        End If

        'Auto import from default directory
        If ManageDefaultPat() Then
            ' Application.Exit does not leave this method. The steps after the If block, such as
            ' clearing the start-up flag and evaluating the watcher folders, still run.
            WindowState = FormWindowState.Minimized
            Application.DoEvents()
            Application.Exit()
        Else

            ' A command-line action that returns True is treated like an active backup. The list
            ' stays hidden and the application exits below.
            boolBackupActive = boolBackupActive Or ManageCommandLine()

            If boolBackupActive = False Then
                DataGridView_Patients.Visible = True
                lbl_Patientlist.Visible = True
                Label_Examinations.Visible = True
                fr_Patient.Visible = True
                DataGridView_ExaminationList.Visible = True
                If GLB_boolFirststart Then
                    AutoResizePatients()
                    AutoResizeExaminations()
                End If
                DataGridView_Patients.Focus()

                ' The selection and patient panel are kept after a default-patient restore with
                ' bDevice 0 or after an import recorded in sLastImportedFile. Every other case
                ' clears them.
                If (GLB_DefaultPat.Enabled And (GLB_DefaultPat.bDevice = 0)) Or (Import.sLastImportedFile <> "") Then
                    'Do not clear, when restoring or auto importing
                Else
                    DataGridView_Patients.ClearSelection()
                    ClearPatient()
                    UpdateExaminationView(False)
                End If

                Timer_UpdatePatientList.Enabled = True
            End If

        End If

        ' boolStartUpCondition is cleared only here, once all start-up branches have run.
        boolStartUpCondition = False
        If boolBackupActive Then Application.Exit()
        ' A watcher raises events only for changes made after it is enabled. Files already waiting
        ' in the HL7 or GDT folder are therefore processed explicitly here.
        If FileSystemWatcher_HL7.EnableRaisingEvents Then HL7_EvalPath()
        If FileSystemWatcher_GDT.EnableRaisingEvents Then GDT_EvalPath()
        Timer_UpdateExaminationViewFast.Enabled = True
    End Sub

    ''' <summary>
    ''' The mode selects the patients shown: 1 means examined since today's midnight, 2 since seven
    ''' days before that, 3 since one month before that. Any other value lists all patients.
    ''' </summary>
    Public Sub RefreshPatientList(mode As Integer, Optional iSelectedInternalID As Integer = -1)
        ' When no patient is passed, the single selected row is kept. With no selection or several
        ' selected rows, nothing is reselected afterwards.
        If iSelectedInternalID = -1 Then
            If DataGridView_Patients.SelectedRows.Count = 1 Then
                iSelectedInternalID = CInt(DataGridView_Patients.SelectedRows(0).Cells("InternalID").Value)
            End If
        End If

        Dim sCriteria As String = ""
        Dim sSortOrder As String = "DESC"
        Dim boolMDB As Boolean
        Dim ExamDate As DateTime

        If Main.GLB_Settings.sExamSortOrder = "Ascending" Then sSortOrder = "ASC"

        ' The direction follows the grid's current sort if the user has sorted a column. Otherwise
        ' it comes from the saved patient sort order. This overrides the examination-order value
        ' set just above.
        If DataGridView_Patients.SortedColumn Is Nothing Then
            If Main.GLB_Settings.sPatientSortOrder = "Ascending" Then
                sSortOrder = "ASC"
            Else
                sSortOrder = "DESC"
            End If
        Else
            If DataGridView_Patients.SortOrder = SortOrder.Ascending Then
                sSortOrder = "ASC"
            Else
                sSortOrder = "DESC"
            End If
        End If
        ' Hours, minutes and seconds are subtracted to reach midnight. For example, 14:37:22
        ' becomes 14:37:00, then 14:00:00, then 00:00:00 on the same day.
        ExamDate = DateTime.Now
        ExamDate = ExamDate.AddSeconds(-ExamDate.Second)
        ExamDate = ExamDate.AddMinutes(-ExamDate.Minute)
        ExamDate = ExamDate.AddHours(-ExamDate.Hour)
        sCriteria = " ORDER BY FirstName " & sSortOrder
        boolMDB = Main.GLB_Settings.isMDBVariant(Main.GLB_Settings.iUsedDatabaseIndex)
        Select Case mode
            Case 1
                ExamDate = ExamDate.AddDays(0)
                ' Patients are filtered through a subquery over tblExamination. The date literal
                ' is formatted by DBSQL.Date2SQL according to whether the database is an MDB
                ' variant.
                sCriteria = " WHERE tblPatient.InternalID IN (SELECT DISTINCT InternalID FROM tblExamination WHERE DateOfExam >= " & DBSQL.Date2SQL(ExamDate, boolMDB) & ") ORDER BY FirstName " & sSortOrder
            Case 2
                ExamDate = ExamDate.AddDays(-7)
                sCriteria = " WHERE tblPatient.InternalID IN (SELECT DISTINCT InternalID FROM tblExamination WHERE DateOfExam >= " & DBSQL.Date2SQL(ExamDate, boolMDB) & ") ORDER BY FirstName " & sSortOrder
            Case 3
                ExamDate = ExamDate.AddMonths(-1)
                sCriteria = " WHERE tblPatient.InternalID IN (SELECT DISTINCT InternalID FROM tblExamination WHERE DateOfExam >= " & DBSQL.Date2SQL(ExamDate, boolMDB) & ") ORDER BY FirstName " & sSortOrder
        End Select


        ' GLB_objConn must already exist. Load calls this method only after creating the
        ' connection in its binding block.
        GLB_objConn.Close()

        Dim sConString As String = Main.GLB_Settings.getConnectionString(Main.GLB_Settings.iUsedDatabaseIndex)

        GLB_objConn = New System.Data.OleDb.OleDbConnection(sConString)
        GLB_objCmd = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM tblPatient" & sCriteria, GLB_objConn)

        ' The shared dataset is cleared and refilled in place, so the grid rebinds to the same
        ' GLB_objDS object.
        GLB_objDS.Clear()
        GLB_objCmd.Fill(GLB_objDS, "tblPatient")

        If iSelectedInternalID <> -1 Then
            DataGridView_Patients.ClearSelection()
        End If
        DataGridView_Patients.DataSource = GLB_objDS
        DataGridView_Patients.DataMember = "tblPatient"

        ' The filter radio buttons are set to mirror the mode. An unknown mode leaves them
        ' unchanged.
        Select Case mode
            Case 0
                RadioButton_ExamFilterAll.Checked = True
            Case 1
                RadioButton_ExamFilterDay.Checked = True
            Case 2
                RadioButton_ExamFilterWeek.Checked = True
            Case 3
                RadioButton_ExamFilterMonth.Checked = True
        End Select
        ' Update repaints the grid before SelectPatientWithInternalID searches the freshly bound
        ' rows for the remembered InternalID.
        If iSelectedInternalID <> -1 Then
            DataGridView_Patients.Update()
            SelectPatientWithInternalID(iSelectedInternalID)
        End If
    End Sub
    ''' <summary>
    ''' The database folder is watched only in master mode, when the folder exists, and not on
    ''' Windows 9x.
    ''' </summary>
    Private Sub EnableFileSystemWatcherDB()
        ' When any condition fails, the watcher is left as it was rather than being switched off.
        If Main.GLB_Settings.boolMasterMode Then
            If Directory.Exists(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath) Then
                If Environment.OSVersion.Platform <> PlatformID.Win32Windows Then
                    FileSystemWatcher_DatabaseChanged.Path = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath
                    ' The 8.3-style wildcard pattern limits events to files whose names fit that
                    ' shape.
                    FileSystemWatcher_DatabaseChanged.Filter = "????????.???"
                    FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False when the first argument is :RESTORE or :DOBACKUP, so Load keeps the window
    ''' hidden for them. Every other case, including no arguments, returns True.
    ''' </summary>
    Private Function CommandLineNeedsWindow() As Boolean
        CommandLineNeedsWindow = True
        If GLB_CommandLine.sArg(1) = ":RESTORE" Then
            CommandLineNeedsWindow = False
        End If
        If GLB_CommandLine.sArg(1) = ":DOBACKUP" Then
            CommandLineNeedsWindow = False
        End If
    End Function
    Private Sub AssignDeviceButtons()
        Dim iButtonCount As Integer
        Dim i2 As Integer

        iButtonCount = 0

        For i As Integer = 1 To 9
            ' Ranking slots with 0 are skipped, so the buttons fill without gaps. For example, a
            ' ranking of 3, 0, 7 puts device 3 on button 1 and device 7 on button 2.
            i2 = Main.GLB_Settings.aDeviceRanking(i)
            If (i2 <> 0) Then
                iButtonCount = iButtonCount + 1

                Select Case iButtonCount
                    Case 1
                        btn_Device1.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device1.Visible = True
                        ' iButton2Device maps each button number to the device index shown on it.
                        iButton2Device(1) = i2
                    Case 2
                        btn_Device2.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device2.Visible = True
                        iButton2Device(2) = i2
                    Case 3
                        btn_Device3.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device3.Visible = True
                        iButton2Device(3) = i2
                    Case 4
                        btn_Device4.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device4.Visible = True
                        iButton2Device(4) = i2
                    Case 5
                        btn_Device5.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device5.Visible = True
                        iButton2Device(5) = i2
                    Case 6
                        btn_Device6.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device6.Visible = True
                        iButton2Device(6) = i2
                    Case 7
                        btn_Device7.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device7.Visible = True
                        iButton2Device(7) = i2
                    Case 8
                        btn_Device8.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device8.Visible = True
                        iButton2Device(8) = i2
                    Case 9
                        btn_Device9.Text = Main.GLB_Settings.Devices.aDevices(i2).sName
                        btn_Device9.Visible = True
                        iButton2Device(9) = i2
                End Select
            End If
        Next

        ' Buttons after the last filled one are hidden. With at most nine ranking slots,
        ' iButtonCount never exceeds 9.
        If iButtonCount < 9 Then
            For i As Integer = iButtonCount + 1 To 9
                Select Case i
                    Case 1
                        btn_Device1.Visible = False
                    Case 2
                        btn_Device2.Visible = False
                    Case 3
                        btn_Device3.Visible = False
                    Case 4
                        btn_Device4.Visible = False
                    Case 5
                        btn_Device5.Visible = False
                    Case 6
                        btn_Device6.Visible = False
                    Case 7
                        btn_Device7.Visible = False
                    Case 8
                        btn_Device8.Visible = False
                    Case 9
                        btn_Device9.Visible = False
                End Select
            Next
        End If

    End Sub
    Private Function ManageDefaultPat_test() As Boolean
        ManageDefaultPat_test = False
        If GLB_DefaultPat.Enabled Then

        End If
    End Function
End Class
