' Handles the edit side of the patient management form: creating and renaming patients, switching
' the form between a browse layout and an edit layout, checking the typed data, and storing each
' patient both as a tblPatient row and as a patient file in the used database's data path, with an
' audit entry for each save. The New and Rename buttons set GLB_iSaveStatus (0 for new, 1 for
' rename) and call DisableElements. Save then runs SavePatient, which uses EvaluateDOB and
' finishes with EnableElements. Cancel restores the browse layout without saving. The
' database-changed watcher is switched off while a patient is being edited or saved, and
' EnableFileSystemWatcherDB turns it back on. GLB_RenameRow and GLB_sOldFileName carry the rename
' target from the Rename click to SavePatient.
Option Explicit On
Option Strict Off

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Data.OleDb

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

#Region "WindowsResize"

    ''' <summary>
    ''' Relays the splitter move to the resize handler, then stores the splitter position as a share
    ''' of the width. For example, a distance of 300 on a 1200-pixel-wide container stores 0.25.
    ''' </summary>
    Private Sub SplitContainer_Main_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer_Main.SplitterMoved
        PatientDataManagement_Resize(sender, e)
        Main.GLB_Settings.dMainSplitRatio = CDbl(SplitContainer_Main.SplitterDistance) / SplitContainer_Main.Width
    End Sub

#End Region


    Private Sub btn_RenamePatient_Click(sender As Object, e As EventArgs) Handles btn_RenamePatient.Click
        Dim row As DataGridViewRow
        Dim i As Integer
        Dim iResult As DialogResult
        Dim selectedRowCollection As DataGridViewSelectedRowCollection

        ' Counts the selected rows by hand. Renaming goes ahead only when exactly one row is
        ' selected.
        i = 0
        ' Watcher events stop here. If editing starts, they stay off until Save or Cancel
        ' re-enables them. Otherwise the last line of this handler turns them back on.
        FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = False
        selectedRowCollection = DataGridView_Patients.SelectedRows
        For Each row In selectedRowCollection
            i = i + 1
        Next

        If i = 1 Then
            iResult = MessageBox.Show(Language.T(1622, "Are you sure you want to change this patients information?"), Language.T(1621, "Change patient data"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If iResult = DialogResult.Yes Then
                If ed_LastName.Text = "" Then
                    UpdateExaminationView(False)
                End If
                ' Stores the row and its patient file name for SavePatient. In rename mode it
                ' reads the InternalID from this row and later merges and deletes the old file.
                GLB_RenameRow = selectedRowCollection(0)
                GLB_sOldFileName = CStr(DataGridView_Patients.Rows(GLB_RenameRow.Index).Cells("FileName").Value)
                ' A value of 1 switches SavePatient into rename mode.
                GLB_iSaveStatus = 1
                DisableElements()
                ' DisableElements hides the date picker and shows the free-text DOB box, so the
                ' box is filled from the picker's current date before editing.
                TextBox_DOB.Text = DateTimePicker_DOB.Value.ToShortDateString
                btn_SavePatient.Visible = True
                btn_Cancel.Visible = True

                btn_Search.Visible = False
                btn_RenamePatient.Visible = False
                setNewPatientVisible(False)
                Button_CheckMWL.Visible = False
                ed_LastName.Focus()
            End If
        End If
        ' When the count is not 1, iResult keeps its default None, so this condition is true and
        ' the watcher is turned back on.
        If Not (i = 1 AndAlso iResult = DialogResult.Yes) Then EnableFileSystemWatcherDB()
    End Sub

    Private Sub btn_NewPatient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_NewPatient.Click
        ' Resets the patient filter to index 0 and refreshes the list before the new entry starts.
        Main.GLB_Settings.iPatientFilterIndex = 0
        RefreshPatientList(Main.GLB_Settings.iPatientFilterIndex, -1)
        ' A value of 0 selects new-patient mode in SavePatient and PatientCreated in the audit
        ' log.
        GLB_iSaveStatus = 0
        DisableElements()

        btn_Cancel.Visible = True
        btn_SavePatient.Visible = True
        ' Starts at index 0. This also keeps CByte(SelectedIndex) in the save handler from seeing
        ' -1.
        ComboBox_Sex.SelectedIndex = 0

        ' This is a late-bound call under Option Strict Off. While Ctrl is held, the fields keep
        ' their current contents as a starting point instead of being cleared.
        If Not (sender.ModifierKeys = Keys.Control) Then
            ClearPatient()
        End If

        ' Smartcard evaluation stays off until Save or Cancel sets it back to True.
        GLB_boolEvaluateSmartcard = False

        btn_Search.Visible = False
        btn_RenamePatient.Visible = False
        setNewPatientVisible(False)
        EnableSearchModeNewPatient()

        ed_LastName.Focus()
    End Sub

    ''' <summary>
    ''' Puts the form into the edit layout. It locks the grids, the import/export/delete actions,
    ''' settings, backup, the device buttons and the patient filter, and it unlocks the patient
    ''' fields. The date picker is swapped for the free-text DOB box so any typed form can reach
    ''' EvaluateDOB.
    ''' </summary>
    Public Sub DisableElements()
        DataGridView_Patients.Enabled = False
        DataGridView_ExaminationList.Enabled = False
        btn_Import.Enabled = False
        btn_Export.Enabled = False
        btn_ExportMinetia.Enabled = False
        btn_DeleteExamination.Enabled = False
        btn_DeletePatient.Enabled = False

        btn_Settings.Enabled = False
        Button_Backup.Enabled = False
        btn_Device1.Enabled = False
        btn_Device2.Enabled = False
        btn_Device3.Enabled = False
        btn_Device4.Enabled = False
        btn_Device5.Enabled = False
        btn_Device6.Enabled = False
        btn_Device7.Enabled = False
        btn_Device8.Enabled = False
        btn_Device9.Enabled = False

        ComboBox_Sex.Enabled = True
        ed_LastName.ReadOnly = False : ed_FirstName.ReadOnly = False : ed_ID.ReadOnly = False
        DateTimePicker_DOB.Enabled = False : DateTimePicker_DOB.Visible = False
        TextBox_DOB.Enabled = True : TextBox_DOB.Visible = True : TextBox_DOB.ReadOnly = False
        TextBox_Option1.ReadOnly = False : TextBox_Option2.ReadOnly = False : TextBox_Option3.ReadOnly = False
        TextBox_Option4.ReadOnly = False : TextBox_Option5.ReadOnly = False
        GroupBox_PatientFilter.Enabled = False


    End Sub

    ''' <summary>
    ''' Reverses DisableElements for the browse layout. The patient fields become read-only again
    ''' and the DOB stays shown as the read-only text box, not the picker.
    ''' </summary>
    Private Sub EnableElements()
        DataGridView_Patients.Enabled = True
        DataGridView_ExaminationList.Enabled = True
        btn_Import.Enabled = True
        btn_Export.Enabled = True
        btn_ExportMinetia.Enabled = True
        btn_DeleteExamination.Enabled = True
        btn_DeletePatient.Enabled = True

        ' Settings is enabled and shown only when GLB_boolLUSettings is True. Otherwise it stays
        ' as DisableElements left it.
        If GLB_boolLUSettings = True Then
            btn_Settings.Enabled = True
            btn_Settings.Visible = True
        End If
        Button_Backup.Enabled = True
        btn_Device1.Enabled = True
        btn_Device2.Enabled = True
        btn_Device3.Enabled = True
        btn_Device4.Enabled = True
        btn_Device5.Enabled = True
        btn_Device6.Enabled = True
        btn_Device7.Enabled = True
        btn_Device8.Enabled = True
        btn_Device9.Enabled = True

        ComboBox_Sex.Enabled = False
        ed_LastName.ReadOnly = True : ed_FirstName.ReadOnly = True : ed_ID.ReadOnly = True
        DateTimePicker_DOB.Visible = False
        TextBox_DOB.Visible = True
        TextBox_DOB.ReadOnly = True
        TextBox_DOB.Enabled = True
        TextBox_Option1.ReadOnly = True : TextBox_Option2.ReadOnly = True : TextBox_Option3.ReadOnly = True
        TextBox_Option4.ReadOnly = True : TextBox_Option5.ReadOnly = True
        GroupBox_PatientFilter.Enabled = True

    End Sub

    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        Dim row As DataGridViewRow
        Dim id As Integer

        row = New DataGridViewRow
        id = -1
        Dim selectedRowCollection As DataGridViewSelectedRowCollection
        Dim sFileName As String = "", iInternalID As Integer = -1

        Dim boolSpecDOB As Boolean

        ' The picker is hidden in the edit layout, so this flag tells whether the edit controls
        ' need to be restored below.
        boolSpecDOB = (DateTimePicker_DOB.Visible = False)

        CheckBox_ExtendedSearch.Checked = False

        ' In search mode, the InternalID of the first selected row is passed to DisableSearchMode,
        ' or -1 when nothing is selected. The selection is cleared first.
        If GLB_boolSearchMode = True Then
            selectedRowCollection = DataGridView_Patients.SelectedRows
            If selectedRowCollection.Count > 0 Then
                row = selectedRowCollection(0)
                sFileName = CStr(row.Cells("FileName").Value)
                iInternalID = CInt(row.Cells("InternalID").Value)
            End If
            DataGridView_Patients.ClearSelection()
            DisableSearchMode(iInternalID)
            PatientDataManagement_Resize(Me, e)

            ' The browse buttons are restored here only if the edit layout was active when Cancel
            ' was pressed.
            If boolSpecDOB = True Then
                EnableElements()
                btn_SavePatient.Visible = False
                btn_Search.Visible = True
                btn_RenamePatient.Visible = True
                setNewPatientVisible(True)

                btn_Cancel.Visible = False
            End If
            Timer_UpdateExaminationViewFast.Enabled = True
        Else

            EnableElements()
            btn_SavePatient.Visible = False
            btn_Search.Visible = True
            btn_RenamePatient.Visible = True
            setNewPatientVisible(True)

            btn_Cancel.Visible = False

            ' Uses And, not AndAlso, so CheckDCMTK is called even when DCMTK is disabled. The
            ' worklist button is shown only when both are true.
            If (Main.GLB_Settings.boolDCMTKenabled And Main.GLB_Settings.CheckDCMTK()) Then
                Button_CheckMWL.Visible = True
            End If
        End If
        ' Cancel always ends an edit: smartcard evaluation and the database watcher come back on
        ' in both branches.
        GLB_boolEvaluateSmartcard = True
        EnableFileSystemWatcherDB()

    End Sub

    ''' <summary>
    ''' Keeps only the ASCII digits, in order. For example, "12.03-1980" gives "12031980", and an
    ''' empty input gives "".
    ''' </summary>
    Private Function OnlyNumbers(ByVal sInputTxt As String) As String
        Dim i As Integer
        Dim ch As String
        Dim Output As String = ""
        Dim LngLen As Integer

        LngLen = Len(sInputTxt)


        For i = 1 To LngLen
            ch = Mid(sInputTxt, i, 1)  ' Every char to check
            Select Case ch
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    Output = Output + ch
            End Select
        Next
        OnlyNumbers = Output
    End Function

    ''' <summary>
    ''' Replaces every non-digit with sChar and keeps the digits. With "/" as sChar, "12.3.80"
    ''' becomes "12/3/80". A one-character sChar keeps the length unchanged.
    ''' </summary>
    Private Function ConvertNotNumbers(sInput As String, sChar As String) As String
        Dim cInputChar As Char
        Dim sOutput As String = ""

        For Each cInputChar In sInput
            Select Case cInputChar
                Case "0"C To "9"C
                    sOutput = sOutput & CStr(cInputChar)
                Case Else
                    sOutput = sOutput & sChar
            End Select
        Next
        Return (sOutput)
    End Function

    ''' <summary>
    ''' Returns True when the text parses as a date, and passes the date out in dDOB. dDOB is Today
    ''' on failure. sFormattedDOB always returns the raw input, which SavePatient shows in its error
    ''' message.
    ''' </summary>
    Private Function EvaluateDOB(sInputDOB As String, ByRef dDOB As DateTime, ByRef sFormattedDOB As String) As Boolean
        Dim bFormatOK As Boolean

        bFormatOK = True
        dDOB = DateTime.Today
        sFormattedDOB = sInputDOB
        Dim sCulture As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        Dim sDateSeparator As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator

        ' Any typed separator becomes the current culture's separator. For example, "12-03-1980"
        ' turns into "12.03.1980" under a culture using ".".
        sInputDOB = ConvertNotNumbers(sInputDOB, sDateSeparator)

        ' Input made only of digits gets separators added by position. A pattern starting with "y"
        ' is split 4-2-4 ("19800312" becomes "1980-03-12" with "-"). Any other pattern is split
        ' 2-2-4 ("12031980" becomes "12.03.1980").
        If InStr(sInputDOB, sDateSeparator) = 0 Then
            If InStr(sCulture, "y") = 1 Then
                sInputDOB = Mid(sInputDOB, 1, 4) & sDateSeparator & Mid(sInputDOB, 5, 2) & sDateSeparator & Mid(sInputDOB, 7, 4)
            Else
                sInputDOB = Mid(sInputDOB, 1, 2) & sDateSeparator & Mid(sInputDOB, 3, 2) & sDateSeparator & Mid(sInputDOB, 5, 4)
            End If
        End If

        Try
            ' Parsing uses the current culture. A date later than now is moved back exactly 100
            ' years, so 2030-05-01 becomes 1930-05-01.
            dDOB = Date.Parse(sInputDOB)
            If dDOB > DateTime.Now Then
                ' Too Unbelievable but could be set to previous century
                dDOB = dDOB.AddYears(-100)
            End If
            bFormatOK = True
        Catch ex As Exception
            ' A parse failure is reported through ExceptionMessage with the converted text, and
            ' False is returned. Nothing is thrown to the caller.
            ExceptionMessage(ex, "Evaluate DOB failed: >" & sInputDOB & "<", False)
            bFormatOK = False
        End Try

        If bFormatOK Then
            If dDOB < Date.MinValue Then
                bFormatOK = False
            End If
            If dDOB > Date.MaxValue Then
                bFormatOK = False
            End If
        End If
        Return (bFormatOK)
    End Function

    ''' <summary>
    ''' Checks and stores one patient and returns True only when it was written. In new mode
    ''' (GLB_iSaveStatus 0) it adds a tblPatient row and a patient file. In rename mode (1) it first
    ''' deletes the old row, merges the old patient file into the new one and deletes the old file.
    ''' An audit entry is written whenever the name checks pass, whether the save succeeds or fails.
    ''' </summary>
    Private Function SavePatient(bShowMessages As Boolean, sLastName As String, sFirstName As String, sID As String, sDOB As String, bSex As Byte, sComment1 As String, sComment2 As String, sComment3 As String, sComment4 As String, sComment5 As String) As Boolean
        ' *** Save Patient Data *** 11.03.2005
        ' ***                   *** 03.09.2009 neuer modus
        ' bShowMessages - bei Ablauf des Timers kein Ausgeben von Messageboxen, 
        ' da dies beim Start des Programms zu unerwünschtem Verhalten führt
        Dim iResult As Object
        Dim oValue As Object
        Dim iSaveStatus As Integer
        Dim bFileNameExist As Boolean
        Dim apdata As System.Data.DataSet
        Dim aptable As System.Data.DataTable
        Dim apcolumn As System.Data.DataColumn
        Dim aprow As System.Data.DataRow
        Dim patcmd As System.Data.OleDb.OleDbCommandBuilder
        Dim patadapter As System.Data.OleDb.OleDbDataAdapter
        Dim dDOB As DateTime
        Dim newrows As Integer
        Dim sFileName As String = ""
        Dim FileName As String
        Dim sFormattedDOB As String = ""
        Dim MPFName As String = "" ' Temp;  equal to Name of Pat.File , Temp File (NachPath)
        Dim savepatid As String
        Dim bPatientExists As Boolean
        Dim internal_ID As Integer
        Dim PatIDs As String = "" ' for Changing Entry in tblPatient
        Dim iCodePage As Integer
        Dim sEncoding As System.Text.Encoding
        Dim entryid As AuditLog.Proband
        Dim PreviousId As AuditLog.Proband
        Dim iRowCount As Integer

        PreviousId = Nothing

        iRowCount = 0
        FileName = "" : savepatid = ""
        apdata = New System.Data.DataSet : sFormattedDOB = ""

        iResult = True

        sEncoding = System.Text.Encoding.Default
        iCodePage = 0 ' Keep Standard
        iCodePage = Main.GLB_Settings.uiStandardCodepage

        ' Limits are 30 characters for each name, 100 for the ID and 50 for each comment. Text
        ' beyond these limits is dropped silently.
        sLastName = VB.Left(sLastName, 30)
        sFirstName = VB.Left(sFirstName, 30)
        sID = VB.Left(sID, 100)

        bFileNameExist = EvaluateDOB(sDOB, dDOB, sFormattedDOB)

        ' Dates earlier than the picker's MinDate are rejected here. Assigning them to
        ' DateTimePicker_DOB.Value further down would throw.
        If dDOB < DateTimePicker_DOB.MinDate Then
            bFileNameExist = False
        End If

        sComment1 = VB.Left(sComment1, 50)
        sComment2 = VB.Left(sComment2, 50)
        sComment3 = VB.Left(sComment3, 50)
        sComment4 = VB.Left(sComment4, 50)
        sComment5 = VB.Left(sComment5, 50)

        If bFileNameExist = False Then
            Me.Cursor = Cursors.Arrow
            If bShowMessages = True Then
                MessageBox.Show(Language.T(1003, "Date:") & " " & sFormattedDOB, Language.T(1002, "Error in date of birth !"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If
            Return (False)
        End If
        iSaveStatus = 0

        ' Empty mandatory comments are checked after the names and overwrite status 1. So when a
        ' name and a mandatory comment are both missing, the "Data incomplete" message is shown.
        If (sLastName = "" Or sFirstName = "") Then
            iSaveStatus = 1
        End If

        If Main.GLB_Settings.boolMandatoryComment(1) And sComment1 = "" Then iSaveStatus = 2
        If Main.GLB_Settings.boolMandatoryComment(2) And sComment2 = "" Then iSaveStatus = 2
        If Main.GLB_Settings.boolMandatoryComment(3) And sComment3 = "" Then iSaveStatus = 2
        If Main.GLB_Settings.boolMandatoryComment(4) And sComment4 = "" Then iSaveStatus = 2
        If Main.GLB_Settings.boolMandatoryComment(5) And sComment5 = "" Then iSaveStatus = 2

        If iSaveStatus = 1 Then
            Me.Cursor = Cursors.Arrow
            If bShowMessages = True Then
                MessageBox.Show(Language.T(1005, "Fields should not be empty."), Language.T(1004, "Error in patientname !"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If
            Return (False)
        End If
        If iSaveStatus = 2 Then
            Me.Cursor = Cursors.Arrow
            If bShowMessages = True Then
                MessageBox.Show(Language.T(1005, "Fields should not be empty.") & vbCrLf & Language.T(1007, "Please remark to fill out every field set as mandatory (within settings)."), Language.T(1006, "Data incomplete !"), MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End If
            Return (False)
        End If

        DateTimePicker_DOB.Value = dDOB

        If Not sLastName = "" And Not sFirstName = "" And iSaveStatus < 2 Then

            entryid.LastName = sLastName
            entryid.FirstName = sFirstName
            entryid.DateOfBirth = DateTimePicker_DOB.Value
            entryid.Id = sID

            ' PreviousId starts equal to the new identity. Rename mode overwrites it from the
            ' database row so PatientRenamed can log the old and new identity.
            PreviousId = entryid

            If GLB_iSaveStatus = 1 Then
                bPatientExists = TempPat.GetHashFileNameRename(FileName, GLB_sOldFileName, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\", sLastName, sFirstName, DateTimePicker_DOB.Value, sID)
                ' A rename that leads to the same file name as the old one is not treated as a
                ' clash with another patient.
                If FileName = GLB_sOldFileName Then
                    bPatientExists = False
                End If
            Else
                bPatientExists = TempPat.GetHashFileName(FileName, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\", sLastName, sFirstName, DateTimePicker_DOB.Value, sID)
            End If

            ' A clash only sets the result to False. The code below still logs it as a failed
            ' create or rename.
            If bPatientExists = True Then
                If bShowMessages Then MessageBox.Show(Language.T(1620, "Patient already exist"))
                iResult = False
            Else
                If GLB_iSaveStatus = 1 Then
                    ' Eintrag in DB umbenennen , Alten Patienten entfernen
                    internal_ID = DataGridView_Patients.Rows(GLB_RenameRow.Index).Cells("InternalID").Value
                    patadapter = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" & Format(internal_ID, ""), GLB_objConn)
                    patcmd = New System.Data.OleDb.OleDbCommandBuilder(patadapter)
                    patadapter.Fill(apdata, "tblPatient")

                    aptable = apdata.Tables("tblPatient")

                    For Each aprow In aptable.Rows
                        apcolumn = aptable.Columns("LastName")
                        oValue = aprow.Item("LastName")
                        PreviousId.LastName = Trim(TempPat.ztrim(oValue.ToString))
                        apcolumn = aptable.Columns("FirstName")
                        oValue = aprow.Item("FirstName")
                        PreviousId.FirstName = Trim(TempPat.ztrim(oValue.ToString))
                        apcolumn = aptable.Columns("DateOfBirth")
                        PreviousId.DateOfBirth = aprow.Item("DateOfBirth")
                        apcolumn = aptable.Columns("ExternalID")
                        oValue = aprow.Item("ExternalID")
                        PreviousId.Id = Trim(TempPat.ztrim(oValue.ToString))
                    Next
                    aptable.Rows(0).Delete()
                    patadapter.Update(apdata, "tblPatient")
                End If

                ' Fills the same DataSet table again, this time with all patients. The new row is
                ' added there and written through the builder's INSERT on Update.
                patadapter = New System.Data.OleDb.OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
                patcmd = New System.Data.OleDb.OleDbCommandBuilder(patadapter)
                patadapter.Fill(apdata, "tblPatient")

                aptable = apdata.Tables("tblPatient")

                aprow = aptable.NewRow()

                aprow.Item("Sex") = bSex

                ' Only non-empty strings are assigned, so empty names, ID and comments stay DBNull
                ' in the database.
                If Len(sLastName) Then
                    aprow.Item("LastName") = sLastName
                End If
                If Len(sFirstName) Then
                    aprow.Item("FirstName") = sFirstName
                End If
                aprow.Item("DateOfBirth") = dDOB
                If Len(sID) Then
                    aprow.Item("ExternalID") = sID
                End If
                aprow.Item("FileName") = FileName

                If Len(sComment1) Then
                    aprow.Item("Comment1") = sComment1
                End If
                If Len(sComment2) Then
                    aprow.Item("Comment2") = sComment2
                End If
                If Len(sComment3) Then
                    aprow.Item("Comment3") = sComment3
                End If
                If Len(sComment4) Then
                    aprow.Item("Comment4") = sComment4
                End If
                If Len(sComment5) Then
                    aprow.Item("Comment5") = sComment5
                End If

                aptable.Rows.Add(aprow)
                newrows = patadapter.Update(apdata, "tblPatient")

                ' GetTempFileName creates an empty file. It is deleted so GeneratePatientFile can
                ' write the patient file fresh under that name.
                MPFName = System.IO.Path.GetTempFileName

                If System.IO.File.Exists(MPFName) Then
                    System.IO.File.Delete(MPFName)
                End If

                TempPat.GeneratePatientFile(MPFName, bSex, sLastName, sFirstName, sID, sComment1, sComment2, sComment3, sComment4, sComment5, DateTimePicker_DOB.Value, 0, iCodePage)

                ' On rename, the old patient file is merged into the temporary file, using the
                ' bitmap path as both source and target. The old file is then deleted before the
                ' temporary file is copied in under the new name.
                If GLB_iSaveStatus = 1 Then
                    TempPat.MergePatFile(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & GLB_sOldFileName, MPFName, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                    System.IO.File.Delete(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & GLB_sOldFileName)
                End If
                'es.dat-Kopieren nach SavePat
                System.IO.File.Copy(MPFName, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & FileName, True)
                'es.dat-Löschen von hds.path
                System.IO.File.Delete(MPFName)
                ' Rebinds the grids using the new file name once the row and the file are both in
                ' place.
                ResetDataBinding(FileName)

                TextBox_FileName.Text = FileName

                If System.IO.File.Exists(MPFName) Then
                    System.IO.File.Delete(MPFName)
                End If

            End If

            Dim ok As AuditLog.Status = AuditLog.Status.STATUS_FAILURE
            If iResult Then
                ok = AuditLog.Status.STATUS_SUCCESS
            End If

            ' Status 0 logs a creation. Status 1 logs a rename with the old identity read from the
            ' database.
            If GLB_iSaveStatus = 0 Then
                Main.GLB_AuditLog.PatientCreated(ok, entryid)
            ElseIf GLB_iSaveStatus = 1 Then
                Main.GLB_AuditLog.PatientRenamed(ok, PreviousId, entryid)
            End If


        End If
        Return CBool(iResult)
    End Function

    ''' <summary>
    ''' Reads the edit fields, saves them with messages shown, and returns the form to browse mode
    ''' only on success. On failure the edit layout stays open for correction. The cursor and
    ''' watcher are restored in both cases.
    ''' </summary>
    Private Sub btn_SavePatient_Click(sender As Object, e As EventArgs) Handles btn_SavePatient.Click
        Dim iResult As Object
        Dim iSex As Byte
        Dim sComment1 As String
        Dim sComment2 As String
        Dim sComment3 As String
        Dim sComment4 As String
        Dim sComment5 As String
        Dim sLastname As String
        Dim sFirstName As String
        Dim sID As String
        Dim sDOB As String

        iResult = False
        ' SelectedIndex must be 0 or more. CByte of -1 throws an OverflowException.
        iSex = CByte(ComboBox_Sex.SelectedIndex)
        sLastname = ed_LastName.Text
        sLastname = VB.Left(sLastname, 30)
        sFirstName = ed_FirstName.Text
        sFirstName = VB.Left(sFirstName, 30)
        sID = ed_ID.Text

        sDOB = TextBox_DOB.Text
        sComment1 = TextBox_Option1.Text
        sComment2 = TextBox_Option2.Text
        sComment3 = TextBox_Option3.Text
        sComment4 = TextBox_Option4.Text
        sComment5 = TextBox_Option5.Text

        Me.Cursor = Cursors.WaitCursor

        FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = False

        ' When starting without a patient is allowed and both names are empty, nothing is saved.
        ' The selection is cleared and the click counts as a success.
        If (Main.GLB_Settings.boolAllowStartWithoutPatient And (sFirstName = "") And (sLastname = "")) Then
            ' Function allowed but no patient selected
            DataGridView_Patients.ClearSelection()
            iResult = True
        Else
            If (SavePatient(True, sLastname, sFirstName, sID, sDOB, iSex, sComment1, sComment2, sComment3, sComment4, sComment5)) Then
                iResult = True
            End If
        End If

        ' Success leaves search mode, restores the browse buttons, re-enables smartcard evaluation
        ' and refreshes the examination view.
        If iResult Then
            EnableElements()
            GLB_boolSearchMode = False
            btn_SavePatient.Visible = False
            btn_Search.Visible = True
            btn_RenamePatient.Visible = True
            setNewPatientVisible(True)
            btn_Cancel.Visible = False

            If (Main.GLB_Settings.boolDCMTKenabled And Main.GLB_Settings.CheckDCMTK()) Then
                Button_CheckMWL.Visible = True
            End If
            GLB_boolEvaluateSmartcard = True

            UpdateExaminationView(False)

        End If

        Me.Cursor = Cursors.Arrow
        EnableFileSystemWatcherDB()

    End Sub


    ''' <summary>
    ''' Applies the column visibility settings. Patient grid columns 1 to 4 are set only while the
    ''' database binding is OK, and column 0 is never touched. Examination columns 0 to 5 are always
    ''' set, so both grids must have at least that many columns.
    ''' </summary>
    Public Sub RefreshWindow()
        Dim i As Integer

        If GLB_boolDatabaseBindingOK = True Then
            For i = 1 To 4
                DataGridView_Patients.Columns(i).Visible = Main.GLB_Settings.myPatientViewItems(i).boolVisible
            Next
        End If

        For i = 0 To 5
            DataGridView_ExaminationList.Columns(i).Visible = Main.GLB_Settings.myExaminationViewItems(i).boolVisible
        Next

    End Sub
    Private Sub btn_Settings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Settings.Click
        Dim iDatabaseIndex As Integer

        ' Records the list position before the dialog. After the dialog it is compared with
        ' iUsedDatabaseIndex, and a difference rebinds the grids with no file name.
        iDatabaseIndex = ComboBox_DataBase.SelectedIndex

        Main.GLB_Settings.ShowDialog()

        AssignDeviceButtons()

        ' Both context menus are emptied after the settings dialog closes.
        ContextMenuStrip_PatientView.Items.Clear()
        ContextMenuStrip_Examinationview.Items.Clear()

        PatientDataManagement_Resize(Me, e)
        RefreshTexte()

        RefreshWindow()

        If Not iDatabaseIndex = Main.GLB_Settings.iUsedDatabaseIndex Then
            ResetDataBinding("")
        End If

    End Sub

    ''' <summary>
    ''' The list holds the enabled databases only (RefreshTexte), so the entry's position is
    ''' counted over the enabled ones. Filling the list selects the used database and changes
    ''' nothing.
    ''' </summary>
    Private Sub ComboBox_DataBase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_DataBase.SelectedIndexChanged
        Dim iDatabaseIndex As Integer
        Dim iPosition As Integer = -1

        ' The old index is kept so the grids are rebound and the watcher restarted only when the
        ' selection really moves to another database.
        iDatabaseIndex = Main.GLB_Settings.iUsedDatabaseIndex
        ' Loops through index MAX_DB_COUNT inclusive. For example, if only entries 1 and 2 are
        ' enabled, list position 1 selects database 2. A SelectedIndex of -1 matches nothing, so
        ' the index stays unchanged.
        For index As Integer = 0 To Settings.MAX_DB_COUNT
            If Main.GLB_Settings.OcuDB(index).boolEnabled = True Then
                iPosition += 1
                If iPosition = ComboBox_DataBase.SelectedIndex Then Main.GLB_Settings.iUsedDatabaseIndex = index
            End If
        Next

        If Not iDatabaseIndex = Main.GLB_Settings.iUsedDatabaseIndex Then
            ResetDataBinding("")
            EnableFileSystemWatcherDB()
        End If
    End Sub

    ''' <summary>
    ''' Closing the form raises Closed, which OnApplicationClosed logs.
    ''' </summary>
    Private Sub btn_Ende_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Ende.Click
        Me.Close()
    End Sub

    Private Sub OnApplicationClosed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        Dim versionInfo As String

        ' Builds the audit text from the vendor name and sVersion, and logs the close as a
        ' success.
        versionInfo = Devices.OEM_VENDORNAME & "  -  Patient Data Management Version " & sVersion
        Main.GLB_AuditLog.PDMclosed(AuditLog.Status.STATUS_SUCCESS, versionInfo)
    End Sub


End Class
