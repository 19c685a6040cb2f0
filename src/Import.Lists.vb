' Runs the patient and examination lists of the import form. Right-clicking a column header builds
' a menu: its checked items show or hide columns, and its top item scales the visible columns to
' fit the grid. Width, visibility, position, size and splitter changes are all written back into
' GLB_Settings. Selecting exactly one patient fills objExaminations with that patient's
' non-deleted examinations. These come from a TOPO.DAT path, or over the MyUSBIO buffers when a
' control unit is connected. A search box with a short delay, and the F3 key, step through patient
' rows by matching text in their visible cells.
Imports System.Runtime.InteropServices
Partial Public Class Import
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the menu on every right-click from the current settings, so the checkmarks show the
    ''' saved visibility. Tag 99 marks the resize item. Tags 1 to 10 are used directly as both
    ''' settings index and column index by ContextMenuStrip_PatientView_ItemClicked, so column 0 is
    ''' never offered here.
    ''' </summary>
    Private Sub DataGridView_PatientList_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView_PatientList.ColumnHeaderMouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip_PatientView.Items.Clear()
            Dim myItem As ToolStripMenuItem
            myItem = ContextMenuStrip_PatientView.Items.Add(Language.T(4012, "Resize columns"))
            myItem.BackColor = Color.LightGray
            myItem.Tag = 99
            myItem = ContextMenuStrip_PatientView.Items.Add(Language.T(4003, "Lastname"))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(1).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 1

            myItem = ContextMenuStrip_PatientView.Items.Add(Language.T(4004, "Firstname"))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(2).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 2

            myItem = ContextMenuStrip_PatientView.Items.Add(Language.T(4005, "Date of birth"))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(3).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 3

            myItem = ContextMenuStrip_PatientView.Items.Add(Language.T(4006, "ID"))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(4).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 4

            myItem = ContextMenuStrip_PatientView.Items.Add(Language.T(4007, "Sex"))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(5).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 5

            ' The labels for columns 6 to 10 are the configurable texts sPatientComment(1) to (5),
            ' not strings from Language.T.
            myItem = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(1))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(6).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 6
            myItem = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(2))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(7).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 7
            myItem = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(3))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(8).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 8
            myItem = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(4))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(9).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 9
            myItem = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(5))
            myItem.Checked = GLB_Settings.myImportPatientViewItems(10).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 10
            ContextMenuStrip_PatientView.Show()
        End If
    End Sub

    Private Sub DataGridView_PatientList_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView_PatientList.ColumnWidthChanged
        ' The grid column index is also the settings index. This runs for every width set by
        ' AutoResizePatients too, so the scaled widths are stored as they are applied.
        GLB_Settings.myImportPatientViewItems(e.Column.Index).iWidth = e.Column.Width
    End Sub

    ''' <summary>
    ''' Scales each visible column by the same factor, so that together they fill the grid width
    ''' less the row headers and a 15-pixel margin. For example, visible widths 100, 200 and 100
    ''' (total 400) in a view width of 800 become 200, 400 and 200. Int truncates, so the new total
    ''' can be a few pixels short. Hidden columns keep their widths.
    ''' </summary>
    Public Sub AutoResizeExaminations()
        Dim i, j As Integer
        ' GLB_boolResizeInProgress stays True, and the wait cursor stays shown, for the whole run;
        ' both are reset at the end.
        GLB_boolResizeInProgress = True
        Me.Cursor = Cursors.WaitCursor
        Dim ilist() As Integer
        Dim iViewWidth As Integer = DataGridView_Examinations.Width - DataGridView_Examinations.RowHeadersWidth - 15
        Dim iOldWidth As Integer
        j = 0

        For Each Col As DataGridViewColumn In DataGridView_Examinations.Columns
            If Col.Visible Then j += 1
        Next
        ' ReDim takes the upper bound, so ilist has j+1 slots, one more than the number of visible
        ' widths stored below.
        ReDim ilist(j)
        i = 0
        For Each Col As DataGridViewColumn In DataGridView_Examinations.Columns
            If Col.Visible Then
                ilist(i) = Col.Width
                ' Every old width is captured before any is changed, because each assignment below
                ' raises ColumnWidthChanged, and the factor must come from the original total.
                iOldWidth += ilist(i)
                i += 1
            End If
        Next
        i = 0
        For Each Col As DataGridViewColumn In DataGridView_Examinations.Columns
            If Col.Visible Then
                Col.Width = Int(ilist(i) * iViewWidth / iOldWidth)
                i += 1
            End If
        Next
        Me.Cursor = Cursors.Arrow
        GLB_boolResizeInProgress = False
    End Sub

    ''' <summary>
    ''' Uses the same proportional scaling as AutoResizeExaminations, applied to the patient list's
    ''' visible columns.
    ''' </summary>
    Public Sub AutoResizePatients()
        Dim i, j As Integer
        GLB_boolResizeInProgress = True
        Me.Cursor = Cursors.WaitCursor
        Dim ilist() As Integer
        Dim iViewWidth As Integer = DataGridView_PatientList.Width - DataGridView_PatientList.RowHeadersWidth - 15
        Dim iOldWidth As Integer
        j = 0

        For Each Col As DataGridViewColumn In DataGridView_PatientList.Columns
            If Col.Visible Then j += 1
        Next
        ReDim ilist(j)
        i = 0
        For Each Col As DataGridViewColumn In DataGridView_PatientList.Columns
            If Col.Visible Then
                ilist(i) = Col.Width
                iOldWidth += ilist(i)
                i += 1
            End If
        Next
        i = 0
        For Each Col As DataGridViewColumn In DataGridView_PatientList.Columns
            If Col.Visible Then
                Col.Width = Int(ilist(i) * iViewWidth / iOldWidth)
                i += 1
            End If
        Next
        Me.Cursor = Cursors.Arrow
        GLB_boolResizeInProgress = False
    End Sub

    ''' <summary>
    ''' Lists the examinations of the selected patient only when exactly one row is selected. With
    ''' none or several selected, objExaminations is simply cleared. After filling, all rows of the
    ''' examination grid are selected.
    ''' </summary>
    Private Sub DataGridView_PatientList_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView_PatientList.SelectionChanged
        Dim myDevices As New Devices
        Dim iIndex As Integer
        Dim sTempPath As String = ""
        Dim sPatientPath As String = ""
        Dim myPatient As TempPat.Examination
        Dim row As DataRow

        ' Folder mode reads from the path box; both U12 and Unit modes use
        ' PatientDataManagement.sTempPath.
        If RadioButton_Folder.Checked Then sTempPath = TextBox_Path.Text
        If RadioButton_U12.Checked Then sTempPath = PatientDataManagement.sTempPath
        If RadioButton_Unit.Checked Then sTempPath = PatientDataManagement.sTempPath

        'Falls es topo.dat ist, dann brauche ich keinen Patient oder Untersuchungsordner
        If Microsoft.VisualBasic.Right(sTempPath.ToUpper, 8) = "TOPO.DAT" Then
            sPatientPath = sTempPath
        Else
            ' From here the path always ends in TOPO.DAT. The selected row's FileName is then
            ' appended after another backslash to build the path passed to
            ' TempPat.GetExaminationInfo.
            sPatientPath = sTempPath & "\TOPO.DAT"
        End If
        sTempPath = sPatientPath

        Dim drSelectedRows As DataGridViewSelectedRowCollection
        Dim sFileName As String
        drSelectedRows = DataGridView_PatientList.SelectedRows
        If drSelectedRows.Count = 1 Then
            sFileName = drSelectedRows(0).Cells("FileName").Value
            ' Cleared before refilling, so rows of the previously selected patient never remain.
            objExaminations.Rows.Clear()

            'Untersuchungen des ausgewählten Patienten anzeigen
            Dim boolIsNoError As Boolean = True
            ' With a connected unit in Unit mode, the data comes from GetExaminationInfoUSB.
            ' boolIsNoError is not touched on that path and stays True, so the USB result is
            ' always listed.
            If RadioButton_Unit.Checked AndAlso cUSBDeviceID > 0 Then
                If DataGridView_PatientList.SelectedRows.Count = 1 Then
                    myPatient = GetExaminationInfoUSB(DataGridView_PatientList.SelectedRows(0).Cells("FileName").Value.ToString)
                Else
                    myPatient = New TempPat.Examination
                End If
            Else

                myPatient = TempPat.GetExaminationInfo(sTempPath & "\" & sFileName, boolIsNoError)
            End If
            If boolIsNoError = True Then
                ' ExamInfo is read from index 1 to iExamCount; a count of 0 adds no rows.
                For iIndex = 1 To myPatient.iExamCount
                    If Not myPatient.ExamInfo(iIndex).boolIsDeleted Then
                        row = objExaminations.NewRow
                        row("ExamDate") = myPatient.ExamInfo(iIndex).dExamDate
                        ' Date and time get the same DateTime. Columns 1 and 2 then show only its
                        ' date part or only its time part through
                        ' DataGridView_Examinations_CellFormatting.
                        row("ExamTime") = myPatient.ExamInfo(iIndex).dExamDate
                        row("Device") = myDevices.DeviceNumber2Text(myPatient.ExamInfo(iIndex).bDevice)
                        row("Eye") = TempPat.Eye2String(myPatient.ExamInfo(iIndex).bEye)
                        row("ExamTyp") = myPatient.ExamInfo(iIndex).sExamTyp
                        row("InfoTxt") = myPatient.ExamInfo(iIndex).sInfoText
                        row("Index") = myPatient.ExamInfo(iIndex).iIndex
                        row("Result") = myPatient.ExamInfo(iIndex).sResult
                        row("Correction") = myPatient.ExamInfo(iIndex).sCorrection
                        ' The raw device number is kept beside the text produced from it by
                        ' DeviceNumber2Text.
                        row("DeviceID") = myPatient.ExamInfo(iIndex).bDevice
                        objExaminations.Rows.Add(row)
                    End If
                Next
            End If
            DataGridView_Examinations.SelectAll()
        Else
            'Kein Patient oder nicht genau ein Patient ausgewählt
            objExaminations.Rows.Clear()
        End If
    End Sub


    Private Sub Import_Move(sender As Object, e As EventArgs) Handles Me.Move
        GLB_Settings.iImportPosX = Me.Left
        GLB_Settings.iImportPosY = Me.Top
    End Sub

    Private Sub Import_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Lays out the source row from the right: the group box reaches the right edge of
        ' TableLayoutPanel1, and each control is placed relative to the one to its right.
        GroupBox_Source.Width = TableLayoutPanel1.Left + TableLayoutPanel1.Width - GroupBox_Source.Left

        TextBox_HHU.Left = GroupBox_Source.Width - TextBox_HHU.Width - 15
        Button_PathSelect.Left = TextBox_HHU.Left + TextBox_HHU.Width - Button_PathSelect.Width
        TextBox_Path.Left = Button_PathSelect.Left - TextBox_Path.Width - 10
        Label_Path.Left = TextBox_Path.Left - Label_Path.Width - 20
        CheckBox_RemoveSource.Left = TextBox_Path.Left
        SplitContainer_PatExam.Width = GroupBox_Source.Width
        SplitContainer_PatExam.Height = TableLayoutPanel1.Top - SplitContainer_PatExam.Top - 10
        ' Both grids take the split container's height less two column-header heights.
        DataGridView_PatientList.Height = SplitContainer_PatExam.Height - DataGridView_PatientList.ColumnHeadersHeight * 2
        DataGridView_Examinations.Height = DataGridView_PatientList.Height
        ' Sizes are stored only once m_boolFormLoaded is set, so resizes that happen while the
        ' form loads do not overwrite the saved size.
        If m_boolFormLoaded Then
            GLB_Settings.iImportSizeX = Me.Width
            GLB_Settings.iImportSizeY = Me.Height
        End If
    End Sub

    Private Sub SplitContainer_PatExam_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer_PatExam.SplitterMoved
        If m_boolFormLoaded Then
            DataGridView_PatientList.Width = SplitContainer_PatExam.Panel1.Width - 5
            DataGridView_Examinations.Width = SplitContainer_PatExam.Panel2.Width - 5
            ' The splitter position is stored as a fraction of the total width. For example, a
            ' splitter at 300 in a 1000-pixel container gives 0.3, since / yields a Double.
            GLB_Settings.dImportSplitRatio = SplitContainer_PatExam.SplitterDistance / SplitContainer_PatExam.Width
        End If
    End Sub

    Private Sub ContextMenuStrip_Examinationview_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ContextMenuStrip_Examinationview.ItemClicked
        Dim myItem As ToolStripMenuItem
        myItem = e.ClickedItem

        ' Tag 99 is the resize item. Any other tag is used at once as settings index and column
        ' index, tags 0 to 8 here.
        If myItem.Tag = 99 Then
            AutoResizeExaminations()
        Else
            ' Checked is negated because it is read before this click's CheckOnClick toggle
            ' applies, so the negated value is the new visibility. It is saved first, then applied
            ' to the column.
            GLB_Settings.myImportExaminationViewItems(myItem.Tag).boolVisible = Not myItem.Checked
            DataGridView_Examinations.Columns.Item(myItem.Tag).Visible = GLB_Settings.myImportExaminationViewItems(myItem.Tag).boolVisible
        End If
    End Sub

    Private Sub ContextMenuStrip_PatientView_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ContextMenuStrip_PatientView.ItemClicked
        Dim myItem As ToolStripMenuItem
        myItem = e.ClickedItem
        If myItem.Tag = 99 Then
            AutoResizePatients()
        Else
            GLB_Settings.myImportPatientViewItems(myItem.Tag).boolVisible = Not myItem.Checked
            DataGridView_PatientList.Columns.Item(myItem.Tag).Visible = GLB_Settings.myImportPatientViewItems(myItem.Tag).boolVisible
        End If
    End Sub

    Private Sub DataGridView_Examinations_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView_Examinations.CellFormatting
        Dim iRow As Integer
        Dim iCol As Integer
        Dim dPrintDate As Date
        iRow = e.RowIndex
        iCol = e.ColumnIndex
        If iRow < DataGridView_Examinations.Rows.Count Then
            ' Column 1 is the date column; DBNull cells are left to the grid's own formatting.
            If iCol = 1 AndAlso DataGridView_Examinations.Rows(iRow).Cells(iCol).Value IsNot DBNull.Value Then
                dPrintDate = CDate(DataGridView_Examinations.Rows(iRow).Cells(iCol).Value)
                ' Formats with the current culture's short date pattern. Setting FormattingApplied
                ' stops the grid from formatting the value again.
                e.Value = Format(dPrintDate, Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
                e.FormattingApplied = True
            End If
            If iCol = 2 AndAlso DataGridView_Examinations.Rows(iRow).Cells(iCol).Value IsNot DBNull.Value Then
                dPrintDate = CDate(DataGridView_Examinations.Rows(iRow).Cells(iCol).Value)
                e.Value = Format(dPrintDate, Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern)
                e.FormattingApplied = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Built like the patient menu, except that tags 0 to 8 cover every examination column,
    ''' including column 0.
    ''' </summary>
    Private Sub DataGridView_Examinations_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridView_Examinations.ColumnHeaderMouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip_Examinationview.Items.Clear()
            Dim myItem As ToolStripMenuItem
            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(4012, "Resize columns"))
            myItem.BackColor = Color.LightGray
            myItem.Tag = 99
            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1848, "Index"))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(0).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 0

            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1850, "Date"))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(1).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 1

            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1858, "Time"))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(2).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 2
            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1851, "Device"))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(3).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 3
            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1852, "Eye"))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(4).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 4
            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1854, "Type of exam."))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(5).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 5
            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1853, "Infotext"))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(6).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 6
            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1855, "Result"))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(7).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 7
            myItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(1856, "Correction"))
            myItem.Checked = GLB_Settings.myImportExaminationViewItems(8).boolVisible
            myItem.CheckOnClick = True
            myItem.Tag = 8

            ContextMenuStrip_Examinationview.Show()
        End If
    End Sub

    Private Sub DataGridView_Examinations_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView_Examinations.ColumnWidthChanged
        ' The column index doubles as the index into myImportExaminationViewItems, so widths
        ' scaled by AutoResizeExaminations are stored as well.
        GLB_Settings.myImportExaminationViewItems(e.Column.Index).iWidth = e.Column.Width
    End Sub

    Private Sub TextBox_Search_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_Search.KeyUp
        If e.KeyCode = Keys.F3 Then
            ' With no argument, the search continues from the row after the current selection.
            WeiterSuchen()
        End If
    End Sub

    Private Sub TextBox_Search_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Search.TextChanged
        ' The timer is restarted on every change, so the search runs only after the text has
        ' stayed unchanged for 500 ms.
        Timer_Search.Stop()
        Timer_Search.Interval = 500
        Timer_Search.Start()
        Timer_Search.Enabled = True
    End Sub

    Private Sub Timer_Search_Tick(sender As Object, e As EventArgs) Handles Timer_Search.Tick
        Timer_Search.Enabled = False
        ' A search started by the timer always begins at row 0, so a changed term finds its first
        ' match from the top.
        WeiterSuchen(0)
    End Sub

    ''' <summary>
    ''' Joins the text of the row's visible cells, each followed by a space, and looks for
    ''' sSearchStr in it. Callers upper-case the search string when case is ignored, so only the row
    ''' text is converted here. InStr returns a 1-based position, or 0 when not found. For an empty
    ''' search string it returns 1, so an empty term matches any row.
    ''' </summary>
    Private Function SearchRow(oneRow As DataGridViewRow, boolMatchCase As Boolean, sSearchStr As String) As Boolean

        Dim boolFound As Boolean = False
        Dim sAll As String = ""
        For Each oneCell As DataGridViewCell In oneRow.Cells
            If oneCell.Visible Then sAll = sAll & oneCell.Value.ToString & " "
        Next
        If Not boolMatchCase Then sAll = sAll.ToUpper
        If InStr(sAll, sSearchStr) <> 0 Then boolFound = True
        Return boolFound
    End Function

    ''' <summary>
    ''' Reruns the delayed search when the match-case box changes, but only if a search term is
    ''' present.
    ''' </summary>
    Private Sub CheckBox_GrossKlein_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_GrossKlein.CheckedChanged
        If TextBox_Search.Text <> "" Then
            Timer_Search.Stop()
            Timer_Search.Interval = 500
            Timer_Search.Start()
            Timer_Search.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Selects the first row at or after iStartIndex whose visible text contains the term. The
    ''' default of -1 means starting after the first selected row, or at row 0 when nothing is
    ''' selected. The search does not wrap: if the selected row is the last one, the start equals
    ''' the row count and nothing is searched. When nothing matches, the selection is left
    ''' unchanged.
    ''' </summary>
    Private Sub WeiterSuchen(Optional iStartIndex As Integer = -1)
        Dim sSuch As String
        Dim Index As Integer
        Dim Cell As DataGridViewCell
        Dim Row As DataGridViewRow
        sSuch = TextBox_Search.Text
        If Not CheckBox_GrossKlein.Checked Then
            sSuch = sSuch.ToUpper
        End If

        If iStartIndex = -1 Then
            If DataGridView_PatientList.SelectedRows.Count > 0 Then
                iStartIndex = DataGridView_PatientList.SelectedRows(0).Index + 1
            Else
                iStartIndex = 0
            End If
        End If

        If DataGridView_PatientList.Rows.Count > iStartIndex Then
            'bis Ende der Rows durchsuchen
            For Index = iStartIndex To DataGridView_PatientList.Rows.Count - 1
                Row = DataGridView_PatientList.Rows(Index)
                If SearchRow(Row, CheckBox_GrossKlein.Checked, sSuch) Then
                    DataGridView_PatientList.ClearSelection()
                    Row.Selected = True
                    'check the first visible cell
                    For Each Cell In Row.Cells
                        If Cell.Visible Then
                            ' CurrentCell has to be a visible cell; setting it also scrolls the
                            ' grid to the found row.
                            DataGridView_PatientList.CurrentCell = Cell
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub DataGridView_PatientList_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView_PatientList.KeyUp
        If e.KeyCode = Keys.F3 Then
            WeiterSuchen()
        End If
        ' Delete is acted on only in Unit mode with a connected unit. The question defaults to the
        ' second button, No.
        If e.KeyCode = Keys.Delete AndAlso RadioButton_Unit.Checked AndAlso cUSBDeviceID > 0 Then
            If MessageBox.Show(Language.T(3917, "Delete marked patients on control unit?"), Language.T(2918, "Attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                DeleteMarkedPatientsUSB()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Asks the control unit how many examinations a patient has. The five-byte command is three
    ''' fixed bytes, then the patient ID high byte and low byte; ID 291 (&amp;H123), for example,
    ''' sends 1 and &amp;H23. The result is -1 unless the read returns 64 bytes. Otherwise the count
    ''' is the first reply byte times 256, ORed with the second.
    ''' </summary>
    Private Function USB_GetExamCount(iPatID As Integer) As Integer
        Dim iCount As Integer = -1
        Dim bErrLo As Byte
        Dim bErrHi As Byte
        Dim result As Integer
        Dim dByte As Byte

        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H2)
        ' CByte fails above 255, so iPatID must lie between 0 and 65535.
        dByte = CByte(iPatID \ 256)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 3, dByte)
        dByte = CByte(iPatID And &HFF)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 4, dByte)
        MyUSBIO.Write(5)
        MyUSBIO.Read(64, result)
        'Teste Patient auf Untersuchungen und bereite REQUEST_MULTIDATA_INIT vor
        If result = &H40 Then
            'das Kommando wurde ausgeführt und SAVE_MULTIDATA_OK/BACK ist da
            bErrLo = Marshal.ReadByte(MyUSBIO.pReadBuffer, 0)
            bErrHi = Marshal.ReadByte(MyUSBIO.pReadBuffer, 1)
            iCount = bErrLo * 256
            iCount = iCount Or bErrHi
        End If
        Return iCount
    End Function
    ''' <summary>
    ''' Builds a TempPat.Examination for the patient named by sFile. Nothing is sent while
    ''' GLB_boolUSBIOactive is True, and the result then has iExamCount 0. Otherwise it sends the
    ''' same count request as USB_GetExamCount, then reads one 64-byte record per examination.
    ''' </summary>
    Private Function GetExaminationInfoUSB(sFile As String) As TempPat.Examination
        Dim myPatient As New TempPat.Examination
        Dim bErrLo As Byte
        Dim abData As Byte()
        ReDim abData(64)
        Dim dDatum As DateTime
        Dim bHigh As Byte
        Dim bLow As Byte
        Dim sBit As String
        myPatient.iExamCount = 0
        If Not GLB_boolUSBIOactive Then
            Dim iPatID As Integer
            Dim iIndex As Integer
            Dim iCount As Integer
            Dim iTmp As Integer
            Dim result As Integer
            ' The characters from position 4 onward are parsed as hexadecimal. For example, three
            ' leading characters followed by 01A3 give ID 419.
            iPatID = Convert.ToUInt32(Mid$(sFile, 4), 16)

            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H2)
            bHigh = CByte(iPatID \ 256)
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 3, bHigh)
            bLow = CByte(iPatID And &HFF)
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 4, bLow)
            MyUSBIO.Write(5)
            MyUSBIO.Read(64, result)
            ' The count is kept only when the read returns 64 bytes, as in USB_GetExamCount, and
            ' is 0 otherwise. The first byte is the high byte.
            bErrLo = Marshal.ReadByte(MyUSBIO.pReadBuffer, 0)
            iCount = bErrLo * 256
            bErrLo = Marshal.ReadByte(MyUSBIO.pReadBuffer, 1)

            iCount = iCount Or bErrLo
            If result <> &H40 Then iCount = 0
            'test für PSS
            If cUSBDeviceID = 24 Then
                iCount = 0
            End If

            myPatient.iExamCount = iCount
            ' ExamInfo is sized 0 to the count. Slot 0 stays unused, and records fill slots 1 to
            ' the count, matching the 1-based loop in DataGridView_PatientList_SelectionChanged.
            ReDim Preserve myPatient.ExamInfo(myPatient.iExamCount)
            ' Device ID 3 gets an extra three-byte write before the records are read. Only byte 2
            ' is overwritten, so bytes 0 and 1 still hold the values written for the count
            ' request.
            If cUSBDeviceID = 3 Then
                Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, CByte(&H3))
                MyUSBIO.Write(3)
            End If
            For iIndex = 1 To iCount
                ' das Kdo darf wieder losrattern
                MyUSBIO.Read(64, result)
                ' abData has 65 slots after ReDim, enough for the 64 copied bytes.
                Marshal.Copy(MyUSBIO.pReadBuffer, abData, 0, 64)
                ' Every examination read this way gets device number 25 and its 1-based position
                ' as its index.
                myPatient.ExamInfo(iIndex).bDevice = 25
                myPatient.ExamInfo(iIndex).iIndex = iIndex

                ' Byte 8 value 0 gives eye value 2 and value 1 gives eye value 1; any other value
                ' leaves the default.
                If abData(8) = 0 Then myPatient.ExamInfo(iIndex).bEye = 2
                If abData(8) = 1 Then myPatient.ExamInfo(iIndex).bEye = 1
                ' The date is built up from DateTime's zero value, year 1, January 1, midnight.
                ' Bytes 3 and 4 hold the year with the high byte first, byte 2 the month and byte
                ' 1 the day; bytes 5 to 7 hold hour, minute and second. Adding year minus 1, month
                ' minus 1 and day minus 1 lands on the stored values; year bytes 0 and 10, for
                ' example, add 9 years, giving year 10. A zero field adds nothing.
                dDatum = New DateTime
                iTmp = abData(3) * 256 + abData(4) - 1
                If iTmp > 0 Then dDatum = dDatum.AddYears(iTmp)
                iTmp = abData(2) - 1
                If iTmp > 0 Then dDatum = dDatum.AddMonths(iTmp)
                iTmp = abData(1) - 1
                If iTmp > 0 Then dDatum = dDatum.AddDays(iTmp)
                iTmp = abData(5)
                If iTmp > 0 Then dDatum = dDatum.AddHours(iTmp)
                iTmp = abData(6)
                If iTmp > 0 Then dDatum = dDatum.AddMinutes(iTmp)
                iTmp = abData(7)
                If iTmp > 0 Then dDatum = dDatum.AddSeconds(iTmp)
                myPatient.ExamInfo(iIndex).dExamDate = dDatum
                sBit = ""
                ' Only the low three bits of byte 9 are used. Each set bit appends a tag in the
                ' fixed order P, AR, K, and Mid$ from position 2 drops the leading plus. For
                ' example, bits &H3 give "+P+AR", stored as "P+AR"; no bits give an empty string.
                bLow = CByte(abData(9) And &H7)
                If bLow And &H2 Then sBit = sBit & "+P"
                If bLow And &H1 Then sBit = sBit & "+AR"
                If bLow And &H4 Then sBit = sBit & "+K"
                myPatient.ExamInfo(iIndex).sExamTyp = Mid$(sBit, 2)
                ' The masked bits are kept next to the text built from them.
                myPatient.ExamInfo(iIndex).bExamTyp = bLow
            Next
        End If
        Return myPatient
    End Function
    ''' <summary>
    ''' Converts eight ASCII punctuation characters into umlauts, µ and °, character by character;
    ''' "gr}n", for example, becomes "grün". Every other character is returned unchanged.
    ''' </summary>
    Private Function CharHBT2PC(cIn As Char) As Char
        Dim cOut As Char
        cOut = cIn
        Select Case cIn
            Case "{"
                cOut = "ä"
            Case "|"
                cOut = "ö"
            Case "}"
                cOut = "ü"
            Case "["
                cOut = "Ä"
            Case "\"
                cOut = "Ö"
            Case "]"
                cOut = "Ü"
            Case "_"
                cOut = "µ"
            Case "`"
                cOut = "°"
        End Select
        Return cOut
    End Function

End Class
