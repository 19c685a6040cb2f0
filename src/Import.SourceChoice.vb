' Lets the user pick an import source (a folder, one or more U12/ZIP/CSV files, or the control
' unit), lists the patients found there in a grid, and then writes the selected patients into the
' patient folder and the patient database. The source radio buttons set bRadioButtonStatus, adjust
' the visible controls and fetch the data into a path. ShowPathContent reads that path through
' ImportPatientPath into aPatientList and iPatientCount, and mirrors the named entries into
' objPatients with their 1-based array index in the Index column. OK_Button_Click_neu maps each
' selected grid row back through that Index. It uses SQLCheckPatient to choose between merging
' into an existing patient file and creating a new one, saves tblPatient, and then rebuilds
' tblExamination for every file it merged. Archive and unit sources are unpacked into
' PatientDataManagement.sTempPath, which later steps read again.
Imports System.Data.OleDb

Partial Public Class Import
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Behaviour depends on the checked source. For Folder, a folder dialog starts at the
    ''' import/export path and, on OK, the chosen folder is listed. For U12, files are chosen or
    ''' taken from sAutoImportU12file, decompressed into the temp path and listed there.
    ''' </summary>
    Private Sub Button_PathSelect_Click(sender As System.Object, e As EventArgs) Handles Button_PathSelect.Click
        Dim iU12fileCount As Integer = 0
        If RadioButton_Folder.Checked Then
            FolderBrowserDialog.SelectedPath = GLB_Settings.sImportExportPath
            Dim FBD_result As System.Windows.Forms.DialogResult = FolderBrowserDialog.ShowDialog
            Dim tempSelectedPath As String = FolderBrowserDialog.SelectedPath
            ' Pending messages are processed before the dialog result is used, so the form can
            ' repaint before the folder is read.
            Application.DoEvents()
            If FBD_result = DialogResult.OK Then
                TextBox_Path.Text = tempSelectedPath
                ShowPathContent(tempSelectedPath)
            End If
        End If
        If RadioButton_U12.Checked Then


            ' Holding Ctrl while clicking hands over to Import_U12fromFolder and returns, so no
            ' file dialog is shown.
            If sender.ModifierKeys = Keys.Control Then
                Import_U12fromFolder()
                Exit Sub
            End If

            Dim sU12fileNames() As String
            Dim sTemp As String
            Dim OFD_result As DialogResult
            ' sAutoImportU12file is used once. When it is set, that single file is treated as if
            ' chosen in the dialog. It is then cleared so the next click shows the dialog again,
            ' and the source choice is hidden.
            If sAutoImportU12file = "" Then
                OpenFileDialog.Filter = "U12-" + Language.T(2315, "files") + " (*.u12)|*.u12|ZIP-" + Language.T(2315, "files") + " (*.zip)|*.zip|CSV-" + Language.T(2315, "files") + " (*.csv)|*.csv"
                OpenFileDialog.FileName = ""
                OpenFileDialog.InitialDirectory = GLB_Settings.sImportExportPath
                ' With multi-select on, the dialog can return several names, and that selects the
                ' batch branch below.
                OpenFileDialog.Multiselect = True
                OFD_result = OpenFileDialog.ShowDialog
                sU12fileNames = OpenFileDialog.FileNames
            Else
                ReDim sU12fileNames(0)
                sU12fileNames(0) = sAutoImportU12file
                OFD_result = DialogResult.OK
                sAutoImportU12file = ""
                GroupBox_Source.Visible = False
            End If
            Application.DoEvents()
            If OFD_result = DialogResult.OK Then
                ' With several files the user is asked once. Yes imports every file completely. No
                ' imports nothing but still closes the form with OK. Cancel returns and leaves the
                ' form open.
                If sU12fileNames.Length > 1 Then
                    ' Mehrere U12-Files wurden zum Import gewählt:
                    Select Case MessageBox.Show(Language.T(3918, "Do you want") + " " + CStr(sU12fileNames.Length) + " " + Language.T(3919, "files to be imported completely?"), Language.T(3309, "Import"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                        Case DialogResult.Yes
                            Dim iCount As Integer
                            For Each sTemp In sU12fileNames
                                TextBox_Path.Text = TextBox_Path.Text + sTemp
                                ' The same temp folder serves every file, so each file is listed
                                ' and imported by DoImport before the next DecompressU12 call uses
                                ' that folder.
                                If DecompressU12(PatientDataManagement.sTempPath, sTemp, iCount, True) Then
                                    ShowPathContent(PatientDataManagement.sTempPath)
                                    DoImport()
                                End If
                            Next
                        Case DialogResult.Cancel
                            Exit Sub
                    End Select
                    Me.Cursor = Cursors.Arrow
                    DialogResult = DialogResult.OK
                    Close()
                Else
                    ' One file was chosen, so the loop makes a single pass with iU12fileCount
                    ' equal to 1. The file is only decompressed and listed here; importing waits
                    ' for the OK button.
                    TextBox_Path.Text = ""
                    iU12fileCount = 0
                    Dim bAllCompressOK As Boolean = True
                    Dim iCount As Integer
                    For Each sTemp In sU12fileNames
                        iU12fileCount = iU12fileCount + 1
                        TextBox_Path.Text = TextBox_Path.Text + sTemp
                        If iU12fileCount = 1 Then
                            If Not DecompressU12(PatientDataManagement.sTempPath, sTemp, iCount, True) Then
                                bAllCompressOK = False
                            Else
                                ' A count above one tells the user that only the first U12 file
                                ' inside the ZIP is used.
                                If (iCount > 1) Then
                                    System.Windows.Forms.MessageBox.Show(Language.T(3927, "The ZIP-File contains more than one U12-File. Only the first one will be imported."), Language.T(3914, "Decompress ZIP-file"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                                End If
                            End If
                        Else
                            bAllCompressOK = DecompressU12(PatientDataManagement.sTempPath, sTemp, iCount, False)
                        End If
                    Next
                    ' The temp folder is listed only when decompression reported success;
                    ' otherwise the grid is left as it was.
                    If bAllCompressOK Then
                        ShowPathContent(PatientDataManagement.sTempPath)
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Restores the source selection from bRadioButtonStatus: 1 is Folder, 2 is U12 and 3 is Unit.
    ''' Any other value changes nothing. Setting Checked in code does not raise the Click handlers
    ''' below, so their control setup is not repeated here.
    ''' </summary>
    Private Sub SetRadioButtons()
        Select Case bRadioButtonStatus
            Case 1
                RadioButton_Folder.Checked = True
            Case 2
                RadioButton_U12.Checked = True
            Case 3
                RadioButton_Unit.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' Folder source: the path controls are shown, the path is reset to the configured
    ''' import/export folder, the grid is cleared, status 1 is recorded, and that folder is listed
    ''' at once. Only this source shows CheckBox_RemoveSource.
    ''' </summary>
    Private Sub RadioButton_Folder_Click(sender As Object, e As EventArgs) Handles RadioButton_Folder.Click
        Label_Path.Text = Language.T(1751, "Folder:")
        Button_PathSelect.Enabled = True
        TextBox_Path.Text = GLB_Settings.sImportExportPath
        Label_Path.Visible = True
        Button_PathSelect.Visible = True
        TextBox_Path.Visible = True
        TextBox_HHU.Visible = False
        objPatients.Rows.Clear()
        bRadioButtonStatus = 1
        ShowPathContent(GLB_Settings.sImportExportPath)

        CheckBox_RemoveSource.Visible = True
    End Sub

    Private Sub RadioButton_U12_Click(sender As Object, e As EventArgs) Handles RadioButton_U12.Click
        Label_Path.Text = Language.T(2907, "File:")
        Button_PathSelect.Enabled = True
        TextBox_Path.Text = ""
        Label_Path.Visible = True
        Button_PathSelect.Visible = True
        TextBox_Path.Visible = True
        TextBox_HHU.Visible = False
        objPatients.Rows.Clear()
        bRadioButtonStatus = 2
        ' The file selection opens at once by reusing the path button handler with the same
        ' sender. Because U12 is now the checked source, that handler takes its U12 branch,
        ' including the Ctrl test.
        Button_PathSelect_Click(sender, e)

        CheckBox_RemoveSource.Visible = False
    End Sub

    Private Sub RadioButton_Unit_Click(sender As Object, e As EventArgs) Handles RadioButton_Unit.Click
        Dim sTemp As String
        ' A positive cUSBDeviceID chooses the USB route: the user is told to leave measure mode
        ' and the list is read by ReadPatientListUSB. Otherwise the unit must start the transfer
        ' itself, and ImportHandbedientteil receives it into the temp path.
        If cUSBDeviceID > 0 Then
            sTemp = Language.T(3920, "Start the datatransfer:") + vbCrLf + vbCrLf
            sTemp = sTemp + Language.T(3925, "On the control unit please cancel measure mode") + vbCrLf
            sTemp = sTemp + Language.T(3926, "and go back to patient-list.")
            TextBox_HHU.Text = sTemp
            Label_Path.Visible = False
            Button_PathSelect.Visible = False
            TextBox_Path.Visible = False
            TextBox_HHU.Visible = True

            ReadPatientListUSB()
        Else
            sTemp = Language.T(3920, "Start the datatransfer:") + vbCrLf + vbCrLf
            sTemp = sTemp + Language.T(3921, "On the control unit please activate in 'Other Function'") + vbCrLf
            sTemp = sTemp + Language.T(3922, "the point 'Transfer Pat.Data to PC' or 'Transfer All Data to PC'.")
            TextBox_HHU.Text = sTemp
            Label_Path.Visible = False
            Button_PathSelect.Visible = False
            TextBox_Path.Visible = False
            TextBox_HHU.Visible = True

            ' Source buttons and OK/Cancel stay disabled while ImportHandbedientteil runs, so the
            ' user cannot switch source or close the form mid-transfer. They are re-enabled
            ' afterwards.
            RadioButton_Folder.Enabled = False
            RadioButton_U12.Enabled = False
            RadioButton_Unit.Enabled = False
            OK_Button.Enabled = False
            Cancel_Button.Enabled = False

            TextBox_HHU.SelectionLength = 0
            ' Lets the instruction text paint before the blocking transfer call starts.
            Application.DoEvents()

            ImportHandbedientteil(PatientDataManagement.sTempPath)

            RadioButton_Folder.Enabled = True
            RadioButton_U12.Enabled = True
            RadioButton_Unit.Enabled = True
            OK_Button.Enabled = True
            Cancel_Button.Enabled = True
            TextBox_HHU.Visible = False
        End If

        CheckBox_RemoveSource.Visible = False
    End Sub

    ''' <summary>
    ''' Rebuilds the patient grid from sPath. ImportPatientPath fills aPatientList, indexed from 1,
    ''' and iPatientCount. A row is added only for entries with a last or a first name, and it
    ''' stores the array position in Index. For example, if entry 2 has both names empty, the rows
    ''' carry Index 1 and 3, so Index is not the row position.
    ''' </summary>
    Private Sub ShowPathContent(ByVal sPath As String)
        Dim i As Integer
        Dim tmp As Object
        Dim objNewRow As DataRow
        ' a short autorun-trick:
        tmp = New Object
        Dim e As System.EventArgs
        e = New System.EventArgs

        ' Datagrid löschen und löschen aller nachfolgenden Ansichten. 
        objPatients.Rows.Clear()
        Me.Cursor = Cursors.WaitCursor
        ImportPatientPath(sPath, aPatientList, iPatientCount)
        ' Import in die PatientDataGrid_data:
        ToolStripStatusLabel_Import.Text = Language.T(3911, "Generating Patient List")
        ' The progress bar counts array entries, including skipped ones, so it reaches
        ' iPatientCount after the loop; with zero patients the loop never runs.
        ToolStripProgressBar_Import.Maximum = iPatientCount
        Application.DoEvents()
        ' die Datagrid muss nur generiert werden, wenn der Pfad eingelesen wird.
        ' Ich brauch' also 2 Prozeduren:
        '    ShowPathContent 
        '    SortPatientData (nach oben oder unten scrollen)
        For i = 1 To iPatientCount
            If (aPatientList(i).LastName <> "") Or
                (aPatientList(i).FirstName <> "") Then
                objNewRow = objPatients.NewRow()
                objNewRow("Index") = i
                objNewRow("LastName") = aPatientList(i).LastName
                objNewRow("FirstName") = aPatientList(i).FirstName
                objNewRow("DateOfBirth") = aPatientList(i).DateOfBirth
                objNewRow("ExternalID") = aPatientList(i).Id
                objNewRow("FileName") = aPatientList(i).FileName
                objNewRow("Sex") = aPatientList(i).bSex
                objNewRow("Comment1") = aPatientList(i).sComment1
                objNewRow("Comment2") = aPatientList(i).sComment2
                objNewRow("Comment3") = aPatientList(i).sComment3
                objNewRow("Comment4") = aPatientList(i).sComment4
                objNewRow("Comment5") = aPatientList(i).sComment5
                objPatients.Rows.Add(objNewRow)
            End If
            ToolStripProgressBar_Import.Value = i
        Next
        ToolStripStatusLabel_Import.Text = ""
        ToolStripProgressBar_Import.Value = 0
        ' All rows are selected, so by default the OK handler, which reads SelectedRows, imports
        ' every listed patient.
        DataGridView_PatientList.SelectAll()
        Application.DoEvents()
        ' The selection handler is invoked directly with a new object and new EventArgs, so
        ' whatever it updates follows the fresh selection.
        DataGridView_PatientList_SelectionChanged(tmp, e)
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Looks up the patient in tblPatient and returns True when at least one row matches. sFileName
    ''' receives FileName only when exactly one row matches, otherwise "". Names match as prefixes
    ''' (value + "%"). The external ID matches as a substring, unless boolIgnoreID is set or the ID
    ''' is empty. The birth date must match exactly. For example, "Mei" matches "Meier" and
    ''' "Meinert": two rows give True with sFileName "".
    ''' </summary>
    Private Function SQLCheckPatient(ByVal sLastName As String, ByVal sFirstName As String, ByVal dDOB As Date, ByVal sExternalID As String, ByVal boolIgnoreID As Boolean, ByRef sFileName As String) As Boolean
        Dim bCheckOK As Boolean = True
        Dim mdbAdapter As OleDbDataAdapter

        Dim mdbConnection As OleDbConnection
        Dim mdbCommand As OleDbCommand
        ' View patients in patient drop-down list:
        Dim mdbDataSet As DataSet
        Dim sSQL As String
        Dim sDBConnectionString As String
        Dim sDummy As String
        Dim sWhere As String = ""
        Dim boolMySQL As Boolean
        mdbDataSet = New DataSet

        sDBConnectionString = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
        ' In this function the flag only decides how Date2SQL formats the date literal.
        boolMySQL = GLB_Settings.isMDBVariant(GLB_Settings.iUsedDatabaseIndex)


        mdbCommand = New OleDbCommand()
        sSQL = "SELECT * FROM tblPatient" + vbCrLf
        If sLastName <> "" Then
            If sWhere <> "" Then
                sWhere = sWhere + " AND"
            End If
            sWhere = sWhere + "(tblPatient.LastName LIKE ?)"
            ' OleDb parameters are positional, so each AddWithValue must follow the order in which
            ' its "?" appears in sWhere.
            mdbCommand.Parameters.AddWithValue("?", sLastName + "%")
        End If
        If sFirstName <> "" Then
            If sWhere <> "" Then
                sWhere = sWhere + " AND"
            End If
            sWhere = (sWhere + " (tblPatient.FirstName LIKE ?)")
            mdbCommand.Parameters.AddWithValue("?", sFirstName + "%")
        End If
        If Not boolIgnoreID Then
            If sExternalID <> "" Then
                If sWhere <> "" Then
                    sWhere = sWhere + " AND"
                End If
                sWhere = (sWhere + " (tblPatient.ExternalID LIKE ?)")
                mdbCommand.Parameters.AddWithValue("?", "%" + sExternalID + "%")
            End If
        End If
        sDummy = DBSQL.Date2SQL(dDOB, boolMySQL)
        If sWhere <> "" Then
            sWhere = sWhere + " AND"
        End If
        ' The date is inserted as literal text rather than as a parameter. Because this clause is
        ' always appended, the WHERE below is never empty.
        sWhere = (sWhere + " (tblPatient.DateOfBirth = " + sDummy + ")")

        If sWhere <> "" Then
            sSQL = sSQL + "WHERE (" + sWhere + ");"
        End If

        mdbConnection = New OleDbConnection(sDBConnectionString)
        mdbCommand.CommandText = sSQL
        mdbCommand.Connection = mdbConnection
        mdbAdapter = New OleDbDataAdapter(mdbCommand)

        mdbDataSet.Clear()
        ' Fill opens the closed connection itself and closes it again after reading.
        mdbAdapter.Fill(mdbDataSet, "tblPatient")
        sFileName = ""
        If mdbDataSet.Tables(0).Rows.Count = 1 Then
            sFileName = mdbDataSet.Tables(0).Rows(0)("FileName").ToString
        End If
        If mdbDataSet.Tables(0).Rows.Count = 0 Then bCheckOK = False
        Return bCheckOK
    End Function

    ''' <summary>
    ''' Imports the selected grid patients. The whole of tblPatient is loaded with a command
    ''' builder, so rows added in memory are inserted by the Update call further down. Each patient
    ''' is merged into an existing file or into a newly created one. Afterwards the exam rows of
    ''' every merged file are rewritten.
    ''' </summary>
    Private Sub OK_Button_Click_neu(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mdbConnection As OleDbConnection
        Dim mdbAdapter As OleDbDataAdapter
        Dim mdbCommandBuilder As OleDbCommandBuilder
        Dim objNewRow As DataRow
        Dim mdbDataSet As DataSet
        Dim mdbDataTable As DataTable
        Dim bNewName As Boolean
        Dim dDOB As Date
        Dim bSex As Byte
        Dim iCodePage As Integer
        Dim iFlags As Integer
        Dim i As Integer
        Dim k As Integer
        Dim idx As Integer
        Dim idx2 As Integer
        Dim iNewInternalID As Integer = -1
        Dim bMergeSelectedExams As Boolean
        Dim aExamList() As Integer
        ' Export:
        Dim sDBConnectionString As String
        Dim mdbExportSharedConnection As OleDbConnection
        ' Datasource values for Import form:
        Dim cmndCmd As OleDbCommand
        Dim sLastName As String
        Dim sFirstName As String
        Dim sExternalID As String
        Dim sComment1 As String
        Dim sComment2 As String
        Dim sComment3 As String
        Dim sComment4 As String
        Dim sComment5 As String

        Dim strTemp As String
        Dim strShadowFile As String = ""

        Dim oExamInfo As Examination
        Dim bFoundOK As Boolean
        Dim bStatus As Boolean
        Dim bMySql As Boolean
        Dim iArray As Integer
        Dim iGoodPatientListCount As Integer
        Dim sBackupPath As String = ""

        mdbDataSet = New DataSet

        ' jetzt zunächst generell Eintrag in DB:
        sDBConnectionString = GLB_Settings.getConnectionString(m_iDatabaseIndex)
        bMySql = GLB_Settings.isMDBVariant(m_iDatabaseIndex)
        mdbConnection = New OleDbConnection(sDBConnectionString)
        mdbAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient", mdbConnection)
        mdbCommandBuilder = New OleDbCommandBuilder(mdbAdapter)
        mdbAdapter.Fill(mdbDataSet, "tblPatient")
        mdbDataTable = mdbDataSet.Tables("tblPatient")

        ' Die Datagrid kann nach Möglichkeit des Users sortiert werden, wird beim Einlesen des Pfads
        ' aufgebaut. Aber wenn der User nix macht, ist die Reihenfolge so, wie in den rawpat.dat.
        ' Aufbau der Patientenliserte = Import aus DB, Sortierung erfolgt in DB.

        ' First Copy all Datafilecopy, so merging copied patients work
        bMergeSelectedExams = False
        ' The three source branches differ only in the base path: the folder text for Folder, the
        ' temp path for U12 and Unit.
        If RadioButton_Folder.Checked = True Then
            sBackupPath = TextBox_Path.Text
            ' A trailing backslash is dropped first so the appended part has a single separator.
            If Microsoft.VisualBasic.Right(sBackupPath, 1) = "\" Then
                sBackupPath = Microsoft.VisualBasic.Left(sBackupPath, Microsoft.VisualBasic.Len(sBackupPath) - 1)
            End If
            If Microsoft.VisualBasic.Right(sBackupPath.ToUpper, 8) <> "TOPO.DAT" Then
                sBackupPath = sBackupPath + "\topo.dat"
            End If
            ' Replaces the last three characters with "bmp". For example, "C:\Exp\" becomes
            ' "C:\Exp", then "C:\Exp\topo.dat", and strShadowFile becomes "C:\Exp\topo.bmp". A
            ' path already ending in topo.dat, in any case, is kept as it is.
            strShadowFile = Microsoft.VisualBasic.Left(sBackupPath, Len(sBackupPath) - 3) + "bmp"
            bMergeSelectedExams = True
        End If
        If RadioButton_U12.Checked = True Then
            sBackupPath = PatientDataManagement.sTempPath
            If Microsoft.VisualBasic.Right(sBackupPath.ToUpper, 8) <> "TOPO.DAT" Then
                sBackupPath = sBackupPath + "\topo.dat"
            End If
            strShadowFile = Microsoft.VisualBasic.Left(sBackupPath, Len(sBackupPath) - 3) + "bmp"
            bMergeSelectedExams = True
        End If
        If RadioButton_Unit.Checked = True Then
            sBackupPath = PatientDataManagement.sTempPath
            If Microsoft.VisualBasic.Right(sBackupPath.ToUpper, 8) <> "TOPO.DAT" Then
                sBackupPath = sBackupPath + "\topo.dat"
            End If
            strShadowFile = Microsoft.VisualBasic.Left(sBackupPath, Len(sBackupPath) - 3) + "bmp"
            bMergeSelectedExams = True
        End If
        Dim RowsDGV_PatientList As DataGridViewSelectedRowCollection = DataGridView_PatientList.SelectedRows
        Dim RowsDGV_ExamList As DataGridViewSelectedRowCollection = DataGridView_Examinations.SelectedRows
        ' A nonzero value means only the selected exams are merged. That applies only when exactly
        ' one patient is selected; otherwise the value is forced to 0 and whole files are merged.
        Dim iOnlyMergeOneProband As Integer = RowsDGV_ExamList.Count
        If RowsDGV_PatientList.Count <> 1 Then iOnlyMergeOneProband = 0
        ' The array has Count+1 slots and is filled from index 1, one entry at most per selected
        ' patient, so it cannot overflow. It lists the patient files whose exams are rewritten
        ' later.
        Dim sCopiedPatientList(RowsDGV_PatientList.Count) As String
        Dim sFilename As String
        Dim bPatientFound As Boolean
        Dim iPatientPointer As Integer
        If bMergeSelectedExams Then
            ToolStripProgressBar_Import.Maximum = RowsDGV_PatientList.Count
            ToolStripProgressBar_Import.Value = 0
            ToolStripStatusLabel_Import.Text = Language.T(3912, "Copy Patient data")
            Application.DoEvents()
            sFilename = ""
            iGoodPatientListCount = 0
            For idx = 1 To RowsDGV_PatientList.Count
                ' Index maps the grid row back to its aPatientList entry, as written by
                ' ShowPathContent.
                iPatientPointer = RowsDGV_PatientList(idx - 1).Cells("Index").Value
                ' When several database rows match, sFilename is "". In whole-file mode the
                ' existence test then checks the folder path itself, which File.Exists reports as
                ' False. In exam mode the empty-name test skips it. Either way, ambiguous matches
                ' are neither merged nor listed.
                bPatientFound = SQLCheckPatient(aPatientList(iPatientPointer).LastName, aPatientList(iPatientPointer).FirstName, aPatientList(iPatientPointer).DateOfBirth, aPatientList(iPatientPointer).Id, CheckBox_IgnoreID.Checked, sFilename)
                If bPatientFound Then
                    If iOnlyMergeOneProband = 0 Then
                        If System.IO.File.Exists(GLB_sPatientFolder + "\" + sFilename) Then
                            Call MergePatFile(sBackupPath + "\" + aPatientList(iPatientPointer).FileName, GLB_sPatientFolder + "\" + sFilename, strShadowFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, False, False, False, "", False, False, MergePatAuditLogMode.NoLog)
                            iGoodPatientListCount = iGoodPatientListCount + 1
                            sCopiedPatientList(iGoodPatientListCount) = sFilename
                        End If
                    Else
                        aExamList = Nothing
                        iArray = 0
                        ' Collects the Index cells of the selected exam rows into a zero-based
                        ' array, grown by one slot per exam.
                        For idx2 = 1 To iOnlyMergeOneProband
                            ReDim Preserve aExamList(iArray)
                            aExamList(iArray) = RowsDGV_ExamList(idx2 - 1).Cells("Index").Value
                            iArray = iArray + 1
                        Next idx2
                        If sFilename <> "" Then
                            Call MergePatFile(sBackupPath + "\" + aPatientList(iPatientPointer).FileName, GLB_sPatientFolder + "\" + sFilename, strShadowFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, aExamList, True, False, False, False, "", False, False, MergePatAuditLogMode.NoLog)
                            iGoodPatientListCount = iGoodPatientListCount + 1
                            sCopiedPatientList(iGoodPatientListCount) = sFilename
                        End If
                    End If
                Else
                    ' New Patient, have to generate file and fill new Tablerow
                    bSex = aPatientList(iPatientPointer).bSex
                    iCodePage = aPatientList(iPatientPointer).iCodePage
                    iFlags = aPatientList(iPatientPointer).iFlags
                    sLastName = aPatientList(iPatientPointer).LastName
                    sFirstName = aPatientList(iPatientPointer).FirstName
                    sExternalID = aPatientList(iPatientPointer).Id
                    'Send Comment from selected patient to newly generated patient
                    sComment1 = aPatientList(iPatientPointer).sComment1
                    sComment2 = aPatientList(iPatientPointer).sComment2
                    sComment3 = aPatientList(iPatientPointer).sComment3
                    sComment4 = aPatientList(iPatientPointer).sComment4
                    sComment5 = aPatientList(iPatientPointer).sComment5

                    dDOB = aPatientList(iPatientPointer).DateOfBirth
                    ' GetHashFileName supplies sFilename within the patient folder. Only when it
                    ' returns False does GeneratePatientFile create the file with the header data;
                    ' when it returns True, no file is written here.
                    bNewName = GetHashFileName(sFilename, GLB_sPatientFolder + "\", sLastName, sFirstName, dDOB, sExternalID)
                    objNewRow = mdbDataTable.NewRow
                    objNewRow("Sex") = bSex
                    ' Len used as a condition is True for any nonzero length, so empty strings
                    ' leave the column unset.
                    If Len(sLastName) Then objNewRow("LastName") = sLastName
                    If Len(sFirstName) Then objNewRow("FirstName") = sFirstName
                    objNewRow("DateOfBirth") = dDOB
                    If Len(sExternalID) Then objNewRow("ExternalID") = sExternalID
                    'Patient Comment to new raw in dataTable
                    If Len(sComment1) Then objNewRow("Comment1") = sComment1
                    If Len(sComment2) Then objNewRow("Comment2") = sComment2
                    If Len(sComment3) Then objNewRow("Comment3") = sComment3
                    If Len(sComment4) Then objNewRow("Comment4") = sComment4
                    If Len(sComment5) Then objNewRow("Comment5") = sComment5
                    objNewRow("FileName") = sFilename
                    ' The row exists only in memory until the Update after the loop.
                    mdbDataTable.Rows.Add(objNewRow)
                    If Not bNewName Then
                        Call GeneratePatientFile(GLB_sPatientFolder + "\" + sFilename, bSex, sLastName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, dDOB, iFlags, iCodePage)
                    End If
                    'Filter mode Merge only one Proband       (iOnlyMergeOneProband <> 0)
                    '                                         (Not only one)
                    If iOnlyMergeOneProband = 0 Then
                        If System.IO.File.Exists(GLB_sPatientFolder + "\" + sFilename) Then
                            Call MergePatFile(sBackupPath + "\" + aPatientList(iPatientPointer).FileName, GLB_sPatientFolder + "\" + sFilename, strShadowFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, False, False, False, "", False, False, MergePatAuditLogMode.NoLog)
                            iGoodPatientListCount = iGoodPatientListCount + 1
                            sCopiedPatientList(iGoodPatientListCount) = sFilename
                        End If
                    Else
                        aExamList = Nothing
                        iArray = 0
                        For idx2 = 1 To iOnlyMergeOneProband
                            ReDim Preserve aExamList(iArray)
                            aExamList(iArray) = RowsDGV_ExamList(idx2 - 1).Cells("Index").Value
                            iArray = iArray + 1
                        Next idx2
                        ' Unlike whole-file mode, exam mode merges and lists the new file without
                        ' testing that it exists.
                        Call MergePatFile(sBackupPath + "\" + aPatientList(iPatientPointer).FileName, GLB_sPatientFolder + "\" + sFilename, strShadowFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, aExamList, True, False, False, False, "", False, False, MergePatAuditLogMode.NoLog)
                        iGoodPatientListCount = iGoodPatientListCount + 1
                        sCopiedPatientList(iGoodPatientListCount) = sFilename
                    End If
                End If
                ToolStripProgressBar_Import.Value = idx
                Application.DoEvents()
            Next idx
        End If
        ' Writes the new patient rows through the command builder's INSERT; when no source was
        ' checked, no rows were added.
        mdbAdapter.Update(mdbDataSet, "tblPatient")

        ' jetzt fülle ich die Datensätze für die Examination:
        If bMergeSelectedExams Then
            ToolStripStatusLabel_Import.Text = Language.T(3913, "Import examination data to database")
            Application.DoEvents()
            mdbDataSet.Clear()
            ' The table is read again so the rows just inserted come back with their stored
            ' values, including the InternalID used below.
            mdbAdapter.Fill(mdbDataSet, "tblPatient")
            mdbDataTable = mdbDataSet.Tables("tblPatient")
            ToolStripProgressBar_Import.Maximum = mdbDataTable.Rows.Count
            ToolStripProgressBar_Import.Value = 0
            sFilename = ""
            ' generell kopiere ich den Examination-Inhalt nur aus den ZIP-Files, Patient-Pfaden und selektieren
            ' den passenden Datensatz aus der Patient-Datei.
            sDBConnectionString = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
            ' A single open connection serves all the DELETE and INSERT commands and is closed
            ' after the loop.
            mdbExportSharedConnection = New OleDbConnection(sDBConnectionString)
            mdbExportSharedConnection.Open()
            k = 0
            ' Take the Filename and InternalID out of tblPatient
            Dim row As DataRow
            ' Every tblPatient row is visited, and the progress bar counts all of them, but only
            ' files listed in sCopiedPatientList are processed. For each such file, all its exam
            ' rows are deleted and rebuilt from the merged file, so the table matches the file.
            For Each row In mdbDataTable.Rows
                sFilename = row("FileName")
                bFoundOK = False    ' Flag needed for select right Patient(veraltet)
                For idx2 = 1 To iGoodPatientListCount
                    ' now Patientlist is only goodlist and not all Patients
                    If (sCopiedPatientList(idx2) = sFilename) Then

                        bFoundOK = True
                        iNewInternalID = row("InternalID")
                        ' Format with an empty format string gives the plain integer text for the
                        ' literal.
                        cmndCmd = New OleDbCommand("DELETE FROM tblExamination WHERE InternalID=" + Format(iNewInternalID, ""), mdbExportSharedConnection)
                        cmndCmd.ExecuteNonQuery()
                        oExamInfo = GetExaminationInfo(GLB_sPatientFolder + "\" + sFilename, bStatus)
                        If bStatus Then
                            ' schreibe Examination:
                            For i = 1 To (oExamInfo.iExamCount)
                                ' Deleted exams are skipped, but ExamIndex keeps the exam's
                                ' position in the file. Exams 1, 2 and 3 with exam 2 deleted give
                                ' ExamIndex values 1 and 3.
                                If Not (oExamInfo.ExamInfo(i).boolIsDeleted) Then
                                    ' The numbers and the date are written into the SQL text. The
                                    ' four text columns use positional parameters, added in the
                                    ' order ExamTyp, Comment, Result, BitmapFile.
                                    strTemp = "INSERT INTO tblExamination (InternalID, Eye, DeviceNumber, DateOfExam, ExamTyp, Comment, Result, BitmapFile, ExamIndex) VALUES ("
                                    strTemp = strTemp + Format(iNewInternalID, "") + ", "
                                    strTemp = strTemp + Format(oExamInfo.ExamInfo(i).bEye, "") + ", "
                                    strTemp = strTemp + Format(oExamInfo.ExamInfo(i).bDevice, "") + ", "
                                    strTemp = strTemp + DBSQL.Date2SQL(oExamInfo.ExamInfo(i).dExamDate, bMySql) + ", "
                                    strTemp = strTemp + "?, "
                                    strTemp = strTemp + "?, "
                                    strTemp = strTemp + "?, "
                                    strTemp = strTemp + "?, "
                                    strTemp = strTemp + Format(i, "")
                                    strTemp = strTemp + ")"
                                    cmndCmd = New OleDbCommand(strTemp, mdbExportSharedConnection)
                                    cmndCmd.Parameters.AddWithValue("?", If(oExamInfo.ExamInfo(i).sExamTyp, ""))
                                    cmndCmd.Parameters.AddWithValue("?", If(oExamInfo.ExamInfo(i).sInfoText, ""))
                                    ' Nothing becomes "", and Mid keeps at most the first 100
                                    ' characters. A shorter result is stored whole.
                                    cmndCmd.Parameters.AddWithValue("?", Mid(If(oExamInfo.ExamInfo(i).sResult, ""), 1, 100))
                                    cmndCmd.Parameters.AddWithValue("?", If(oExamInfo.ExamInfo(i).sBMPFile, ""))
                                    cmndCmd.ExecuteNonQuery()
                                End If
                            Next i
                        End If
                        Exit For
                    End If
                Next idx2
                k = k + 1
                ToolStripProgressBar_Import.Value = k
                Application.DoEvents()
            Next row
            mdbExportSharedConnection.Close()
        End If
        mdbConnection.Close()

        Me.Cursor = Cursors.Arrow
        ' Closes with OK so the caller sees a completed import.
        DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

End Class
