' Handles the patient form's button actions and writes patient and examination records to files
' and the database. WriteReturnPat reads a patient file through GetPatientInfoFromFile and
' GetExaminationInfo and writes a plain-text summary, return.pat, next to the executable. The
' device buttons call StartDevice through the iButton2Device table. The backup, worklist and
' import buttons open dialogs and then reload the patient grid with ResetDataBinding.
' DeletePatients asks for confirmation twice, then removes each selected patient's bitmaps,
' database row and patient file, and records each outcome in the audit log. The examination update
' routines replace all tblExamination rows of one patient with the entries of an Examination list
' that are not flagged deleted; KillApostrophe strips apostrophes from text before the SQL insert.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.ComponentModel
Imports PatientDataManagement.Main
Imports System.Runtime.InteropServices
Imports System.IO.Directory

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds return.pat from a patient file: a header line with name, ID and birth date, then one
    ''' line per examination not flagged deleted. With no sCommand, the file is written only when
    ''' GetExaminationInfo reported a valid examination. With a command, the file is always written
    ''' and "Result[cmd]=result" is appended to the header. So if the patient file is missing, the
    ''' header is just "Result[X]=OK" and the body is empty.
    ''' </summary>
    Private Sub WriteReturnPat(ByVal sPatFile As String, Optional sCommand As String = "", Optional sResult As String = "")
        ' FileMode.Create is used below, so any previous return.pat is replaced, never appended
        ' to.
        Dim sReturnPatFile As String = sExePath + "\return.pat"
        Dim bValidExamination As Boolean
        Dim bIsMultifocal As Boolean
        Dim byVersion As Byte
        Dim dDateOfBirth As Date
        Dim ExamInfo As Examination
        Dim objFileStream As IO.FileStream
        Dim objWriter As IO.StreamWriter
        Dim iIndex As Integer
        Dim iDevice_floating As Integer
        Dim iEye_floating As Integer

        Dim LastName As String
        Dim FirstName As String
        Dim ID As String
        Dim Comment As String
        Dim byGender As String
        Dim byNoBlink As String
        Dim byLanguage As String

        Dim sHeader As String = ""
        Dim sBody As String = ""
        Dim sLine As String = ""


        Dim sTimeFlag As String
        Dim sPatientFile_withoutOCUD As String = sPatFile

        ' bValidExamination stays False when the patient file does not exist, and that makes the
        ' no-command branch leave without writing anything.
        bValidExamination = False
        If System.IO.File.Exists(sPatientFile_withoutOCUD) Then


            LastName = ""
            FirstName = ""
            ID = ""
            Comment = ""
            byGender = ""
            byNoBlink = ""
            byLanguage = ""

            ' The strings and version are reset before the call; the header below is built only
            ' from the name, ID and birth date this call supplies.
            byVersion = 0
            GetPatientInfoFromFile(sPatientFile_withoutOCUD, byVersion, LastName, FirstName, dDateOfBirth, ID, Comment, byGender, byNoBlink, byLanguage, "", bIsMultifocal, iDevice_floating, iEye_floating)

            ' Header example: "Lastname=A, Firstname=B, ID=7, DOB=05.03.1970". The birth date is
            ' always day.month.year with zero padding.
            sLine = "Lastname=" + LastName + ", Firstname=" + FirstName + ", ID=" + ID + ", DOB="
            sLine = sLine + Format(dDateOfBirth.Day, "00") + "."
            sLine = sLine + Format(dDateOfBirth.Month, "00") + "."
            sLine = sLine + Format(dDateOfBirth.Year, "0000")
            sHeader = sLine
            ' Examinations are indexed from 1 to iExamCount; the same call also sets the validity
            ' flag that the write branches test.
            ExamInfo = GetExaminationInfo(sPatientFile_withoutOCUD, bValidExamination)
            For iIndex = 1 To ExamInfo.iExamCount
                ' Entries flagged boolIsDeleted are skipped, so they never show up in return.pat.
                If Not ExamInfo.ExamInfo(iIndex).boolIsDeleted Then
                    ' Exam line example: 05.03.2020_14:07:09 Device=003 Eye=001 BitmapFile=NULL
                    ' Result="..." ExamTyp="...". The date and time are joined by an underscore so
                    ' they form one space-free token.
                    sLine = Format(ExamInfo.ExamInfo(iIndex).dExamDate.Day, "00") + "."
                    sLine = sLine + Format(ExamInfo.ExamInfo(iIndex).dExamDate.Month, "00") + "."
                    sLine = sLine + Format(ExamInfo.ExamInfo(iIndex).dExamDate.Year, "0000") + "_"
                    sLine = sLine + Format(ExamInfo.ExamInfo(iIndex).dExamDate.Hour, "00") + ":"
                    sLine = sLine + Format(ExamInfo.ExamInfo(iIndex).dExamDate.Minute, "00") + ":"
                    sLine = sLine + Format(ExamInfo.ExamInfo(iIndex).dExamDate.Second, "00") + " "
                    sLine = sLine + "Device=" + Format(ExamInfo.ExamInfo(iIndex).bDevice, "000") + " "
                    sLine = sLine + "Eye=" + Format(ExamInfo.ExamInfo(iIndex).bEye, "000") + " "
                    sLine = sLine + "BitmapFile="
                    ' An empty bitmap name is written as the literal NULL, so the field is never
                    ' blank.
                    If ExamInfo.ExamInfo(iIndex).sBMPFile = "" Then
                        sLine = sLine + "NULL "
                    Else
                        sLine = sLine + ExamInfo.ExamInfo(iIndex).sBMPFile + " "
                    End If


                    ' sTimeFlag is only a scratch string here, reused for the result and then for
                    ' the exam type.
                    sTimeFlag = ExamInfo.ExamInfo(iIndex).sResult
                    ' CR-LF pairs in the result become spaces so that each examination stays on a
                    ' single line. Chr(34) wraps the value in double quotes.
                    sTimeFlag = Replace(sTimeFlag, vbCrLf, " ")
                    sLine = sLine + "Result=" + Chr(34) + sTimeFlag + Chr(34) + " "

                    sTimeFlag = ExamInfo.ExamInfo(iIndex).sExamTyp
                    sLine = sLine + "ExamTyp=" + Chr(34) + sTimeFlag + Chr(34)
                    sBody = sBody + sLine + vbCrLf
                End If
            Next
        End If
        ' Plain call without a command: nothing is written unless at least a valid examination
        ' list was read.
        If sCommand = "" Then
            If bValidExamination = False Then
                Exit Sub
            End If

            objFileStream = New IO.FileStream(sReturnPatFile, IO.FileMode.Create, IO.FileAccess.Write)
            objWriter = New IO.StreamWriter(objFileStream)


            objWriter.Write(sHeader)
            objWriter.WriteLine()
            objWriter.Write(sBody)
            objWriter.Close()
            objFileStream.Close()
        Else
            ' Command call: the file is written even when the patient file was missing or had no
            ' valid examinations, so the caller always gets the result back.
            objFileStream = New IO.FileStream(sReturnPatFile, IO.FileMode.Create, IO.FileAccess.Write)
            objWriter = New IO.StreamWriter(objFileStream)

            ' The comma separator is added only when there is patient header text in front of the
            ' result.
            If sHeader.Length > 0 Then
                sHeader = sHeader + ", "
            End If
            sHeader = sHeader + "Result[" + sCommand + "]=" + sResult

            objWriter.Write(sHeader)
            objWriter.WriteLine()
            objWriter.Write(sBody)
            objWriter.Close()
            objFileStream.Close()
        End If

    End Sub

    ''' <summary>
    ''' Button n starts device iButton2Device(n), so the mapping of buttons to device slots lives
    ''' entirely in that array. All nine handlers pass the same remaining arguments.
    ''' </summary>
    Private Sub btn_Device1_Click(sender As Object, e As EventArgs) Handles btn_Device1.Click
        StartDevice(iButton2Device(1), True, -1, 0, False, False, Nothing)
    End Sub

    Private Sub btn_Device2_Click(sender As Object, e As EventArgs) Handles btn_Device2.Click
        StartDevice(iButton2Device(2), True, -1, 0, False, False, Nothing)
    End Sub

    Private Sub btn_Device3_Click(sender As Object, e As EventArgs) Handles btn_Device3.Click
        StartDevice(iButton2Device(3), True, -1, 0, False, False, Nothing)
    End Sub

    Private Sub btn_Device4_Click(sender As Object, e As EventArgs) Handles btn_Device4.Click
        StartDevice(iButton2Device(4), True, -1, 0, False, False, Nothing)
    End Sub

    Private Sub btn_Device5_Click(sender As Object, e As EventArgs) Handles btn_Device5.Click
        StartDevice(iButton2Device(5), True, -1, 0, False, False, Nothing)
    End Sub

    Private Sub btn_Device6_Click(sender As Object, e As EventArgs) Handles btn_Device6.Click
        StartDevice(iButton2Device(6), True, -1, 0, False, False, Nothing)
    End Sub

    Private Sub btn_Device7_Click(sender As Object, e As EventArgs) Handles btn_Device7.Click
        StartDevice(iButton2Device(7), True, -1, 0, False, False, Nothing)
    End Sub

    Private Sub btn_Device8_Click(sender As Object, e As EventArgs) Handles btn_Device8.Click
        StartDevice(iButton2Device(8), True, -1, 0, False, False, Nothing)
    End Sub

    Private Sub btn_Device9_Click(sender As Object, e As EventArgs) Handles btn_Device9.Click
        StartDevice(iButton2Device(9), True, -1, 0, False, False, Nothing)
    End Sub

    ''' <summary>
    ''' Only sets the shared flag GLB_boolCancelCallAll; this handler stops nothing by itself.
    ''' </summary>
    Private Sub Button_CancelCallAll_Click(sender As Object, e As EventArgs) Handles Button_CancelCallAll.Click
        GLB_boolCancelCallAll = True
    End Sub

    ''' <summary>
    ''' Collects the FileName cell of every grid row, not only the selected ones, into a zero-based
    ''' array for the Backup dialog. The target folder is the import/export path. With zero rows,
    ''' the ReDim gives an empty array and the loop does not run.
    ''' </summary>
    Private Sub Button_Backup_Click(sender As Object, e As EventArgs) Handles Button_Backup.Click
        Dim row_index As Integer
        Dim sFiles() As String
        Me.Cursor = Cursors.WaitCursor
        ReDim sFiles(0 To DataGridView_Patients.Rows.Count - 1)
        For row_index = 1 To DataGridView_Patients.Rows.Count
            sFiles(row_index - 1) = DataGridView_Patients.Rows(row_index - 1).Cells("FileName").Value
        Next row_index
        Me.Cursor = Cursors.Arrow
        Backup.sPatientfiles = sFiles
        Backup.sBackupFolder = Main.GLB_Settings.sImportExportPath
        Backup.ShowDialog()
        ' The current cell is cleared before the grid is reloaded with an empty file name.
        DataGridView_Patients.CurrentCell = Nothing
        Windows.Forms.Application.DoEvents()
        ResetDataBinding("")
    End Sub

    ''' <summary>
    ''' On OK from the worklist dialog, copies the chosen patient into a GDTsatz record and adds it
    ''' with AddMWLPatient. It then writes the raw worklist text to MWLDCMGO.nfo. If the setting is
    ''' on, it starts the first enabled device whose AE title equals the scheduled station AE title.
    ''' </summary>
    Private Sub Button_CheckMWL_Click(sender As Object, e As EventArgs) Handles Button_CheckMWL.Click
        Dim GDT As New GDTsatz
        Dim i As Integer
        GLB_MWL.sExePath = sExePath
        If GLB_MWL.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            GDT.sNachname = GLB_MWL.Patient.sLastName
            GDT.sVorname = GLB_MWL.Patient.sFirstName
            GDT.dDOB = GLB_MWL.Patient.dDOB
            GDT.sPatID = GLB_MWL.Patient.sID
            GDT.bGeschlecht = GLB_MWL.Patient.bSex
            GDT.iCodePage = GLB_MWL.Patient.iCodePage
            AddMWLPatient(GDT)
            ' Written after the patient is selected, which would delete it; StartDevice hands it
            ' to the device as MWLDCM.nfo.
            File.WriteAllText(sExePath & "\MWLDCMGO.nfo", GLB_MWL.Patient.sMWLRawInfo)
            If GLB_Settings.boolMWLstartScheduledAETitle Then
                ' Devices are 1-based up to iDevicesCount. Exit For starts at most one device, and
                ' if no title matches, none is started.
                For i = 1 To Devices.iDevicesCount
                    If GLB_Settings.Devices.aDevices(i).bEnabled And GLB_Settings.Devices.aDevices(i).sAETitle = GLB_MWL.Patient.sScheduledStationAETitle Then
                        ' Unlike the device buttons, this passes False and True in the second and
                        ' sixth positions and hands over the GDT record.
                        StartDevice(i, False, -1, 0, False, True, GDT)
                        Exit For
                    End If
                Next i
            End If
        End If
    End Sub


    ''' <summary>
    ''' Holding only Ctrl opens the bulk import for the current database folder. Ctrl combined with
    ''' another modifier does not equal Keys.Control and falls through to the single Import dialog.
    ''' </summary>
    Private Sub btn_Import_Click(sender As Object, e As EventArgs) Handles btn_Import.Click
        Dim objImportDialog As Import
        objImportDialog = New Import()
        objImportDialog.boolRemoveSourceFiles = GLB_Settings.boolImportRemoveSource
        objImportDialog.boolIgnoreID = GLB_Settings.boolImportIgnoreID
        If sender.ModifierKeys = Keys.Control Then
            Dim frm As New frm_BulkImport
            frm.SetPatientFolder(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath)
            frm.setDataBaseIndex(GLB_Settings.iUsedDatabaseIndex)
            If frm.ShowDialog() = DialogResult.OK Then
                ResetDataBinding("")
                UpdateExaminationView(False)
            End If
        Else
            objImportDialog.setDatabaseIndex(GLB_Settings.iUsedDatabaseIndex)
            objImportDialog.GLB_sPatientFolder = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath
            ' Superuser mode for the import dialog follows whether Label_Pi is currently visible.
            objImportDialog.boolSuperUser = Label_Pi.Visible()

            ' Database-change events are suppressed while the import dialog writes files.
            ' EnableFileSystemWatcherDB at the end runs on both paths and for any dialog result.
            FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = False
            If objImportDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Windows.Forms.Application.DoEvents()
                ' Unlike the other reloads in this file, this one passes the last imported file
                ' name rather than an empty string.
                ResetDataBinding(objImportDialog.sLastImportedFile)
                Windows.Forms.Application.DoEvents()
                UpdateExaminationView(False)
            End If
        End If
        EnableFileSystemWatcherDB()
    End Sub

    Private Sub btn_DeletePatient_Click(sender As Object, e As EventArgs) Handles btn_DeletePatient.Click
        DeletePatients()
    End Sub

    ''' <summary>
    ''' Returns Yes only when both confirmations were accepted. It returns No when no row is
    ''' selected, Cancel when the first prompt is refused, and No when the second prompt is refused.
    ''' The returned value does not report whether the individual deletions succeeded.
    ''' </summary>
    Private Function DeletePatients() As DialogResult
        Dim iIndex As Integer
        Dim iNumberOfSelectedPatients As Integer
        Dim MyTempPat As Examination
        Dim iDeleteCounter As Integer
        Dim dr As DataRow
        Dim ds As DataSet
        Dim dt As DataTable
        Dim sBMPFile As String
        Dim StoreAdapter As OleDbDataAdapter
        Dim sDatabase As String
        Dim sSQL As String
        Dim CmdBuilder As OleDbCommandBuilder
        Dim iPatID As Integer
        Dim row As DataGridViewRow
        Dim r As DialogResult = DialogResult.No
        Dim default_answer As DialogResult = DialogResult.Yes
        Dim alertDialog As Alert
        Dim equipmentQuestion As String
        Dim sPatientName As String
        Dim bValidExamination As Boolean

        iNumberOfSelectedPatients = 0
        MyTempPat = New Examination
        iDeleteCounter = 0

        equipmentQuestion = ""
        ' The selected-row collection is captured once here and iterated again for the actual
        ' deletion after the current cell is cleared.
        Dim selectedRows = DataGridView_Patients.SelectedRows
        For Each row In selectedRows
            iNumberOfSelectedPatients = iNumberOfSelectedPatients + 1
            ' The prompt lists the first nine selected patients; the tenth adds a "..." line and
            ' any further ones are not shown. For example, 12 selected rows give nine name lines
            ' plus "...".
            If iNumberOfSelectedPatients < 10 Then
                If iNumberOfSelectedPatients > 1 Then equipmentQuestion += vbCrLf
                equipmentQuestion = equipmentQuestion + row.Cells("FirstName").Value + " " + row.Cells("LastName").Value
            Else
                If iNumberOfSelectedPatients = 10 Then equipmentQuestion += vbCrLf + "..."
            End If
        Next

        Me.Cursor = Cursors.WaitCursor
        ' The watcher is disabled before the selection check, so the re-enable at the end matches
        ' it on every path.
        ToolStripProgressBar_Main.Maximum = iNumberOfSelectedPatients
        FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = False
        If iNumberOfSelectedPatients > 0 Then
            ToolStripProgressBar_Main.Value = 0
            ' A single patient gets the custom Alert dialog, where OK maps to Yes and anything
            ' else to Cancel. Several patients get a MsgBox whose OK is also mapped to Yes.
            If iNumberOfSelectedPatients = 1 Then
                alertDialog = New Alert
                alertDialog.Icon = Drawing.SystemIcons.Warning
                alertDialog.Text = Language.T(1603, "Delete patient") 'Delete patient
                alertDialog.TextBox_Info.Text = Language.T(1602, "Delete all examination data of the patient?") + vbCrLf + vbCrLf + equipmentQuestion
                alertDialog.OK_Button.Text = Language.T(1603, "Delete patient") 'Delete patient
                alertDialog.Cancel_Button.Text = Language.T(1761, "Cancel") 'Cancel
                r = DialogResult.Cancel
                If alertDialog.ShowDialog() = DialogResult.OK Then
                    r = DialogResult.Yes
                End If
            Else
                Dim AskMessage() As String = {Language.T(1612, "Are you sure to erase all data of this patients?"), vbCrLf, iNumberOfSelectedPatients, " ", Language.T(1606, "patients"), ":" + vbCrLf + vbCrLf, equipmentQuestion}
                r = MsgBox(String.Concat(AskMessage), MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, Language.T(1613, "Delete patients")) 'DELETING PATIENTS DATA
                If r = DialogResult.OK Then
                    r = DialogResult.Yes
                End If
            End If

            ' default_answer is Yes, so the second prompt appears only after the first was
            ' accepted. Its default button is No.
            If r = default_answer Then
                r = MsgBox(Language.T(1605, "Are you sure to erase this data ?") + vbCrLf + vbCrLf + equipmentQuestion, MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, Language.T(1614, "A T T E N T I O N  !"))
                ' prompt to confirm genuine desire to delete certified record
                If r = DialogResult.Yes Then
                    DataGridView_Patients.CurrentCell = Nothing
                    ' dreaded duplicate row workaround
                    For Each row In selectedRows
                        ' The patient file path is the current database's main data path plus the
                        ' grid's FileName cell.
                        sPatientName = row.Cells("FileName").Value

                        sPatientName = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sPatientName
                        ' Every examination's bitmap is removed from the bitmap folder, including
                        ' entries flagged deleted. The read-only attribute is cleared first
                        ' because File.Delete refuses read-only files.
                        MyTempPat = GetExaminationInfo(sPatientName, bValidExamination)
                        If bValidExamination Then
                            For iIndex = 1 To MyTempPat.iExamCount
                                ' If sBMPFile is empty, the path is just the folder plus a
                                ' backslash; File.Exists is false for a directory, so nothing is
                                ' deleted.
                                sBMPFile = Trim(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath + "\" + MyTempPat.ExamInfo(iIndex).sBMPFile)
                                If File.Exists(sBMPFile) Then
                                    If (File.GetAttributes(sBMPFile) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                                        File.SetAttributes(sBMPFile, FileAttributes.Normal)
                                    End If
                                    LogInfoMessage("DeletePatients: >" + sBMPFile + "< ")
                                    File.Delete(sBMPFile)
                                End If
                            Next
                        End If

                        ' patInfo starts with the 1801-01-01 birth date as a marker. If no
                        ' database row is found, the marker stays and triggers the read from the
                        ' patient file below.
                        Dim patInfo As AuditLog.Proband
                        patInfo.LastName = ""
                        patInfo.FirstName = ""
                        patInfo.DateOfBirth = New DateTime(1801, 1, 1)
                        patInfo.Id = ""
                        iPatID = row.Cells("InternalID").Value


                        Dim sValue As Object

                        ' moved down here to explicitly break any existing connection
                        sDatabase = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)

                        ' The parameterised select feeds the command builder, which generates the
                        ' DELETE used by Update. If several rows match, each one is marked deleted
                        ' and the last one read supplies patInfo.
                        sSQL = "SELECT * FROM tblPatient WHERE InternalID = ?"
                        ds = New DataSet
                        StoreAdapter = New OleDbDataAdapter(sSQL, sDatabase)
                        StoreAdapter.SelectCommand.Parameters.AddWithValue("InternalID", iPatID)
                        CmdBuilder = New OleDbCommandBuilder(StoreAdapter)
                        StoreAdapter.Fill(ds, "DT_Patients")
                        dt = ds.Tables("DT_Patients")
                        For Each dr In dt.Rows
                            sValue = dr("LastName")
                            patInfo.LastName = Trim(ztrim(sValue.ToString))
                            sValue = dr("FirstName")
                            patInfo.FirstName = Trim(ztrim(sValue.ToString))
                            patInfo.DateOfBirth = dr("DateOfBirth")
                            sValue = dr("ExternalID")
                            patInfo.Id = Trim(ztrim(sValue.ToString))
                            dr.Delete()
                        Next
                        ' This Update commits the database deletion before the patient file is
                        ' touched, so the row is gone even if the file deletion below fails.
                        StoreAdapter.Update(ds, "DT_Patients")
                        Dim res As Boolean
                        ' res starts True, so a patient whose file is already missing is logged as
                        ' a successful deletion.
                        res = True
                        If File.Exists(sPatientName) Then
                            Try
                                ' Only when the database gave no birth date, this call is handed
                                ' patInfo's fields in the name, birth date and ID positions that
                                ' WriteReturnPat uses. That way the audit entry can carry the
                                ' file's data; the other outputs are thrown away.
                                If patInfo.DateOfBirth = New DateTime(1801, 1, 1) Then
                                    Dim last As String = ""
                                    Dim first As String = ""
                                    Dim id As String = ""
                                    Dim comment As String = ""
                                    Dim gender As String = ""
                                    Dim byVersion As Byte
                                    Dim isMultifocal As Boolean
                                    Dim res_device As Integer
                                    Dim res_eye As Integer

                                    GetPatientInfoFromFile(sPatientName, byVersion, patInfo.LastName, patInfo.FirstName, patInfo.DateOfBirth, patInfo.Id, last, first, id, comment, gender, isMultifocal, res_device, res_eye)
                                End If
                                ' A failed file deletion is reported by ExceptionMessage and then
                                ' by a message box, and it is logged as STATUS_FAILURE.
                                File.Delete(sPatientName)
                                LogInfoMessage("DeletePatients: >" + sPatientName + "< ")
                                res = True
                            Catch ex As Exception
                                ExceptionMessage(ex, "DeletePatients failed:  >" + sPatientName + "<", False)
                                res = False
                            End Try
                        End If

                        If Not res Then
                            MessageBox.Show("Could not delete file '" & sPatientName & "'.")
                        End If

                        Dim result As AuditLog.Status
                        result = AuditLog.Status.STATUS_FAILURE
                        If (res) Then
                            result = AuditLog.Status.STATUS_SUCCESS
                        End If
                        ' One audit entry is written per selected patient, whatever the outcome.
                        GLB_AuditLog.PatientDeleted(result, patInfo)

                        iDeleteCounter = iDeleteCounter + 1
                        ToolStripProgressBar_Main.Value = iDeleteCounter
                        ' DoEvents lets the progress bar repaint between patients.
                        Windows.Forms.Application.DoEvents()

                    Next

                    ' After the loop, the grid is reloaded, the examination table is emptied and
                    ' the view is refreshed.
                    ResetDataBinding("")
                    objExaminations.Rows.Clear()
                    UpdateExaminationView(False)
                End If
            End If
        End If
        ' These resets run on every path, including cancel and empty selection.
        ToolStripProgressBar_Main.Value = 0
        Me.Cursor = Cursors.Arrow
        EnableFileSystemWatcherDB()
        Return r
    End Function

    ''' <summary>
    ''' Replaces all tblExamination rows for iInternalID. It loads and deletes the existing rows,
    ''' commits, then adds one row per entry not flagged deleted and commits again. ExamIndex keeps
    ''' the entry's list position, so gaps remain: with three entries and the second deleted, the
    ''' stored rows have ExamIndex 1 and 3. Exceptions are not caught here.
    ''' </summary>
    Private Sub UpdateExaminationDatabaseFromID(iInternalID As Integer, ExaminationList As Examination)
        Dim iExamIndex As Integer
        Dim dr As DataRow
        Dim ds As DataSet
        Dim dt As DataTable
        Dim sDatabase As String
        Dim sSQL As String
        Dim CmdBuilder As OleDbCommandBuilder
        Dim StoreAdapter As OleDbDataAdapter

        ' moved down here to explicitly break any existing connection
        sDatabase = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)

        sSQL = "SELECT * FROM tblExamination WHERE InternalID = ?"
        ds = New DataSet
        StoreAdapter = New OleDbDataAdapter(sSQL, sDatabase)
        StoreAdapter.SelectCommand.Parameters.AddWithValue("InternalID", iInternalID)
        CmdBuilder = New OleDbCommandBuilder(StoreAdapter)
        StoreAdapter.Fill(ds, "DT_Examinations")
        dt = ds.Tables("DT_Examinations")
        For Each dr In dt.Rows
            dr.Delete()
        Next
        ' The first Update commits the deletions and, through the adapter's default AcceptChanges,
        ' removes the deleted rows from dt before the new rows are added.
        StoreAdapter.Update(ds, "DT_Examinations")

        For iExamIndex = 1 To ExaminationList.iExamCount
            If Not ExaminationList.ExamInfo(iExamIndex).boolIsDeleted Then
                dr = dt.NewRow
                dr("InternalID") = iInternalID
                dr("Eye") = ExaminationList.ExamInfo(iExamIndex).bEye
                dr("DeviceNumber") = ExaminationList.ExamInfo(iExamIndex).bDevice
                dr("DateOfExam") = ExaminationList.ExamInfo(iExamIndex).dExamDate
                dr("ExamTyp") = ExaminationList.ExamInfo(iExamIndex).sExamTyp
                dr("Comment") = ExaminationList.ExamInfo(iExamIndex).sInfoText
                dr("Result") = ExaminationList.ExamInfo(iExamIndex).sResult
                dr("Correction") = ExaminationList.ExamInfo(iExamIndex).sCorrection
                dr("BitmapFile") = ExaminationList.ExamInfo(iExamIndex).sBMPFile
                dr("ExamIndex") = iExamIndex
                dt.Rows.Add(dr)
            End If
        Next
        StoreAdapter.Update(ds, "DT_Examinations")
    End Sub


    ''' <summary>
    ''' Same replacement as UpdateExaminationDatabaseFromID, but the InternalID comes from the
    ''' selected grid row. It does nothing unless exactly one row is selected. Errors are reported
    ''' through ExceptionMessage; since the two Update calls are separate, a failure in the second
    ''' leaves the deletions already committed.
    ''' </summary>
    Private Sub UpdateExaminationDatabaseFromExaminationView(ExaminationList As Examination)
        Dim iExamIndex As Integer
        Dim iInternalID As Integer
        Dim dr As DataRow
        Dim ds As DataSet
        Dim dt As DataTable
        Dim sDatabase As String
        Dim sSQL As String
        Dim CmdBuilder As OleDbCommandBuilder
        Dim StoreAdapter As OleDbDataAdapter
        Dim selectedRows = DataGridView_Patients.SelectedRows

        If selectedRows.Count <> 1 Then
            Exit Sub
        End If

        iInternalID = selectedRows(0).Cells("InternalID").Value
        sDatabase = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
        sSQL = "SELECT * FROM tblExamination WHERE InternalID = ?"

        Try
            ds = New DataSet
            StoreAdapter = New OleDbDataAdapter(sSQL, sDatabase)
            StoreAdapter.SelectCommand.Parameters.AddWithValue("InternalID", iInternalID)
            CmdBuilder = New OleDbCommandBuilder(StoreAdapter)
            StoreAdapter.Fill(ds, "DT_Examinations")
            dt = ds.Tables("DT_Examinations")
            For Each dr In dt.Rows
                dr.Delete()
            Next
            StoreAdapter.Update(ds, "DT_Examinations")

            For iExamIndex = 1 To ExaminationList.iExamCount
                If Not ExaminationList.ExamInfo(iExamIndex).boolIsDeleted Then
                    dr = dt.NewRow
                    dr("InternalID") = iInternalID
                    dr("Eye") = ExaminationList.ExamInfo(iExamIndex).bEye
                    dr("DeviceNumber") = ExaminationList.ExamInfo(iExamIndex).bDevice
                    dr("DateOfExam") = ExaminationList.ExamInfo(iExamIndex).dExamDate
                    dr("ExamTyp") = ExaminationList.ExamInfo(iExamIndex).sExamTyp
                    dr("Comment") = ExaminationList.ExamInfo(iExamIndex).sInfoText
                    dr("Result") = ExaminationList.ExamInfo(iExamIndex).sResult
                    dr("Correction") = ExaminationList.ExamInfo(iExamIndex).sCorrection
                    dr("BitmapFile") = ExaminationList.ExamInfo(iExamIndex).sBMPFile
                    dr("ExamIndex") = iExamIndex
                    dt.Rows.Add(dr)
                End If
            Next
            StoreAdapter.Update(ds, "DT_Examinations")
        Catch ex As Exception
            ExceptionMessage(ex, "UpdateExaminationDatabaseFromExaminationView", False)
        End Try
    End Sub


    ''' <summary>
    ''' Command-based replacement on one connection, closed in Finally: a DELETE for the selected
    ''' patient, then one INSERT per entry not flagged deleted. It stores only the date part of
    ''' DateOfExam, so a 14:07 exam is saved at midnight. Correction and BitmapFile are not written.
    ''' Text goes through KillApostrophe, and each command gets a 2-second timeout.
    ''' </summary>
    Private Sub UpdateExaminationDatabaseFromExaminationView_SQL(ExaminationList As Examination)
        Dim iExamIndex As Integer
        Dim MyConnection As OleDbConnection
        Dim MyExamCommand As OleDbCommand
        Dim sDatabase As String
        Dim sSQL As String
        Dim selectedRows = DataGridView_Patients.SelectedRows
        ' Does nothing unless exactly one patient row is selected, since the InternalID is read
        ' from that row.
        If selectedRows.Count <> 1 Then Exit Sub

        sDatabase = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
        sSQL = "SELECT * FROM tblExamination"
        MyConnection = New OleDbConnection(sDatabase)
        MyConnection.Open()
        Try

        sSQL = "DELETE FROM tblExamination WHERE InternalID = ?"
        MyExamCommand = New OleDbCommand(sSQL, MyConnection)
        ' OleDb binds ? placeholders by position, not by name, so the AddWithValue calls must
        ' follow the column order of each statement.
        MyExamCommand.Parameters.AddWithValue("InternalID", selectedRows(0).Cells("InternalID").Value)
        MyExamCommand.CommandTimeout = 2
        MyExamCommand.ExecuteNonQuery()

        For iExamIndex = 1 To ExaminationList.iExamCount
            If Not ExaminationList.ExamInfo(iExamIndex).boolIsDeleted Then
                sSQL = "INSERT INTO tblExamination ( InternalID, Eye, DeviceNumber, DateOfExam, ExamTyp, Comment, Result, ExamIndex ) VALUES ( ?, ?, ?, ?, ?, ?, ?, ? );"
                MyExamCommand = New OleDbCommand(sSQL, MyConnection)
                MyExamCommand.Parameters.AddWithValue("InternalID", selectedRows(0).Cells("InternalID").Value)
                MyExamCommand.Parameters.AddWithValue("Eye", ExaminationList.ExamInfo(iExamIndex).bEye)
                MyExamCommand.Parameters.AddWithValue("DeviceNumber", ExaminationList.ExamInfo(iExamIndex).bDevice)
                MyExamCommand.Parameters.AddWithValue("DateOfExam", ExaminationList.ExamInfo(iExamIndex).dExamDate.Date)
                MyExamCommand.Parameters.AddWithValue("ExamTyp", KillApostrophe(ExaminationList.ExamInfo(iExamIndex).sExamTyp))
                MyExamCommand.Parameters.AddWithValue("Comment", KillApostrophe(ExaminationList.ExamInfo(iExamIndex).sInfoText))
                MyExamCommand.Parameters.AddWithValue("Result", KillApostrophe(ExaminationList.ExamInfo(iExamIndex).sResult))
                MyExamCommand.Parameters.AddWithValue("ExamIndex", iExamIndex)
                MyExamCommand.CommandTimeout = 2
                MyExamCommand.ExecuteNonQuery()
            End If
        Next
        Finally
        MyConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Copies sTxt character by character with the 1-based Mid, leaving out every single
    ''' apostrophe; "O'Neil" becomes "ONeil". Len of an empty string or Nothing is 0, so both return
    ''' an empty string.
    ''' </summary>
    Private Function KillApostrophe(sTxt As String) As String
        Dim sTempString As String
        Dim sHoldTxt As String
        Dim iIndex As Integer

        ' make sure there is a fail safe
        sHoldTxt = ""
        For iIndex = 1 To Len(sTxt)
            sTempString = Mid(sTxt, iIndex, 1)
            If sTempString <> "'" Then sHoldTxt = sHoldTxt + sTempString
        Next

        KillApostrophe = sHoldTxt
    End Function

End Class
