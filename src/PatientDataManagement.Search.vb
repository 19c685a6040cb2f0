' Drives the patient form's search: one button switches the form into an editable search mode,
' edits to the search fields enable Timer_Search, and each tick rebuilds and runs SQL over
' tblPatient and, with extended search on, tblExamination. Search mode is held in
' GLB_boolSearchMode, which EnableSearchMode, EnableSearchModeNewPatient and DisableSearchMode
' check before touching the controls, so each switch acts once. GLB_boolLockChangeEvent lets code
' change field text without starting a search. A polling timer hands files from the auto-import
' folder to the Import dialog. A first-start marker file shows a one-time dialog, and
' DICOM_ReadFile turns the [Patient] section of a text file into a GDTsatz for ProcessGDT.
Option Strict On
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports Xceed.Zip

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

#Region "Search"

    ''' <summary>
    ''' Puts the form into search mode with blank search fields, then resets the patient filter to
    ''' index 0 and reloads the list with no row preselected (-1).
    ''' </summary>
    Private Sub btn_Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Search.Click

        ' The lock is raised while fields are cleared so StandardSearch_TextChanged does not
        ' enable Timer_Search for each cleared box. Restoring the saved value instead of False
        ' keeps a lock that was already on. ComboBox_Device, ComboBox_Eye and the three
        ' examination text boxes feed ExtendedSearch_TextChanged, which does not check the lock,
        ' so their reset can still enable the timer.
        Dim BackupSetting As Boolean = GLB_boolLockChangeEvent

        GLB_boolLockChangeEvent = True
        ClearPatient()
        ComboBox_Device.SelectedIndex = 0
        ComboBox_Eye.SelectedIndex = 0
        TextBox_UntTyp.Text = ""
        TextBox_InfoText.Text = ""
        TextBox_Result.Text = ""

        ' EnableSearchMode runs while the lock is still on, so text changes it causes on the
        ' patient fields do not start a search either.
        EnableSearchMode()
        ed_LastName.Focus()

        GLB_boolLockChangeEvent = BackupSetting
        ' Writing the filter index into the shared settings makes the reset hold for later
        ' RefreshPatientList calls, such as the one DisableSearchMode makes when the search ends.
        Main.GLB_Settings.iPatientFilterIndex = 0
        RefreshPatientList(Main.GLB_Settings.iPatientFilterIndex, -1)

    End Sub

    ''' <summary>
    ''' Selects the listed patients of a CSV file the user picks (markPatientsFromList).
    ''' </summary>
    Private Sub btn_SearchCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SearchCSV.Click
        Dim ofd As New OpenFileDialog
        ofd.Filter = "CSV-" + Language.T(2315, "files") + " (*.csv)|*.csv"
        ofd.FileName = ""
        If ofd.ShowDialog() = DialogResult.OK Then
            markPatientsFromList(ofd.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Search-mode switch for new-patient entry. It makes the name and ID fields editable and
    ''' disables the import, export, delete and settings buttons. Unlike EnableSearchMode, it does
    ''' not show Cancel or btn_SearchCSV, swap the DOB text box for the pickers, or unlock the
    ''' comment boxes. It sets GLB_boolSearchMode, so a later EnableSearchMode call does nothing
    ''' until DisableSearchMode clears the flag.
    ''' </summary>
    Private Sub EnableSearchModeNewPatient()
        If GLB_boolSearchMode = False Then

            GLB_boolSearchMode = True
            btn_Import.Enabled = False
            btn_Export.Enabled = False
            btn_DeleteExamination.Enabled = False
            btn_DeletePatient.Enabled = False
            btn_Settings.Enabled = False

            ' Buttons
            btn_Search.Visible = False
            setNewPatientVisible(False)
            btn_RenamePatient.Visible = False
            Button_CheckMWL.Visible = False

            ed_LastName.ReadOnly = False
            ed_FirstName.ReadOnly = False
            ed_ID.ReadOnly = False

            DateTimePicker_DOB.Checked = False
            DateTimePicker_DOB2.Checked = False

            CheckBox_InvertResult.Checked = False

        End If
    End Sub

    ''' <summary>
    ''' Acts only when search mode is off, so a second call keeps the current layout. Export stays
    ''' enabled here, unlike the new-patient variant. Database and filter selection are locked, so
    ''' the search runs against the database chosen before.
    ''' </summary>
    Private Sub EnableSearchMode()
        If GLB_boolSearchMode = False Then

            GLB_boolSearchMode = True
            btn_Import.Enabled = False
            btn_Export.Enabled = True
            btn_DeletePatient.Enabled = False
            btn_Settings.Enabled = False

            ' Buttons
            btn_Cancel.Size = New System.Drawing.Size(95, 21)
            ' Copies the size just set on btn_Cancel, so it must stay after that resize. Cancel
            ' becomes 95 by 21 with a Quit Search caption and top 80. DisableSearchMode restores
            ' 80 by 21, the Cancel caption and top 105, so layout changes here need a matching
            ' change there.
            btn_SearchCSV.Size = btn_Cancel.Size
            btn_Cancel.Text = Language.T(1762, "Quit Search")
            btn_Cancel.Visible = True
            btn_SearchCSV.Visible = True
            btn_Search.Visible = False
            setNewPatientVisible(False)

            btn_RenamePatient.Visible = False
            Button_CheckMWL.Visible = False

            ed_LastName.ReadOnly = False
            ed_FirstName.ReadOnly = False
            ed_ID.ReadOnly = False

            ' The date text box is swapped for two checkable pickers, a lower and an upper
            ' birth-date bound. Both start unchecked, and SQLSearch adds a bound only for a
            ' checked picker. The lower picker is widened to the upper one's width, and
            ' DisableSearchMode returns it to the width of ed_LastName.
            DateTimePicker_DOB.Enabled = True
            DateTimePicker_DOB.Checked = False
            DateTimePicker_DOB.ShowCheckBox = True
            DateTimePicker_DOB.Visible = True
            DateTimePicker_DOB.Width = DateTimePicker_DOB2.Width
            DateTimePicker_DOB2.Visible = True
            DateTimePicker_DOB2.Checked = False
            TextBox_DOB.Visible = False

            btn_Cancel.Top = 80

            CheckBox_InvertResult.Checked = False

            CheckBox_ExtendedSearch.Visible = True

            TextBox_Option1.ReadOnly = False
            TextBox_Option2.ReadOnly = False
            TextBox_Option3.ReadOnly = False
            TextBox_Option4.ReadOnly = False
            TextBox_Option5.ReadOnly = False

            ToolTip1.SetToolTip(DateTimePicker_DOB, Language.T(3500, "Date of birth - lower limit"))

            ComboBox_DataBase.Enabled = False
            GroupBox_PatientFilter.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Leaves search mode and restores the browse layout. iSelectedInternalID is passed on to
    ''' RefreshPatientList so a caller can name a patient to select; -1 is used when none is given.
    ''' </summary>
    Private Sub DisableSearchMode(Optional ByVal iSelectedInternalID As Integer = -1)
        If GLB_boolSearchMode = True Then
            GLB_boolSearchMode = False
            btn_Import.Enabled = True
            btn_Export.Enabled = True
            btn_DeletePatient.Enabled = True
            ' Settings comes back only when GLB_boolLUSettings is set, and the worklist button
            ' only when boolDCMTKenabled is on.
            If GLB_boolLUSettings Then btn_Settings.Enabled = True

            ' Buttons
            btn_SearchCSV.Visible = False
            btn_Cancel.Visible = False
            btn_Cancel.Text = Language.T(1761, "Cancel")
            btn_Cancel.Size = New System.Drawing.Size(80, 21)
            btn_Search.Visible = True
            setNewPatientVisible(True)

            btn_RenamePatient.Visible = True
            If Main.GLB_Settings.boolDCMTKenabled Then Button_CheckMWL.Visible = True

            ed_LastName.ReadOnly = True
            ed_FirstName.ReadOnly = True
            ed_ID.ReadOnly = True

            DateTimePicker_DOB.Visible = False
            DateTimePicker_DOB.Enabled = False
            DateTimePicker_DOB.ShowCheckBox = False
            DateTimePicker_DOB.Width = ed_LastName.Width
            DateTimePicker_DOB2.Visible = False
            TextBox_DOB.Visible = True

            CheckBox_ExtendedSearch.Visible = False

            btn_Cancel.Top = 105

            TextBox_Option1.ReadOnly = True
            TextBox_Option2.ReadOnly = True
            TextBox_Option3.ReadOnly = True
            TextBox_Option4.ReadOnly = True
            TextBox_Option5.ReadOnly = True

            ToolTip1.SetToolTip(DateTimePicker_DOB, "")

            ComboBox_DataBase.Enabled = True
            GroupBox_PatientFilter.Enabled = True

            ' The list is reloaded with the filter index held in settings, which btn_Search_Click
            ' set to 0 when the search began.
            RefreshPatientList(Main.GLB_Settings.iPatientFilterIndex, iSelectedInternalID)
        End If
    End Sub

    ''' <summary>
    ''' With boolAutoCase on, upper-cases the first character and each character that follows a
    ''' space, leaving all others as typed. For example, 'van der berg' becomes 'Van Der Berg' and
    ''' 'mcDonald' becomes 'McDonald'. With the setting off, or for an empty string, the text comes
    ''' back unchanged.
    ''' </summary>
    Public Function CheckCasing(ByVal sTxt As String) As String
        Dim Txt As String = sTxt
        Dim _do As String
        Dim IsFirst As Boolean

        IsFirst = True
        If Main.GLB_Settings.boolAutoCase Then
            Txt = ""
            ' Mid is 1-based, hence the loop from 1 to Length. A space is appended as is and marks
            ' the next character as first, so runs of spaces are kept.
            For i As Integer = 1 To sTxt.Length
                _do = Mid(sTxt, i, 1)
                If IsFirst Then
                    Txt = Txt & _do.ToUpper
                    IsFirst = False
                Else
                    Txt = Txt & _do
                End If
                If _do = " " Then IsFirst = True
            Next
        End If

        CheckCasing = Txt
    End Function

    Private Sub ed_LastName_KeyUp(sender As Object, e As KeyEventArgs) Handles ed_LastName.KeyUp
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, which also fires the LostFocus casing handler
            ' below.
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub ed_LastName_LostFocus(sender As Object, e As EventArgs) Handles ed_LastName.LostFocus
        ' The lock keeps the casing rewrite from enabling Timer_Search. DoEvents lets the
        ' TextChanged raised by the assignment run while the lock is still set. The lock is then
        ' cleared to False rather than to a saved value.
        GLB_boolLockChangeEvent = True
        ed_LastName.Text = CheckCasing(ed_LastName.Text)
        Application.DoEvents()
        GLB_boolLockChangeEvent = False
    End Sub
    Private Sub ed_FirstName_KeyUp(sender As Object, e As KeyEventArgs) Handles ed_FirstName.KeyUp
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub ed_FirstName_LostFocus(sender As Object, e As EventArgs) Handles ed_FirstName.LostFocus
        ' Same lock and DoEvents order as in ed_LastName_LostFocus, for the same reason.
        GLB_boolLockChangeEvent = True
        ed_FirstName.Text = CheckCasing(ed_FirstName.Text)
        Application.DoEvents()
        GLB_boolLockChangeEvent = False
    End Sub

    Private Sub ed_ID_KeyUp(sender As Object, e As KeyEventArgs) Handles ed_ID.KeyUp
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub TextBox_DOB_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_DOB.KeyUp
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub TextBox_Option1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_Option1.KeyUp
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub TextBox_Option2_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_Option2.KeyUp
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub TextBox_Option3_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_Option3.KeyUp
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub TextBox_Option4_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_Option4.KeyUp
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub TextBox_Option5_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_Option5.KeyUp
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Edits to the patient fields only enable Timer_Search, and the query runs on its next tick,
    ''' so several edits made before that tick lead to one search. Changes made while
    ''' GLB_boolLockChangeEvent is set are ignored.
    ''' </summary>
    Private Sub StandardSearch_TextChanged(sender As Object, e As EventArgs) Handles ed_LastName.TextChanged, ed_FirstName.TextChanged, ed_ID.TextChanged, DateTimePicker_DOB.TextChanged, DateTimePicker_DOB2.TextChanged, _
                                                                                     TextBox_Option1.TextChanged, TextBox_Option2.TextChanged, TextBox_Option3.TextChanged, TextBox_Option4.TextChanged, TextBox_Option5.TextChanged
        If Not GLB_boolLockChangeEvent Then
            Timer_Search.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Examination-field changes enable the same timer but skip the lock check, so they start a
    ''' search even during programmatic resets.
    ''' </summary>
    Private Sub ExtendedSearch_TextChanged(sender As Object, e As EventArgs) Handles ComboBox_Eye.TextChanged, ComboBox_Device.TextChanged, TextBox_Result.TextChanged, TextBox_InfoText.TextChanged, TextBox_UntTyp.TextChanged, DateTimePicker_ExamDate.TextChanged, DateTimePicker_ExamDate2.TextChanged
        Timer_Search.Enabled = True
    End Sub

    ''' <summary>
    ''' Toggling inversion searches at once instead of through the timer; SQLSearch itself does
    ''' nothing outside search mode.
    ''' </summary>
    Private Sub CheckBox_InvertResult_Click(sender As Object, e As EventArgs) Handles CheckBox_InvertResult.Click
        SQLSearch()
    End Sub

    Private Sub Timer_Search_Tick(sender As Object, e As EventArgs) Handles Timer_Search.Tick
        ' The timer works one-shot: it is switched off before searching, so it fires again only
        ' after another field change enables it.
        Timer_Search.Enabled = False
        SQLSearch()
    End Sub

    Private Sub Timer_UpdateExaminationViewFast_Tick(sender As Object, e As EventArgs) Handles Timer_UpdateExaminationViewFast.Tick
        UpdateExaminationView(False)
    End Sub

    ''' <summary>
    ''' Both examination-view timers run the same refresh; SQLSearch enables this one so the view
    ''' follows a new result set.
    ''' </summary>
    Private Sub Timer_UpdateExaminationView_Tick(sender As Object, e As EventArgs) Handles Timer_UpdateExaminationView.Tick
        UpdateExaminationView(False)
    End Sub

    ''' <summary>
    ''' Patient files waiting in the TOPO.DAT folder of the automatic-import path are imported
    ''' without input (Import mode 2). The timer stays off while the import runs.
    ''' </summary>
    Private Sub Timer_CorvisAutoImport_Tick(sender As Object, e As EventArgs) Handles Timer_CorvisAutoImport.Tick
        ' The file check is made on the TOPO.DAT subfolder, while the Import dialog receives the
        ' parent path in sAutoImportFolder.
        Dim sSourceFolder As String = Main.GLB_Settings.sCorvisAutoImportPath & "\TOPO.DAT"
        ' Off for the whole tick so further ticks cannot reopen the modal dialog. It is re-enabled
        ' at the end whether or not anything was imported, so polling goes on.
        Timer_CorvisAutoImport.Enabled = False
        If Main.GLB_Settings.boolCorvisAutoImportEnable AndAlso Directory.Exists(sSourceFolder) AndAlso Directory.GetFiles(sSourceFolder).Length > 0 Then
            Dim objImportDialog As New Import()
            objImportDialog.bytModus = 2
            objImportDialog.sAutoImportFolder = Main.GLB_Settings.sCorvisAutoImportPath
            objImportDialog.boolRemoveSourceFiles = Main.GLB_Settings.boolCorvisAutoImportRemoveSource
            objImportDialog.boolIgnoreID = Main.GLB_Settings.boolImportIgnoreID
            ' Database index and main data path both come from the database currently in use, so
            ' imports land where the form is browsing.
            objImportDialog.setDatabaseIndex(Main.GLB_Settings.iUsedDatabaseIndex)
            objImportDialog.GLB_sPatientFolder = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath
            ' Watcher events are off while the dialog runs and are switched back on through
            ' EnableFileSystemWatcherDB whatever the dialog returns. Only on OK is the data
            ' rebound to sLastImportedFile and the examination view refreshed.
            FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = False
            If objImportDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ResetDataBinding(objImportDialog.sLastImportedFile)
                Application.DoEvents()
                UpdateExaminationView(False)
            End If
            EnableFileSystemWatcherDB()
        End If
        Timer_CorvisAutoImport.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds two queries from the search fields and binds them. sSQL fills table tblPatient of
    ''' GLB_objDS for DataGridView_Patients. With extended search on, sSQL2 fills table
    ''' tblExamination of GLB_objSearchDS for DataGridView_SearchList. Conditions are joined with
    ''' AND and empty fields add none, so with every field blank the whole patient table is
    ''' returned.
    ''' </summary>
    Private Sub SQLSearch()
        Dim oStartTime, oEndTime As Date
        Dim ts As TimeSpan
        Dim sSearch As String
        Dim sValue As String
        Dim sSearchDate As String
        Dim sSQL, sConn, sSQL2 As String
        Dim boolMDBvariant As Boolean

        sSearch = ""
        boolMDBvariant = Main.GLB_Settings.isMDBVariant(Main.GLB_Settings.iUsedDatabaseIndex)
        oStartTime = DateTime.Now

        If GLB_boolSearchMode Then
            Me.Cursor = Cursors.WaitCursor

            DataGridView_Patients.CurrentCell = Nothing 'Focus ! neuerdings Deaktivieren
            Application.DoEvents()

            ' The shared connection is closed before GLB_objConn is replaced further down by a new
            ' connection on the current database's connection string.
            GLB_objConn.Close()
            sConn = Main.GLB_Settings.getConnectionString(Main.GLB_Settings.iUsedDatabaseIndex)

            'Und nun der eigentliche Guts
            'erstmal Grundsätzliches. Wenn Extended Search abgeschaltet ist, dann nur Patientendaten anzeigen
            'sonst die kombinierte Tabelle
            'Invertieren muß immer gehen
            If CheckBox_ExtendedSearch.Checked = True Then
                ' Under inversion the first query needs only patient IDs because it becomes a NOT
                ' IN subquery; the examination select set here is replaced in the inversion step.
                If CheckBox_InvertResult.Checked = True Then
                    'Wegen der Invertierung wird es etwas pingeliger
                    'ein Select im Patienten-Fenster ist immer enthalten
                    'dazu muß klar sein, was in der Examination oben gesucht wird
                    sSQL = "SELECT DISTINCT tblPatient.InternalID" & vbNewLine
                    'die Select-Klausel für Examinations
                    sSQL2 = "SELECT DISTINCT tblExamination.InternalID" & vbNewLine
                Else
                    'den gesamten Rest
                    sSQL = "SELECT DISTINCT tblPatient.InternalID, tblPatient.LastName, tblPatient.FirstName, tblPatient.DateOfBirth, tblPatient.ExternalID, tblPatient.Comment1, tblPatient.Comment2, tblPatient.Comment3, tblPatient.Comment4, tblPatient.Comment5, tblPatient.FileName" & vbNewLine
                    'die Select-Klausel für Examinations
                    sSQL2 = "SELECT DISTINCT tblPatient.InternalID, tblPatient.LastName, tblPatient.FirstName, tblPatient.DateOfBirth, tblPatient.ExternalID, tblPatient.Sex, tblPatient.Comment1, tblPatient.Comment2, tblPatient.Comment3, tblPatient.Comment4, tblPatient.Comment5, tblPatient.FileName, " &
                            "tblExamination.ExamIndex, tblExamination.ExamID, tblExamination.DateOfExam, tblExamination.DeviceNumber, tblExamination.Eye, tblExamination.ExamTyp, tblExamination.Comment, tblExamination.Result, tblExamination.Correction, tblExamination.BitmapFile" & vbNewLine
                End If
                ' The patient-first join keeps patients without examinations, and the
                ' examination-first join in sSQL2 gives one row per examination. DISTINCT drops
                ' the duplicate rows a patient with several examinations would produce.
                sSQL &= "FROM tblPatient LEFT OUTER JOIN tblExamination ON (tblPatient.InternalID = tblExamination.InternalID)" & vbNewLine
                sSQL2 &= "FROM tblExamination LEFT OUTER JOIN tblPatient ON (tblPatient.InternalID = tblExamination.InternalID)" & vbNewLine
            Else
                ' Without extended search only tblPatient is queried; sSQL2 is still built, but
                ' the search list is filled only when extended search is on.
                If CheckBox_InvertResult.Checked = True Then
                    sSQL = "SELECT tblPatient.InternalID FROM tblPatient" & vbNewLine
                Else
                    sSQL = "SELECT * FROM tblPatient" & vbNewLine
                End If
                sSQL2 = "SELECT DISTINCT tblPatient.InternalID, tblPatient.LastName, tblPatient.FirstName, tblPatient.DateOfBirth, tblPatient.ExternalID, tblPatient.Sex, tblPatient.Comment1, tblPatient.Comment2, tblPatient.Comment3, tblPatient.Comment4, tblPatient.Comment5, tblPatient.FileName, " &
                        "tblExamination.ExamIndex, tblExamination.ExamID, tblExamination.DateOfExam, tblExamination.DeviceNumber, tblExamination.Eye, tblExamination.ExamTyp, tblExamination.Comment, tblExamination.Result, tblExamination.Correction, tblExamination.BitmapFile" & vbNewLine &
                        "FROM tblExamination LEFT OUTER JOIN tblPatient ON (tblPatient.InternalID = tblExamination.InternalID)" & vbNewLine
            End If

            ' Last and first names match as prefixes ('Ber' finds 'Berg'), while ExternalID and
            ' the five comment fields match anywhere in the value. Each value passes through
            ' DBSQL.MakeSQLsuitable before it goes into the quoted literal.
            sValue = DBSQL.MakeSQLsuitable(ed_LastName.Text)
            If sValue <> "" Then
                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= "(tblPatient.LastName LIKE '" & sValue & "%')"
            End If

            sValue = DBSQL.MakeSQLsuitable(ed_FirstName.Text)
            If sValue <> "" Then
                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.FirstName LIKE '" & sValue & "%')"
            End If

            sValue = DBSQL.MakeSQLsuitable(ed_ID.Text)
            If sValue <> "" Then
                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.ExternalID LIKE '%" & sValue & "%')"
            End If

            ' Birth-date bounds are strict (> for the lower, < for the upper picker) and use the
            ' picker Value as it stands, time of day included. Date2SQL gets boolMDBvariant so the
            ' literal suits the database kind in use.
            If DateTimePicker_DOB.Checked Then
                sSearchDate = DBSQL.Date2SQL(DateTimePicker_DOB.Value, boolMDBvariant)

                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.DateOfBirth > " & sSearchDate & ")"
            End If

            If DateTimePicker_DOB2.Checked Then
                sSearchDate = DBSQL.Date2SQL(DateTimePicker_DOB2.Value, boolMDBvariant)

                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.DateOfBirth < " & sSearchDate & ")"
            End If

            sValue = DBSQL.MakeSQLsuitable(TextBox_Option1.Text)
            If sValue <> "" Then
                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.Comment1 LIKE '%" & sValue & "%')"
            End If

            sValue = DBSQL.MakeSQLsuitable(TextBox_Option2.Text)
            If sValue <> "" Then
                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.Comment2 LIKE '%" & sValue & "%')"
            End If

            sValue = DBSQL.MakeSQLsuitable(TextBox_Option3.Text)
            If sValue <> "" Then
                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.Comment3 LIKE '%" & sValue & "%')"
            End If

            sValue = DBSQL.MakeSQLsuitable(TextBox_Option4.Text)
            If sValue <> "" Then
                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.Comment4 LIKE '%" & sValue & "%')"
            End If

            sValue = DBSQL.MakeSQLsuitable(TextBox_Option5.Text)
            If sValue <> "" Then
                If sSearch <> "" Then sSearch &= " AND"
                sSearch &= " (tblPatient.Comment5 LIKE '%" & sValue & "%')"
            End If

            ' Examination conditions name tblExamination columns, which only the extended queries
            ' join in, so they are added only with extended search on. Exam dates are cut to .Date
            ' and compared inclusively, unlike the birth-date bounds.
            If CheckBox_ExtendedSearch.Checked Then
                'der untere Teil betrifft die Examination
                If DateTimePicker_ExamDate.Checked Then
                    If sSearch <> "" Then sSearch &= " AND"
                    sSearch &= " (tblExamination.DateOfExam>=" & DBSQL.Date2SQL(DateTimePicker_ExamDate.Value.Date, boolMDBvariant) & ")"
                End If
                If DateTimePicker_ExamDate2.Checked Then
                    If sSearch <> "" Then sSearch &= " AND"
                    ' Add 23:59:59, so examinations of that whole day are included instead of just the ones before midnight
                    sSearch &= " (tblExamination.DateOfExam<=" & DBSQL.Date2SQL(DateTimePicker_ExamDate2.Value.Date.AddDays(1).AddSeconds(-1), boolMDBvariant) & ")"
                End If
                ' Index 0 means no device filter. The selected index is used directly into
                ' Devices.aDevices, so the combo items must follow that array's order. An entry
                ' whose iNumber2 is -1 matches one device number; otherwise it matches either of
                ' two.
                If ComboBox_Device.SelectedIndex > 0 Then
                    If sSearch <> "" Then sSearch &= " AND"

                    If Main.GLB_Settings.Devices.aDevices(ComboBox_Device.SelectedIndex).iNumber2 = -1 Then
                        sSearch &= " (tblExamination.DeviceNumber=" & Format(Main.GLB_Settings.Devices.aDevices(ComboBox_Device.SelectedIndex).iNumber) & ")"
                    Else
                        sSearch &= " ((tblExamination.DeviceNumber=" & Format(Main.GLB_Settings.Devices.aDevices(ComboBox_Device.SelectedIndex).iNumber) & ") OR"
                        sSearch &= " (tblExamination.DeviceNumber=" & Format(Main.GLB_Settings.Devices.aDevices(ComboBox_Device.SelectedIndex).iNumber2) & "))"
                    End If
                End If
                ' Matching goes by the translated captions from Language.T, so the combo must be
                ' filled with the same strings. Left and Right each accept two stored codes, and
                ' every other choice accepts one.
                If ComboBox_Eye.SelectedIndex > 0 Then
                    If sSearch <> "" Then sSearch &= " AND"

                    Select Case ComboBox_Eye.Text
                        Case Language.T(701, "Left") : sSearch &= " ((tblExamination.Eye=1) OR (tblExamination.Eye=76))"
                        Case Language.T(702, "Right") : sSearch &= " ((tblExamination.Eye=2) OR (tblExamination.Eye=82))"
                        Case Language.T(707, "Binocular") : sSearch &= " (tblExamination.Eye=3)"
                        Case Language.T(703, "L. C. lens") : sSearch &= " (tblExamination.Eye=5)"
                        Case Language.T(704, "R. C. lens") : sSearch &= " (tblExamination.Eye=6)"
                        Case Language.T(705, "L. Power") : sSearch &= " (tblExamination.Eye=15)"
                        Case Language.T(706, "R. Power") : sSearch &= " (tblExamination.Eye=16)"
                    End Select
                End If
                ' Exam type, comment and result are prefix matches, like the names.
                sValue = DBSQL.MakeSQLsuitable(TextBox_UntTyp.Text)
                If sValue <> "" Then
                    If sSearch <> "" Then sSearch &= " AND"
                    sSearch &= " (tblExamination.ExamTyp LIKE '" & sValue & "%')"
                End If
                sValue = DBSQL.MakeSQLsuitable(TextBox_InfoText.Text)
                If sValue <> "" Then
                    If sSearch <> "" Then sSearch &= " AND"
                    sSearch &= " (tblExamination.Comment LIKE '" & sValue & "%')"
                End If
                sValue = DBSQL.MakeSQLsuitable(TextBox_Result.Text)
                If sValue <> "" Then
                    If sSearch <> "" Then sSearch &= " AND"
                    sSearch &= " (tblExamination.Result LIKE '" & sValue & "%')"
                End If
            End If
            ' Inversion turns the first query, WHERE included, into a subquery of patient IDs. The
            ' patient grid gets the patients not in it, and the search list gets examinations
            ' whose InternalID is not in it. With no conditions the subquery holds every patient
            ' ID, so the patient result is empty.
            If CheckBox_InvertResult.Checked = True Then
                'Invertierung ist angesagt
                'zunächst das Suchstring für das "NOT IN" erstellen
                sValue = sSQL
                If sSearch <> "" Then
                    'Suchstring falls vorhanden kopieren
                    sValue &= "WHERE (" & sSearch & ")"
                End If
                'und nun die "gleichungskette" erstellen
                sSQL = "SELECT * FROM tblPatient WHERE tblPatient.InternalID NOT IN (" & sValue & ");"
                sSQL2 = "SELECT DISTINCT tblPatient.InternalID, tblPatient.LastName, tblPatient.FirstName, tblPatient.DateOfBirth, tblPatient.ExternalID, tblPatient.Sex, tblPatient.Comment1, tblPatient.Comment2, tblPatient.Comment3, tblPatient.Comment4, tblPatient.Comment5, tblPatient.FileName, " &
                        "tblExamination.ExamIndex, tblExamination.ExamID, tblExamination.DateOfExam, tblExamination.DeviceNumber, tblExamination.Eye, tblExamination.ExamTyp, tblExamination.Comment, tblExamination.Result, tblExamination.Correction, tblExamination.BitmapFile" & vbNewLine
                sSQL2 &= "FROM tblExamination LEFT OUTER JOIN tblPatient ON (tblPatient.InternalID = tblExamination.InternalID) " &
                    "WHERE tblExamination.InternalID NOT IN (" & sValue & ");"
            Else
                ' Without inversion the same WHERE goes on both queries; in non-extended mode it
                ' holds only tblPatient conditions, which both queries can resolve.
                If sSearch <> "" Then
                    sSQL &= "WHERE (" & sSearch & ");"
                    sSQL2 &= "WHERE (" & sSearch & ");"
                End If
            End If
            GLB_objConn = New OleDbConnection(sConn)
            GLB_objCmd = New OleDbDataAdapter(sSQL, GLB_objConn)
            ' Clearing first removes the previous search's rows, since Fill adds rows to an
            ' existing table.
            GLB_objDS.Clear()
            GLB_objCmd.Fill(GLB_objDS, "tblPatient")
            'Das Binding sollte über den Namen geschehen, muß aber auf ID bezogen sein, wg. Access
            'es geht auch über den Namen, aber auf diese Weise kann der Prozeß observiert werden
            'und die gefilterten Daten per SpaltenID geholt werden

            DataGridView_Patients.DataSource = GLB_objDS
            DataGridView_Patients.DataMember = "tblPatient"
            Me.Cursor = Cursors.Arrow

            ' Runs after the grid is bound, so the count reflects the new result.
            UpdatePatientCount()

            If CheckBox_ExtendedSearch.Checked Then
                'Extended Search ist angesagt
                'Schnell vom Patienten ins Examination - Addon wechseln
                GLB_objSearchConn = New OleDbConnection(sConn)
                GLB_objSearchCmd = New OleDbDataAdapter(sSQL2, GLB_objSearchConn)
                GLB_objSearchDS.Clear()
                GLB_objSearchCmd.Fill(GLB_objSearchDS, "tblExamination")
                DataGridView_SearchList.DataSource = GLB_objSearchDS
                DataGridView_SearchList.DataMember = "tblExamination"

                ' The column layout of DataGridView_SearchList is set once, on the first extended
                ' search, and the flag keeps it afterwards. Columns 1 to 10 are addressed by
                ' position and follow the sSQL2 select order: LastName, FirstName, DateOfBirth,
                ' ExternalID, Sex, then Comment1 to Comment5. Each is shown according to
                ' myPatientViewItems with the same number, so reordering that select changes which
                ' setting governs which column.
                If GLB_boolDatabaseBindingSearchOK = False Then
                    GLB_boolDatabaseBindingSearchOK = True
                    RefreshTexte()
                    DataGridView_SearchList.Columns("InternalID").Visible = False
                    DataGridView_SearchList.Columns("FileName").Visible = False
                    For n As Integer = 1 To 10
                        DataGridView_SearchList.Columns(n).Visible = Main.GLB_Settings.myPatientViewItems(n).boolVisible
                    Next
                    ' Examination columns are found by name. myExaminationViewItems 1 and 3 to 8
                    ' drive date, device, eye, type, comment, result and correction, while this
                    ' block always hides ExamID, BitmapFile and ExamIndex.
                    DataGridView_SearchList.Columns("DateOfExam").Visible = Main.GLB_Settings.myExaminationViewItems(1).boolVisible

                    DataGridView_SearchList.Columns("ExamID").Visible = False
                    DataGridView_SearchList.Columns("Eye").Visible = Main.GLB_Settings.myExaminationViewItems(4).boolVisible
                    DataGridView_SearchList.Columns("DeviceNumber").Visible = Main.GLB_Settings.myExaminationViewItems(3).boolVisible
                    DataGridView_SearchList.Columns("ExamTyp").Visible = Main.GLB_Settings.myExaminationViewItems(5).boolVisible
                    DataGridView_SearchList.Columns("Comment").Visible = Main.GLB_Settings.myExaminationViewItems(6).boolVisible
                    DataGridView_SearchList.Columns("Result").Visible = Main.GLB_Settings.myExaminationViewItems(7).boolVisible
                    DataGridView_SearchList.Columns("Correction").Visible = Main.GLB_Settings.myExaminationViewItems(8).boolVisible
                    DataGridView_SearchList.Columns("BitmapFile").Visible = False

                    DataGridView_SearchList.Columns("ExamIndex").Visible = False
                End If
            End If

            ' The examination view is refreshed on that timer's tick instead of inline here.
            Timer_UpdateExaminationView.Enabled = True

        End If
        oEndTime = DateTime.Now
        ts = oEndTime - oStartTime
    End Sub

    Private Sub CheckBox_ExtendedSearch_Click(sender As Object, e As EventArgs) Handles CheckBox_ExtendedSearch.Click
        ' Extended search adds the examination grid, so the layout is redone through the resize
        ' handler before the query is rebuilt.
        Call PatientDataManagement_Resize(Me, e)
        ed_LastName.Focus()
        'Die suche neu machen, damit das Ergebnis passt
        SQLSearch()
    End Sub

    ''' <summary>
    ''' Shows the FirstStart dialog once. A file named firststart beside the executable triggers it,
    ''' GLB_boolFirststart records that it ran, and the marker is deleted so later starts skip it.
    ''' </summary>
    Private Sub CheckFirstStart()
        If File.Exists(sExePath & "\firststart") Then
            Application.DoEvents()
            Dim oFirstStart As New FirstStart
            oFirstStart.ShowDialog()
            Application.DoEvents()
            GLB_boolFirststart = True
            File.Delete(sExePath & "\firststart")
        End If
    End Sub

    ''' <summary>
    ''' Reads the [Patient] section of a text file into a GDTsatz and passes it to ProcessGDT,
    ''' returning True only when a read succeeded. A missing file returns False without calling
    ''' ProcessGDT. Text is decoded as Windows-1252.
    ''' </summary>
    Private Function DICOM_ReadFile(ByVal sFile As String) As Boolean
        Dim boolSuccess As Boolean = False
        Dim dateTmp As Date = Nothing
        Dim timeTimeOut As Date
        Dim bToken As Byte
        Dim objEncoding As Encoding = Encoding.GetEncoding(1252)     ' Codepage für Deutschländer

        Dim objFile As FileStream = Nothing
        Dim aktuellerSatz As GDTsatz = New GDTsatz
        Dim sLine As String
        Dim strReader As StreamReader
        Dim s1, sLineTmp As String
        Dim iInterner_Index As Integer

        sLineTmp = ""
        If File.Exists(sFile) Then
            ' A failed attempt is retried until five seconds after the first try, with DoEvents
            ' between attempts. Each try reopens the file and reparses from the top, overwriting
            ' the fields of the same GDTsatz.
            timeTimeOut = DateTime.Now.AddSeconds(5D)

            Do
                Try
                    objFile = New FileStream(sFile, FileMode.Open, FileAccess.Read)
                    strReader = New StreamReader(objFile, objEncoding)  ' Die Datei wird einzeilig ausgelesen und mit Groundwork verarbeitet

                    bToken = 0
                    Do
                        sLineTmp = strReader.ReadLine
                        ' A line starting with [ opens a section and resets bToken, so only lines
                        ' from [Patient] up to the next header are parsed.
                        If sLineTmp.Length > 0 Then
                            If sLineTmp.Substring(0, 1) = "[" Then
                                bToken = 0 ' Reset
                                If sLineTmp = "[Patient]" Then
                                    bToken = 1
                                End If
                            End If
                        End If

                        If bToken = 1 Then
                            ' DICOM_GetEntry supplies the key that picks the field; the value is
                            ' then read from sLineTmp as it stands after that call.
                            sLine = DICOM_GetEntry(sLineTmp)

                            If sLine = "PatientName" Then
                                ' The name splits at the first |: text before it becomes sNachname
                                ' and text after it sVorname. With no |, the whole line fills
                                ' both.
                                iInterner_Index = InStr(sLineTmp, "|")
                                If iInterner_Index > 0 Then
                                    aktuellerSatz.sVorname = Mid(sLineTmp, iInterner_Index + 1)
                                    aktuellerSatz.sNachname = Mid(sLineTmp, 1, iInterner_Index - 1)
                                Else
                                    'Die beiden sind unklar
                                    'Map into the system
                                    aktuellerSatz.sNachname = sLineTmp
                                    aktuellerSatz.sVorname = sLineTmp
                                End If
                            End If

                            ' The date starts from Date.MinValue (dateTmp is Nothing) and adds
                            ' offsets from characters 1-4, 5-6 and 7-8. Year Y adds Y-1 years,
                            ' month M adds M-1 months and day D adds D-1 days, giving Y-M-D. A
                            ' part that Val reads as 1 or less, non-numeric text included, adds
                            ' nothing.
                            If sLine = "DoB" Then
                                aktuellerSatz.dDOB = dateTmp

                                iInterner_Index = CInt(Val(Mid(sLineTmp, 1, 4)))
                                If iInterner_Index > 1 Then aktuellerSatz.dDOB = aktuellerSatz.dDOB.AddYears(iInterner_Index - 1)

                                iInterner_Index = CInt(Val(Mid(sLineTmp, 5, 2)))
                                If iInterner_Index > 1 Then aktuellerSatz.dDOB = aktuellerSatz.dDOB.AddMonths(iInterner_Index - 1)

                                iInterner_Index = CInt(Val(Mid(sLineTmp, 7, 2)))
                                If iInterner_Index > 1 Then aktuellerSatz.dDOB = aktuellerSatz.dDOB.AddDays(iInterner_Index - 1)
                            End If

                            ' Only the first character counts: M gives 1, F gives 2, anything else
                            ' 0.
                            If sLine = "Sex" Then
                                s1 = sLineTmp.Substring(0, 1)
                                Select Case s1
                                    Case "M"
                                        aktuellerSatz.bGeschlecht = 1
                                    Case "F"
                                        aktuellerSatz.bGeschlecht = 2
                                    Case Else
                                        aktuellerSatz.bGeschlecht = 0
                                End Select
                            End If
                        End If
                    Loop Until strReader.EndOfStream

                    ' Fields not taken from the file get fixed values: constant iSatzart and
                    ' iVersionGDT, empty comments, bDeviceToStart 0 and dateExamPointer at
                    ' Date.MinValue.
                    aktuellerSatz.iSatzart = 6301
                    aktuellerSatz.iVersionGDT = 100

                    aktuellerSatz.sComment1 = ""
                    aktuellerSatz.sComment2 = ""
                    aktuellerSatz.sComment3 = ""
                    aktuellerSatz.sComment4 = ""
                    aktuellerSatz.sComment5 = ""

                    aktuellerSatz.bDeviceToStart = 0
                    aktuellerSatz.dateExamPointer = dateTmp

                    strReader.Close()
                    objFile.Close()
                    boolSuccess = True
                Catch ex As Exception
                    ' Only the FileStream is closed here. The error is reported with the last line
                    ' read, and the outer loop tries again if time remains.
                    If objFile IsNot Nothing Then objFile.Close()
                    ExceptionMessage(ex, "DICOM_ReadFile failed: >" & sLineTmp & "<", False)
                    boolSuccess = False
                End Try

                Application.DoEvents()
            Loop Until boolSuccess Or (DateTime.Compare(DateTime.Now, timeTimeOut) > 0)
        End If

        ' ProcessGDT receives the record only after a complete successful pass.
        If boolSuccess = True Then ProcessGDT(aktuellerSatz)

        Return boolSuccess
    End Function

#End Region

End Class
