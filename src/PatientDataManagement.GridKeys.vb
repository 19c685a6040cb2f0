' Handles keys in the two grids of the patient management form. The examination grid shows help
' (F1), shows exam details (F2), and moves (F6) or copies (F12) the selected exams to another
' patient file. The patient grid runs maintenance commands on F-keys and jumps to a last name when
' a letter is typed. Several commands run only while Label_Pi is visible; CheckMasterMode makes it
' visible when the keys L, U and S are typed in the patient grid. A move or copy merges the exams
' into a temporary copy of the target file, copies that copy back over the target, and for a move
' then deletes the exams from the source.
Imports System.IO

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because this handler is attached, the grid does not raise its own error dialog. The fixed
    ''' text is shown only when SHOW_ERROR is set; otherwise the error is dropped silently.
    ''' </summary>
    Private Sub DataGridView_ExaminationList_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView_ExaminationList.DataError
        If SHOW_ERROR Then
            MessageBox.Show("DataError Examinationlist")
        End If
    End Sub


    ''' <summary>
    ''' Each key is tested with a separate If, so a new key is added as another independent block.
    ''' bytCopyMove turns the F6 and F12 presses into one shared move/copy path below.
    ''' </summary>
    Private Sub DataGridView_ExaminationList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView_ExaminationList.KeyUp
        Dim boolOldWatcherMode As Boolean
        Dim i As Integer
        Dim oRow As DataGridViewRow
        Dim oCell As DataGridViewCell
        Dim oSelectedRows As DataGridViewSelectedRowCollection
        Dim sSourcePatient As String = ""
        Dim sInfoSourcePatient As String
        Dim sTargetPatient As String = ""
        Dim sTargetFile As String = ""
        Dim sInfoTargetPatient As String = ""
        Dim iDateField As Integer = 0
        Dim boolDateAdded As Boolean = True
        ' 0 means no action, 1 means move (F6) and 2 means copy (F12). The value is passed on as
        ' MoveExam.bytCopyMode and selects the MergePatFile arguments below.
        Dim bytCopyMove As Byte = 0
        Dim boolExamInfoFound As Boolean
        Dim iLastDeviceID As Integer
        Dim iExamIndex As Integer

        If e.KeyCode = Keys.F1 Then
            ShowHelp()
        End If

        If e.KeyCode = Keys.F2 Then
            If Label_Pi.Visible Then
                oSelectedRows = DataGridView_ExaminationList.SelectedRows
                If oSelectedRows.Count = 1 AndAlso DataGridView_Patients.SelectedRows.Count = 1 Then
                    ' Show information and DeviceID of selected exam
                    Dim tmpExam As Examination = GetExaminationInfo(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & DataGridView_Patients.SelectedRows(0).Cells("FileName").Value.ToString, boolExamInfoFound)
                    ' The exam array is indexed by the row's "Index" column, not by its grid
                    ' position, so sorting the grid does not change which exam is shown.
                    If boolExamInfoFound Then
                        iExamIndex = oSelectedRows(0).Cells("Index").Value
                        iLastDeviceID = oSelectedRows(0).Cells("DeviceID").Value
                        Dim sInfo As String = tmpExam.ExamInfo(iExamIndex).sBMPFile
                        ' The bitmap line is added only when a file name is stored; an exam
                        ' without one shows just "DeviceID=" and the number.
                        If "" <> sInfo Then sInfo = "BitmapFile=" & sInfo & vbCrLf
                        sInfo = sInfo & "DeviceID=" & iLastDeviceID
                        MessageBox.Show(sInfo)
                    End If
                    ' End show info and DeviceID
                End If
            End If
        End If

        If e.KeyCode = Keys.F12 Then
            ' Copy works only while Label_Pi is visible, but move (F6) is always available.
            If Label_Pi.Visible Then bytCopyMove = 2
        End If
        If e.KeyCode = Keys.F6 Then
            bytCopyMove = 1
        End If
        If bytCopyMove > 0 Then
            Me.Cursor = Cursors.WaitCursor
            ' The action needs exactly one patient and at least one exam to be selected; otherwise
            ' only the cursor flips to wait and back.
            If DataGridView_Patients.SelectedRows.Count = 1 AndAlso DataGridView_ExaminationList.SelectedRows.Count > 0 Then
                ' In master mode on non-Win9x platforms the database watcher is paused, so the
                ' file writes below raise no change events while they run. Its previous state is
                ' restored at MoveExam_Exit.
                If GLB_Settings.boolMasterMode And Environment.OSVersion.Platform <> System.PlatformID.Win32Windows Then
                    boolOldWatcherMode = FileSystemWatcher_DatabaseChanged.EnableRaisingEvents
                    FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = False
                End If

                oSelectedRows = DataGridView_ExaminationList.SelectedRows
                ' At most one row is selected here, so the loop just reads the source file name
                ' for the dialog.
                For Each oRow In DataGridView_Patients.SelectedRows
                    sSourcePatient = oRow.Cells("FileName").Value.ToString
                    sInfoSourcePatient = oRow.Cells("LastName").Value.ToString & ", " & oRow.Cells("FirstName").Value.ToString & ", " & Format(oRow.Cells("DateOfBirth").Value, System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern) & ", " & oRow.Cells("ExternalID").Value.ToString
                Next
                MoveExam.bytCopyMode = bytCopyMove
                If oSelectedRows.Count = 1 Then
                    iDateField = 0
                    MoveExam.sExamInfo = ""
                    boolDateAdded = True
                    ' Joins the visible, non-empty cell values into the dialog text. Of
                    ' consecutive DateTime cells, the second is skipped. For example, with columns
                    ' Date, Time (DateTime) and Eye, the text gets the date and the eye but not
                    ' the time.
                    For Each oCell In oSelectedRows(0).Cells
                        If oCell.ValueType.ToString = "System.DateTime" Then
                            iDateField += 1
                            If iDateField = 2 Then boolDateAdded = False
                        Else
                            boolDateAdded = True
                        End If
                        If oCell.Visible And (oCell.Value.ToString <> "") And boolDateAdded Then
                            MoveExam.sExamInfo = MoveExam.sExamInfo & oCell.Value.ToString & ", "
                        End If
                    Next
                    ' Removes the trailing ", " left after the last value.
                    MoveExam.sExamInfo = Mid(MoveExam.sExamInfo, 1, MoveExam.sExamInfo.Length - 2)
                Else
                    ' With several exams selected, the dialog shows a count such as "3
                    ' examinations selected" instead of the field values.
                    MoveExam.sExamInfo = oSelectedRows.Count.ToString & " " & Language.T(3264, "examinations selected")
                End If

                If sSourcePatient <> "" Then
                    MoveExam.sSourcePatient = sSourcePatient
                    If MoveExam.ShowDialog = MsgBoxResult.Ok Then
                        ' Both exits jump to MoveExam_Exit, so the watcher state is restored even
                        ' when nothing is moved.
                        If MoveExam.sTargetPatient = "" Then GoTo MoveExam_Exit
                        If MoveExam.sSourcePatient = MoveExam.sTargetPatient Then GoTo MoveExam_Exit
                        If MoveExam.sTargetPatient <> "" Then
                            ' GetTempFileName creates an empty file. It is deleted because the
                            ' File.Copy below does not overwrite and would fail if the file
                            ' existed.
                            sTargetFile = Path.GetTempFileName
                            If File.Exists(sTargetFile) Then File.Delete(sTargetFile)

                            sInfoTargetPatient = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & MoveExam.sTargetPatient
                            ' The merge works on a copy of the target, so the real target file is
                            ' replaced only after the merge has finished.
                            File.Copy(sInfoTargetPatient, sTargetFile)
                            ' Collects the "Index" value of each selected exam; i starts at zero.
                            ' For example, rows with indices 4, 7 and 9 give {4, 7, 9}. The same
                            ' array selects what is merged and, for a move, what is deleted.
                            Dim iIndices() As Integer = Nothing
                            For Each oRow In oSelectedRows
                                ReDim Preserve iIndices(i)
                                iIndices(i) = oRow.Cells("Index").Value

                                i += 1
                            Next
                            ' The two calls differ only in the seventh argument (True for move,
                            ' False for copy) and in the audit-log mode.
                            If bytCopyMove = 1 Then
                                TempPat.MergePatFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sSourcePatient, sTargetFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, iIndices, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.MoveExam)
                            Else
                                TempPat.MergePatFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sSourcePatient, sTargetFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, iIndices, True, False, False, False, "", False, False, TempPat.MergePatAuditLogMode.CopyExam)
                            End If
                            File.Copy(sTargetFile, sInfoTargetPatient, True)
                            ' Source exams are deleted only after the target file has been written
                            ' back. The timer then refreshes the exam view, which no longer lists
                            ' them.
                            If bytCopyMove = 1 Then
                                LogInfoMessage("MoveExam DeleteExamination: >" & sSourcePatient & "<")
                                TempPat.DeleteExamination(sSourcePatient, iIndices, True)
                                Timer_UpdateExaminationViewFast.Enabled = True
                            End If
                            File.Delete(sTargetFile)
                        End If
                    End If
                End If
' Reached both by normal flow and by the GoTo exits above.
MoveExam_Exit:
                If GLB_Settings.boolMasterMode And Environment.OSVersion.Platform <> System.PlatformID.Win32Windows Then
                    FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = boolOldWatcherMode
                End If
            End If
            Me.Cursor = Cursors.Arrow
        End If

    End Sub


    ''' <summary>
    ''' The static counter keeps its value between key presses. L from 0 gives 1, U from 1 gives 2,
    ''' and S at 2 shows Label_Pi; L or U out of sequence resets to 0. Other letters and digits
    ''' leave the counter unchanged, so L, X, U, S still succeeds. Nothing here hides the label
    ''' again.
    ''' </summary>
    Private Sub CheckMasterMode(ByVal e As System.Windows.Forms.Keys)
        Static iMasterModeCount As Integer = 0

        Select Case e
            Case Keys.L
                If iMasterModeCount = 0 Then iMasterModeCount = 1 Else iMasterModeCount = 0
            Case Keys.U
                If iMasterModeCount = 1 Then iMasterModeCount = 2 Else iMasterModeCount = 0
            Case Keys.S
                If iMasterModeCount = 2 Then
                    iMasterModeCount = 0
                    Label_Pi.Visible = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The help text has extra lines when Label_Pi is visible or F10 is enabled, matching the
    ''' conditions used in the key handlers.
    ''' </summary>
    Private Sub ShowHelp()
        Dim Text As String

        Text = Language.T(3451, "Focus patientenlist") & ":" & vbCrLf & vbCrLf
        Text = Text & Language.T(3464, "Ctrl") & "+F - " & Language.T(3459, "Search window") & vbCrLf
        If Label_Pi.Visible Then
            Text = Text & "F2 - Show filename of selected patient" & vbCrLf
        End If
        Text = Text & "F5 - " & Language.T(3452, "Reread current database") & vbCrLf
        If Label_Pi.Visible Then
            Text = Text & "F7 - " & Language.T(3458, "Rename patients without codepage (GO 2.x)") & vbCrLf
            Text = Text & Language.T(3470, "Alt") & "+F7 - " & Language.T(3471, "Rename patients by remapping codepages") & vbCrLf
            Text = Text & Language.T(3464, "Ctrl") & "+F7 - " & Language.T(3463, "Clear patient IDs") & vbCrLf
            Text = Text & "F8 - " & Language.T(3457, "Database - Oem2Ansi") & vbCrLf
            Text = Text & "F9 - " & Language.T(3456, "Merge Database - Ignore ID") & vbCrLf
            Text = Text & Language.T(3466, "Shift") & "+F9 - Create udm-files from database" & vbCrLf
        End If
        If GLB_Settings.boolF10Enabled Then
            Text = Text & "F10 - " & Language.T(3453, "Initialise current database") & vbCrLf
        End If
        If Label_Pi.Visible Then
            Text = Text & "F11 - " & Language.T(3454, "Various functions according to all patients") & vbCrLf
        Else
            Text = Text & "F11 - " & Language.T(3455, "Call all examinations of all patients") & vbCrLf
        End If
        Text = Text & Language.T(3464, "Ctrl") & "+F11 - " & Language.T(3465, "Same as F11 but starting with selected patient") & vbCrLf
        Text = Text & Language.T(3466, "Shift") & "+F11 - " & Language.T(3467, "F11 selected patients only") & vbCrLf
        Text = Text & vbCrLf & vbCrLf

        Text = Text & Language.T(3460, "Focus examinationlist") & ":" & vbCrLf & vbCrLf
        Text = Text & "F6 - " & Language.T(3461, "Move examinations") & vbCrLf
        If Label_Pi.Visible Then
            Text = Text & "F12 - " & Language.T(3462, "Copy examinations") & vbCrLf
        End If

        MessageBox.Show(Text, Language.T(3450, "Shortcuts"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' F-key commands are ignored in search mode, but the letter/digit jump at the end runs either
    ''' way. The locals hold the ByRef results of GetPatientInfoFromFile.
    ''' </summary>
    Private Sub DataGridView_Patients_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView_Patients.KeyUp
        If Not (GLB_boolSearchMode) Then
            Dim bytSex As Byte
            Dim bytYearIs0Till2099 As Byte
            Dim dtDateOfBirth As DateTime
            Dim iCodepage As Integer
            Dim iNameCodepage As Integer
            Dim strLastName As String
            Dim strFirstName As String
            Dim strExternalID As String
            Dim strComment1 As String
            Dim strComment2 As String
            Dim strComment3 As String
            Dim strComment4 As String
            Dim strComment5 As String

            If e.KeyCode = Keys.F1 Then
                ShowHelp()
            End If

            'Show the filename of selected patients
            If e.KeyCode = Keys.F2 Then
                If Label_Pi.Visible Then
                    If DataGridView_Patients.SelectedRows.Count = 1 Then
                        ' The cell holds a file name relative to the current database's main data
                        ' path.
                        Dim strFilename As String = DataGridView_Patients.SelectedRows(0).Cells("FileName").Value
                        Dim sInfo As String = "FileName = """ & strFilename & """" & vbCrLf

                        strFilename = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & strFilename
                        ' Codepage and Y2K values are added only when the patient file exists;
                        ' otherwise only the name is shown.
                        If File.Exists(strFilename) Then
                            GetPatientInfoFromFile(strFilename, bytSex, strExternalID, strLastName, dtDateOfBirth, strFirstName, strComment1, strComment2, strComment3, strComment4, strComment5, bytYearIs0Till2099, iNameCodepage, iCodepage)
                            sInfo = sInfo & "CodePage=" & iCodepage & vbCrLf
                            sInfo = sInfo & "Y2K=" & bytYearIs0Till2099 & vbCrLf
                        End If

                        MessageBox.Show(sInfo, "Fileinformtion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If


            ' The key event arguments are passed through as the click handler's EventArgs.
            If e.KeyCode = Keys.F AndAlso e.Control Then
                btn_Search_Click(sender, e)
            End If

            If e.KeyCode = Keys.F5 Then
                ' Clearing the current cell and pumping pending messages before the rebind lets
                ' the grid drop its position first.
                DataGridView_Patients.CurrentCell = Nothing
                System.Windows.Forms.Application.DoEvents()
                ResetDataBinding("")
            End If

            If e.KeyCode = Keys.F7 Then
                If Label_Pi.Visible Then
                    ' Shift+F7 does nothing. Ctrl+F7 clears IDs after confirmation. Alt+F7 asks
                    ' for a codepage: Val gives 0 for non-numeric input, and nothing runs for zero
                    ' or negative values. Plain F7 passes 0.
                    If e.Shift Then Exit Sub
                    If e.Control Then
                        If MessageBox.Show(Language.T(3468, "Clear IDs of all patients?"), Language.T(3463, "Clear patient IDs"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = MsgBoxResult.Yes Then
                            ClearPatientIDs()
                        End If
                    Else
                        If e.Alt Then
                            Dim iRemapCodepage As Integer = Val(InputBox(Language.T(3472, "Enter codepage to remap to system codepage")))
                            If iRemapCodepage > 0 Then RenamePatientsWithoutCodepage(iRemapCodepage)
                        Else
                            RenamePatientsWithoutCodepage(0)
                        End If
                    End If
                End If
            End If

            If e.KeyCode = Keys.F8 Then
                If Label_Pi.Visible Then
                    RenameAllPatientsOem2Ansi()
                End If
            End If
            ' Shift+F9 generates files from the database and Ctrl+F9 adds IDs, each after a Yes
            ' answer. Plain F9 merges at once without asking.
            If e.KeyCode = Keys.F9 Then
                If Label_Pi.Visible Then
                    If e.Shift Then
                        If MessageBox.Show("Generate Patient files from database?", "Generate UDM-files", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = MsgBoxResult.Yes Then
                            Database2UDM()
                        End If
                    ElseIf e.Control Then
                        If MessageBox.Show("Add increment ID?", "Automatic ID", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = MsgBoxResult.Yes Then
                            AddAutoID()
                        End If
                    Else
                        MergePatientsIgnoreID()
                    End If
                End If
            End If
            ' Shift+F10 rebuilds the patient files. Plain F10 runs the FirstStart dialog and then
            ' rebinds the grid, the same final steps RebuildPatientFilesFromDatabase ends with.
            If e.KeyCode = Keys.F10 Then
                If GLB_Settings.boolF10Enabled Then
                    If e.Shift Then
                        If MessageBox.Show("Rebuild patient files?", "Rebuild current patient folder", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = MsgBoxResult.Yes Then
                            RebuildPatientFilesFromDatabase()
                        End If
                    Else
                        If MessageBox.Show(Language.T(3469, "Rebuild database?"), Language.T(3453, "Initialise current database"), MessageBoxButtons.YesNo, MessageBoxIcon.Information) = MsgBoxResult.Yes Then
                            Dim tmpFirstStart As New FirstStart()
                            tmpFirstStart.ShowDialog()
                            ResetDataBinding("")
                        End If
                    End If
                End If
            End If
            ' The mode passed is 2 for Shift, 1 for Ctrl and 0 for plain F11, matching the help
            ' entries for selected patients only, starting at the selection, and all patients.
            If e.KeyCode = Keys.F11 Then
                If e.Shift Then
                    CallAllPatients(2)
                ElseIf e.Control Then
                    CallAllPatients(1)
                Else
                    CallAllPatients(0)
                End If
            End If
        End If

        '65 to 90 ABC / Key Codes
        '48 to 57 0-9 / Key Codes
        If (e.KeyCode >= 65 And e.KeyCode <= 90) Or (e.KeyCode >= 48 And e.KeyCode <= 57) Then
            ' Every letter or digit also advances or resets the master-mode sequence, whether or
            ' not a matching row is found.
            CheckMasterMode(e.KeyCode)

            If DataGridView_Patients.Rows.Count > 0 Then
                Dim boolFound As Boolean
                Dim i As Integer
                Dim I2 As Integer
                Dim strEntry As String
                Dim strChar As String

                Me.Cursor = Cursors.WaitCursor

                ' Letter key codes equal the upper-case ASCII codes, so a typed "m" gives code 77
                ' and "M". Digits give "0" to "9", and names are upper-cased before comparing.
                strChar = CType(Chr(e.KeyCode), String)
                ' The jump runs only while the LastName column is shown.
                If DataGridView_Patients.Columns.Item("LastName").Visible Then
                    boolFound = False
                    I2 = 0
                    ' Linear scan that stops at the first row whose last name starts with the
                    ' typed character. An empty name gives "" and never matches.
                    For i = 0 To DataGridView_Patients.Rows.Count - 1
                        strEntry = Mid(Convert.ToString(DataGridView_Patients.Rows(i).Cells("LastName").Value), 1, 1).ToUpper
                        If strEntry = strChar Then
                            boolFound = True
                            I2 = i
                        End If
                        If boolFound Then Exit For
                    Next
                    If boolFound Then
                        DataGridView_Patients.ClearSelection()
                        DataGridView_Patients.Rows(I2).Selected = True
                        ' Making a displayed cell current scrolls the found row into view;
                        ' selection alone would not.
                        DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(I2).Cells(DataGridView_Patients.FirstDisplayedScrollingColumnIndex)
                    End If
                End If
                Me.Cursor = Cursors.Arrow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rewrites every patient file from the values shown in the grid and keeps each file's existing
    ''' content by merging it in. It then rebuilds the database through FirstStart. A grid with a
    ''' single row is left untouched, because the check needs more than one row.
    ''' </summary>
    Sub RebuildPatientFilesFromDatabase()
        Dim i As Integer
        Dim bytSex As Byte
        Dim dtDateOfBirth As DateTime
        Dim iCodepage As Integer = 0
        Dim iNameCodepage As Integer
        Dim sLastName As String
        Dim sFirstName As String
        Dim sExternalID As String
        Dim sComment1 As String
        Dim sComment2 As String
        Dim sComment3 As String
        Dim sComment4 As String
        Dim sComment5 As String
        Dim sFilename As String
        Dim sTempFile As String
        Dim sSplit() As String
        Dim tmpFirstStart As FirstStart

        If DataGridView_Patients.Rows.Count > 1 Then
            ' The name codepage comes from the standard setting, while the file codepage is passed
            ' as 0.
            iNameCodepage = GLB_Settings.uiStandardCodepage
            ToolStripProgressBar_Main.Maximum = DataGridView_Patients.Rows.Count
            Me.Cursor = Cursors.WaitCursor
            ' The loop counts from 1 so the progress bar reaches its Maximum; rows are read at i -
            ' 1.
            For i = 1 To DataGridView_Patients.Rows.Count

                ToolStripProgressBar_Main.Value = i
                sLastName = DataGridView_Patients.Rows(i - 1).Cells("LastName").Value.ToString
                sFirstName = DataGridView_Patients.Rows(i - 1).Cells("FirstName").Value.ToString
                sExternalID = DataGridView_Patients.Rows(i - 1).Cells("ExternalID").Value.ToString
                bytSex = DataGridView_Patients.Rows(i - 1).Cells("Sex").Value
                sComment1 = DataGridView_Patients.Rows(i - 1).Cells("Comment1").Value.ToString
                sComment2 = DataGridView_Patients.Rows(i - 1).Cells("Comment2").Value.ToString
                sComment3 = DataGridView_Patients.Rows(i - 1).Cells("Comment3").Value.ToString
                sComment4 = DataGridView_Patients.Rows(i - 1).Cells("Comment4").Value.ToString
                sComment5 = DataGridView_Patients.Rows(i - 1).Cells("Comment5").Value.ToString
                dtDateOfBirth = DataGridView_Patients.Rows(i - 1).Cells("DateOfBirth").Value
                sFilename = DataGridView_Patients.Rows(i - 1).Cells("FileName").Value.ToString

                ' If Comment3 is set and Comment5 splits on ";" into exactly three parts, Comment3
                ' becomes the external ID and the first two parts become the last and first names;
                ' both comments are then cleared. For example, "L;F;X" or "L;F;" gives last name
                ' "L" and first name "F", while "L;F" is left unchanged.
                If "" <> sComment3 Then
                    sSplit = sComment5.Split(New Char() {CType(";", Char)})
                    If sSplit.Length = 3 Then
                        sExternalID = sComment3
                        sComment3 = ""
                        sComment5 = ""
                        sLastName = sSplit(0)
                        sFirstName = sSplit(1)
                    End If
                End If
                ' The temporary file is removed so GeneratePatientFile starts from no file.
                sTempFile = System.IO.Path.GetTempFileName
                If File.Exists(sTempFile) Then File.Delete(sTempFile)

                TempPat.GeneratePatientFile(sTempFile, bytSex, sLastName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, dtDateOfBirth, iCodepage, iNameCodepage)

                ' An existing patient file is merged into the new file, with no index list and no
                ' audit log, and then deleted. The new file then takes its place under the same
                ' name.
                If File.Exists(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFilename) Then
                    TempPat.MergePatFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFilename, sTempFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                    File.Delete(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFilename)
                End If

                ' The overwrite flag lets this copy also replace a file that was not there to
                ' delete.
                File.Copy(sTempFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFilename, True)

                File.Delete(sTempFile)
            Next
            ToolStripProgressBar_Main.Value = 0

            ' The database is rebuilt and the grid rebound only after every file has been
            ' rewritten.
            tmpFirstStart = New FirstStart
            tmpFirstStart.ShowDialog()
            ResetDataBinding("")
            Me.Cursor = Cursors.Default
            MessageBox.Show("Finished")
        End If
    End Sub

End Class
