' Fills the examination grid for the one patient selected in the patient grid, and handles the
' formatting, sorting, column menus and clicks of the patient, search and examination grids.
' UpdateExaminationView reads the examinations either from the patient's main data file or from
' tblExamination over OLE DB. The patient grid's selection, click and current-cell events do not
' refresh the list directly: they enable Timer_UpdateExaminationViewFast, and
' UpdateExaminationView switches both update timers off when it runs. Sort state, column
' visibility and column widths are written into GLB_Settings, whose myPatientViewItems and
' myExaminationViewItems are indexed like the grid columns. TextBox_FileName records which patient
' the examination list belongs to, and the double-click handler checks it.
Imports System.IO
Imports System.Threading
Imports System.Globalization
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports Microsoft.SqlServer
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports Xceed.Zip
Imports Xceed.FileSystem
Imports System.Data.SqlClient

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the selected patient's grid cells into the editor controls and rebuilds
    ''' objExaminations. It uses the file path when the active database index is 0, when the caller
    ''' passes boolReadFromFile, or when that database has bShowExamDataFromFile set. Otherwise it
    ''' queries the database. Only the file path writes an audit entry. Each return path clears the
    ''' static lock before leaving, and so does the exception handler in each path.
    ''' </summary>
    Private Sub UpdateExaminationView(Optional boolReadFromFile = False)
        ' Static, so the flag lasts between calls. Application.DoEvents below can process queued
        ' events that call back in here, and this flag makes such a nested call return at once
        ' instead of starting a second refresh.
        Static Dim boolUpdateRunning As Boolean = False
        If boolUpdateRunning Then Exit Sub
        boolUpdateRunning = True 'Lock ************************
        With Main.GLB_Settings
            ' Both timers are switched off here. The grid event handlers turn the fast one back on
            ' whenever the selection changes again.
            Timer_UpdateExaminationView.Enabled = False
            Timer_UpdateExaminationViewFast.Enabled = False
            ' Or does not short-circuit, so OcuDB(.iUsedDatabaseIndex) is read even when the index
            ' is 0. An entry must exist at that index.
            If .iUsedDatabaseIndex = 0 Or boolReadFromFile = True Or .OcuDB(.iUsedDatabaseIndex).bShowExamDataFromFile Then
                Dim boolSuccess As Boolean = False
                Try
                    Dim selectedRowColl As DataGridViewSelectedRowCollection = DataGridView_Patients.SelectedRows
                    Application.DoEvents()


                    ' The refresh needs exactly one selected row. With none or several selected,
                    ' the examination rows are cleared at the Else below.
                    If selectedRowColl.Count = 1 Then
                        Dim row As DataGridViewRow = selectedRowColl.Item(0)
                        Dim FileName = row.Cells("FileName").Value
                        ' This is a late-bound comparison with Nothing, so an empty string also
                        ' counts as Nothing. An empty file name therefore takes the branch that
                        ' only clears the list.
                        If Not FileName = Nothing Then
                            Dim sFileName As String = FileName.ToString()
                            TextBox_FileName.Text = FileName.ToString()
                            ' The DOB is set to 1801-01-01 as a sentinel. If search mode skips the
                            ' grid copy, the sentinel is still there at the check further down,
                            ' and the identity for the audit entry is then read from the file
                            ' itself.
                            Dim selectedPatientIdent As AuditLog.Proband
                            selectedPatientIdent.LastName = ""
                            selectedPatientIdent.FirstName = ""
                            selectedPatientIdent.Id = ""
                            selectedPatientIdent.DateOfBirth = New Date(1801, 1, 1)

                            ' In search mode the editor fields are left untouched. Only the file
                            ' name box and the examination list change.
                            If GLB_boolSearchMode = False Then
                                FileName = row.Cells("Sex").Value
                                ' Val reads the leading number of the text, so non-numeric text
                                ' gives 0. A code at or beyond the combo's item count falls back
                                ' to index 0.
                                Dim sex As Integer = Val(FileName.ToString)
                                If sex < ComboBox_Sex.Items.Count Then
                                    ComboBox_Sex.SelectedIndex = sex
                                Else
                                    ComboBox_Sex.SelectedIndex = 0
                                End If

                                FileName = row.Cells("FirstName").Value
                                ed_FirstName.Text = FileName.ToString()
                                FileName = row.Cells("LastName").Value
                                ed_LastName.Text = FileName.ToString()

                                Dim sdtDOB As Date = Nothing
                                sdtDOB = selectedRowColl.Item(0).Cells("DateOfBirth").Value
                                ' A date before the picker's MinDate would make the assignment to
                                ' DateTimePicker_DOB.Value throw, so it is rebuilt inside the 20th
                                ' century. The rebuild starts at 0001-01-01, adds Day-1 days and
                                ' Month-1 months, then adds (Year Mod 100)+1899 years. For
                                ' example, 0075-03-14 becomes 0001-01-14, then 0001-03-14, then
                                ' 1975-03-14. A year ending in 00 becomes 1900.
                                If sdtDOB < DateTimePicker_DOB.MinDate Then
                                    'nur validieren
                                    Dim NullDate As Date
                                    sdtDOB = NullDate.AddDays(sdtDOB.Day - 1).AddMonths(sdtDOB.Month - 1).AddYears((sdtDOB.Year Mod 100) + 1899)
                                End If
                                DateTimePicker_DOB.Value = sdtDOB
                                TextBox_DOB.Text = DateTimePicker_DOB.Value.ToShortDateString()

                                FileName = row.Cells("ExternalID").Value
                                ed_ID.Text = FileName.ToString()
                                FileName = row.Cells("Comment1").Value
                                TextBox_Option1.Text = FileName.ToString()
                                FileName = row.Cells("Comment2").Value
                                TextBox_Option2.Text = FileName.ToString()
                                FileName = row.Cells("Comment3").Value
                                TextBox_Option3.Text = FileName.ToString()
                                FileName = row.Cells("Comment4").Value
                                TextBox_Option4.Text = FileName.ToString()
                                FileName = row.Cells("Comment5").Value
                                TextBox_Option5.Text = FileName.ToString()

                                ' The audit identity is taken from the controls just filled, so it
                                ' shows the same values the user sees.
                                selectedPatientIdent.LastName = ed_LastName.Text
                                selectedPatientIdent.FirstName = ed_FirstName.Text
                                selectedPatientIdent.DateOfBirth = sdtDOB
                                selectedPatientIdent.Id = ed_ID.Text
                            End If

                            ' The rows are cleared before the read, so a failed read leaves an
                            ' empty list and no stale rows.
                            objExaminations.Rows.Clear()
                            ' The full path is the active database's sMainDataPath, a backslash
                            ' and the file name from the grid. boolSuccess comes back set to
                            ' whether the file could be read.
                            Dim info As Examination = GetExaminationInfo(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, boolSuccess)
                            If boolSuccess Then
                                ' The list is filled first. The selection is then cleared so that
                                ' no examination starts out selected. DoEvents lets the grid
                                ' repaint before the same info is passed to
                                ' UpdateExaminationDatabaseFromExaminationView.
                                FillExaminationListBox(info)
                                DataGridView_ExaminationList.ClearSelection()
                                Application.DoEvents()
                                UpdateExaminationDatabaseFromExaminationView(info)
                            Else
                                MessageBox.Show(Language.T(1771, "File:") & vbNewLine & vbNewLine & sFileName & vbNewLine & vbNewLine & Language.T(1774, "is corrupted."), Language.T(1775, "File error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                            ' The audit status matches the result of the file read. It is logged
                            ' as a failure when the file was reported corrupted.
                            Dim eStatus As AuditLog.Status
                            eStatus = AuditLog.Status.STATUS_FAILURE
                            If boolSuccess Then eStatus = AuditLog.Status.STATUS_SUCCESS

                            ' The sentinel is still present only when search mode skipped the grid
                            ' copy. GetPatientInfoFromFile then fills the name, DOB and Id fields
                            ' of selectedPatientIdent. The address, codepage and other outputs are
                            ' read into locals and then dropped.
                            If selectedPatientIdent.DateOfBirth = #1/1/1801# Then 'Patient-Info manuell lesen
                                Dim sStreet As String = ""
                                Dim sZip As String = ""
                                Dim sCity As String = ""
                                Dim sCountry As String = ""
                                Dim sConsultant As String = ""
                                Dim iCodePage As Integer
                                Dim iInfo As Integer
                                Dim boolY2KValid As Boolean
                                Dim sex As Byte
                                GetPatientInfoFromFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sex, selectedPatientIdent.LastName, selectedPatientIdent.FirstName, selectedPatientIdent.DateOfBirth, selectedPatientIdent.Id, sStreet, sZip, sCity, sCountry, sConsultant, boolY2KValid, iInfo, iCodePage)

                            End If

                            ' The entry is logged for both success and failure, after the sentinel
                            ' check, so the identity is filled in either way.
                            GLB_AuditLog.PatientReadExaminationList(eStatus, selectedPatientIdent) 'loggen
                            ' Exit Sub skips the release at the end of the method, so the lock is
                            ' cleared by hand before each early return.
                            boolUpdateRunning = False 'Lock Ende***************
                            Exit Sub
                        Else 'Filename Null
                            objExaminations.Rows.Clear()
                            boolUpdateRunning = False 'Lock Ende***************
                            Exit Sub
                        End If
                    Else
                        objExaminations.Rows.Clear()
                        boolUpdateRunning = False 'Lock Ende***************
                        Exit Sub
                    End If
                Catch ex As Exception
                    ' The error is shown through ExceptionMessage and the lock is released.
                    ' Control then falls through to the common release at the end, and no audit
                    ' entry is written for this case.
                    ExceptionMessage(ex, "UpdateExaminationView failed.", False)
                    boolUpdateRunning = False
                End Try

            Else
                'Daten von Datenbank auslesen
                Dim selectedRowColl As DataGridViewSelectedRowCollection = DataGridView_Patients.SelectedRows
                ' This database path writes no audit entry.
                Application.DoEvents()

                ' Unlike the file path, zero or several selected rows leave objExaminations as it
                ' was here.
                If selectedRowColl.Count = 1 Then
                    Dim row As DataGridViewRow = selectedRowColl.Item(0)
                    Dim FileName As Object = row.Cells("FileName").Value
                    ' With an empty file name, only the form fields are skipped. The examination
                    ' query below still runs, because it is keyed by InternalID and not by the
                    ' file name.
                    If Not FileName = Nothing Then
                        Dim sFileName As String = FileName.ToString()
                        TextBox_FileName.Text = FileName.ToString()
                        If GLB_boolSearchMode = False Then

                            FileName = row.Cells("Sex").Value
                            Dim sex As Integer = Val(FileName.ToString)
                            If sex < ComboBox_Sex.Items.Count Then
                                ComboBox_Sex.SelectedIndex = sex
                            Else
                                ComboBox_Sex.SelectedIndex = 0
                            End If

                            FileName = row.Cells("FirstName").Value
                            ed_FirstName.Text = FileName.ToString()
                            FileName = row.Cells("LastName").Value
                            ed_LastName.Text = FileName.ToString()
                            Dim sdtDOB As Date = selectedRowColl.Item(0).Cells("DateOfBirth").Value
                            If sdtDOB < DateTimePicker_DOB.MinDate Then
                                Dim NullDate As Date
                                sdtDOB = NullDate.AddDays(sdtDOB.Day - 1).AddMonths(sdtDOB.Month - 1).AddYears((sdtDOB.Year Mod 100) + 1899)
                            End If
                            DateTimePicker_DOB.Value = sdtDOB
                            TextBox_DOB.Text = DateTimePicker_DOB.Value.ToShortDateString
                            FileName = row.Cells("ExternalID").Value
                            ed_ID.Text = FileName.ToString()
                            FileName = row.Cells("Comment1").Value
                            TextBox_Option1.Text = FileName.ToString()
                            FileName = row.Cells("Comment2").Value
                            TextBox_Option2.Text = FileName.ToString()
                            FileName = row.Cells("Comment3").Value
                            TextBox_Option3.Text = FileName.ToString()
                            FileName = row.Cells("Comment4").Value
                            TextBox_Option4.Text = FileName.ToString()
                            FileName = row.Cells("Comment5").Value
                            TextBox_Option5.Text = FileName.ToString()

                        End If

                    End If
                    ' FileName is reused as a general holder for cell values. From here on it
                    ' holds the patient's InternalID.
                    FileName = row.Cells("InternalID").Value 'Find all Exams for this patient

                    If Not FileName = Nothing Then
                        ' CInt makes the key an integer. Format with an empty pattern turns it
                        ' into plain digits, so 42 gives "SELECT * FROM tblExamination WHERE
                        ' InternalID=42".
                        Dim iID As Integer = CInt(FileName)
                        Dim myDs As DataSet = New DataSet()

                        Dim sConnection = Main.GLB_Settings.getConnectionString(Main.GLB_Settings.iUsedDatabaseIndex)

                        Dim conConnection As New OleDbConnection(sConnection)
                        Dim dataAdapter As New OleDbDataAdapter("SELECT * FROM tblExamination WHERE InternalID=" & Format(iID, ""), conConnection)
                        Dim cb As OleDbCommandBuilder = New OleDbCommandBuilder(dataAdapter)

                        Try
                            ' Fill opens the closed connection and closes it again, and it creates
                            ' the "tblExamination" table in myDs. If the query fails, the lock is
                            ' released and the method returns with the old rows still in place.
                            dataAdapter.Fill(myDs, "tblExamination")
                        Catch ex As Exception
                            ExceptionMessage(ex, "UpdateExaminationView failed.", False)
                            boolUpdateRunning = False
                            Exit Sub
                        End Try

                        Dim table As DataTable = myDs.Tables("tblExamination")

                        ' The rows are cleared only after the query succeeded.
                        objExaminations.Rows.Clear()
                        ' Each database row is mapped onto the objExaminations columns that the
                        ' file path also fills. The device number and examination index are parsed
                        ' with Val, so a non-numeric value gives 0.
                        For Each examRow As DataRow In table.Rows
                            Dim newRow As DataRow = objExaminations.NewRow()
                            ' The whole DateOfExam value goes into both ExamDate and ExamTime. The
                            ' examination grid's CellFormatting shows column 1 as the date and
                            ' column 2 as the time of the same value.
                            FileName = examRow("DateOfExam")
                            newRow("ExamDate") = FileName
                            newRow("ExamTime") = FileName
                            FileName = examRow("DeviceNumber")
                            ' The device is stored twice: as display text and as the numeric
                            ' DeviceID that the double-click handler reads back.
                            newRow("Device") = Main.GLB_Settings.Devices.DeviceNumber2Text(Val(FileName.ToString))
                            newRow("DeviceID") = Val(FileName.ToString)
                            FileName = examRow("Eye")
                            newRow("Eye") = Eye2String(Val(FileName.ToString))
                            FileName = examRow("ExamTyp")
                            newRow("ExamTyp") = FileName.ToString
                            FileName = examRow("Comment")
                            newRow("InfoTxt") = FileName.ToString()
                            FileName = examRow("Result")
                            newRow("Result") = FileName.ToString
                            FileName = examRow("Correction")
                            newRow("Correction") = FileName.ToString
                            FileName = examRow("ExamIndex")
                            newRow("Index") = Val(FileName.ToString)
                            objExaminations.Rows.Add(newRow)
                            ' The selection is cleared after each row is added, so the list ends
                            ' up with nothing selected.
                            DataGridView_ExaminationList.ClearSelection()
                        Next

                    End If
                End If
            End If
            boolUpdateRunning = False 'Lock Ende***************
        End With
    End Sub
    ''' <summary>
    ''' Runs on a right-click on a patient row while Label_Pi is visible and exactly one row is
    ''' selected. It shows the file name and, when the file exists, the codepage and Y2K values read
    ''' from its header. It then asks for a codepage and, if one is given, decodes the names again
    ''' with it and shows them. Nothing is written back to the file.
    ''' </summary>
    Private Sub DataGridView_Patients_CellMouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView_Patients.CellMouseClick
        If e.Button = MouseButtons.Right AndAlso Label_Pi.Visible AndAlso DataGridView_Patients.SelectedRows.Count = 1 Then
            Dim sMainFile As String
            Dim sInfo As String
            sMainFile = DataGridView_Patients.SelectedRows.Item(0).Cells("FileName").Value
            sInfo = "FileName = """ & sMainFile & """" & vbNewLine
            ' The file name from the grid is made absolute under the active database's
            ' sMainDataPath. If that file does not exist, the final box shows only the FileName
            ' line.
            sMainFile = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sMainFile
            If System.IO.File.Exists(sMainFile) Then
                Dim iCodePage As Integer
                Dim iInfo As Integer
                Dim boolY2K As Byte
                Dim sex As Byte
                Dim sLastName As String
                Dim sFirstName As String
                Dim dtDOB As Date
                Dim sId As String
                Dim sStreet As String
                Dim sZip As String
                Dim sCity As String
                Dim sCountry As String
                Dim sConsultant As String
                GetPatientInfoFromFile(sMainFile, sex, sLastName, sFirstName, dtDOB, sId, sStreet, sZip, sCity, sCountry, sConsultant, boolY2K, iInfo, iCodePage)

                sInfo = sInfo & "CodePage=" & iCodePage & vbNewLine
                sInfo = sInfo & "Y2K=" & boolY2K & vbNewLine
                Dim NewCodePage As Integer
                NewCodePage = 852
                Dim boolOK As Boolean = False
                ' InputBox returns an empty string on Cancel, and Val of that is 0. A non-numeric
                ' entry also gives 0. Either way the re-decode is skipped.
                NewCodePage = Val(InputBox("Set Source and Destiniation Codepage", "Change Patient Codepage Information", "1250"))
                If NewCodePage <> 0 Then
                    ' The names are decoded again with the codepage the user entered, so the user
                    ' can compare them with the grid. The results overwrite only the local
                    ' variables.
                    GetPatientinfoFromFileGeneric(sMainFile, NewCodePage, sex, sLastName, sFirstName, dtDOB, sId, sStreet,
                                                  sZip, sCity, sCountry, sConsultant, boolY2K, iInfo)
                    MessageBox.Show("sLastName=" & sLastName & ", FirstName=" & sFirstName)

                End If
            End If
            MessageBox.Show(sInfo, "Fileinformtion", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If

    End Sub

    ''' <summary>
    ''' The static sFileName keeps the last selected file name between events. When the selection
    ''' moves to a different non-empty file name, MWLDCMGO.nfo in the program folder is deleted.
    ''' Because sFileName starts empty, the first non-empty selection also deletes an existing file.
    ''' A Nothing file name compares equal to "", so it skips the check.
    ''' </summary>
    Private Sub DataGridView_Patients_CurrentCellChanged(sender As Object, e As EventArgs) Handles DataGridView_Patients.CurrentCellChanged
        Static Dim sFileName As String = ""
        'Check if NFO-file exists
        If DataGridView_Patients.SelectedRows.Count = 1 AndAlso Not DataGridView_Patients.SelectedRows.Item(0).Cells("FileName").Value = "" Then
            Dim sNfoPath As String = sExePath & "\" & "MWLDCMGO.nfo"
            Dim sNewFileName As String = ""
            sNewFileName = DataGridView_Patients.SelectedRows.Item(0).Cells("FileName").Value
            If System.IO.File.Exists(sNfoPath) AndAlso sNewFileName <> sFileName Then
                System.IO.File.Delete(sNfoPath)
            End If
            sFileName = sNewFileName
        End If
        If DataGridView_Patients.SelectedRows.Count = 1 Then
            ' Only the fast timer is started here. The refresh itself is left to
            ' UpdateExaminationView.
            Timer_UpdateExaminationViewFast.Enabled = True
        End If
        Exit Sub

    End Sub
    Private Sub DataGridView_Patients_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView_Patients.CellContentClick
        If DataGridView_Patients.SelectedRows.Count = 1 Then
            Timer_UpdateExaminationViewFast.Enabled = True
        End If
    End Sub
    Private Sub DataGridView_Patients_SelectionChanged(sender As System.Object, e As System.EventArgs) Handles DataGridView_Patients.SelectionChanged
        If DataGridView_Patients.SelectedRows.Count = 1 Then
            Timer_UpdateExaminationViewFast.Enabled = True
        End If
        ' The patient count is updated on every selection change, even when the selection is empty
        ' or has several rows.
        UpdatePatientCount()
    End Sub
    Private Sub DataGridView_SearchList_SelectionChanged(sender As System.Object, e As System.EventArgs) Handles DataGridView_SearchList.SelectionChanged
        UpdatePatientCount()
    End Sub

    ''' <summary>
    ''' Handles the Sex column of both the patient grid and the search grid. It looks up the column
    ''' through the sender, so each grid uses its own index. The translated label is applied through
    ''' the cell style's Format and e.Value is left as it is. Code 1 is male, 2 female and 3 other.
    ''' Anything else, including 0, is unknown, while a Nothing value is left unformatted.
    ''' </summary>
    Private Sub DataGridView_Patients_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridView_Patients.CellFormatting, DataGridView_SearchList.CellFormatting
        If e.ColumnIndex = CType(sender, DataGridView).Columns("Sex").Index Then
            If e.Value IsNot Nothing Then
                Select Case e.Value.ToString
                    Case "1"
                        e.CellStyle.Format = Language.T(4008, "male")
                    Case "2"
                        e.CellStyle.Format = Language.T(4009, "female")
                    Case "3"
                        e.CellStyle.Format = Language.T(4011, "other")
                    Case Else
                        e.CellStyle.Format = Language.T(4010, "unknown")
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' A left click stores the name and order of the sorted column in GLB_Settings. A right click
    ''' rebuilds the column menu from scratch each time, so its check marks always match the current
    ''' visibility settings.
    ''' </summary>
    Private Sub DataGridView_Patients_ColumnHeaderMouseClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView_Patients.ColumnHeaderMouseClick
        If e.Button = MouseButtons.Left Then
            GLB_Settings.sPatientSortColumn = DataGridView_Patients.SortedColumn.Name.ToString
            GLB_Settings.sPatientSortOrder = DataGridView_Patients.SortOrder.ToString
        End If
        If e.Button = MouseButtons.Right Then
            ContextMenuStrip_PatientView.Items.Clear()
            Dim x As ToolStripMenuItem = ContextMenuStrip_PatientView.Items.Add(Language.T(4012, "Resize columns"))
            x.BackColor = Color.LightGray
            ' Tag 99 marks the resize entry. For each column entry below, Tag equals the
            ' myPatientViewItems index whose boolVisible sets its check mark.
            x.Tag = 99

            x = ContextMenuStrip_PatientView.Items.Add(Language.T(4003, "Lastname"))
            x.Checked = GLB_Settings.myPatientViewItems(1).boolVisible
            x.CheckOnClick = True
            x.Tag = 1

            x = ContextMenuStrip_PatientView.Items.Add(Language.T(4004, "Firstname"))
            x.Checked = GLB_Settings.myPatientViewItems(2).boolVisible
            x.CheckOnClick = True
            x.Tag = 2

            x = ContextMenuStrip_PatientView.Items.Add(Language.T(4005, "Date of birth"))
            x.Checked = GLB_Settings.myPatientViewItems(3).boolVisible
            x.CheckOnClick = True
            x.Tag = 3

            x = ContextMenuStrip_PatientView.Items.Add(Language.T(4006, "ID"))
            x.Checked = GLB_Settings.myPatientViewItems(4).boolVisible
            x.CheckOnClick = True
            x.Tag = 4

            x = ContextMenuStrip_PatientView.Items.Add(Language.T(4007, "Sex"))
            x.Checked = GLB_Settings.myPatientViewItems(5).boolVisible
            x.CheckOnClick = True
            x.Tag = 5

            ' Comment columns 6 to 10 get a menu entry, captioned with the configured comment
            ' name, only while the matching boolMandatoryComment is False. A mandatory comment
            ' column therefore cannot be hidden from this menu.
            If GLB_Settings.boolMandatoryComment(1) = False Then
                x = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(1))
                x.Checked = GLB_Settings.myPatientViewItems(6).boolVisible
                x.CheckOnClick = True
                x.Tag = 6
            End If
            If GLB_Settings.boolMandatoryComment(2) = False Then
                x = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(2))
                x.Checked = GLB_Settings.myPatientViewItems(7).boolVisible
                x.CheckOnClick = True
                x.Tag = 7
            End If
            If GLB_Settings.boolMandatoryComment(3) = False Then
                x = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(3))
                x.Checked = GLB_Settings.myPatientViewItems(8).boolVisible
                x.CheckOnClick = True
                x.Tag = 8
            End If
            If GLB_Settings.boolMandatoryComment(4) = False Then
                x = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(4))
                x.Checked = GLB_Settings.myPatientViewItems(9).boolVisible
                x.CheckOnClick = True
                x.Tag = 9
            End If
            If GLB_Settings.boolMandatoryComment(5) = False Then
                x = ContextMenuStrip_PatientView.Items.Add(GLB_Settings.sPatientComment(5))
                x.Checked = GLB_Settings.myPatientViewItems(10).boolVisible
                x.CheckOnClick = True
                x.Tag = 10
            End If

            ' Show is called without a position, so the menu is not placed at the clicked header.
            ContextMenuStrip_PatientView.Show()
        End If

    End Sub
    Private Sub DataGridView_Patients_ColumnWidthChanged(sender As System.Object, e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView_Patients.ColumnWidthChanged
        ' The width is stored at the column's grid index. This relies on the grid's column order
        ' matching the order of myPatientViewItems.
        GLB_Settings.myPatientViewItems(e.Column.Index).iWidth = e.Column.Width
        If Not GLB_boolResizeInProgress Then
        End If
    End Sub
    ''' <summary>
    ''' Column 1 is shown in the culture's short date pattern. Column 2 is shown in the long time
    ''' pattern, or as HH:mm:ss.ff when the value has milliseconds: 14:05:09.250 is shown as
    ''' "14:05:09.25". DBNull cells keep the default formatting.
    ''' </summary>
    Private Sub DataGridView_ExaminationList_CellFormatting(sender As System.Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridView_ExaminationList.CellFormatting
        Dim nRow As Integer = e.RowIndex
        Dim nCol As Integer = e.ColumnIndex

        ' This check keeps the format event from reading a row index the grid does not have.
        If nRow < DataGridView_ExaminationList.Rows.Count Then
            If nCol = 1 AndAlso DataGridView_ExaminationList(nCol, nRow).Value IsNot DBNull.Value Then
                Dim sdt As Date
                sdt = DataGridView_ExaminationList(nCol, nRow).Value
                e.Value = Format(sdt, DateTimeFormatInfo.CurrentInfo.ShortDatePattern)
                e.FormattingApplied = True
            End If
            If nCol = 2 AndAlso DataGridView_ExaminationList(nCol, nRow).Value IsNot DBNull.Value Then
                Dim sdt As Date
                sdt = DataGridView_ExaminationList(nCol, nRow).Value
                If sdt.Millisecond > 0 Then
                    e.Value = Format(sdt, "HH:mm:ss.ff")
                Else
                    e.Value = Format(sdt, DateTimeFormatInfo.CurrentInfo.LongTimePattern)

                End If

                e.FormattingApplied = True
            End If

        End If

    End Sub
    ''' <summary>
    ''' The search list joins patients and examinations: DateOfExam shows its date part as in the
    ''' examination grid (Sex is labelled by the patient grid's handler).
    ''' </summary>
    Private Sub DataGridView_SearchList_CellFormatting(sender As System.Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridView_SearchList.CellFormatting
        ' Only the date part of DateOfExam is shown, in the same short date pattern the
        ' examination grid uses. DBNull values are left to the default formatting.
        If e.ColumnIndex = DataGridView_SearchList.Columns("DateOfExam").Index AndAlso e.Value IsNot DBNull.Value Then
            Dim sdt As Date
            sdt = e.Value
            e.Value = Format(sdt, DateTimeFormatInfo.CurrentInfo.ShortDatePattern)
            e.FormattingApplied = True
        End If
    End Sub
    ''' <summary>
    ''' Works like the patient header menu, but every examination column from 0 to 8 always gets an
    ''' entry. Each Tag equals its myExaminationViewItems index, and Tag 99 marks the resize entry.
    ''' </summary>
    Private Sub DataGridView_ExaminationList_ColumnHeaderMouseClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView_ExaminationList.ColumnHeaderMouseClick
        If e.Button = MouseButtons.Left Then
            GLB_Settings.sExamSortColumn = DataGridView_ExaminationList.SortedColumn.Name.ToString
            GLB_Settings.sExamSortOrder = DataGridView_ExaminationList.SortOrder.ToString
        End If
        If e.Button = MouseButtons.Right Then
            ContextMenuStrip_Examinationview.Items.Clear()
            Dim x As ToolStripMenuItem = ContextMenuStrip_Examinationview.Items.Add(Language.T(4012, "Resize columns"))
            x.BackColor = Color.LightGray
            x.Tag = 99

            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1848, "Index"))
            x.Checked = GLB_Settings.myExaminationViewItems(0).boolVisible
            x.CheckOnClick = True
            x.Tag = 0

            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1850, "Date"))
            x.Checked = GLB_Settings.myExaminationViewItems(1).boolVisible
            x.CheckOnClick = True
            x.Tag = 1

            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1858, "Time"))
            x.Checked = GLB_Settings.myExaminationViewItems(2).boolVisible
            x.CheckOnClick = True
            x.Tag = 2


            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1851, "Device"))
            x.Checked = GLB_Settings.myExaminationViewItems(3).boolVisible
            x.CheckOnClick = True
            x.Tag = 3

            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1852, "Eye"))
            x.Checked = GLB_Settings.myExaminationViewItems(4).boolVisible
            x.CheckOnClick = True
            x.Tag = 4

            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1854, "Type of exam."))
            x.Checked = GLB_Settings.myExaminationViewItems(5).boolVisible
            x.CheckOnClick = True
            x.Tag = 5

            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1853, "Infotext"))
            x.Checked = GLB_Settings.myExaminationViewItems(6).boolVisible
            x.CheckOnClick = True
            x.Tag = 6
            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1855, "Result"))
            x.Checked = GLB_Settings.myExaminationViewItems(7).boolVisible
            x.CheckOnClick = True
            x.Tag = 7
            x = ContextMenuStrip_Examinationview.Items.Add(Language.T(1856, "Correction"))
            x.Checked = GLB_Settings.myExaminationViewItems(8).boolVisible
            x.CheckOnClick = True
            x.Tag = 8

            ContextMenuStrip_Examinationview.Show()
        End If
    End Sub
    Private Sub DataGridView_ExaminationList_ColumnWidthChanged(sender As System.Object, e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView_ExaminationList.ColumnWidthChanged
        ' Like the patient grid, the width is stored by grid column index, so the grid's column
        ' order must match myExaminationViewItems.
        GLB_Settings.myExaminationViewItems(e.Column.Index).iWidth = e.Column.Width
        If Not GLB_boolResizeInProgress Then
        End If
    End Sub

    ''' <summary>
    ''' A row-header click can select a row without changing the current cell, so it starts the
    ''' refresh timer as well.
    ''' </summary>
    Private Sub DataGridView_Patients_RowHeaderMouseClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView_Patients.RowHeaderMouseClick
        If DataGridView_Patients.SelectedRows.Count = 1 Then
            Timer_UpdateExaminationViewFast.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Because a DataError handler is attached, the grid's default error dialog is never shown. A
    ''' message appears only when SHOW_ERROR is set.
    ''' </summary>
    Private Sub DataGridView_Patients_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DataGridView_Patients.DataError
        If SHOW_ERROR Then MessageBox.Show("DataError Patients")
    End Sub

    ''' <summary>
    ''' Starts a device for the selected patient, but only when that row's file name matches
    ''' TextBox_FileName. That box is set by UpdateExaminationView, so the match means the
    ''' examination list shown belongs to this patient.
    ''' </summary>
    Private Sub DataGridView_Patients_DoubleClick(sender As Object, e As EventArgs) Handles DataGridView_Patients.DoubleClick
        'Last Device used
        Dim iDevice As Integer = 0
        Dim myDevices As Devices = New Devices
        If DataGridView_Patients.SelectedRows.Count = 1 AndAlso CStr(DataGridView_Patients.SelectedRows.Item(0).Cells("FileName").Value) = TextBox_FileName.Text Then
            If DataGridView_ExaminationList.Rows.Count > 0 Then
                ' Row 0 is the first row in the current sort order, so the device chosen depends
                ' on how the examination grid is sorted. Its DeviceID is mapped to a device index
                ' through GetDeviceFromRanking.
                iDevice = GetDeviceFromRanking(DataGridView_ExaminationList.Rows(0).Cells("DeviceID").Value)
                If Main.GLB_Settings.Devices.aDevices(iDevice).bEnabled Then
                    StartDevice(iDevice, False, -1, 0, False, False, Nothing)
                Else
                    ' If that device is disabled, or the patient has no examinations, the device
                    ' behind button 1 is started instead, provided that button is visible.
                    ' Otherwise nothing starts.
                    If btn_Device1.Visible Then
                        StartDevice(iButton2Device(1), False, -1, 0, False, False, Nothing)
                    End If
                End If
            Else
                If btn_Device1.Visible Then
                        StartDevice(iButton2Device(1), False, -1, 0, False, False, Nothing)
                End If
            End If
        End If

    End Sub
End Class
