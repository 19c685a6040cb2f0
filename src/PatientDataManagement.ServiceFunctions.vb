' Runs maintenance jobs on the patient records of the active database. Each record is a row in the
' grid, a row in tblPatient reached through GLB_objConn, and a patient file in the database's main
' data path. One job merges records with the same name and date of birth. Others re-read files
' with a source code page and store them under a new name, create files that are missing for grid
' rows, or rewrite external IDs by numbering them or clearing them. Most jobs share one sequence:
' read the file header, change the tblPatient row, build a new file in a temp path, merge the old
' file into it, delete the old file and copy the new one under its name.
Imports System.Data.OleDb
Imports System.Xml.Serialization
Imports System.IO
Imports System.IO.Compression
Imports Xceed.Zip

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Finds pairs of grid rows with the same first name, last name and date of birth, then merges
    ''' each pair into one record. For each pair, one tblPatient row and one patient file are
    ''' dropped and the other record is kept. The external IDs decide which record is dropped, and a
    ''' dialog asks the user when both IDs are set and differ.
    ''' </summary>
    Public Sub MergePatientsIgnoreID()
        Dim boolDataOK As Boolean
        Dim Sex As Byte
        Dim Q_LastName, Q_FirstName, Q_LastNameDouble, Q_FirstNameDouble As String
        Dim Q_DateOfBirth, Q_DateOfBirthDouble As Date
        Dim Q_InternalID, Q_InternalIDDouble As Integer
        Dim UseFirst, boolMergeForAll, MergeForAll, RealFile As Boolean
        Dim iResult, i, index, j As Integer
        Dim iWidth, iHeight As Integer
        Dim boolAvailable() As Boolean
        Dim InternalID(,) As Integer
        Dim Double_(,) As String
        Dim DataSet As DataSet
        Dim DataTable As DataTable
        Dim DataAdapter As OleDbDataAdapter
        Dim CommandBuilder As OleDbCommandBuilder
        Dim strFile, FName2, temp, sFirstName1, sFirstName2, sLastName1, sLastName2 As String
        Dim sExternalID1, sExternalID2 As String
        Dim sComment1, sComment2, sComment3, sComment4, sComment5 As String
        Dim ScreeningDate1, ScreeningDate2 As DateTime

        ' The arrays are used 1-based, and ReDim gives them Count+1 slots, so slot 0 is unused.
        ' Detection can find at most Count-1 pairs, so index always stays in range.
        ReDim Double_(Me.DataGridView_Patients.Rows.Count, 2)
        ReDim InternalID(Me.DataGridView_Patients.Rows.Count, 2)
        ReDim boolAvailable(Me.DataGridView_Patients.Rows.Count)
        DataSet = New DataSet
        boolMergeForAll = True

        ' boolAvailable(j) tells whether grid row j may still be taken as the second member of a
        ' pair.
        For i = 1 To Me.DataGridView_Patients.Rows.Count
            boolAvailable(i) = True
        Next i

        ' With zero rows or one row there is nothing to compare, so the whole method is skipped,
        ' including the rebinding at the end.
        If Me.DataGridView_Patients.Rows.Count > 1 Then
            Me.ToolStripStatusLabel_Info.Text = Language.T(3910, "Analysing Patient files")
            Me.ToolStripProgressBar_Main.Value = 0
            Me.ToolStripProgressBar_Main.Style = ProgressBarStyle.Continuous
            Me.ToolStripProgressBar_Main.Maximum = Me.DataGridView_Patients.Rows.Count
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            index = 0

            ' i and j count from 1, so the grid rows are read at i-1 and j-1. Names are
            ' upper-cased before the comparison, so "Smith" and "SMITH" match. The dates of birth
            ' must be exactly equal.
            For i = 1 To Me.DataGridView_Patients.Rows.Count - 1
                Q_LastName = Me.DataGridView_Patients.Rows(i - 1).Cells("LastName").Value.ToString.ToUpper
                Q_FirstName = Me.DataGridView_Patients.Rows(i - 1).Cells("FirstName").Value.ToString.ToUpper
                Q_DateOfBirth = CDate(Me.DataGridView_Patients.Rows(i - 1).Cells("DateOfBirth").Value)
                Me.ToolStripProgressBar_Main.Value = i

                For j = i + 1 To Me.DataGridView_Patients.Rows.Count
                    Q_LastNameDouble = Me.DataGridView_Patients.Rows(j - 1).Cells("LastName").Value.ToString.ToUpper
                    Q_FirstNameDouble = Me.DataGridView_Patients.Rows(j - 1).Cells("FirstName").Value.ToString.ToUpper
                    Q_DateOfBirthDouble = CDate(Me.DataGridView_Patients.Rows(j - 1).Cells("DateOfBirth").Value)
                    ' A row is taken as a second member only once, and Exit For gives each i at
                    ' most one pair. A row that was already taken can still start its own pair.
                    ' For example, three matching rows 1, 2 and 3 give the pairs (1,2) and (2,3).
                    If boolAvailable(j) AndAlso Q_LastName = Q_LastNameDouble AndAlso Q_FirstName = Q_FirstNameDouble AndAlso Q_DateOfBirth = Q_DateOfBirthDouble Then
                        index = index + 1
                        Double_(index, 1) = CStr(Me.DataGridView_Patients.Rows(i - 1).Cells("FileName").Value)
                        Double_(index, 2) = CStr(Me.DataGridView_Patients.Rows(j - 1).Cells("FileName").Value)
                        InternalID(index, 1) = CInt(Me.DataGridView_Patients.Rows(i - 1).Cells("InternalID").Value)
                        InternalID(index, 2) = CInt(Me.DataGridView_Patients.Rows(j - 1).Cells("InternalID").Value)
                        boolAvailable(j) = False
                        Exit For
                    End If

                Next
            Next i

            If index > 0 Then
                Dim objDlgMultipleChanges As New Dialog_MultipleChanges
                Me.ToolStripStatusLabel_Info.Text = Language.T(3456, "Merge Database - Ignore ID")
                Me.ToolStripProgressBar_Main.Value = 0
                Me.ToolStripProgressBar_Main.Style = ProgressBarStyle.Continuous
                Me.ToolStripProgressBar_Main.Maximum = Me.DataGridView_Patients.Rows.Count
                Cursor = Cursors.WaitCursor
                Application.DoEvents()
                For i = 1 To index

                    ' The two file paths are built from the data path of the active database
                    ' entry, together with the file names stored for pair i.
                    strFile = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & Double_(i, 1)
                    FName2 = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & Double_(i, 2)
                    Q_InternalID = InternalID(i, 1)
                    Q_InternalIDDouble = InternalID(i, 2)

                    sLastName1 = ""
                    sFirstName1 = ""
                    sExternalID1 = ""
                    sLastName2 = ""
                    sFirstName2 = ""
                    sExternalID2 = ""
                    sComment1 = ""
                    sComment2 = ""
                    sComment3 = ""
                    sComment4 = ""
                    sComment5 = ""

                    ' The headers of both files are read. Only the names, screening dates and
                    ' external IDs are used below. The other out values are shared by both reads,
                    ' so the second read overwrites them.
                    TempPat.GetPatientInfoFromFile(strFile, Sex, sLastName1, sFirstName1, ScreeningDate1, sExternalID1, sComment1, sComment2, _
                        sComment3, sComment4, sComment5, RealFile, iWidth, iHeight)

                    TempPat.GetPatientInfoFromFile(FName2, Sex, sLastName2, sFirstName2, ScreeningDate2, sExternalID2, sComment1, sComment2, _
                        sComment3, sComment4, sComment5, RealFile, iWidth, iHeight)

                    ' Trimming makes an ID that holds only spaces count as missing.
                    sExternalID1 = Trim(sExternalID1)
                    sExternalID2 = Trim(sExternalID2)
                    boolDataOK = True

                    ' From here on, strFile and Q_InternalID name the record to drop, and FName2
                    ' and Q_InternalIDDouble name the record to keep. If the second record has no
                    ' ID, the swap drops the second one. If only the first has no ID, or both IDs
                    ' are equal, there is no swap and the first is dropped. Example: IDs "123" and
                    ' "" drop the second record and keep the first.
                    If (sExternalID2 = "") Then
                        temp = strFile
                        strFile = FName2
                        FName2 = temp
                        j = Q_InternalID
                        Q_InternalID = Q_InternalIDDouble
                        Q_InternalIDDouble = j
                    Else
                        If (sExternalID1 <> "") Then
                            If (sExternalID1 <> sExternalID2) Then

                                ' The dialog appears only while boolMergeForAll is True. Once
                                ' "Remember selection" is ticked, later pairs with conflicting IDs
                                ' reuse the UseFirst and MergeForAll values left by the last
                                ' dialog, without asking again.
                                If boolMergeForAll Then
                                    MergeForAll = False
                                    objDlgMultipleChanges.OK_Button.Text = Language.T(1102, "OK")
                                    objDlgMultipleChanges.Cancel_Button.Text = Language.T(1103, "Cancel")
                                    objDlgMultipleChanges.CheckBox_ForAll.Text = Language.T(1110, "Remember selection")
                                    objDlgMultipleChanges.Text = Language.T(1130, "Merge patient data")
                                    objDlgMultipleChanges.Label_Info.Text = Language.T(1131, "Select patient to whom data should be merged with.")
                                    objDlgMultipleChanges.RadioButton1.Text = sLastName1 & ", " & sFirstName1 & ", " & ScreeningDate1.ToString & ", " & sExternalID1
                                    objDlgMultipleChanges.RadioButton2.Text = sLastName2 & ", " & sFirstName2 & ", " & ScreeningDate2.ToString & ", " & sExternalID2
                                    iResult = objDlgMultipleChanges.ShowDialog()

                                    ' UseFirst is flipped when the first ID is shorter, and the
                                    ' swap test below also compares lengths, so the two cancel
                                    ' out. RadioButton1 keeps the first record and RadioButton2
                                    ' keeps the second, whatever the lengths of the IDs.
                                    UseFirst = True
                                    If Len(sExternalID1) < Len(sExternalID2) Then UseFirst = False
                                    If objDlgMultipleChanges.RadioButton2.Checked = True Then UseFirst = Not UseFirst
                                    boolMergeForAll = Not objDlgMultipleChanges.CheckBox_ForAll.Checked

                                    ' iResult is the DialogResult returned by ShowDialog, as an
                                    ' integer: 1 is OK and 2 is Cancel. Only OK lets the pair be
                                    ' merged.
                                    Select Case iResult
                                        Case 1
                                            MergeForAll = True
                                        Case 2
                                            MergeForAll = False
                                        Case Else
                                            MergeForAll = False
                                    End Select

                                End If

                                ' Worked case: RadioButton1 is checked and the IDs have lengths 3
                                ' and 5. UseFirst is set to False, the second clause is true, and
                                ' the swap makes the second record the one to drop. With
                                ' RadioButton2 checked, neither clause is ever true.
                                If (UseFirst And Len(sExternalID1) >= Len(sExternalID2)) Or (Not UseFirst And Len(sExternalID1) < Len(sExternalID2)) Then
                                    temp = strFile
                                    strFile = FName2
                                    FName2 = temp
                                    j = Q_InternalID
                                    Q_InternalID = Q_InternalIDDouble
                                    Q_InternalIDDouble = j
                                End If

                                ' Cancel leaves both records of this pair untouched. If the choice
                                ' was remembered, every later pair with conflicting IDs is skipped
                                ' as well. Pairs whose IDs are missing or equal still merge.
                                boolDataOK = MergeForAll
                            End If
                        End If
                    End If

                    If boolDataOK Then
                        ' Reset removes the tables and schema of the previous iteration, so Fill
                        ' builds a fresh table that holds only the row of the dropped record. The
                        ' command builder supplies the DELETE statement that Update sends for the
                        ' row marked as deleted.
                        DataSet.Reset()
                        DataAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" + Format(Q_InternalID, ""), GLB_objConn)
                        CommandBuilder = New OleDbCommandBuilder(DataAdapter)
                        DataAdapter.Fill(DataSet, "tblPatient")
                        DataTable = DataSet.Tables("tblPatient")
                        DataTable.Rows(0).Delete()
                        DataAdapter.Update(DataSet, "tblPatient")

                        ' The database row is removed first, then the two files are merged. The
                        ' dropped file is deleted only after MergePatFile has returned.
                        TempPat.MergePatFile(strFile, FName2, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)

                        System.IO.File.Delete(strFile)

                        ' A later pair that starts with the dropped record takes the kept one
                        ' instead, so a chain of three is merged into one record.
                        For j = i + 1 To index
                            If InternalID(j, 1) = Q_InternalID Then
                                ' The columns of pair i were never swapped, so this test checks
                                ' which column holds the kept ID and takes the file name from that
                                ' column.
                                Double_(j, 1) = If(InternalID(i, 1) = Q_InternalIDDouble, Double_(i, 1), Double_(i, 2))
                                InternalID(j, 1) = Q_InternalIDDouble
                            End If
                        Next
                    End If
                Next i

            End If

            ' Resets the status text, progress bar and cursor, then rebinds the grid so that the
            ' deleted tblPatient rows disappear from it.
            Me.ToolStripStatusLabel_Info.Text = ""
            Me.ToolStripProgressBar_Main.Value = 0
            Me.Cursor = Cursors.Arrow
            ResetDataBinding("")
        End If
    End Sub


    ''' <summary>
    ''' calls GetPatientinfoFromFileGO2x with the given source codepage, used for code page conversion
    ''' </summary>
    Public Sub RenamePatientsWithoutCodepage(Optional ByVal iSourceCodepage As Integer = 0)
        Dim Row_ As DataGridViewRow
        Dim PatFile, sFileNameNew, sLastName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5 As String
        Dim dtScreeningDate As Date
        Dim Sex As Byte
        Dim iWidth, iHeigth As Integer
        Dim blRealFile As Boolean
        Dim blFilesRenamed As Boolean
        ' These out strings are set to empty once, before the loop, not once for each row.
        sFileNameNew = ""
        blFilesRenamed = False
        sLastName = ""
        sFirstName = ""
        sExternalID = ""
        sComment1 = ""
        sComment2 = ""
        sComment3 = ""
        sComment4 = ""
        sComment5 = ""

        ' Each row's file is re-read using iSourceCodepage, which is passed through unchanged and
        ' defaults to 0. Only files for which the read returns True are rewritten.
        For Each Row_ In DataGridView_Patients.Rows
            'Format name of patientfile
            PatFile = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + Row_.Cells("FileName").Value.ToString

            If TempPat.GetPatientinfoFromFileGO2x(PatFile, iSourceCodepage, Sex, sLastName, sFirstName, dtScreeningDate, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, blRealFile, iWidth, iHeigth) = True Then
                ' sFileNameNew receives the new file name built from the name, date and external
                ' ID just read.
                TempPat.GetHashFileNameRename(sFileNameNew, PatFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\", sLastName, sFirstName, dtScreeningDate, sExternalID)

                ' GetTempFileName creates an empty file. That file is deleted, so
                ' GeneratePatientFile starts with no file at that path.
                Dim newPatFileName As String = Path.GetTempFileName  ' generate temp filename
                If File.Exists(newPatFileName) Then
                    File.Delete(newPatFileName)
                End If

                TempPat.GeneratePatientFile(newPatFileName, Sex, sLastName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, dtScreeningDate, iWidth, iHeigth)
                ' The old file is passed first and the new temp file second. This is the same
                ' order as in the duplicate merge, where the first file is the one deleted
                ' afterwards.
                TempPat.MergePatFile(PatFile, newPatFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                ' The old file is deleted before the copy, so the copy with overwrite still works
                ' when the new name equals the old one. The temp file is removed last.
                System.IO.File.Delete(PatFile)
                System.IO.File.Copy(newPatFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFileNameNew, True)
                System.IO.File.Delete(newPatFileName)
                blFilesRenamed = True
            End If
        Next

        ' The FirstStart dialog and the rebinding happen only if at least one file was rewritten.
        If blFilesRenamed Then
            Dim fFirstStart = New FirstStart
            fFirstStart.ShowDialog()
            ResetDataBinding("")
        End If
    End Sub


    ''' <summary>
    ''' Creates a patient file from the values in the grid row for each row whose file is missing
    ''' from the data path. Files that already exist are left as they are, and no tblPatient row is
    ''' changed.
    ''' </summary>
    Public Sub Database2UDM()

        Dim i As Integer
        Dim sFileName As String
        Dim Row_ As DataGridViewRow
        ' iHeight and iWidth are never assigned, so every file created here gets 0 for both
        ' values.
        Dim iHeight, iWidth As Integer
        Dim sFirstName, sLastName As String
        Dim dtScreeningDate As Date
        Dim bySex As Byte
        Dim sExternalID As String
        Dim sComment1, sComment2, sComment3, sComment4, sComment5 As String


        Me.ToolStripProgressBar_Main.Value = 0
        Cursor = Cursors.WaitCursor
        Me.ToolStripProgressBar_Main.Maximum = Me.DataGridView_Patients.Rows.Count

        i = 0
        For Each Row_ In Me.DataGridView_Patients.Rows

            bySex = CByte(Row_.Cells("Sex").Value)
            sExternalID = Row_.Cells("ExternalID").Value.ToString
            sFileName = Row_.Cells("FileName").Value.ToString
            sLastName = Row_.Cells("LastName").Value.ToString
            sFirstName = Row_.Cells("FirstName").Value.ToString
            ' The DateOfBirth column is passed in the screening-date parameter. This matches the
            ' other methods, which store the file's screening date in DateOfBirth.
            dtScreeningDate = CDate(Row_.Cells("DateOfBirth").Value)
            sComment1 = Row_.Cells("Comment1").Value.ToString
            sComment2 = Row_.Cells("Comment2").Value.ToString
            sComment3 = Row_.Cells("Comment3").Value.ToString
            sComment4 = Row_.Cells("Comment4").Value.ToString
            sComment5 = Row_.Cells("Comment5").Value.ToString

            Dim PatFile As String = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFileName
            If Not File.Exists(PatFile) Then
                TempPat.GeneratePatientFile(PatFile, bySex, sLastName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, dtScreeningDate, iHeight, iWidth)
                ' The status text changes only when a file is created. The DoEvents call below
                ' lets the label repaint.
                ToolStripStatusLabel_Info.Text = "Create patientfile >" & sFileName & "< for '" & sLastName & ", " & sFirstName
            End If

            ' Value is set before i is incremented, so the first row shows 0 and the last row
            ' shows Count-1, which never exceeds Maximum.
            Me.ToolStripProgressBar_Main.Value = i
            i = i + 1
            Application.DoEvents()

        Next

        Me.Cursor = Cursors.Arrow
        Me.ToolStripStatusLabel_Info.Text = ""
        Me.ToolStripProgressBar_Main.Value = 0

    End Sub

    ''' <summary>
    ''' Puts a running number in front of the external ID of every record that has one, then writes
    ''' the new ID back. The tblPatient row is replaced by a new one, and the patient file is
    ''' rebuilt under the name derived from the new ID.
    ''' </summary>
    Public Sub AddAutoID()
        Dim boolDataOK As Boolean
        Dim Sex As Byte
        Dim ScreeningDate As Date
        Dim Q_LastName, Q_FirstName, Q_ExternalID, Q_Comment1, Q_Comment2, Q_Comment3, Q_Comment4, Q_Comment5 As String
        Dim Q_FileName As String
        Dim Q_InternalID As Integer
        Dim iWidth, iHeight As Integer
        Dim ExternalIDAllreadyUsed As Boolean
        Dim RealFile As Boolean
        Dim FileName() As String
        Dim InternalID() As Integer
        Dim n As Integer
        Dim FileNameDouble As String
        Dim DataSet As New DataSet
        Dim DataTable As DataTable
        Dim DataAdapter As OleDbDataAdapter
        Dim CommandBuilder As OleDbCommandBuilder
        Dim Row As DataRow
        Dim Row_ As DataGridViewRow


        ' The 1-based arrays, with Count+1 slots, collect the file names and InternalIDs of the
        ' rows that have a non-empty ExternalID. n counts them, and rows without an ID are not
        ' numbered.
        ReDim FileName(Me.DataGridView_Patients.Rows.Count)
        ReDim InternalID(Me.DataGridView_Patients.Rows.Count)
        n = 0
        For Each Row_ In Me.DataGridView_Patients.Rows

            ExternalIDAllreadyUsed = False

            Q_ExternalID = Row_.Cells("ExternalID").Value.ToString
            If Q_ExternalID.Length <> 0 Then
                ExternalIDAllreadyUsed = True
            End If
            If ExternalIDAllreadyUsed Then
                n = n + 1
                FileName(n) = Row_.Cells("FileName").Value.ToString
                InternalID(n) = CInt(Row_.Cells("InternalID").Value)
            End If

        Next
        ' When no row has an ID, nothing changes, not even the status bar or the cursor.
        If n > 0 Then
            Me.ToolStripStatusLabel_Info.Text = "Autoincrement ID"
            Me.ToolStripProgressBar_Main.Value = 0
            Me.ToolStripProgressBar_Main.Style = ProgressBarStyle.Continuous
            Me.ToolStripProgressBar_Main.Maximum = n
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            For j As Integer = 1 To n

                Me.ToolStripProgressBar_Main.Value = j

                FileNameDouble = FileName(j)
                Q_InternalID = InternalID(j)


                ' These values are reset before each read, so values from the previous record are
                ' not carried over.
                Q_LastName = ""
                Q_FirstName = ""
                Q_ExternalID = ""
                Q_Comment1 = ""
                Q_Comment2 = ""
                Q_Comment3 = ""
                Q_Comment4 = ""
                Q_Comment5 = ""

                TempPat.GetPatientInfoFromFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + FileNameDouble, Sex, Q_LastName, Q_FirstName, ScreeningDate, Q_ExternalID, _
                    Q_Comment1, Q_Comment2, Q_Comment3, Q_Comment4, Q_Comment5, RealFile, iWidth, iHeight)

                Q_FileName = ""

                ' The number is the record's position among the rows that have an ID. Str adds a
                ' leading space for non-negative numbers, so j=3 and ID "A17" give " 3;A17".
                ' Running the method again puts another prefix in front of the first one.
                Q_ExternalID = Str(j) + ";" + Q_ExternalID

                ' The new file name is computed from the header and the new ID. The rewrite below
                ' runs when this call returns False, or when the computed name equals the current
                ' one, which forces False.
                boolDataOK = TempPat.GetHashFileNameRename(Q_FileName, FileNameDouble, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\", Q_LastName, Q_FirstName, ScreeningDate, Q_ExternalID)
                If Q_FileName = FileNameDouble Then boolDataOK = False

                If boolDataOK = False Then

                    ' Deletes the old row by InternalID, then reloads the whole table into the
                    ' same DataSet and adds a new row. InternalID is not set on the new row. Empty
                    ' strings leave their columns unset instead of storing "". DateOfBirth takes
                    ' the screening date read from the file.
                    DataSet.Reset()
                    DataAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" + Format(Q_InternalID, ""), GLB_objConn)
                    CommandBuilder = New OleDbCommandBuilder(DataAdapter)
                    DataAdapter.Fill(DataSet, "tblPatient")
                    DataTable = DataSet.Tables("tblPatient")
                    DataTable.Rows(0).Delete()
                    DataAdapter.Update(DataSet, "tblPatient")

                    DataAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
                    CommandBuilder = New OleDbCommandBuilder(DataAdapter)
                    DataAdapter.Fill(DataSet, "tblPatient")
                    DataTable = DataSet.Tables("tblPatient")
                    Row = DataTable.NewRow()
                    Row("Sex") = Sex
                    If Len(Q_LastName) <> 0 Then Row("LastName") = Q_LastName
                    If Len(Q_FirstName) <> 0 Then Row("FirstName") = Q_FirstName
                    Row("DateOfBirth") = ScreeningDate
                    If (Len(Q_ExternalID) <> 0) Then Row("ExternalID") = Q_ExternalID
                    Row("FileName") = Q_FileName
                    If Len(Q_Comment1) <> 0 Then Row("Comment1") = Q_Comment1
                    If Len(Q_Comment2) <> 0 Then Row("Comment2") = Q_Comment2
                    If Len(Q_Comment3) <> 0 Then Row("Comment3") = Q_Comment3
                    If Len(Q_Comment4) <> 0 Then Row("Comment4") = Q_Comment4
                    If Len(Q_Comment5) <> 0 Then Row("Comment5") = Q_Comment5

                    DataTable.Rows.Add(Row)
                    DataAdapter.Update(DataSet, "tblPatient")

                    ' This is the same temp-file sequence as in RenamePatientsWithoutCodepage:
                    ' create an empty file, generate a header, merge the old file, delete it, copy
                    ' the result under the new name.
                    Dim newPatFileName As String = Path.GetTempFileName  ' generate temp filename
                    If File.Exists(newPatFileName) Then
                        File.Delete(newPatFileName)
                    End If
                    TempPat.GeneratePatientFile(newPatFileName, Sex, Q_LastName, Q_FirstName, Q_ExternalID, Q_Comment1, Q_Comment2, Q_Comment3, Q_Comment4, Q_Comment5, ScreeningDate, iWidth, iHeight)
                    TempPat.MergePatFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + FileNameDouble, newPatFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                    ' Patfile renamen:
                    System.IO.File.Delete(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + FileNameDouble)
                    ' The old file was deleted just before this copy, so the copy still works when
                    ' the old and new names are equal.
                    System.IO.File.Copy(newPatFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + Q_FileName, True)
                    System.IO.File.Delete(newPatFileName)

                End If


            Next j

            Me.ToolStripStatusLabel_Info.Text = ""
            Me.ToolStripProgressBar_Main.Value = 0
            Me.Cursor = Cursors.Arrow

        End If
    End Sub

    ''' <summary>
    ''' Removes the external ID from every record that has one. It follows the same sequence as
    ''' AddAutoID, but with an empty ID instead of a numbered one.
    ''' </summary>
    Public Sub ClearPatientIDs()
        Dim boolDataOK As Boolean
        Dim Sex As Byte
        Dim ScreeningDate As Date
        Dim Q_LastName, Q_FirstName, Q_ExternalID, Q_Comment1, Q_Comment2, Q_Comment3, Q_Comment4, Q_Comment5 As String
        Dim Q_FileName As String
        Dim Q_InternalID As Integer
        Dim iWidth, iHeight As Integer
        Dim ExternalIDAllreadyUsed As Boolean
        Dim RealFile As Boolean
        Dim FileName() As String
        Dim InternalID() As Integer
        Dim n As Integer
        Dim FileNameDouble As String
        Dim DataSet As New DataSet
        Dim DataTable As DataTable
        Dim DataAdapter As OleDbDataAdapter
        Dim CommandBuilder As OleDbCommandBuilder
        Dim Row As DataRow
        Dim Row_ As DataGridViewRow


        ' Only rows with a non-empty ID are collected, because rows without one need no change.
        ReDim FileName(Me.DataGridView_Patients.Rows.Count)
        ReDim InternalID(Me.DataGridView_Patients.Rows.Count)
        n = 0
        For Each Row_ In Me.DataGridView_Patients.Rows

            ExternalIDAllreadyUsed = False

            Q_ExternalID = Row_.Cells("ExternalID").Value.ToString
            If Q_ExternalID.Length <> 0 Then
                ExternalIDAllreadyUsed = True
            End If
            If ExternalIDAllreadyUsed Then
                n = n + 1
                FileName(n) = Row_.Cells("FileName").Value.ToString
                InternalID(n) = CInt(Row_.Cells("InternalID").Value)
            End If

        Next
        If n > 0 Then
            Me.ToolStripStatusLabel_Info.Text = Language.T(3463, "Clear patient IDs")
            Me.ToolStripProgressBar_Main.Value = 0
            Me.ToolStripProgressBar_Main.Style = ProgressBarStyle.Continuous
            Me.ToolStripProgressBar_Main.Maximum = n
            Cursor = Cursors.WaitCursor
            Application.DoEvents()
            For j As Integer = 1 To n

                Me.ToolStripProgressBar_Main.Value = j

                FileNameDouble = FileName(j)
                Q_InternalID = InternalID(j)

                Q_LastName = ""
                Q_FirstName = ""
                Q_ExternalID = ""
                Q_Comment1 = ""
                Q_Comment2 = ""
                Q_Comment3 = ""
                Q_Comment4 = ""
                Q_Comment5 = ""

                TempPat.GetPatientInfoFromFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + FileNameDouble, Sex, Q_LastName, Q_FirstName, ScreeningDate, Q_ExternalID, _
                      Q_Comment1, Q_Comment2, Q_Comment3, Q_Comment4, Q_Comment5, RealFile, iWidth, iHeight)

                Q_FileName = ""

                ' An empty ID leaves the ExternalID column of the new row unset, and the new file
                ' and file name are built without an ID.
                Q_ExternalID = ""

                ' As in AddAutoID, the rewrite runs when this call returns False or when the name
                ' it computes is unchanged.
                boolDataOK = TempPat.GetHashFileNameRename(Q_FileName, FileNameDouble, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\", Q_LastName, Q_FirstName, ScreeningDate, Q_ExternalID)
                If Q_FileName = FileNameDouble Then boolDataOK = False

                If boolDataOK = False Then

                    ' Update sends the DELETE before the whole table is reloaded, so the reloaded
                    ' table no longer holds the old row when the new one is added.
                    DataSet.Reset()
                    DataAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" + Format(Q_InternalID, ""), GLB_objConn)
                    CommandBuilder = New OleDbCommandBuilder(DataAdapter)
                    DataAdapter.Fill(DataSet, "tblPatient")
                    DataTable = DataSet.Tables("tblPatient")
                    DataTable.Rows(0).Delete()
                    DataAdapter.Update(DataSet, "tblPatient")

                    DataAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
                    CommandBuilder = New OleDbCommandBuilder(DataAdapter)
                    DataAdapter.Fill(DataSet, "tblPatient")
                    DataTable = DataSet.Tables("tblPatient")
                    Row = DataTable.NewRow()
                    Row("Sex") = Sex
                    If Len(Q_LastName) <> 0 Then Row("LastName") = Q_LastName
                    If Len(Q_FirstName) <> 0 Then Row("FirstName") = Q_FirstName
                    Row("DateOfBirth") = ScreeningDate
                    If (Len(Q_ExternalID) <> 0) Then Row("ExternalID") = Q_ExternalID
                    Row("FileName") = Q_FileName
                    If Len(Q_Comment1) <> 0 Then Row("Comment1") = Q_Comment1
                    If Len(Q_Comment2) <> 0 Then Row("Comment2") = Q_Comment2
                    If Len(Q_Comment3) <> 0 Then Row("Comment3") = Q_Comment3
                    If Len(Q_Comment4) <> 0 Then Row("Comment4") = Q_Comment4
                    If Len(Q_Comment5) <> 0 Then Row("Comment5") = Q_Comment5

                    DataTable.Rows.Add(Row)
                    DataAdapter.Update(DataSet, "tblPatient")

                    Dim newPatFileName As String = Path.GetTempFileName  ' generate temp filename
                    If File.Exists(newPatFileName) Then
                        File.Delete(newPatFileName)
                    End If

                    TempPat.GeneratePatientFile(newPatFileName, Sex, Q_LastName, Q_FirstName, Q_ExternalID, Q_Comment1, Q_Comment2, Q_Comment3, Q_Comment4, Q_Comment5, ScreeningDate, iWidth, iHeight)
                    TempPat.MergePatFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + FileNameDouble, newPatFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                    ' Patfile renamen:
                    System.IO.File.Delete(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + FileNameDouble)
                    ' The new file is copied under the name computed from the header without an
                    ' ID. The old file was removed first, so equal names still work.
                    System.IO.File.Copy(newPatFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + Q_FileName, True)
                    System.IO.File.Delete(newPatFileName)

                End If


            Next j

            Me.ToolStripStatusLabel_Info.Text = ""
            Me.ToolStripProgressBar_Main.Value = 0
            Me.Cursor = Cursors.Arrow

        End If
    End Sub

End Class
