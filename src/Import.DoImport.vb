' Imports patient files chosen in the form's grids into the active patient database, then rebuilds
' the examination rows of every patient it touched. DoImport picks a source path and a bitmap
' folder from the checked radio button. For each selected patient it looks for a tblPatient row
' with matching name, first name, birth date and, unless ignored, external ID. A match merges into
' that patient's file; no match adds a row and a file. The touched file names are collected in
' iFullPatientList, which the second phase uses to delete and re-insert the tblExamination rows
' read back from each file.
Option Explicit On 
Option Strict On

Imports System.Data.OleDb
Imports System.IO


Partial Public Class Import
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs in two phases that share datSet, datAdapter and the file-name list. The first phase
    ''' merges files and adds or updates tblPatient rows. The second phase rewrites tblExamination
    ''' for the merged files. The patient folder and bitmap path come from the database at
    ''' iUsedDatabaseIndex, while tblPatient is read through the connection for m_iDatabaseIndex.
    ''' </summary>
    Private Sub DoImport()
        Dim boolIsVariousFile, boolExamInfoRead As Boolean
        Dim boolOnlyInsert As Boolean
        Dim boolIsMDBVariant As Boolean
        Dim cmd1 As OleDbCommandBuilder
        Dim i As Integer
        Dim bFilterSex As Byte
        Dim datAdapter As OleDbDataAdapter
        Dim datDateComp, datCompDateOfBirth As Date
        Dim datSet As DataSet
        Dim datRow As DataRow
        Dim datTablePatient As DataTable
        Dim eExamInfo As TempPat.Examination
        Dim iCount, i2, iPos As Integer
        Dim conDatabase, conDatabaseSource As OleDbConnection
        Dim sTemp As Object
        Dim sName, sFirstName As String
        Dim sFileName, sPath, sExportPath, sConnectionString, sConnectionStringSource, sCommandString As String
        Dim sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5 As String


        sPath = ""
        sExportPath = ""

        datSet = New DataSet
        ' -1 means no patient row has been matched yet; it is replaced by the InternalID of each
        ' matched row in the second phase.
        iPos = -1

        Cursor = Cursors.WaitCursor
        sConnectionStringSource = Main.GLB_Settings.getConnectionString(m_iDatabaseIndex)
        ' The flag is passed to Date2SQL later, so examination dates are written in the literal
        ' format of the database variant.
        boolIsMDBVariant = Main.GLB_Settings.isMDBVariant(m_iDatabaseIndex)
        conDatabase = New OleDbConnection(sConnectionStringSource)

        datAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient", conDatabase)
        ' The command builder derives insert and update commands from the SELECT, so
        ' datAdapter.Update can later write back both added rows and edited comment columns.
        cmd1 = New OleDbCommandBuilder(datAdapter)
        datAdapter.Fill(datSet, "tblPatient")
        datTablePatient = datSet.Tables("tblPatient")

        ' If no source option below sets this to True, both import phases are skipped, and only
        ' the final Update and Close run.
        boolOnlyInsert = False

        If RadioButton_Folder.Checked = True Then
            sPath = TextBox_Path.Text
            ' The trailing backslash is stripped so that appending "\TOPO.DAT" does not produce a
            ' double separator.
            If Strings.Right(sPath, 1) = "\" Then
                sPath = Strings.Left(sPath, Len(sPath) - 1)
            End If
            ' A path that already ends in TOPO.DAT is kept as typed. In either case sPath becomes
            ' the directory that each patient's file name is appended to later.
            If Strings.Right(sPath.ToUpper, 8) <> "TOPO.DAT" Then
                sPath &= "\TOPO.DAT"
            End If
            ' The last three characters are swapped, so "C:\x\TOPO.DAT" becomes "C:\x\TOPO.BMP".
            sExportPath = Strings.Left(sPath, Len(sPath) - 3) & "BMP"
            boolOnlyInsert = True
        End If
        ' Unlike the folder option, the temp path is not stripped of a trailing backslash before
        ' "\TOPO.DAT" is appended.
        If RadioButton_U12.Checked = True Then
            sPath = PatientDataManagement.sTempPath
            If Strings.Right(sPath.ToUpper, 8) <> "TOPO.DAT" Then
                sPath &= "\TOPO.DAT"
            End If
            sExportPath = Strings.Left(sPath, Len(sPath) - 3) & "BMP"
            boolOnlyInsert = True
        End If
        ' A unit import with no USB device id reads the temp path, the same way as the U12 option.
        If RadioButton_Unit.Checked = True AndAlso cUSBDeviceID <= 0 Then
            sPath = PatientDataManagement.sTempPath
            If Strings.Right(sPath.ToUpper, 8) <> "TOPO.DAT" Then
                sPath &= "\TOPO.DAT"
            End If
            sExportPath = Strings.Left(sPath, Len(sPath) - 3) & "BMP"
            boolOnlyInsert = True
        End If

        Dim aSelectedPatients As DataGridViewSelectedRowCollection = DataGridView_PatientList.SelectedRows()
        Dim aSelectedExams As DataGridViewSelectedRowCollection = DataGridView_Examinations.SelectedRows()
        ' A nonzero count means only the selected examinations are merged instead of whole files.
        Dim iExamIndex As Integer = aSelectedExams.Count
        If RadioButton_Unit.Checked = True AndAlso cUSBDeviceID > 0 Then
            sPath = PatientDataManagement.sTempPath
            If Strings.Right(sPath.ToUpper, 8) <> "TOPO.DAT" Then
                sPath &= "\TOPO.DAT"
            End If
            sExportPath = Strings.Left(sPath, Len(sPath) - 3) & "BMP"
            ' BuildPatFilesFromUSB writes the device data under sPath. After DoEvents the grid
            ' selections are read again, because the lists may have been refreshed. Exam filtering
            ' is switched off, and the external ID is ignored when matching.
            BuildPatFilesFromUSB(sPath, sExportPath)
            boolOnlyInsert = True
            CheckBox_IgnoreID.Checked = True
            Application.DoEvents()
            aSelectedPatients = DataGridView_PatientList.SelectedRows()
            aSelectedExams = DataGridView_Examinations.SelectedRows()
            iExamIndex = 0
        End If

        ' Exam selection only applies to a single patient. For example, with 3 patients and 2
        ' exams selected, iExamIndex becomes 0 and every exam of each patient is merged.
        If aSelectedPatients.Count <> 1 Then iExamIndex = 0

        ' The declaration gives Count+1 slots. Entries are stored from index 1 upward, at most one
        ' per processed patient, and slot 0 stays unused.
        Dim iFullPatientList(aSelectedPatients.Count) As String
        Dim iFullPatientFiles As Integer


        If boolOnlyInsert = True Then
            ToolStripProgressBar_Import.Maximum = aSelectedPatients.Count
            ToolStripProgressBar_Import.Value = 0

            ToolStripStatusLabel_Import.Text = Language.T(3912, "Copy Patient data")
            Application.DoEvents()

            Dim sNewFileName As String = ""
            iFullPatientFiles = 0

            ' The loop counter is 1-based, so the grid row is i-1. The hidden "Index" cell gives
            ' the patient's position in aPatientList.
            For i = 1 To aSelectedPatients.Count
                iCount = CInt(aSelectedPatients(i - 1).Cells("Index").Value)
                Try
                    ' A patient with an empty last or first name is skipped without a message.
                    If aPatientList(iCount).LastName = "" Or aPatientList(iCount).FirstName = "" Then
                        ' Error in file, no name, no firstname
                    Else
                        boolIsVariousFile = False

                        ' Every table row is scanned for every selected patient. The database
                        ' values are trimmed with ztrim and Trim before comparison, while the
                        ' aPatientList values are compared as they are.
                        For Each datRow In datTablePatient.Rows
                            sTemp = datRow("Sex")
                            bFilterSex = CByte(Val(sTemp.ToString))
                            sTemp = datRow("LastName")
                            sName = sTemp.ToString
                            sName = Trim(ztrim(sName))
                            sTemp = datRow("FirstName")
                            sFirstName = sTemp.ToString
                            sFirstName = Trim(ztrim(sFirstName))
                            ' A DBNull birth date throws here. The Catch below reports the current
                            ' patient file, and the loop goes on with the next patient.
                            datDateComp = CDate(datRow("DateOfBirth"))
                            sTemp = datRow("ExternalID")
                            sExternalID = Trim(ztrim(sTemp.ToString))

                            ' Vergleichen der Patienteninformation mit der einer bereits existierenden Patientendatei im Database-Ordner
                            Dim bReadDatabaseFile As Boolean = False
                            ' Without the external ID, two different patients with the same names
                            ' and birth date both match the first such row and are merged into its
                            ' file.
                            if CheckBox_IgnoreID.Checked Then
                                If sName = aPatientList(iCount).LastName And sFirstName = aPatientList(iCount).FirstName And datDateComp = aPatientList(iCount).DateOfBirth Then
                                    bReadDatabaseFile = True
                                End If
                            Else
                                If sName = aPatientList(iCount).LastName And sFirstName = aPatientList(iCount).FirstName And sExternalID = aPatientList(iCount).Id And datDateComp = aPatientList(iCount).DateOfBirth Then
                                    bReadDatabaseFile = True
                                End If
                            End If

                            If bReadDatabaseFile Then
                                boolIsVariousFile = True
                                sTemp = datRow("FileName")
                                sNewFileName = sTemp.ToString
                            End If

                            ' Only the first match is used. datRow keeps pointing at the matched
                            ' row after Exit For, and the comment update below writes to that row.
                            If boolIsVariousFile Then
                                Exit For
                            End If

                        Next

                        If boolIsVariousFile Then
                            ' Patientendaten-Datei schon vorhanden, Datensatz noch hinzufügen
                            If iExamIndex = 0 Then
                                ' When the file named in tblPatient is missing, nothing is merged
                                ' and the name is not listed. As a result, that patient's
                                ' examination rows are left unchanged in the second phase.
                                If File.Exists(GLB_sPatientFolder & "\" & sNewFileName) Then
                                    TempPat.MergePatFile(sPath & "\" & aPatientList(iCount).FileName, GLB_sPatientFolder & "\" & sNewFileName, sExportPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, False, False, boolRemoveSourceFiles, "", False, False, TempPat.MergePatAuditLogMode.Import)
                                    iFullPatientFiles += 1
                                    iFullPatientList(iFullPatientFiles) = sNewFileName
                                End If
                            Else
                                ' Collects the grid "Index" values of the selected exams. For
                                ' example, selected rows with Index 4 and 7 give aExam = {4, 7},
                                ' which is passed to MergePatFile to limit the merge.
                                Dim aExam() As Integer = Nothing
                                Dim iExamCounter As Integer = 0
                                For iExam = 1 To iExamIndex
                                    ReDim Preserve aExam(0 To iExamCounter)
                                    aExam(iExamCounter) = CInt(aSelectedExams(iExam - 1).Cells("Index").Value)
                                    iExamCounter += 1
                                Next
                                ' Unlike the whole-file branch, this merge is attempted without
                                ' first checking that the target file exists.
                                TempPat.MergePatFile(sPath & "\" & aPatientList(iCount).FileName, GLB_sPatientFolder & "\" & sNewFileName, sExportPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, aExam, True, False, False, boolRemoveSourceFiles, "", False, False, TempPat.MergePatAuditLogMode.Import)
                                iFullPatientFiles += 1
                                iFullPatientList(iFullPatientFiles) = sNewFileName
                            End If

                            ' Only the first comment slot configured as "ImportDate" is stamped
                            ' with today's date in yyyy-MM-dd. The row is saved at once, and then
                            ' the patient file is rewritten so its header carries the same
                            ' comments.
                            For iComment = 1 To 5
                                If Main.GLB_Settings.sPatientComment(iComment) = "ImportDate" Then
                                    datRow("Comment" & iComment) = System.DateTime.Now.ToString("yyyy-MM-dd")
                                    datAdapter.Update(datSet, "tblPatient")
                                    Dim sTempFileTempName As String = Path.GetTempFileName
                                    ' The GetTempFilename() function actually creates an empty file that we can reuse
                                    If File.Exists(sTempFileTempName) Then File.Delete(sTempFileTempName)
                                    Dim datTime As Date = CDate(datRow("DateOfBirth"))
                                    Dim iCodePage As Integer = aPatientList(iCount).iCodePage
                                    Dim iFlags As Integer = aPatientList(iCount).iFlags
                                    ' The file path here is built from sMainDataPath, not from
                                    ' GLB_sPatientFolder as in the merges above.
                                    Dim sPatientFile As String = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & datRow("FileName").ToString
                                    if File.Exists(sPatientFile) Then
                                        ' A fresh header-only file is generated with the current
                                        ' row values. The existing file's data is then merged into
                                        ' it. The original is replaced only after the merge has
                                        ' finished, so a failed merge leaves the original in
                                        ' place.
                                        TempPat.GeneratePatientFile(sTempFileTempName, bFilterSex, sName, sFirstName, sExternalID, datRow("Comment1").ToString, datRow("Comment2").ToString, datRow("Comment3").ToString, datRow("Comment4").ToString, datRow("Comment5").ToString, datDateComp, iFlags, iCodePage)
                                        TempPat.MergePatFile(sPatientFile, sTempFileTempName, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                                        File.Delete(sPatientFile)
                                        File.Copy(sTempFileTempName, sPatientFile, True)
                                    End If

                                    File.Delete(sTempFileTempName)
                                    Exit For
                                End If
                            Next

                        Else    ' kein Eintrag in Patientendaten-Datei, einfügen
                            ' No matching row was found, so every value for the new row and file
                            ' comes from the parsed source patient.
                            bFilterSex = aPatientList(iCount).bSex

                            Dim iCodePage As Integer = aPatientList(iCount).iCodePage
                            Dim iFlags As Integer = aPatientList(iCount).iFlags

                            sName = aPatientList(iCount).LastName
                            sFirstName = aPatientList(iCount).FirstName
                            sExternalID = aPatientList(iCount).Id

                            sComment1 = aPatientList(iCount).sComment1
                            sComment2 = aPatientList(iCount).sComment2
                            sComment3 = aPatientList(iCount).sComment3
                            sComment4 = aPatientList(iCount).sComment4
                            sComment5 = aPatientList(iCount).sComment5

                            datCompDateOfBirth = aPatientList(iCount).DateOfBirth

                            Dim bFileExists As Boolean
                            ' The returned flag decides below whether a new patient file has to be
                            ' generated. sNewFileName, as it stands after this call, becomes both
                            ' the row's FileName and the merge target.
                            bFileExists = TempPat.GetHashFileName(sNewFileName, GLB_sPatientFolder & "\", sName, sFirstName, datCompDateOfBirth, sExternalID)

                            datRow = datTablePatient.NewRow
                            If Len(sName) = 0 Or Len(sFirstName) = 0 Then
                                ' Error in file
                                MessageBox.Show(aPatientList(iCount).FileName)
                            End If
                            datRow("Sex") = bFilterSex
                            ' Empty strings are not written, so those columns keep the new row's
                            ' default value instead of an empty text.
                            If Len(sName) <> 0 Then
                                datRow("LastName") = CStr(sName)
                            End If
                            If Len(sFirstName) <> 0 Then
                                datRow("FirstName") = CStr(sFirstName)
                            End If
                            datRow("DateOfBirth") = datCompDateOfBirth
                            If Len(sExternalID) <> 0 Then
                                datRow("ExternalID") = CStr(sExternalID)
                            End If

                            ' The import date replaces the imported comment in the first slot
                            ' configured as "ImportDate"; the other slots keep the source values.
                            For iComment = 1 To 5
                                If Main.GLB_Settings.sPatientComment(iComment) = "ImportDate" Then
                                    If iComment = 1 Then sComment1 = System.DateTime.Now.ToString("yyyy-MM-dd")
                                    If iComment = 2 Then sComment2 = System.DateTime.Now.ToString("yyyy-MM-dd")
                                    If iComment = 3 Then sComment3 = System.DateTime.Now.ToString("yyyy-MM-dd")
                                    If iComment = 4 Then sComment4 = System.DateTime.Now.ToString("yyyy-MM-dd")
                                    If iComment = 5 Then sComment5 = System.DateTime.Now.ToString("yyyy-MM-dd")
                                    Exit For
                                End If
                            Next

                            If Len(sComment1) <> 0 Then datRow("Comment1") = sComment1
                            If Len(sComment2) <> 0 Then datRow("Comment2") = sComment2
                            If Len(sComment3) <> 0 Then datRow("Comment3") = sComment3
                            If Len(sComment4) <> 0 Then datRow("Comment4") = sComment4
                            If Len(sComment5) <> 0 Then datRow("Comment5") = sComment5

                            datRow("FileName") = CStr(sNewFileName)
                            ' The row is only added to the DataTable here. It reaches the database
                            ' through the Update after the loop.
                            datTablePatient.Rows.Add(datRow)

                            ' A header-only patient file is created when none exists, so that the
                            ' merge below has a target to write into.
                            If bFileExists = False Then
                                ' File has not a valid hash value as filename ?
                                TempPat.GeneratePatientFile(GLB_sPatientFolder & "\" & sNewFileName, bFilterSex, sName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, datCompDateOfBirth, iFlags, iCodePage)
                            End If

                            If iExamIndex = 0 Then
                                If File.Exists(GLB_sPatientFolder & "\" & sNewFileName) Then
                                    TempPat.MergePatFile(sPath & "\" & aPatientList(iCount).FileName, GLB_sPatientFolder & "\" & sNewFileName, sExportPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, False, False, boolRemoveSourceFiles, "", False, False, TempPat.MergePatAuditLogMode.Import)
                                    iFullPatientFiles += 1
                                    iFullPatientList(iFullPatientFiles) = sNewFileName
                                End If
                            Else
                                Dim aExam() As Integer = Nothing
                                Dim iExamCounter As Integer = 0
                                For iExam = 1 To iExamIndex
                                    ReDim Preserve aExam(0 To iExamCounter)
                                    aExam(iExamCounter) = CInt(aSelectedExams(iExam - 1).Cells("Index").Value)
                                    iExamCounter += 1
                                Next
                                TempPat.MergePatFile(sPath & "\" & aPatientList(iCount).FileName, GLB_sPatientFolder & "\" & sNewFileName, sExportPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, aExam, True, False, False, boolRemoveSourceFiles, "", False, False, TempPat.MergePatAuditLogMode.Import)
                                iFullPatientFiles += 1
                                iFullPatientList(iFullPatientFiles) = sNewFileName
                            End If
                        End If
                    End If

                    sLastImportedFile = sNewFileName
                Catch ex As Exception
                    PatientDataManagement.ExceptionMessage(ex, "Error in File: " & aPatientList(iCount).FileName, False)
                    MessageBox.Show("Error in File: " & aPatientList(iCount).FileName)
                End Try

                ToolStripProgressBar_Import.Value = i
                ToolStripStatusLabel_Counter.Text = Str(i) & "/" & Str(aSelectedPatients.Count)
                Application.DoEvents()
            Next

            ToolStripStatusLabel_Counter.Text = ""

        End If

        ' A single Update commits all rows added in the loop. It also runs when no import phase
        ' was done.
        datAdapter.Update(datSet, "tblPatient")

        If boolOnlyInsert = True Then
            ToolStripStatusLabel_Import.Text = Language.T(3913, "Import examination data to database")
            Application.DoEvents()
            ' The table is refilled so that newly added rows are read back with their database
            ' InternalID, which the examination rows below need.
            datSet.Clear()
            datAdapter.Fill(datSet, "tblPatient")
            datTablePatient = datSet.Tables("tblPatient")
            ToolStripProgressBar_Import.Maximum = datTablePatient.Rows.Count
            ToolStripProgressBar_Import.Value = 0

            sFileName = ""

            sConnectionString = Main.GLB_Settings.getConnectionString(Main.GLB_Settings.iUsedDatabaseIndex)
            ' OleDbCommand.ExecuteNonQuery needs an open connection, unlike Fill. Because of that,
            ' this second connection is opened explicitly and then closed in Finally.
            conDatabaseSource = New OleDbConnection(sConnectionString)
            conDatabaseSource.Open()
            Try

            i = 0
            Dim bExamShortenError As Boolean = False
            Dim sShortenErrorFile As String = ""

            ' Only rows whose FileName is in iFullPatientList are processed. The examination rows
            ' of all other patients stay as they are.
            For Each datRow In datTablePatient.Rows
                sFileName = CStr(datRow("FileName"))

                ' Vergleichen der Patienteninformation mit der einer bereits existierenden Patientendatei im Import-Ordner
                ' Die ExamDaten der Datei kommen dann dazu.
                boolIsVariousFile = False
                For iFile = 1 To iFullPatientFiles
                    If iFullPatientList(iFile) = sFileName Then
                        boolIsVariousFile = True
                        iPos = CInt(datRow("InternalID"))

                        ' Löschen der alten Daten
                        Dim cmd As OleDbCommand
                        ' All of the patient's examination rows are deleted first and then rebuilt
                        ' from the merged file, so the table mirrors the file's current contents.
                        cmd = New OleDbCommand("DELETE FROM tblExamination WHERE InternalID=" & Format(iPos, ""), conDatabaseSource)
                        cmd.ExecuteNonQuery()

                        eExamInfo = TempPat.GetExaminationInfo(GLB_sPatientFolder & "\" & sFileName, boolExamInfoRead)
                        If boolExamInfoRead Then
                            ' Examinations are numbered from 1, and deleted ones are skipped.
                            ' ExamIndex stores the position in the file, so gaps remain: with exam
                            ' 2 deleted, the kept exams 1 and 3 get ExamIndex 1 and 3.
                            For i2 = 1 To eExamInfo.iExamCount
                                If eExamInfo.ExamInfo(i2).boolIsDeleted = False Then
                                    sCommandString = "INSERT INTO tblExamination (InternalID, Eye, DeviceNumber, DateOfExam, ExamTyp, Comment, Result, BitmapFile, ExamIndex) VALUES ("
                                    sCommandString += Format(iPos, "") & ", "
                                    sCommandString += Format(eExamInfo.ExamInfo(i2).bEye, "") & ", "
                                    sCommandString += Format(eExamInfo.ExamInfo(i2).bDevice, "") & ", "
                                    sCommandString += Date2SQL(eExamInfo.ExamInfo(i2).dExamDate, boolIsMDBVariant) & ", "
                                    sCommandString += "?, "
                                    sCommandString += "?, "
                                    sCommandString += "?, "
                                    ' Names longer than 12 characters keep only their last 12
                                    ' characters; a 15-character name loses its first 3. The file
                                    ' is remembered for the message after the loop.
                                    If eExamInfo.ExamInfo(i2).sBMPFile.Length > 12 Then
                                        bExamShortenError = True
                                        sShortenErrorFile = sFileName
                                        eExamInfo.ExamInfo(i2).sBMPFile = Strings.Right(eExamInfo.ExamInfo(i2).sBMPFile, 12) ' HACK to pass the 12 character limit
                                    End If
                                    sCommandString += "?, "
                                    sCommandString += Format(i2, "")
                                    sCommandString += ")"

                                    cmd = New OleDbCommand(sCommandString, conDatabaseSource)
                                    ' OleDb binds "?" placeholders by position, so these
                                    ' parameters must be added in the order ExamTyp, Comment,
                                    ' Result, BitmapFile. The names are not used for binding.
                                    ' Comment and Result are cut to 100 characters.
                                    cmd.Parameters.AddWithValue("@ExamTyp", If(eExamInfo.ExamInfo(i2).sExamTyp, ""))
                                    cmd.Parameters.AddWithValue("@Comment", Trim(ztrim(Strings.Left(eExamInfo.ExamInfo(i2).sInfoText, 100))))
                                    cmd.Parameters.AddWithValue("@Result", Mid(If(eExamInfo.ExamInfo(i2).sResult, ""), 1, 100))
                                    cmd.Parameters.AddWithValue("@BitmapFile", eExamInfo.ExamInfo(i2).sBMPFile)
                                    cmd.ExecuteNonQuery()

                                End If
                            Next
                        End If
                    End If
                    If boolIsVariousFile Then
                        Exit For
                    End If
                Next
                ' Progress counts every table row, matched or not, to fit the Maximum set from
                ' Rows.Count.
                i += 1
                ToolStripProgressBar_Import.Value = i
                Application.DoEvents()
            Next

            ' The message appears once after the loop. It names the last file found with a long
            ' bitmap file name.
            If bExamShortenError Then
                bExamShortenError = False
                MessageBox.Show("File " & sShortenErrorFile & " is possibly defect. (Large bitmap-filename)")
            End If
            Catch
                ' The wait cursor is reset before the exception is passed on, because
                ' OK_Button_Click only resets it after a normal return.
                Cursor = Cursors.Arrow
                Throw
            Finally
                conDatabaseSource.Close()
            End Try

        End If
        conDatabase.Close()

    End Sub


    ''' <summary>
    ''' DoImport sets the wait cursor and does not reset it on success, so the cursor is restored
    ''' here before the dialog closes with OK.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        DoImport()
        Cursor = Cursors.Arrow
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the patient files in sTempPath and rewrites each one, with comment 4 set to a running
    ''' 8-digit counter and comment 5 set to sCommentToSet. iComment4 is ByRef, so the caller gets
    ''' the next free number. For example, starting at 41 with three patients gives "00000041" to
    ''' "00000043", and the caller sees 44.
    ''' </summary>
    Public Sub InsertComment(ByVal sTempPath As String, ByVal sCommentToSet As String, ByRef iComment4 As Integer)
        Dim aPatientList(1) As TempPat.Proband
        Dim bSex As Byte
        Dim datBirth As Date
        Dim iCodePage, iNewRow, iImportLogCounter As Integer
        Dim iFlags As Integer

        ImportPatientPath(sTempPath, aPatientList, iImportLogCounter)

        ' ImportPatientPath fills the list from index 1, so slot 0 is not processed.
        For iNewRow = 1 To aPatientList.GetUpperBound(0)

            Dim sNewFileName As String = Path.GetTempFileName
            ' The GetTempFilename() function actually creates an empty file that we can reuse
            If File.Exists(sNewFileName) Then File.Delete(sNewFileName)

            bSex = aPatientList(iNewRow).bSex

            Dim sName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5 As String
            sName = aPatientList(iNewRow).LastName
            sFirstName = aPatientList(iNewRow).FirstName

            sExternalID = aPatientList(iNewRow).Id

            datBirth = aPatientList(iNewRow).DateOfBirth
            iFlags = aPatientList(iNewRow).iFlags

            iCodePage = aPatientList(iNewRow).iCodePage

            sComment1 = aPatientList(iNewRow).sComment1
            sComment2 = aPatientList(iNewRow).sComment2
            sComment3 = aPatientList(iNewRow).sComment3
            sComment4 = Format(iComment4, "00000000")
            iComment4 += 1

            sComment5 = sCommentToSet

            TempPat.GeneratePatientFile(sNewFileName, bSex, sName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, datBirth, iFlags, iCodePage)
            ' The original file's data is merged into the new header file, which then replaces the
            ' original under the same name.
            TempPat.MergePatFile(sTempPath & "\" & aPatientList(iNewRow).FileName, sNewFileName, "", "", Nothing, False, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)

            File.Delete(sTempPath & "\" & aPatientList(iNewRow).FileName)
            ' The original is deleted first because File.Copy is called without overwrite and
            ' would fail if the target still existed.
            File.Copy(sNewFileName, sTempPath & "\" & aPatientList(iNewRow).FileName)
            File.Delete(sNewFileName)

        Next

    End Sub

    ''' <summary>
    ''' Checks if the space left is enough for an action defined by the parameter 
    ''' </summary>
    ''' <param name="i64TempSpaceAvailable">Available space in bytes</param>
    ''' <param name="i64SpaceNeeded">Estimated required space</param>
    ''' <returns>true if the space is out</returns>
    ''' <remarks>Bug #3697</remarks>
    Private Function OutOfSpace(ByVal i64TempSpaceAvailable As Int64,
                                ByVal i64SpaceNeeded As Int64) As Boolean
        ' -1 means the available space is unknown; the check is then skipped and the function
        ' returns False. Otherwise three times the estimate must be free. For example, if 100 MB
        ' are needed, anything below 300 MB shows the message and returns True.
        Dim bResult As Boolean = False
        If i64TempSpaceAvailable <> -1 _
            AndAlso i64TempSpaceAvailable < i64SpaceNeeded * 3 Then
            MessageBox.Show(Language.T(2310, "Not enough memory on volume to save the data."), Language.T(2309, "Out of memory"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            bResult = True
        End If
        Return bResult
    End Function

End Class
