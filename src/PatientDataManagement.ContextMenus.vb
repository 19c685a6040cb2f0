' Handles the patient management form's grid actions: rebinding the patient grid to tblPatient and
' reselecting a patient by file name, starting a device from a double-clicked examination,
' toggling grid columns from the context menus, and deleting or exporting examinations. Delete and
' export read the selection in one of two ways. In extended search mode, GenerateExamList turns
' the selected search rows into per-file arrays plus a padded matrix of examination indexes.
' Otherwise the selected patient and examination rows are read directly. The shared Export object
' gets its file lists and index arrays through its fields before ExportMinetia, ShowDialog or
' ExportToEmail is called, and boolExportExamIndexList chooses which index field applies.
' markPatientsFromList selects the patient rows that match lines of a semicolon-separated text
' file.
Imports System.IO
Imports Xceed.Zip

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form


    'returns either -1 (file not found) or 0 and higher which is the row index
    Public Function ResetDataBinding(Optional ByVal sFilename As String = "") As Integer
        ' The connection is rebuilt from the settings on each call, so a changed
        ' iUsedDatabaseIndex takes effect here; the old connection is closed and the dataset
        ' cleared before refilling, so no rows from the previous database remain.
        Dim iRow As Integer
        ' iSelectedRow is only assigned inside the file-name branch; with an empty sFilename the
        ' function returns 0, the Integer default, not -1.
        Dim iSelectedRow As Integer

        GLB_objConn.Close()

        Dim sConn As String = Main.GLB_Settings.getConnectionString(Main.GLB_Settings.iUsedDatabaseIndex)
        GLB_objConn = New OleDb.OleDbConnection(sConn)
        GLB_objCmd = New OleDb.OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
        GLB_objDS.Clear()
        GLB_objCmd.Fill(GLB_objDS, "tblPatient")
        DataGridView_Patients.DataSource = GLB_objDS
        DataGridView_Patients.DataMember = "tblPatient"

        ' Processes pending window messages after the grid is rebound and before its rows are
        ' searched and selected.
        Application.DoEvents()
        If sFilename <> "" Then
            'select the patient
            iSelectedRow = -1
            ' Linear search for the first row whose FileName cell equals sFilename; for example,
            ' with rows holding files X, Y, Y, searching for Y yields row 1.
            For iRow = 0 To DataGridView_Patients.Rows.Count - 1
                If DataGridView_Patients.Rows.Item(iRow).Cells("FileName").Value = sFilename Then
                    iSelectedRow = iRow
                    Exit For
                End If
            Next iRow
            ' When no row matches, the function returns -1 and sets neither a selection nor a
            ' current cell.
            If iSelectedRow <> -1 Then
                DataGridView_Patients.Rows(iSelectedRow).Selected = True
                ' The current cell goes on the first of columns 1 to 5 whose view item is visible,
                ' because a DataGridView refuses a cell in a hidden column as its CurrentCell;
                ' setting it also moves the current row to the match. When none of the five is
                ' visible, the current cell stays where it was.
                If Main.GLB_Settings.myPatientViewItems(1).boolVisible = True Then
                    DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(iSelectedRow).Cells(1)
                ElseIf Main.GLB_Settings.myPatientViewItems(2).boolVisible = True Then
                    DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(iSelectedRow).Cells(2)
                ElseIf Main.GLB_Settings.myPatientViewItems(3).boolVisible = True Then
                    DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(iSelectedRow).Cells(3)
                ElseIf Main.GLB_Settings.myPatientViewItems(4).boolVisible = True Then
                    DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(iSelectedRow).Cells(4)
                ElseIf Main.GLB_Settings.myPatientViewItems(5).boolVisible = True Then
                    DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(iSelectedRow).Cells(5)
                End If
            End If
        End If

        ResetDataBinding = iSelectedRow
    End Function

    Private Sub DataGridView_ExaminationList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView_ExaminationList.MouseDoubleClick
        ' During a search, a double click acts like pressing the Cancel button instead of starting
        ' a device.
        If GLB_boolSearchMode = True Then
            btn_Cancel_Click(sender, e)
        Else
            If e.Button = MouseButtons.Left Then
                ' Only a single selected examination starts a device; with zero or several
                ' selected rows the double click does nothing.
                If DataGridView_ExaminationList.SelectedRows.Count = 1 Then
                    ' The DeviceID cell is converted to Byte, so a value above 255 raises an
                    ' overflow exception here.
                    Dim iDeviceNumberExam As Byte = DataGridView_ExaminationList.SelectedRows(0).Cells("DeviceID").Value
                    ' Maps the examination's device number to an index into the settings' device
                    ' array; the fallbacks in GetDeviceFromRanking can yield 0 or a disabled
                    ' device.
                    Dim iDeviceNumber As Integer = GetDeviceFromRanking(iDeviceNumberExam)

                    ' The enabled flag is checked again because the later fallback stages of
                    ' GetDeviceFromRanking may return a disabled device.
                    If Main.GLB_Settings.Devices.aDevices(iDeviceNumber).bEnabled Then
                        StartDevice(iDeviceNumber, True, -1, 0, False, False, Nothing)
                    Else
                        MessageBox.Show(Main.GLB_Settings.Devices.aDevices(iDeviceNumber).sName & " " & Language.T(3420, "is not enabled."), Language.T(3421, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the settings device index for an examination's device number in up to four stages.
    ''' Each stage runs only when the previous one left a disabled device or index 0. The stages are
    ''' the ranking list, the grid's DeviceID via DeviceNumber2Index, all enabled devices, and then
    ''' all devices regardless of their enabled state. Index 0 is the not-found value throughout.
    ''' </summary>
    Private Function GetDeviceFromRanking(ByVal bDeviceNumberExam As Byte) As Integer
        Dim iRanking As Integer
        Dim iDevice As Integer
        Dim iDeviceIndex As Integer
        Dim iDeviceNumberComputer As Byte
        ' Device numbers are read from this new Devices instance, while the enabled and
        ' multi-device flags come from Main.GLB_Settings.Devices; both are addressed with the same
        ' device index.
        Dim Devices As New Devices

        iDeviceIndex = 0
        ' Stage 1 walks ranking positions 1 to 9 in order, so the highest-ranked enabled device
        ' whose number DeviceNumberValid accepts wins. Example: if aDeviceRanking(1) is 4 and
        ' device 4 is disabled, while aDeviceRanking(2) is 2, enabled and accepted, the result is
        ' 2.
        For iRanking = 1 To 9 ' compare device ID of exam with ranking index list
            iDevice = Main.GLB_Settings.aDeviceRanking(iRanking)
            If Main.GLB_Settings.Devices.aDevices(iDevice).bEnabled Then
                iDeviceNumberComputer = Devices.aDevices(iDevice).iNumber
                If TempPat.DeviceNumberValid(bDeviceNumberExam, iDeviceNumberComputer, True, True) Then
                    iDeviceIndex = iDevice
                    Exit For
                End If
            End If
        Next iRanking
        ' A not-found result is detected through the enabled flag of the current index, which is 0
        ' when stage 1 matched nothing. Stage 2 then reads the DeviceID of the selected
        ' examination row, or of the first row when none is selected, instead of
        ' bDeviceNumberExam; with no rows at all the index is unchanged.
        If Main.GLB_Settings.Devices.aDevices(iDeviceIndex).bEnabled = False Then ' no device found in ranking list: start general check 
            If DataGridView_ExaminationList.SelectedRows.Count = 0 Then
                If DataGridView_ExaminationList.RowCount > 0 Then
                    iDeviceIndex = Main.GLB_Settings.Devices.DeviceNumber2Index(DataGridView_ExaminationList.Rows(0).Cells("DeviceID").Value, True)
                End If
            Else
                iDeviceIndex = Main.GLB_Settings.Devices.DeviceNumber2Index(DataGridView_ExaminationList.SelectedRows.Item(0).Cells("DeviceID").Value, True)
            End If
        End If
        ' Stage 3 restarts from 0, which discards a disabled index from stage 2. It scans devices
        ' 1 to iDevicesCount that are enabled, passing each device's bKnowsMultipleDevices where
        ' stage 1 passed True.
        If Main.GLB_Settings.Devices.aDevices(iDeviceIndex).bEnabled = False Then 'still not found?
            iDeviceIndex = 0
            For iRanking = 1 To Devices.iDevicesCount
                If Main.GLB_Settings.Devices.aDevices(iRanking).bEnabled Then
                    iDeviceNumberComputer = Devices.aDevices(iRanking).iNumber
                    If TempPat.DeviceNumberValid(bDeviceNumberExam, iDeviceNumberComputer, True, Main.GLB_Settings.Devices.aDevices(iRanking).bKnowsMultipleDevices) Then
                        iDeviceIndex = iRanking
                        Exit For
                    End If
                End If
            Next iRanking
        End If
        ' Stage 4 runs only when stage 3 matched nothing and repeats the scan without the enabled
        ' check, so the caller can receive a disabled device, which it reports in a message box.
        If iDeviceIndex = 0 Then 'still not found?
            For iRanking = 1 To Devices.iDevicesCount
                iDeviceNumberComputer = Devices.aDevices(iRanking).iNumber
                If TempPat.DeviceNumberValid(bDeviceNumberExam, iDeviceNumberComputer, True, Main.GLB_Settings.Devices.aDevices(iRanking).bKnowsMultipleDevices) Then
                    iDeviceIndex = iRanking
                    Exit For
                End If
            Next iRanking
        End If
        GetDeviceFromRanking = iDeviceIndex
    End Function

    ''' <summary>
    ''' The menu item's Tag is both a command code and an index. The value 99 runs the auto-resize.
    ''' Any other value indexes both myExaminationViewItems and the grid columns, so menu items,
    ''' settings entries and columns must share one ordering.
    ''' </summary>
    Private Sub ContextMenuStrip_Examinationview_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip_Examinationview.ItemClicked
        Dim oItemClicked As ToolStripMenuItem

        ' ClickedItem is converted to ToolStripMenuItem, so every item in this menu must be of
        ' that type.
        oItemClicked = e.ClickedItem

        ' For a column item, the new visibility is the inverse of the item's Checked value as read
        ' in this handler; it is stored in the settings first and then applied to the column.
        If oItemClicked.Tag = 99 Then ' EXECUTE
            Call AutoResizeExaminations()
        Else
            ' invert status
            Main.GLB_Settings.myExaminationViewItems(oItemClicked.Tag).boolVisible = Not (oItemClicked.Checked)
            ' Show checked column
            DataGridView_ExaminationList.Columns.Item(oItemClicked.Tag).Visible = Main.GLB_Settings.myExaminationViewItems(oItemClicked.Tag).boolVisible
        End If

    End Sub

    Private Sub ContextMenuStrip_PatientView_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip_PatientView.ItemClicked
        Dim oItemClicked As ToolStripMenuItem

        oItemClicked = e.ClickedItem

        ' Same Tag scheme as the examination menu, using myPatientViewItems and the patient grid's
        ' columns.
        If oItemClicked.Tag = 99 Then ' EXECUTE
            Call AutoResizePatients()
        Else
            ' invert status
            Main.GLB_Settings.myPatientViewItems(oItemClicked.Tag).boolVisible = Not (oItemClicked.Checked)
            ' Show checked column
            DataGridView_Patients.Columns.Item(oItemClicked.Tag).Visible = Main.GLB_Settings.myPatientViewItems(oItemClicked.Tag).boolVisible

            ' After a column is shown or hidden, the form's resize handler is run to redo the
            ' layout; the examination menu does not do this.
            PatientDataManagement_Resize(Me, e)
        End If

    End Sub

    Private Sub btn_DeleteExamination_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_DeleteExamination.Click
        Dim sFilename As String
        Dim sMSG As String = ""

        Dim iItemCounter As Integer
        ' Starts with two slots; both branches resize it to the real number of indexes before it
        ' is used.
        Dim arExaminationIndex(1) As Integer
        Dim SRow As DataGridViewRow

        Dim bResult As Boolean
        Dim objExam As TempPat.Examination

        Dim iSearchPos As Integer
        Dim iList As Integer
        Dim areExaminations(,) As Integer
        Dim riInternalID As Integer()
        Dim sFiles() As String
        Dim bEventsEnabled As Boolean


        ' Extended search mode deletes across several patient files taken from the selected search
        ' rows; otherwise, examinations of exactly one selected patient are deleted from the
        ' examination grid's selection.
        If GLB_boolSearchMode = True And CheckBox_ExtendedSearch.Checked Then
            ' GenerateExamList fills these ByRef and leaves them at this single-element size when
            ' no search row is selected.
            ReDim sFiles(0), areExaminations(0, 0), riInternalID(0)

            GenerateExamList(riInternalID, sFiles, areExaminations)

            ' The file arrays carry one spare trailing slot, so the upper bound equals the number
            ' of distinct files, and a value above 0 means at least one file was selected.
            If sFiles.GetUpperBound(0) > 0 Then

                sMSG = Language.T(1616, "Delete all marked examinations?")
                If DataGridView_SearchList.SelectedRows.Count = 1 Then
                    sMSG = Language.T(1615, "Delete the marked examination?")
                End If
                If MessageBox.Show(sMSG, Language.T(1617, "Delete examinations"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                    ' Each distinct file is processed once, with all of its selected examinations
                    ' in one DeleteExamination call. Example: search rows (A, 2), (B, 0), (A, 5)
                    ' give sFiles A and B, with matrix rows {2, 5} and {0, -1}.
                    For iSearchPos = 0 To sFiles.GetUpperBound(0) - 1
                        sFilename = sFiles(iSearchPos)

                        iItemCounter = 0
                        ReDim arExaminationIndex(iItemCounter)

                        ' Copies every used column of this file's matrix row, so a file with fewer
                        ' selected examinations than the largest count also passes its -1 padding
                        ' entries.
                        For iList = 0 To areExaminations.GetUpperBound(1) - 1
                            ' Add selected row to examination list
                            ReDim Preserve arExaminationIndex(iItemCounter)
                            arExaminationIndex(iItemCounter) = areExaminations(iSearchPos, iList)
                            iItemCounter = iItemCounter + 1
                        Next iList

                        ' In master mode on NT-family Windows, the database watcher is paused
                        ' around the deletion so that the deletion's own file changes raise no
                        ' watcher events; its previous state is saved and restored rather than
                        ' forced on.
                        If Main.GLB_Settings.boolMasterMode And System.Environment.OSVersion.Platform <> PlatformID.Win32Windows Then
                            bEventsEnabled = FileSystemWatcher_DatabaseChanged.EnableRaisingEvents
                            FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = False
                        End If


                        LogInfoMessage("btn_DeleteExamination_Click (extended): >" & sFilename & "<")

                        ' A failure is reported and the loop goes on with the next file; the
                        ' watcher is restored in either case because the restore follows the Try
                        ' block.
                        Try
                            TempPat.DeleteExamination(sFilename, arExaminationIndex, False)
                        Catch ex As Exception
                            Call ExceptionMessage(ex, "DeleteExamination (extended) failed: >" & sFilename & "<", False)
                        End Try
                        If Main.GLB_Settings.boolMasterMode And System.Environment.OSVersion.Platform <> PlatformID.Win32Windows Then
                            FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = bEventsEnabled
                        End If
                        ' The examination info is reread from the file under the active database's
                        ' main data path. When that succeeds, it is written to the database record
                        ' of the InternalID taken from the file's first selected search row.
                        objExam = TempPat.GetExaminationInfo(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFilename, bResult)
                        If bResult Then
                            UpdateExaminationDatabaseFromID(riInternalID(iSearchPos), objExam)
                        End If
                    Next iSearchPos
                    ' Update section
                    SQLSearch()
                End If
            End If
        Else

            ' Normal mode does nothing without a selected examination, and the prompt and deletion
            ' run only with exactly one selected patient, whose FileName names the file to change.
            If DataGridView_ExaminationList.SelectedRows.Count > 0 Then
                Dim sRows As DataGridViewSelectedRowCollection
                sRows = DataGridView_Patients.SelectedRows
                If sRows.Count = 1 Then
                    sMSG = Language.T(1616, "Delete all marked examinations?")
                    If DataGridView_ExaminationList.SelectedRows.Count = 1 Then
                        sMSG = Language.T(1615, "Delete the marked examination?")
                    End If

                    If MessageBox.Show(sMSG, Language.T(1617, "Delete examinations"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        SRow = sRows(0)

                        sFilename = DataGridView_Patients.Rows(SRow.Index).Cells("FileName").Value

                        iItemCounter = 0
                        ' Collects the Index cell of each selected examination row; ReDim Preserve
                        ' grows the array one slot per row, so it ends with exactly as many
                        ' entries as there are selected rows.
                        For Each SRow In DataGridView_ExaminationList.SelectedRows
                            ' Add selected row to examination list

                            ReDim Preserve arExaminationIndex(iItemCounter)

                            arExaminationIndex(iItemCounter) = SRow.Cells("Index").Value
                            iItemCounter = iItemCounter + 1
                        Next SRow

                        ' Same pause and restore of the database watcher as in the extended
                        ' branch.
                        If Main.GLB_Settings.boolMasterMode And System.Environment.OSVersion.Platform <> PlatformID.Win32Windows Then
                            bEventsEnabled = FileSystemWatcher_DatabaseChanged.EnableRaisingEvents
                            FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = False
                        End If

                        LogInfoMessage("btn_DeleteExamination_Click: >" & sFilename & "<")
                        TempPat.DeleteExamination(sFilename, arExaminationIndex, False)

                        If Main.GLB_Settings.boolMasterMode And System.Environment.OSVersion.Platform <> PlatformID.Win32Windows Then
                            FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = bEventsEnabled
                        End If
                    End If
                End If
                ' Refreshes the examination grid whenever examinations were selected, including
                ' when the user answered No or the patient selection was not exactly one.
                Call UpdateExaminationView(False)

            End If
        End If

    End Sub
    ''' <summary>
    ''' Hands the selection to Export.ExportMinetia without a dialog, and only when a sender email
    ''' address is set in the settings; otherwise an error message is shown.
    ''' </summary>
    Private Sub btn_ExportHecht_Click(sender As Object, e As EventArgs) Handles btn_ExportMinetia.Click
        Dim iRow As Integer
        Dim sRow As DataGridViewRow
        Dim sRows As DataGridViewSelectedRowCollection
        Dim sPatientfiles() As String
        Dim areExaminations(,) As Integer
        Dim riInternalID As Integer()

        ' Reset first, so that Export uses sPatientfiles with iExaminationIndex unless the
        ' extended search branch switches it to the arExaminationIndex matrix.
        Export.boolExportExamIndexList = False
        If Not Main.GLB_Settings.sMinetiaEmailSender = "" Then
            If GLB_boolSearchMode = True And CheckBox_ExtendedSearch.Checked Then
                ReDim sPatientfiles(0), riInternalID(0), areExaminations(0, 0)

                GenerateExamList(riInternalID, sPatientfiles, areExaminations)

                ' Same one-spare-slot rule as in the delete handler: the upper bound is the number
                ' of distinct files.
                If sPatientfiles.GetUpperBound(0) > 0 Then
                    Export.boolExportExamIndexList = True
                    Export.sPatientfiles = sPatientfiles
                    Export.arExaminationIndex = areExaminations
                    Export.ExportMinetia()
                    Me.Cursor = Cursors.Arrow
                    DataGridView_ExaminationList.ClearSelection()
                End If
            Else
                sRows = DataGridView_Patients.SelectedRows

                If sRows.Count > 0 Then
                    ' Show export form and fill it with gives details
                    Me.Cursor = Cursors.WaitCursor
                    ' One entry per selected patient, in the order of the grid's SelectedRows
                    ' collection.
                    ReDim sPatientfiles(sRows.Count - 1)

                    iRow = 0
                    For Each sRow In sRows
                        sPatientfiles(iRow) = sRow.Cells("FileName").Value
                        iRow = iRow + 1
                    Next sRow
                    Export.sPatientfiles = sPatientfiles
                    ' Examination indexes are only passed for a single patient; with several
                    ' patients, iExaminationIndex is not set in this handler and Export keeps
                    ' whatever it last held.
                    If sRows.Count = 1 Then
                        Dim iExamIndex As Integer
                        Dim arExaminationIndex() As Integer

                        sRows = DataGridView_ExaminationList.SelectedRows
                        ' With no examination selected, all rows are selected so that every listed
                        ' examination of the patient is exported; ClearSelection after the export
                        ' removes this temporary selection along with any the user made.
                        If sRows.Count = 0 Then ' select all for a patient
                            DataGridView_ExaminationList.SelectAll()
                            sRows = DataGridView_ExaminationList.SelectedRows
                        End If

                        ReDim arExaminationIndex(sRows.Count - 1)

                        iExamIndex = 0
                        For Each sRow In sRows
                            arExaminationIndex(iExamIndex) = sRow.Cells("Index").Value
                            iExamIndex = iExamIndex + 1
                        Next sRow
                        Export.iExaminationIndex = arExaminationIndex
                    End If

                    Export.ExportMinetia()
                    Me.Cursor = Cursors.Arrow
                    DataGridView_ExaminationList.ClearSelection()
                End If
            End If
        Else
            MessageBox.Show(Language.T(3982, "Please set the your email-address in the tabpage >Minetia< within the settings-menu."), Language.T(3981, "Error: Sender-emailaddress has not been set"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    Private Sub GenerateExamList(ByRef iInternalID() As Integer, ByRef sFiles() As String, ByRef arIndexList As Integer(,))
        ' Get all searchresults
        Dim iRow As Integer
        ' Turns the selected search rows into three ByRef results. The first is the distinct file
        ' names in first-seen order. The second is the InternalID of each file's first row. The
        ' third is a matrix whose row i lists the ExamIndex values selected for file i, padded
        ' with -1. Callers pass one-element arrays, which stay unchanged when nothing is selected.
        Dim iExamIndex As Integer
        Dim sRow As DataGridViewRow
        Dim sRows As DataGridViewSelectedRowCollection
        Dim iSearchPos As Integer
        Dim bFileFound As Boolean
        Dim iFilesFound As Integer
        Dim iRowInternalID As Integer
        Dim iCount() As Integer
        Dim iMax As Integer
        Dim sFilename As String

        sRows = DataGridView_SearchList.SelectedRows

        If sRows.Count > 0 Then
            bFileFound = False

            ' iFilesFound counts the distinct files so far and is also the index of the spare slot
            ' the next new file is written into.
            iFilesFound = 1
            iRow = 0
            iFilesFound = 0
            For Each sRow In sRows
                sFilename = sRow.Cells("FileName").Value
                iRowInternalID = sRow.Cells("InternalID").Value
                bFileFound = False
                ' Linear duplicate check against the files collected so far, so the cost grows
                ' with the square of the selection size.
                If iFilesFound > 0 Then
                    For iSearchPos = 0 To iFilesFound - 1 ' check for existing files in list
                        If sFilename = sFiles(iSearchPos) Then
                            bFileFound = True
                        End If
                    Next iSearchPos
                End If
                ' A new file goes into the current spare slot, then both arrays grow by one,
                ' always leaving one unused trailing element; callers rely on this when they loop
                ' to GetUpperBound(0) - 1.
                If bFileFound = False Then
                    sFiles(iFilesFound) = sFilename
                    iInternalID(iFilesFound) = iRowInternalID

                    iFilesFound = iFilesFound + 1
                    ReDim Preserve sFiles(iFilesFound)
                    ReDim Preserve iInternalID(iFilesFound)
                End If
                iRow = iRow + 1
            Next sRow

            ' The second pass counts the selected rows per file to size the matrix; iCount has one
            ' spare element like the other arrays.
            ReDim iCount(iFilesFound)
            For iSearchPos = 0 To iFilesFound - 1
                iCount(iSearchPos) = 0
            Next iSearchPos
            For Each sRow In sRows
                sFilename = sRow.Cells("FileName").Value
                For iSearchPos = 0 To iFilesFound - 1
                    If sFilename = sFiles(iSearchPos) Then
                        iCount(iSearchPos) += 1
                        Exit For
                    End If
                Next iSearchPos
            Next sRow

            ' iMax is the largest number of selected examinations of any single file, and so the
            ' width of the matrix.
            iMax = 0
            For iSearchPos = 0 To iFilesFound - 1
                If iMax < iCount(iSearchPos) Then iMax = iCount(iSearchPos)
            Next iSearchPos

            ' Both dimensions get one spare element; the spare row and column stay 0, while the
            ' used area is filled with -1 below. Example: counts 2 and 1 give a 3 by 3 matrix
            ' whose used area is 2 by 2.
            ReDim arIndexList(iFilesFound, iMax)

            ' iCount is reset here and reused as the next free column in each file's matrix row.
            For iRow = 0 To iFilesFound - 1
                iCount(iRow) = 0
                For iExamIndex = 0 To iMax - 1
                    arIndexList(iRow, iExamIndex) = -1
                Next iExamIndex
            Next iRow
            For Each sRow In sRows
                sFilename = sRow.Cells("FileName").Value
                For iSearchPos = 0 To iFilesFound - 1
                    If sFilename = sFiles(iSearchPos) Then
                        ' Val reads the leading number of the ExamIndex text and yields 0 for text
                        ' that does not start with one, so a non-numeric value becomes index 0
                        ' rather than an error.
                        arIndexList(iSearchPos, iCount(iSearchPos)) = CInt(Val(sRow.Cells("ExamIndex").Value))
                        iCount(iSearchPos) += 1
                        Exit For
                    End If
                Next iSearchPos
            Next sRow
        End If
    End Sub

    Private Sub btn_Export_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Export.Click
        Dim iRow As Integer
        Dim sRow As DataGridViewRow
        Dim sRows As DataGridViewSelectedRowCollection
        Dim sPatientfiles() As String
        Dim sFilenames() As String
        Dim areExaminations(,) As Integer
        Dim riInternalID As Integer()

        ' Reset so that Export uses the per-patient fields unless extended search switches it to
        ' the index matrix.
        Export.boolExportExamIndexList = False

        ' ModifierKeys gives the modifier keys held at the time of the click and is read
        ' late-bound through sender; exactly Ctrl alone picks the file-sending path, and any other
        ' state picks the normal export.
        If Not sender.ModifierKeys = Keys.Control Then
            If GLB_boolSearchMode = True And CheckBox_ExtendedSearch.Checked Then
                ReDim sPatientfiles(0), riInternalID(0), areExaminations(0, 0)


                GenerateExamList(riInternalID, sPatientfiles, areExaminations)

                If sPatientfiles.GetUpperBound(0) > 0 Then
                    Export.boolExportExamIndexList = True
                    Export.sPatientfiles = sPatientfiles
                    Export.arExaminationIndex = areExaminations
                    ' The export dialog is shown modally; the cursor reset and selection clear run
                    ' after it closes.
                    Export.ShowDialog()
                    Me.Cursor = Cursors.Arrow
                    DataGridView_ExaminationList.ClearSelection()
                End If
            Else
                sRows = DataGridView_Patients.SelectedRows

                If sRows.Count > 0 Then
                    ' Show export form and fill it with gives details
                    Me.Cursor = Cursors.WaitCursor
                    ReDim sPatientfiles(sRows.Count - 1)

                    iRow = 0
                    For Each sRow In sRows
                        sPatientfiles(iRow) = sRow.Cells("FileName").Value
                        iRow = iRow + 1
                    Next sRow
                    Export.sPatientfiles = sPatientfiles
                    ' As in the other export handler, examination indexes are only set for a
                    ' single patient, and all examination rows are selected when none is.
                    If sRows.Count = 1 Then
                        Dim iExamIndex As Integer
                        Dim arExaminationIndex() As Integer

                        sRows = DataGridView_ExaminationList.SelectedRows
                        If sRows.Count = 0 Then ' select all for a patient
                            DataGridView_ExaminationList.SelectAll()
                            sRows = DataGridView_ExaminationList.SelectedRows
                        End If

                        ReDim arExaminationIndex(sRows.Count - 1)

                        iExamIndex = 0
                        For Each sRow In sRows
                            arExaminationIndex(iExamIndex) = sRow.Cells("Index").Value
                            iExamIndex = iExamIndex + 1
                        Next sRow
                        Export.iExaminationIndex = arExaminationIndex
                    End If
                    ' The form is disabled while the modal dialog is open and enabled again after
                    ' it returns.
                    Me.Enabled = False
                    Export.ShowDialog()
                    Me.Enabled = True
                    Me.Cursor = Cursors.Arrow
                    DataGridView_ExaminationList.ClearSelection()
                End If
            End If
        Else
            ' In the Ctrl path, the user picks any files, which are zipped into one temporary
            ' archive and passed to Export.ExportToEmail together with the original file names.
            OpenFileDialog_SendFile.Multiselect = True
            OpenFileDialog_SendFile.Title = Language.T(2301, "Select files to send by email")
            OpenFileDialog_SendFile.FileName = ""
            If OpenFileDialog_SendFile.ShowDialog() = DialogResult.OK Then
                Application.DoEvents()
                Me.Cursor = Cursors.WaitCursor

                sFilenames = OpenFileDialog_SendFile.FileNames
                Dim sZIPFile As String
                sZIPFile = sTempPath & "\FileSelect.zip"
                ' A previous archive is deleted first so that it starts empty and holds only the
                ' files just chosen.
                If IO.File.Exists(sZIPFile) Then
                    IO.File.Delete(sZIPFile)
                End If

                ' The license key from the settings is set before QuickZip is used.
                Licenser.LicenseKey = Main.GLB_Settings.sXCEED_LICENSEKEY
                QuickZip.Zip(sZIPFile, True, False, False, sFilenames)
                Me.Cursor = Cursors.Arrow
                Application.DoEvents()
                Export.ExportToEmail(sZIPFile, True, sFilenames)
            End If
        End If

    End Sub


    Private Sub markPatientsFromList(ByVal sFileName As String)
        ' Selects the patient rows named in a text file whose lines read last name;first name;date
        ' of birth, optionally followed by an external ID. All selections are cleared first, so
        ' afterwards only matched rows are selected.
        Dim fsPatientFile As FileStream
        Dim ueEncoding As Text.Encoding
        Dim srReader As StreamReader
        Dim sLine As String
        Dim sFirstName As String
        Dim sLastName As String
        Dim sFirstNameList As String
        Dim sLastNameList As String
        Dim sDOBlist As String
        Dim dDOB As Date
        Dim dDOBlist As Date
        Dim sExternalID As String
        Dim sExternalIDList As String
        Dim sDataArray() As String
        Dim iRow As Integer

        Dim provider As System.Globalization.CultureInfo

        ' The file is decoded as Windows code page 1252, and dates are parsed with the invariant
        ' culture so that the fixed dd.MM.yyyy format does not depend on the machine's regional
        ' settings.
        ueEncoding = System.Text.Encoding.GetEncoding(1252)
        provider = System.Globalization.CultureInfo.InvariantCulture

        fsPatientFile = New FileStream(sFileName, FileMode.Open, FileAccess.Read)
        srReader = New StreamReader(fsPatientFile, ueEncoding)
        For iRow = 0 To DataGridView_Patients.RowCount - 1
            DataGridView_Patients.Rows(iRow).Selected = False
        Next iRow
        Do While Not srReader.EndOfStream
            sLine = srReader.ReadLine

            sDataArray = sLine.Split(";"c)
            ' Lines with fewer than three fields are skipped. The external ID takes part only when
            ' a line has exactly four fields; a line with five or more fields is matched on name
            ' and date alone.
            If sDataArray.Length > 2 Then
                sLastNameList = sDataArray(0)
                sFirstNameList = sDataArray(1)
                sDOBlist = sDataArray(2)
                sExternalIDList = ""
                If sDataArray.Length = 4 Then
                    sExternalIDList = sDataArray(3)
                End If
                Dim bOKparse As Boolean = False
                Try
                    ' Example: 03.04.1970 parses as 3 April 1970; a date such as 3.4.1970 does not
                    ' fit the format, so it is logged as a warning and the whole line is skipped.
                    dDOBlist = Date.ParseExact(sDOBlist, "dd.MM.yyyy", provider)
                    bOKparse = True
                Catch ex As Exception
                    Call ExceptionMessage(ex, "Warning: markPatientsFromList DOB failed: >" & sDOBlist & "<", False)
                End Try

                If bOKparse Then
                    For iRow = 0 To DataGridView_Patients.RowCount - 1

                        ' DBNull cells count as empty strings, so an empty name field in the file
                        ' matches a row with no name.
                        sLastName = ""
                        sFirstName = ""
                        sExternalID = ""

                        If Not IsDBNull(DataGridView_Patients.Rows(iRow).Cells("LastName").Value) Then
                            sLastName = DataGridView_Patients.Rows(iRow).Cells("LastName").Value
                        End If
                        If Not IsDBNull(DataGridView_Patients.Rows(iRow).Cells("FirstName").Value) Then
                            sFirstName = DataGridView_Patients.Rows(iRow).Cells("FirstName").Value
                        End If
                        If Not IsDBNull(DataGridView_Patients.Rows(iRow).Cells("DateOfBirth").Value) Then
                            dDOB = DataGridView_Patients.Rows(iRow).Cells("DateOfBirth").Value
                        End If
                        If Not IsDBNull(DataGridView_Patients.Rows(iRow).Cells("ExternalID").Value) Then
                            sExternalID = DataGridView_Patients.Rows(iRow).Cells("ExternalID").Value
                        End If
                        If sDataArray.Length = 4 Then
                            ' All compared fields must match exactly. The first matching row is
                            ' selected and the scan stops, so among duplicate patients only the
                            ' first in grid order is marked. Rows selected for earlier lines stay
                            ' selected, so several lines mark several rows.
                            If sLastNameList = sLastName And sFirstNameList = sFirstName And dDOBlist = dDOB And sExternalIDList = sExternalID Then
                                DataGridView_Patients.Rows(iRow).Selected = True
                                Exit For
                            End If
                        Else
                            If sLastNameList = sLastName And sFirstNameList = sFirstName And dDOBlist = dDOB Then
                                DataGridView_Patients.Rows(iRow).Selected = True
                                Exit For
                            End If
                        End If
                    Next iRow

                End If
            End If
        Loop
        ' The reader is closed first and then the stream under it, after all lines are processed.
        srReader.Close()
        fsPatientFile.Close()
    End Sub

End Class
