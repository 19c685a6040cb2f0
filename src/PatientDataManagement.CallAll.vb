' Maintains the patient list form's bulk operations: converting stored patient names from an ISO
' 646 character table to Windows characters, running one device mode over many patients, fitting
' grid columns to the grid width, and showing list counts and examinations. The name conversion
' reads each patient's file, writes a replacement database row and a regenerated patient file
' under a newly hashed file name. The batch run drives StartDevice once per patient row, reading
' shared globals GLB_boolDeviceActive and GLB_boolCancelCallAll between patients. Both resize
' routines raise GLB_boolResizeInProgress while they work.
Imports System.Data.Odbc
Imports System.Text
Imports System.Data.OleDb
Imports System.IO
Imports System.Security.Cryptography
Imports GDIDrawExamples
Imports System.Deployment.Application
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports DICOMImportLib

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works in two passes. The first pass maps every character of each grid row's last and first
    ''' name through TempPat.bIso646ToWin and records the file name and InternalID of rows whose
    ''' mapped names differ. The second pass processes only those recorded patients, rereading their
    ''' data from the patient file before rewriting them.
    ''' </summary>
    Public Sub RenameAllPatientsOem2Ansi()
        Dim iCount As Integer
        Dim iCount1 As Integer
        Dim ds As New DataSet
        Dim bIndexes() As Integer
        Dim sFiles() As String
        ' Both arrays are filled from index 1 up to the candidate count, so slot 0 stays unused
        ' and Rows.Count + 1 slots leave room for every row to qualify.
        ReDim sFiles(DataGridView_Patients.Rows.Count)
        ReDim bIndexes(DataGridView_Patients.Rows.Count)
        iCount1 = 0
        For Each r As DataGridViewRow In DataGridView_Patients.Rows
            Dim bRename As Boolean
            bRename = False
            Dim sLastName As String = r.Cells("LastName").Value.ToString
            Dim sFirstName As String = r.Cells("FirstName").Value.ToString
            Dim sNewLastName As String = ""
            Dim sNewFirstName As String = ""
            ' Each character goes through Asc, then the lookup table, then Chr. A name whose
            ' characters the table maps to themselves comes out identical and is not collected.
            For iCount = 1 To Len(sLastName)
                sNewLastName = sNewLastName & Chr(TempPat.bIso646ToWin(Asc(Mid(sLastName, iCount, 1))))
            Next
            For iCount = 1 To Len(sFirstName)
                sNewFirstName = sNewFirstName & Chr(TempPat.bIso646ToWin(Asc(Mid(sFirstName, iCount, 1))))
            Next
            ' The patient becomes a candidate if either name changes.
            If sLastName <> sNewLastName Then bRename = True
            If sFirstName <> sNewFirstName Then bRename = True
            If bRename Then
                iCount1 = iCount1 + 1
                sFiles(iCount1) = r.Cells("FileName").Value.ToString
                bIndexes(iCount1) = CInt(r.Cells("InternalID").Value)
            End If
        Next
        ' The progress bar maximum equals the candidate count, so setting Value to the 1-based
        ' loop counter stays within range.
        If iCount1 > 0 Then
            ToolStripStatusLabel_Info.Text = Language.T(3457, "Database - Oem2Ansi")
            ToolStripProgressBar_Main.Value = 0
            ToolStripProgressBar_Main.Style = ProgressBarStyle.Continuous
            ToolStripProgressBar_Main.Maximum = iCount1
            Cursor = Cursors.WaitCursor
            ' DoEvents lets the status text, progress bar and wait cursor repaint before the long
            ' loop blocks the UI thread.
            Application.DoEvents()

            For iCount = 1 To iCount1
                ToolStripProgressBar_Main.Value = iCount
                Dim sFileName As String
                Dim sLastName As String
                Dim sFirstName As String
                Dim Sex As Byte
                Dim dtBirthdate As Date
                Dim sExternalID As String
                Dim iInternalID As Integer
                Dim sComment1 As String
                Dim sComment2 As String
                Dim sComment3 As String
                Dim sComment4 As String
                Dim sComment5 As String
                Dim oem1252Renamed As Boolean
                Dim iOption As Integer
                Dim iCodePage As Integer
                sFileName = sFiles(iCount)
                iInternalID = bIndexes(iCount)
                sLastName = ""
                sFirstName = ""
                sExternalID = ""
                sComment1 = ""
                sComment2 = ""
                sComment3 = ""
                sComment4 = ""
                sComment5 = ""
                ' The names and every other field are taken from the patient file rather than the
                ' grid. The option and code page read here are passed unchanged to
                ' GeneratePatientFile later.
                TempPat.GetPatientInfoFromFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, Sex, sLastName, sFirstName, dtBirthdate, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, oem1252Renamed, iOption, iCodePage)
                Dim sNewName As String
                Dim sNewLastName As String
                Dim sNewFirstName As String
                Dim bDiffName As Boolean
                sNewName = ""
                sNewLastName = ""
                sNewFirstName = ""
                ' iCount1 is reused here as a character index. The enclosing For loop evaluated
                ' its upper bound once on entry, so the number of patients processed is not
                ' affected.
                For iCount1 = 1 To Len(sLastName)
                    sNewLastName = sNewLastName & Chr(TempPat.bIso646ToWin(Asc(Mid(sLastName, iCount1, 1))))
                Next
                For iCount1 = 1 To Len(sFirstName)
                    sNewFirstName = sNewFirstName & Chr(TempPat.bIso646ToWin(Asc(Mid(sFirstName, iCount1, 1))))
                Next
                ' GetHashFileNameRename fills sNewName from the converted names, birthdate and
                ' external ID. Its Boolean result, combined with the next line, selects the
                ' branch.
                bDiffName = TempPat.GetHashFileNameRename(sNewName, sFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\", sNewLastName, sNewFirstName, dtBirthdate, sExternalID)
                ' An unchanged file name forces the rewrite branch even if the call returned True.
                If sNewName = sFileName Then bDiffName = False
                ' All work happens in the Else branch, that is, when bDiffName is False. A True
                ' result leaves both the database row and the file untouched.
                If bDiffName Then
                Else
                    Dim da As OleDbDataAdapter
                    Dim cb As OleDbCommandBuilder
                    Dim dtb As DataTable
                    Dim dr As DataRow
                    ' The DataSet is shared across iterations. Reset drops the previous tables and
                    ' schema so each Fill starts from an empty set.
                    ds.Reset()
                    ' The command builder derives a DELETE command from this single-row SELECT.
                    ' Update then removes the old record before the replacement is inserted.
                    da = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" & Format(iInternalID, ""), GLB_objConn)
                    cb = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPatient")
                    dtb = ds.Tables("tblPatient")
                    dtb.Rows(0).Delete()
                    da.Update(ds, "tblPatient")
                    ' A second adapter over the whole table lets the builder generate the INSERT
                    ' for the replacement row.
                    da = New OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
                    cb = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPatient")
                    dtb = ds.Tables("tblPatient")
                    dr = dtb.NewRow()
                    dr("Sex") = Sex
                    ' In VB a nonzero Len counts as True. Empty strings therefore leave their
                    ' column unassigned in the new row instead of storing an empty string.
                    If Len(sNewLastName) Then dr("LastName") = sNewLastName
                    If Len(sNewFirstName) Then dr("FirstName") = sNewFirstName
                    dr("DateOfBirth") = dtBirthdate
                    If Len(sExternalID) Then dr("ExternalID") = sExternalID
                    dr("FileName") = sNewName
                    If Len(sComment1) Then dr("Comment1") = sComment1
                    If Len(sComment2) Then dr("Comment2") = sComment2
                    If Len(sComment3) Then dr("Comment3") = sComment3
                    If Len(sComment4) Then dr("Comment4") = sComment4
                    If Len(sComment5) Then dr("Comment5") = sComment5
                    dtb.Rows.Add(dr)
                    da.Update(ds, "tblPatient")

                    Dim sTempFileName As String
                    ' GetTempFileName creates an empty file. It is deleted so GeneratePatientFile
                    ' writes a fresh file at that unique path.
                    sTempFileName = IO.Path.GetTempFileName
                    If File.Exists(sTempFileName) Then File.Delete(sTempFileName)
                    TempPat.GeneratePatientFile(sTempFileName, Sex, sNewLastName, sNewFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, dtBirthdate, iOption, iCodePage)
                    ' The existing patient file is merged into the newly generated temp file, with
                    ' the main bitmap path passed for both path arguments and audit logging off.
                    ' Only after this are the original deleted and the temp copied in under the
                    ' new name, overwriting any existing file, then removed.
                    TempPat.MergePatFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sTempFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                    File.Delete(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName)
                    File.Copy(sTempFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sNewName, True)
                    File.Delete(sTempFileName)

                End If
            Next
            ' Clears the status text, the progress bar and the wait cursor only on the branch
            ' where candidates existed.
            ToolStripStatusLabel_Info.Text = ""
            ToolStripProgressBar_Main.Value = 0
            Cursor = Cursors.Arrow
        End If
    End Sub
    ''' <summary>
    ''' Single-pass variant that renames each changed patient immediately while iterating the grid.
    ''' All fields except the names come from grid cells rather than the patient file, and the file
    ''' is regenerated with option 0 and a code page derived from the system encoding.
    ''' </summary>
    Public Sub RenameAllPatientsOem2Ansi_old()
        Dim iCount As Integer
        Dim ds As New DataSet
        For Each r As DataGridViewRow In DataGridView_Patients.Rows
            Dim bRename As Boolean
            bRename = False
            Dim sLastName As String = r.Cells("LastName").Value.ToString
            Dim sFirstName As String = r.Cells("FirstName").Value.ToString
            Dim sNewLastName As String = ""
            Dim sNewFirstName As String = ""
            For iCount = 1 To Len(sLastName)
                sNewLastName = sNewLastName & Chr(TempPat.bIso646ToWin(Asc(Mid(sLastName, iCount, 1))))
            Next
            For iCount = 1 To Len(sFirstName)
                sNewFirstName = sNewFirstName & Chr(TempPat.bIso646ToWin(Asc(Mid(sFirstName, iCount, 1))))
            Next
            If sLastName <> sNewLastName Then bRename = True
            If sFirstName <> sNewFirstName Then bRename = True
            If bRename Then
                Dim sFileName As String
                Dim sNewFileName As String
                Dim sExternalID As String
                Dim Sex As Byte
                Dim dtBirthdate As Date
                Dim iInternalID As Integer
                Dim sComment1 As String
                Dim sComment2 As String
                Dim sComment3 As String
                Dim sComment4 As String
                Dim sComment5 As String
                Dim bOem1252 As Integer
                sNewFileName = ""
                sFileName = r.Cells("FileName").Value.ToString
                sExternalID = r.Cells("ExternalID").Value.ToString
                ' The Sex cell is converted through its string form, so it must hold a numeric
                ' text in the Byte range 0 to 255.
                Sex = CByte(r.Cells("Sex").Value.ToString)
                dtBirthdate = r.Cells("DateOfBirth").Value
                iInternalID = CInt(r.Cells("InternalID").Value)
                sComment1 = r.Cells("Comment1").Value.ToString
                sComment2 = r.Cells("Comment2").Value.ToString
                sComment3 = r.Cells("Comment3").Value.ToString
                sComment4 = r.Cells("Comment4").Value.ToString
                sComment5 = r.Cells("Comment5").Value.ToString
                ' Encoding.Default.CodePage is the system ANSI code page. When that is 1252 the
                ' value 437 is passed instead; any other code page is passed unchanged.
                bOem1252 = Encoding.Default.CodePage
                If bOem1252 = 1252 Then bOem1252 = 437

                Dim bDiffName As Boolean
                ' The new file name is built from the converted names computed at the top of this
                ' row's iteration.
                bDiffName = TempPat.GetHashFileNameRename(sNewFileName, sFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\", sNewLastName, sNewFirstName, dtBirthdate, sExternalID)
                If sNewFileName = sFileName Then bDiffName = False
                ' As in the two-pass version, the rewrite only happens when bDiffName ends up
                ' False.
                If bDiffName Then
                Else
                    Dim da As OleDbDataAdapter
                    Dim cb As OleDbCommandBuilder
                    Dim dtb As DataTable
                    Dim dr As DataRow
                    ds.Reset()
                    da = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" & Format(iInternalID, ""), GLB_objConn)
                    cb = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPatient")
                    dtb = ds.Tables("tblPatient")
                    dtb.Rows(0).Delete()
                    da.Update(ds, "tblPatient")
                    da = New OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
                    cb = New OleDbCommandBuilder(da)
                    da.Fill(ds, "tblPatient")
                    dtb = ds.Tables("tblPatient")
                    dr = dtb.NewRow()
                    dr("Sex") = Sex
                    If Len(sNewLastName) Then dr("LastName") = sNewLastName
                    If Len(sNewFirstName) Then dr("FirstName") = sNewFirstName
                    dr("DateOfBirth") = dtBirthdate
                    If Len(sExternalID) Then dr("ExternalID") = sExternalID
                    dr("FileName") = sNewFileName
                    If Len(sComment1) Then dr("Comment1") = sComment1
                    If Len(sComment2) Then dr("Comment2") = sComment2
                    If Len(sComment3) Then dr("Comment3") = sComment3
                    If Len(sComment4) Then dr("Comment4") = sComment4
                    If Len(sComment5) Then dr("Comment5") = sComment5
                    dtb.Rows.Add(dr)
                    da.Update(ds, "tblPatient")

                    Dim sTempFileName As String
                    sTempFileName = IO.Path.GetTempFileName
                    If File.Exists(sTempFileName) Then File.Delete(sTempFileName)
                    TempPat.GeneratePatientFile(sTempFileName, Sex, sNewLastName, sNewFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, dtBirthdate, 0, bOem1252)
                    TempPat.MergePatFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sTempFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                    File.Delete(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName)
                    File.Copy(sTempFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sNewFileName, True)
                    File.Delete(sTempFileName)
                End If

            End If

        Next r
    End Sub


    '********************************************************************************************
    '********************************************************************************************
#Region "***  Nightly call all ************************************************************"
    ''' <summary>
    ''' bStartMode selects the patient set: 0 runs every grid row, 1 runs from the first selected
    ''' row's index to the end, and 2 runs only rows whose FileName was selected. Modes 1 and 2 fall
    ''' back to 0 when nothing is selected.
    ''' </summary>
    Public Sub CallAllPatients(Optional bStartMode As Byte = 0)
        Dim iCount1 As Integer
        Dim iCount2 As Integer
        Dim iSelectedRow As Integer
        Dim iMode As Integer = 0
        Dim s As String = ""

        ' File names are captured before the run because the selection is cleared once processing
        ' starts. The array is 1-based, with slot 0 unused.
        Dim sSelectedRowFileNames(1) As String
        iCount2 = 0
        If DataGridView_Patients.SelectedRows.Count > 0 Then
            For Each r As DataGridViewRow In DataGridView_Patients.SelectedRows
                iCount2 = iCount2 + 1
                ReDim Preserve sSelectedRowFileNames(iCount2)
                sSelectedRowFileNames(iCount2) = r.Cells("FileName").Value
            Next
        End If
        If bStartMode = 1 Then
            If DataGridView_Patients.SelectedRows.Count = 0 Then
                bStartMode = 0
            Else
                ' The start index is taken from the first entry of the SelectedRows collection.
                iSelectedRow = DataGridView_Patients.SelectedRows(0).Index
                MessageBox.Show("Start with Index = " & iSelectedRow)
            End If
        End If
        If bStartMode = 2 Then
            If DataGridView_Patients.SelectedRows.Count = 0 Then
                bStartMode = 0
            Else
                MessageBox.Show("Call-All with selected patients.")
            End If
        End If
        ' The dialog's master mode mirrors whether Label_Pi is visible on this form.
        CallAll.boolMasterMode = Label_Pi.Visible
        If CallAll.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Maps the dialog's mode string to codes 1 through 7. Any other string leaves iMode at
            ' 0, so nothing runs.
            Select Case CallAll.sMode
                Case "CALL-ALL" : iMode = 1
                Case "CALC-ALL" : iMode = 2
                Case "TEST-ALL" : iMode = 3
                Case "UPDATE-ALL" : iMode = 4
                Case "REASSIGN-ALL" : iMode = 5
                Case "EXPORT-ALL" : iMode = 6
                Case "DICOM-ALL" : iMode = 7
            End Select
            If iMode Then
                ' The global mode stays set for the whole run and is reset to 0 at the end. The
                ' cancel flag is cleared here and checked after each patient, so the loops stop
                ' once it becomes True.
                GLB_CallAll_iMode = iMode
                GLB_boolCancelCallAll = False
                Me.Cursor = Cursors.WaitCursor
                ShowCancelButton(CallAll.iDevice, CallAll.sMode)
                DataGridView_Patients.ClearSelection()
                Application.DoEvents()
                If bStartMode = 0 Then
                    ' For each patient, only that row is selected and its file name is placed in
                    ' TextBox_FileName before StartDevice is called with the chosen mode.
                    For Each r As DataGridViewRow In DataGridView_Patients.Rows
                        DataGridView_Patients.ClearSelection()
                        r.Selected = True
                        Application.DoEvents()
                        TextBox_FileName.Text = r.Cells("FileName").Value
                        StartDevice(CallAll.iDevice, True, -1, iMode, False, False, Nothing)
                        ' Polls without sleeping and pumps messages with DoEvents until
                        ' GLB_boolDeviceActive goes False. This keeps the UI responsive and runs
                        ' patients strictly one after another.
                        While GLB_boolDeviceActive
                            Application.DoEvents()
                        End While
                        If GLB_boolCancelCallAll Then Exit For
                    Next
                End If
                If bStartMode = 1 Then
                    ' Iterates by row index so the run starts at the remembered row rather than at
                    ' the top.
                    For iCount1 = iSelectedRow To DataGridView_Patients.Rows.Count - 1
                        Dim r As DataGridViewRow
                        r = DataGridView_Patients.Rows(iCount1)
                        DataGridView_Patients.ClearSelection()
                        r.Selected = True
                        Application.DoEvents()
                        TextBox_FileName.Text = r.Cells("FileName").Value
                        StartDevice(CallAll.iDevice, True, -1, iMode, False, False, Nothing)
                        While GLB_boolDeviceActive
                            Application.DoEvents()
                        End While
                        If GLB_boolCancelCallAll Then Exit For
                    Next
                End If
                If bStartMode = 2 Then
                    For Each r As DataGridViewRow In DataGridView_Patients.Rows
                        Dim bPatPresent As Boolean
                        Dim sFile As String
                        bPatPresent = False
                        DataGridView_Patients.ClearSelection()
                        sFile = r.Cells("FileName").Value
                        ' Linear search of the captured names; matching is by file name, so every
                        ' row sharing a selected FileName is processed.
                        For iCount1 = 1 To iCount2
                            If sSelectedRowFileNames(iCount1) = sFile Then
                                bPatPresent = True
                                Exit For
                            End If
                        Next
                        If bPatPresent Then
                            r.Selected = True
                            Application.DoEvents()
                            TextBox_FileName.Text = sFile
                            StartDevice(CallAll.iDevice, True, -1, iMode, False, False, Nothing)
                            While GLB_boolDeviceActive
                                Application.DoEvents()
                            End While
                        End If
                        ' The cancel check also runs for rows that were skipped.
                        If GLB_boolCancelCallAll Then Exit For
                    Next
                End If
                Panel_StartDevice.Visible = False
                ' After a reassign run (mode 5), the REASSIGN.LST file in the main bitmap path is
                ' deleted if present.
                If iMode = 5 Then
                    s = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath & "\REASSIGN.LST"
                    If File.Exists(s) Then File.Delete(s)
                End If
                GLB_CallAll_iMode = 0
                Me.Cursor = Cursors.Arrow
            End If
        End If
    End Sub

#End Region '"***  Nightly call all ********

    ''' <summary>
    ''' Scales each visible column in proportion to its current width so the columns fill the grid
    ''' width, less the row header and a 15-pixel margin. For example, a 615-pixel grid with a
    ''' 40-pixel header gives 560 pixels; columns of 100 and 300 pixels (sum 400) become 140 and
    ''' 420.
    ''' </summary>
    Public Sub AutoResizeExaminations()
        Dim iWidth As Integer
        Dim iSumWidth As Integer
        Dim iCount As Integer
        Dim iAllCount As Integer
        Dim iWidth1() As Integer
        'Stop resize events
        GLB_boolResizeInProgress = True
        Cursor = Cursors.WaitCursor
        'Determine width of datagridview
        iWidth = DataGridView_ExaminationList.Width - DataGridView_ExaminationList.RowHeadersWidth - 15
        iAllCount = 0
        For Each c As DataGridViewColumn In DataGridView_ExaminationList.Columns
            If c.Visible Then iAllCount = iAllCount + 1
        Next
        ' ReDim gives iAllCount + 1 slots, and the loop fills them from 0 in visible-column order.
        ReDim iWidth1(iAllCount)
        'determine widths of columns
        iCount = 0
        For Each c As DataGridViewColumn In DataGridView_ExaminationList.Columns
            If c.Visible Then
                iWidth1(iCount) = c.Width
                ' iSumWidth starts at the Integer default of 0 and accumulates only visible
                ' widths.
                iSumWidth = iSumWidth + iWidth1(iCount)
                iCount = iCount + 1
            End If
        Next
        'Fit to datagridview
        iCount = 0
        For Each c As DataGridViewColumn In DataGridView_ExaminationList.Columns
            If c.Visible Then
                ' Int truncates each scaled width, so the columns can fall short of the target by
                ' up to one pixel per column.
                c.Width = Int(iWidth1(iCount) * iWidth / iSumWidth)
                iCount = iCount + 1
            End If
        Next
        Cursor = Cursors.Arrow
        GLB_boolResizeInProgress = False
    End Sub
    ''' <summary>
    ''' Same proportional fit as AutoResizeExaminations, applied to the patient grid.
    ''' </summary>
    Public Sub AutoResizePatients()
        Dim iWidth As Integer
        Dim iSumWidth As Integer
        Dim iCount As Integer
        Dim iAllCount As Integer
        Dim iWidth1() As Integer
        'Stop resize events
        GLB_boolResizeInProgress = True
        Cursor = Cursors.WaitCursor
        'Determine width of datagridview
        iWidth = DataGridView_Patients.Width - DataGridView_Patients.RowHeadersWidth - 15
        iAllCount = 0
        For Each c As DataGridViewColumn In DataGridView_Patients.Columns
            If c.Visible Then iAllCount = iAllCount + 1
        Next
        ReDim iWidth1(iAllCount)
        'determine widths of columns
        iCount = 0
        For Each c As DataGridViewColumn In DataGridView_Patients.Columns
            If c.Visible Then
                iWidth1(iCount) = c.Width
                iSumWidth = iSumWidth + iWidth1(iCount)
                iCount = iCount + 1
            End If
        Next
        'Fit to datagridview
        iCount = 0
        For Each c As DataGridViewColumn In DataGridView_Patients.Columns
            If c.Visible Then
                c.Width = Int(iWidth1(iCount) * iWidth / iSumWidth)
                iCount = iCount + 1
            End If
        Next
        Cursor = Cursors.Arrow
        GLB_boolResizeInProgress = False
    End Sub

    ''' <summary>
    ''' Shows the total row count and, in parentheses, the selected row count of whichever grid is
    ''' visible: the search list if shown, otherwise the patient grid. Non-MDB databases get their
    ''' provider name as a prefix.
    ''' </summary>
    Private Sub UpdatePatientCount()
        Dim iPCount As Integer
        Dim iECount As Integer
        Dim bMDB As Boolean
        Dim sTemp As String
        bMDB = GLB_Settings.isMDBVariant(GLB_Settings.iUsedDatabaseIndex)
        sTemp = ""
        If bMDB = False Then
            sTemp = GLB_Settings.getProvider(GLB_Settings.iUsedDatabaseIndex) & ", "
        End If
        If DataGridView_SearchList.Visible Then
            iPCount = DataGridView_SearchList.Rows.Count
            iECount = DataGridView_SearchList.SelectedRows.Count
            ToolStripStatusLabel_Info.Text = sTemp & Language.T(3351, "Examination count") & ": " & iPCount.ToString & " (" & iECount.ToString & ")"
        Else
            iPCount = DataGridView_Patients.Rows.Count
            iECount = DataGridView_Patients.SelectedRows.Count
            ToolStripStatusLabel_Info.Text = sTemp & Language.T(3350, "Patient count") & ": " & iPCount.ToString & " (" & iECount.ToString & ")"
        End If
    End Sub


    '*********************************************************************************************
    '*** Eigenschaften ***************************************************************************
    '*** Ereignisswaltung: Grund: Liste sortiert ************************************************
    Private Sub DataGridView_Patients_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView_Patients.Sorted
        ' After a sort, the list is refreshed with the current filter index and the examination
        ' update timer is started, but only when exactly one row is selected.
        If DataGridView_Patients.SelectedRows.Count = 1 Then
            RefreshPatientList(GLB_Settings.iPatientFilterIndex, -1)
            Timer_UpdateExaminationViewFast.Enabled = True
        End If
    End Sub
    '*********************************************************************************************
    Private Sub DataGridView_Patients_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DataGridView_Patients.UserDeletingRow
        ' Cancels every user-initiated row deletion in the patient grid.
        e.Cancel = True
    End Sub
    '************************************************************
    '***  FillExaminationListBox: Fill Examination DataGrid ***
    '************************************************************
    Private Sub FillExaminationListBox(ByVal ExaminationList As TempPat.Examination)
        Dim iCount As Integer
        Dim dr As DataRow
        ' The table is cleared first, then one row is added per entry of the 1-based ExamInfo
        ' array up to iExamCount. Deleted entries are skipped, and a count of 0 leaves the table
        ' empty.
        objExaminations.Rows.Clear()
        For iCount = 1 To ExaminationList.iExamCount
            Select Case True
                Case ExaminationList.ExamInfo(iCount).boolIsDeleted
                    'Filtered out - do nothing
                Case Else
                    dr = objExaminations.NewRow()
                    dr("ExamDate") = ExaminationList.ExamInfo(iCount).dExamDate
                    ' Stores readable text for the device and eye, while the raw device number is
                    ' also kept in DeviceID below.
                    dr("Device") = GLB_Settings.Devices.DeviceNumber2Text(ExaminationList.ExamInfo(iCount).bDevice)
                    dr("Eye") = TempPat.Eye2String(ExaminationList.ExamInfo(iCount).bEye)
                    dr("ExamTyp") = ExaminationList.ExamInfo(iCount).sExamTyp
                    ' Cross-linking treatment entries get no ExamTime. The test compares against
                    ' the translated text, so the match depends on the language string returned by
                    ' Language.T.
                    If ExaminationList.ExamInfo(iCount).sExamTyp <> (Language.T(22614, "Corneal cross-linking Treatment")) Then
                        dr("ExamTime") = ExaminationList.ExamInfo(iCount).dExamDate
                    End If
                    dr("InfoTxt") = ExaminationList.ExamInfo(iCount).sInfoText
                    dr("Result") = ExaminationList.ExamInfo(iCount).sResult
                    dr("Correction") = ExaminationList.ExamInfo(iCount).sCorrection
                    ' Index and DeviceID carry the examination's identifiers along with the
                    ' display columns.
                    dr("Index") = ExaminationList.ExamInfo(iCount).iIndex
                    dr("DeviceID") = ExaminationList.ExamInfo(iCount).bDevice
                    objExaminations.Rows.Add(dr)
            End Select
        Next
    End Sub

End Class
