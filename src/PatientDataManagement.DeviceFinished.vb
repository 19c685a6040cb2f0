' Handles what happens after an external examination device finishes, and how leftover examination
' data gets merged into a patient database. When the device process exits, its handler calls
' DeviceHasFinished. That routine checks the returned temp file against the patient file chosen
' before the start, merges the examinations with retries, and can delete superseded examinations
' and write a backup copy. saveOldExamdata puts orphaned examination data into a chosen database,
' adding a patient row when none matches. RemovePatient deletes bitmaps, data files and database
' rows. All of them share the globals for the temp file, the start patient file name and the used
' database index.
Imports System.IO
Imports System.IO.Ports
Imports System.Data.OleDb
Imports System.Object
Imports System.Threading
Imports System.Drawing.Printing
Imports System.Windows.Forms.DataGridView
Imports System.Threading.Thread
Imports System.Security.Permissions
Imports System.Security.AccessControl

Imports Xceed.Zip
Imports Xceed.FileSystem

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

#Region "old_exam_data"
    ' ***********************************************************************************
    ' Subroutine saveOldExamdata
    ' ***********************************************************************************
    Private Function saveOldExamdata(ByVal sFileName As String) As Boolean

        ' ###################################################################################
        ' Old exam data found. Save this data..
        ' ###################################################################################

        Dim sTempFilename As String
        Dim bGetPatientInfoOK As Boolean
        Dim bSexFromDisk As Byte
        Dim bFoundExists As Boolean
        Dim boolOK As Boolean, tmpName As String, tmpFirstName As String, tmpID As String, tmpDOB As DateTime
        Dim sComment1 As String, sComment2 As String, sComment3 As String, sComment4 As String, sComment5 As String
        Dim bIsOK As Boolean, iCodePage As Integer, iPos As Integer
        Dim sDatabasePath As String, iDatabaseIndex As Integer, sSourcePath As String
        Dim ConnectionString As String, con As OleDbConnection, myData As OleDbDataAdapter, VarBuilder As OleDbCommandBuilder
        Dim sqlstring As String, ds As DataSet, dt As DataTable, dr As OleDbDataReader
        Dim row As DataRow, value As Object
        Dim sMyFirstName As String, sMyLastName As String, sMyDob As DateTime, sMyID As String, bFoundIn As Boolean, sMyFilename As String
        Dim form As Object

        tmpName = ""
        tmpFirstName = ""
        tmpID = ""
        sComment1 = ""
        sComment2 = ""
        sComment3 = ""
        sComment4 = ""
        sComment5 = ""

        ds = New DataSet
        bIsOK = True

        ' The file is renamed to a free temp_pat_<COUNT>.dat name in its own folder. The original
        ' name is then free, and all later reads and the merge use this copy.
        sSourcePath = Path.GetDirectoryName(sFileName)
        sTempFilename = sSourcePath & "\" & GetFilenameThatDoesNotExist(sSourcePath, "temp_pat_<COUNT>.dat")
        Try
            File.Move(sFilename, sTempFilename)
        Catch ex As Exception
            ExceptionMessage(ex, "Existing examination data found! Moving failed: " & sFileName & " -> " & sTempFilename, True)
            bIsOK = False
        End Try

        ' Everything below runs only after the move succeeded, so it always reads from
        ' sTempFilename.
        If (bIsOK) Then

            ' get patient info
            GetPatientInfoFromFile(sTempFilename, bSexFromDisk, tmpName, tmpFirstName, tmpDOB, tmpID, sComment1, sComment2, sComment3, sComment4, sComment5, bGetPatientInfoOK, iCodePage, iPos)

            ' use the first active database
            iDatabaseIndex = GLB_Settings.iUsedDatabaseIndex

            ' the main databasename is allways the first active in the settings!
            If countActiveDatabases() > 1 Then
                ' form is declared as Object, so setPatient, addEntry, selectedDatabaseName and
                ' the rest are bound late at run time.
                form = New Dialog_SelectDatabase
                form.Text = Language.T(3510, "Orphaned data found")
                form.setPatient(tmpName & vbCrLf & tmpFirstName & vbCrLf & tmpDOB)
                form.setInfo(Language.T(3511, "Please select database to store this data"))

                Dim oDB As DB
                ' Only enabled databases are offered. The chosen name is later matched back to an
                ' index in GLB_Settings.OcuDB.
                For Each oDB In GLB_Settings.OcuDB
                    If oDB.boolEnabled = True Then
                        form.addEntry(oDB.sDatabaseName)
                    End If
                Next

                Dim result As DialogResult = form.ShowDialog
                ' Cancel ends the function before any database work, so no connection is opened.
                If result = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If

                If result = Windows.Forms.DialogResult.OK Then
                    If form.selectedDatabaseName = "" Then
                        Return False
                    End If

                    ' change the databasename to selected database
                    For iDatabaseIndex = 0 To GLB_Settings.MAX_DB_COUNT
                        If GLB_Settings.OcuDB(iDatabaseIndex).sDatabaseName = form.selectedDatabaseName Then
                            Exit For
                        End If
                    Next
                End If

            End If

            ' get the connection string for OleDb connection
            ConnectionString = GLB_Settings.getConnectionString(iDatabaseIndex)
            ' The connection is not opened explicitly. Fill opens and closes it by itself when it
            ' finds it closed.
            con = New OleDbConnection(ConnectionString)
            ' fill all data from Patient-Table
            myData = New OleDbDataAdapter("SELECT * FROM tblPatient", con)
            ' The command builder produces the INSERT command that myData.Update needs further
            ' down. Without it, adding a row could not be saved.
            VarBuilder = New OleDbCommandBuilder(myData)
            ' fill all information into dataset
            myData.Fill(ds, "tblPatient")
            ' fill dataset into datatable where you can use it now
            dt = ds.Tables("tblPatient")

            ' search for existing row in database
            bFoundIn = False
            sMyFilename = ""
            ' A row counts as the same patient only when last name, first name, external ID and
            ' date of birth all match. Sex and comments are not compared. The first match supplies
            ' the data file name.
            For Each row In dt.Rows
                ' abfrage auf gleiche Daten
                value = row.Item("LastName")
                sMyLastName = value.ToString
                value = row.Item("FirstName")
                sMyFirstName = value.ToString
                sMyDob = CDate(row.Item("DateOfBirth"))
                value = row.Item("ExternalID")
                sMyID = value.ToString
                If sMyLastName = tmpName And sMyFirstName = tmpFirstName And sMyID = tmpID And sMyDob = tmpDOB Then
                    bFoundIn = True
                    value = row.Item("FileName")
                    sMyFilename = value.ToString
                End If
                If bFoundIn Then Exit For
            Next

            ' When no row matches, a data file is looked up or created and a new database row is
            ' added for it. Either way, sMyFilename names the file that receives the merge.
            If (Not bFoundIn) Then
                ' generate patient.dat file
                bFoundExists = GetHashFileName(sMyFilename, GLB_Settings.OcuDB(iDatabaseIndex).sMainDataPath & "\", tmpName, tmpFirstName, tmpDOB, tmpID)
                ' A new patient file is written only when no existing file was identified.
                ' Otherwise the merge goes into the file that was found.
                If Not bFoundExists Then
                    ' no identified file found. Create a new one
                    GeneratePatientFile(GLB_Settings.OcuDB(iDatabaseIndex).sMainDataPath & "\" & sMyFilename, bSexFromDisk, tmpName, tmpFirstName, tmpID, sComment1, sComment2, sComment3, sComment4, sComment5, tmpDOB, iCodePage, iPos)
                End If
                row = dt.NewRow()

                ' store patient data to database table
                row.Item("Sex") = bSexFromDisk
                ' Empty text fields are not assigned, so those columns keep their default in the
                ' new row instead of receiving an empty string.
                If Len(tmpName) <> 0 Then row.Item("LastName") = tmpName
                If Len(tmpFirstName) <> 0 Then row.Item("FirstName") = tmpFirstName
                row.Item("DateOfBirth") = tmpDOB
                If Len(tmpID) <> 0 Then row.Item("ExternalID") = tmpID
                If Len(sComment1) <> 0 Then row.Item("Comment1") = sComment1
                If Len(sComment2) <> 0 Then row.Item("Comment2") = sComment2
                If Len(sComment3) <> 0 Then row.Item("Comment3") = sComment3
                If Len(sComment4) <> 0 Then row.Item("Comment4") = sComment4
                If Len(sComment5) <> 0 Then row.Item("Comment5") = sComment5
                row.Item("FileName") = sMyFilename
                dt.Rows.Add(row)
                ' Update sends the added row through the generated INSERT command.
                myData.Update(ds, "tblPatient")
            End If

            ' merge data to detected database
            MergePatFile(sTempFilename,
                             GLB_Settings.OcuDB(iDatabaseIndex).sMainDataPath & "\" & sMyFilename,
                             GLB_Settings.OcuDB(iDatabaseIndex).sMainBitmapPath,
                             GLB_Settings.OcuDB(iDatabaseIndex).sMainBitmapPath, Nothing, True, True, True, False, "", False, False, MergePatAuditLogMode.NoLog)

            ' Only the connection is closed here. The adapter and dataset are left to go out of
            ' scope.
            con.Close()

            ' delete temp_pat.dat file
            Try
                ' The temp copy is deleted only after the merge. A failed delete is reported but
                ' does not change the True result.
                File.Delete(sTempFilename)
            Catch ex As Exception
                ExceptionMessage(ex, "Deleting failed: " & sTempFilename, True)
            End Try

            ' The current cell is cleared and pending messages are processed before the grid is
            ' rebound with an empty search.
            DataGridView_Patients.CurrentCell = Nothing
            Application.DoEvents()

            ' set binding again with empty search. So all patients appear.
            ResetDataBinding("")

            ' Only the initials of the patient go into the log.
            LogInfoMessage("Unsaved examination data found! Patient: >" & Mid(tmpName, 1, 1) & "." & Mid(tmpFirstName, 1, 1) & ".< Examination data has been merged to database.")

        End If

        Return bIsOK
    End Function
#End Region

    ' ***********************************************************************************
    ' Subroutine Process_StartDevice_Exited
    ' ***********************************************************************************
    Private Sub Process_StartDevice_Exited(sender As Object, e As EventArgs) Handles Process_StartDevice.Exited

        ' Runs when the device process exits. It releases the process, evaluates the returned
        ' data, then re-enables the form and the polling.
        Cursor = Cursors.WaitCursor
        ' Close frees the resources of the finished process. The Exited handler does not need them
        ' any more.
        Process_StartDevice.Close()

        Application.DoEvents()

        ' Hides the centred exam-active button that ShowExamActive displayed while the device was
        ' running.
        Button_ExamActive.Visible = False

        ' All the returned data is processed before the form is enabled again, so the user cannot
        ' act on the patient list during the merge.
        DeviceHasFinished()

        ' Re-enabling the form also turns smartcard evaluation back on and brings the window back
        ' in front of the device program.
        If Not Enabled Then

            Enabled = True
            GLB_boolEvaluateSmartcard = True

            Application.DoEvents()

            BringWindowToTop(Handle)

            Cursor = Cursors.Arrow
        End If
        ' The cursor is reset again outside the branch, because the branch only runs when the form
        ' was disabled.
        Cursor = Cursors.Arrow

        ' Only after processing does the device-active flag clear and the fast examination view
        ' timer restart.
        GLB_boolDeviceActive = False
        Timer_UpdateExaminationViewFast.Enabled = True
    End Sub

    ' create a structure to store the default patient values
    Private Sub ShowCancelButton(iDevice As Integer, sMode As String)
        ' Centres a 423 x 269 panel on the form. For example, a form 1023 wide gives Left = (1023
        ' - 423) * 0.5 = 300. The label and the QUIT button are laid out inside the panel.
        Dim LF As String = vbCrLf

        ' display a panel with a label and a button on the screen
        Panel_StartDevice.Parent = Me
        Panel_StartDevice.Width = 423
        Panel_StartDevice.Height = 269
        Panel_StartDevice.Left = (Me.Width - Panel_StartDevice.Width) * 0.5
        Panel_StartDevice.Top = (Me.Height - Panel_StartDevice.Height) * 0.5

        Panel_StartDevice.Text = ""
        Panel_StartDevice.Visible = True
        Panel_StartDevice.BringToFront()

        ' show the info label
        Label_StartDeviceInfo.Text = """" & Devices.OEM_VENDORNAME + " - " & GLB_Settings.Devices.aDevices(iDevice).sName & """" & LF & LF & Language.T(3411, "is currently executed.")
        Label_StartDeviceInfo.Left = (Panel_StartDevice.Width - Label_StartDeviceInfo.Width) * 0.5
        ' 45 pixels are kept free below the label's centre line for the button area.
        Label_StartDeviceInfo.Top = (Panel_StartDevice.Height - Label_StartDeviceInfo.Height - 45) * 0.5

        ' show an active cancel button
        Button_CancelCallAll.Width = 200
        Button_CancelCallAll.Height = 25
        Button_CancelCallAll.Left = (Panel_StartDevice.Width - Button_CancelCallAll.Width) * 0.5
        ' The button sits 20 pixels above the panel's bottom edge: 269 - 25 - 20 = 224.
        Button_CancelCallAll.Top = Panel_StartDevice.Height - Button_CancelCallAll.Height - 20
        Button_CancelCallAll.Text = "QUIT: " + sMode
    End Sub
    Private Sub ShowExamActive(iDevice As Integer, iMode As Integer)
        Dim LF As String = vbCrLf

        ' Only mode 0 shows anything. For any other mode this method changes nothing on screen.
        If iMode = 0 Then
            Button_ExamActive.Parent = Me
            Button_ExamActive.Width = 423
            Button_ExamActive.Height = 269
            Button_ExamActive.Left = (Me.Width - Button_ExamActive.Width) * 0.5
            Button_ExamActive.Top = (Me.Height - Button_ExamActive.Height) * 0.5

            Button_ExamActive.Text = """" & Devices.OEM_VENDORNAME + " - " & GLB_Settings.Devices.aDevices(iDevice).sName & """" & LF & LF & Language.T(3411, "is currently executed.")
            Button_ExamActive.Visible = True
            Button_ExamActive.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Decides whether an UPDATEALL run returned a consistent set. Each examination in sPatFile
    ''' whose device matches the CallAll device has its index collected into iIndizes. The matching
    ''' examinations in sTempPatDat are then counted. The result is True only when the temp file has
    ''' exactly twice as many, for example 2 in the patient file and 4 in temp_pat.dat.
    ''' </summary>
    Private Function UpdateAllOK(sPatFile As String, sTempPatDat As String, ByRef iIndizes() As Integer, ByRef iCount As Integer) As Boolean
        Dim bReadOK As Boolean, oExam As TempPat.Examination
        Dim bRetval As Boolean = False
        Dim iFoundInList As Integer
        Dim i As Integer

        iCount = 0
        iFoundInList = 0

        oExam = TempPat.GetExaminationInfo(sPatFile, bReadOK)
        If bReadOK Then
            ' Examination entries are numbered from 1 to iExamCount.
            For i = 1 To oExam.iExamCount
                If TempPat.DeviceNumberValid(oExam.ExamInfo(i).bDevice, GLB_Devices.aDevices(CallAll.iDevice).iNumber, False, True) Then
                    ' The array grows by one element per match, so it ends with exactly iCount
                    ' elements. When there are no matches it keeps the size the caller gave it.
                    ReDim Preserve iIndizes(iCount)
                    iIndizes(iCount) = oExam.ExamInfo(i).iIndex
                    iCount += 1
                End If
            Next
        End If

        oExam = TempPat.GetExaminationInfo(sTempPatDat, bReadOK)
        If bReadOK Then
            For i = 1 To oExam.iExamCount
                If TempPat.DeviceNumberValid(oExam.ExamInfo(i).bDevice, GLB_Devices.aDevices(CallAll.iDevice).iNumber, False, True) Then
                    iFoundInList += 1
                End If
            Next
        End If

        ' With no matches on either side, 0 = 0 * 2 and the result is True. In that case iCount
        ' stays 0 and the caller deletes nothing.
        If (iFoundInList = iCount * 2) Then
            bRetval = True
        End If

        Return (bRetval)
    End Function

    ''' <summary>
    ''' Deletes the bitmaps of the examinations, the data file sPatFile and, when requested, the
    ''' database rows whose FileName equals the name part of sPatFile.
    ''' </summary>
    Private Sub RemovePatient(ByVal sPatFile As String, ByVal removeFromDatabase As Boolean)
        Dim oExam As TempPat.Examination, bReadOK As Boolean, sBMPFile As String, iExamCount As Integer, i As Integer
        Dim bDeviceFinishedOK As Boolean
        Dim bOK As Boolean
        Dim ConnectionString As String, ds As DataSet, myData As OleDbDataAdapter, VarBuilder As OleDbCommandBuilder
        Dim row As DataRow, value As Object, dt As DataTable, sqlstring As String
        Dim x As Exception
        Dim iPosBackslash As Integer, sMySearchstring As String

        ' The list of bitmaps always comes from the global temp file, whatever sPatFile is passed
        ' in.
        oExam = TempPat.GetExaminationInfo(GLB_sStartDeviceTempPatFile, bReadOK)

        ' delete all examination data and the bitmap files of the examination
        If (bReadOK) Then
            For i = 1 To oExam.iExamCount
                sBMPFile = Trim(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath & "\" & oExam.ExamInfo(i).sBMPFile)
                If (System.IO.File.Exists(sBMPFile)) Then
                    ' Read-only bitmaps are set to Normal first, because File.Delete throws on a
                    ' read-only file.
                    If (File.GetAttributes(sBMPFile) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        File.SetAttributes(sBMPFile, FileAttributes.Normal)
                    End If
                    File.Delete(sBMPFile)
                End If
            Next
        End If

        bDeviceFinishedOK = False
        ' removing patient.dat is important step
        Try
            ' The database row is removed only when this delete succeeded. The exception is kept
            ' in x and reported.
            File.Delete(sPatFile)
            bDeviceFinishedOK = True
        Catch ex As Exception
            x = ex
            ExceptionMessage(ex, "Deleting failed: " & sPatFile, True)
            bDeviceFinishedOK = False
        End Try

        ' remove patient from main database
        If (removeFromDatabase And bDeviceFinishedOK) Then

            ' OleDb parameters are positional, so the single value added below fills the ?. The
            ' parameter's name is not used for matching.
            sMySearchstring = "SELECT * FROM tblPatient WHERE FileName = ?"
            ConnectionString = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
            ds = New DataSet
            myData = New OleDbDataAdapter(sMySearchstring, ConnectionString)
            ' Only the file name without its folder is compared, because that is what tblPatient
            ' stores.
            myData.SelectCommand.Parameters.AddWithValue("FileName", System.IO.Path.GetFileName(sPatFile))
            VarBuilder = New OleDbCommandBuilder(myData)
            myData.Fill(ds, "DT_Patients")
            dt = ds.Tables("DT_Patients")

            ' Marking each row as deleted lets Update send the builder's DELETE commands. Every
            ' row with that file name is removed.
            For Each row In dt.Rows
                row.Delete()
            Next
            myData.Update(ds, "DT_Patients")

            ' The list is refreshed with the current filter so the removed patient no longer
            ' appears.
            RefreshPatientList(GLB_Settings.iPatientFilterIndex, -1)
        End If

    End Sub

    ''' <summary>
    ''' Reads temp_pat.dat and checks that it belongs to the patient selected before the start. It
    ''' then merges it into that patient's data file. The temp file is deleted only when every step
    ''' ends with boolDeviceFinishedOK True.
    ''' </summary>
    Private Sub DeviceHasFinished()
        '   Called (not only) from Process_StartDevice_Exited
        '   GLB Variables
        '       GLB_sStartDeviceTempPatFile = "temp_pat.dat"
        '       GLB_sStartDevicePatientFileName = "20171117114641468_bisherige_ID_3001.dat"

        Dim boolDeviceFinishedOK As Boolean
        Dim bIsOK As Boolean
        Dim iPatForm As Integer
        Dim sOriginalPatientFile As String

        Dim bCreateNewFile As Boolean

        Dim bSex As Byte
        Dim sLastName As String, sFirstName As String, dDOB As DateTime
        Dim iZipSize As Integer, iIsCompressed As Integer, bIsEncrypted As Byte, bIsShift As Byte, iCodePage As Integer
        Dim Patient As Patient, oPatient As Patient
        Dim strErr1 As String
        Dim oExam As TempPat.Examination, bReadOK As Boolean, sBMPFile As String, iExamCount As Integer, i As Integer
        Dim x As Exception

        ' Full path of the start patient's data file in the main data folder of the used database.
        Dim sSourcePatFile As String = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & GLB_sStartDevicePatientFileName

        ' This array is resized by UpdateAllOK. The indices it returns name the superseded
        ' examinations deleted after a successful merge.
        Dim aiIndizes(1) As Integer, iIndiziesCount As Integer

        ' get patient info from temp file
        Try
            ' If the temp file cannot be read, the error is reported and End stops the whole
            ' application.
            GetPatientInfoFromFile(GLB_sStartDeviceTempPatFile, Patient.bSex, Patient.sLastName, Patient.sFirstName, Patient.dDOB, Patient.sID, Patient.sComment1, Patient.sComment2, Patient.sComment3, Patient.sComment4, Patient.sComment5, bIsOK, iZipSize, Patient.iCodePage)
        Catch ex As Exception
            ExceptionMessage(ex, "temp_pat.dat is not available!" & vbCrLf & "File: " & GLB_sStartDeviceTempPatFile & vbCrLf & "Shutting down.", True)
            End
        End Try

        ' A start without a patient returns the name "No", "Name". Its data is discarded and
        ' nothing is merged.
        If Main.GLB_Settings.boolAllowStartWithoutPatient And Patient.sLastName = "No" And Patient.sFirstName = "Name" Then
            ' device without patient - evaluate returning device and quit
            File.Delete(GLB_sStartDeviceTempPatFile)
            Return
        Else
            ' When patients are to be removed after the examination, nothing is merged. The temp
            ' data, the patient's data file and its database row are deleted, and the selection is
            ' cleared.
            If (GLB_calledFromWML And GLB_Settings.boolMWLremovePatientAfterExamination) Or GLB_Settings.boolRemovePatientAfterExamination Then
                RemovePatient(GLB_sStartDeviceTempPatFile, False)
                RemovePatient(sSourcePatFile, True)
                ClearPatient()
                Return
            Else
                ' evaluate returning device..

                ' compare file content with the selected patient data, retrieve patient(lastname,firstname,dob) from disk, load patient file which were preselected
                Try
                    ' A missing data folder is treated as fatal, like an unreadable temp file
                    ' above.
                    GetPatientInfoFromFile(sSourcePatFile, oPatient.bSex, oPatient.sLastName, oPatient.sFirstName, oPatient.dDOB, oPatient.sID, oPatient.sComment1, oPatient.sComment2, oPatient.sComment3, oPatient.sComment4, oPatient.sComment5, bIsOK, iZipSize, oPatient.iCodePage)
                Catch ex As Exception
                    ExceptionMessage(ex, "Databasefolder is not available anymore." & vbCrLf & "File: " & sSourcePatFile & vbCrLf & "Shutting down.", True)
                    End
                End Try

                ' now compare patient of temp_pat.dat with stored/selected patient
                If Patient.bSex = oPatient.bSex And Patient.dDOB = oPatient.dDOB And Patient.sFirstName = oPatient.sFirstName And Patient.sLastName = oPatient.sLastName And Patient.sID = oPatient.sID Then
                    boolDeviceFinishedOK = True

                    ' In mode 4, which the log messages call UPDATEALL, the examination counts
                    ' must also pass UpdateAllOK. On failure the temp file is deleted right away
                    ' and no merge happens.
                    If (GLB_CallAll_iMode = 4) Then
                        boolDeviceFinishedOK = UpdateAllOK(sSourcePatFile, GLB_sStartDeviceTempPatFile, aiIndizes, iIndiziesCount)
                        If Not boolDeviceFinishedOK Then
                            LogInfoMessage("UPDATEALL failed. Patient >" & Patient.sLastName & ", " & Patient.sFirstName & ", " & Patient.dDOB.ToShortDateString & "<")
                            File.Delete(GLB_sStartDeviceTempPatFile)
                        End If
                    End If

                    If boolDeviceFinishedOK Then
                        ' store examination data to OcuDB database
                        iPatForm = 0

                        boolDeviceFinishedOK = False
                        ' Makes up to four merge attempts, with 200 ms between failures. iPatForm
                        ' goes 0, 1, 2, 3, and after the fourth failure it becomes 4 and the loop
                        ' ends.
                        Do
                            Try
                                If Main.GLB_Settings.boolAutoExportEnabled Then
                                    ' The two calls differ only in the auto-export path: the
                                    ' configured one here, an empty string in the Else branch.
                                    MergePatFile(GLB_sStartDeviceTempPatFile,
                                                 sSourcePatFile,
                                                 Main.GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath,
                                                MAIN.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, Main.GLB_Settings.sAutoExportPath, False, False, MergePatAuditLogMode.StoreTempPat)
                                Else
                                    MergePatFile(GLB_sStartDeviceTempPatFile,
                                                 sSourcePatFile,
                                                 Main.GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath,
                                                 Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, MergePatAuditLogMode.StoreTempPat)
                                End If

                                boolDeviceFinishedOK = True
                            Catch ex As Exception
                                ExceptionMessage(ex, "DeviceHasFinished warning. MergePat failed (" & iPatForm & ")", False)
                                boolDeviceFinishedOK = False
                                iPatForm += 1
                                Sleep(200)
                            End Try
                        Loop While (iPatForm <= 3 And boolDeviceFinishedOK = False)

                        If boolDeviceFinishedOK = False Then
                            MessageBox.Show("Error merging patient data:" & sSourcePatFile)
                        End If
                    End If

                    ' Superseded UPDATEALL examinations are deleted only after the merge
                    ' succeeded, so their data is not lost if merging fails. Only the file name is
                    ' passed, not the full path.
                    If boolDeviceFinishedOK Then
                        If (GLB_CallAll_iMode = 4) Then
                            If (iIndiziesCount > 0) Then
                                LogInfoMessage("UPDATEALL: DeleteExamination >" + GLB_sStartDevicePatientFileName + "<")
                                TempPat.DeleteExamination(GLB_sStartDevicePatientFileName, aiIndizes, False)
                            End If
                        End If
                    End If

                    If boolDeviceFinishedOK Then

                        ' backup database
                        If (Main.GLB_Settings.boolBackupEnabled) Then
                            Dim sRightOfPath As String

                            ' check the given path - if it does not contain the backup-folder add it
                            sRightOfPath = Main.GLB_Settings.sBackupPath
                            ' Normalises the backup path to end in "TOPO.DAT\". For example,
                            ' "D:\Backup" becomes "D:\Backup\" and then "D:\Backup\TOPO.DAT\".
                            If (Strings.Right(sRightOfPath, 1) <> "\") Then sRightOfPath = sRightOfPath + "\"
                            If (Strings.Right(sRightOfPath, 9) <> "TOPO.DAT\") Then sRightOfPath = sRightOfPath + "TOPO.DAT\"

                            ' Repeats until boolDeviceFinishedOK is True. Retry runs the whole
                            ' attempt again, while Cancel ends the loop with True, so the temp
                            ' file is still deleted.
                            Do
                                ' create the directory if it not exists
                                Try
                                    If Not Directory.Exists(sRightOfPath) Then
                                        System.IO.Directory.CreateDirectory(sRightOfPath)
                                    End If
                                    boolDeviceFinishedOK = True
                                Catch ex As Exception
                                    ExceptionMessage(ex, "Backup. CreateDir failed: >" + sRightOfPath + "<", False)
                                    boolDeviceFinishedOK = False
                                End Try

                                ' put all the files to the backup-folder
                                If boolDeviceFinishedOK Then
                                    Dim bBMPCreateFailed As Boolean
                                    Dim sBMPPath As String

                                    ' create a bitmap directory if it missing
                                    bBMPCreateFailed = False
                                    ' Swaps the last four characters "DAT\" for "BMP\".
                                    ' "D:\Backup\TOPO.DAT\" becomes "D:\Backup\TOPO.BMP\" for the
                                    ' bitmap copies.
                                    sBMPPath = Strings.Left(sRightOfPath, Len(sRightOfPath) - 4) & "BMP\"
                                    If Not Directory.Exists(sBMPPath) Then
                                        Directory.CreateDirectory(sBMPPath)
                                    End If

                                    ' update patient.dat file if the temp_pat.dat is 
                                    Dim sLast As String, sFirst As String, ddodb As DateTime, sexdb As Byte, sid As String, scomment1 As String, scomment2 As String,
                                    scomment3 As String, scomment4 As String, scomment5 As String
                                    Dim sNewPatientFileName As String, bNewFilenameFound As Boolean, bExists As Boolean, bIsCompressed As Boolean, iCodePageFromPat As Integer, iZipSizeFromPat As Integer
                                    Dim bForceCreateNewFile As Boolean
                                    sLast = "" : sFirst = "" : sid = "" : scomment1 = "" : scomment2 = "" : scomment3 = "" : scomment4 = "" : scomment5 = "" : sexdb = 0
                                    ' The patient fields for the backup file are taken from
                                    ' temp_pat.dat, not from the main data file.
                                    GetPatientInfoFromFile(GLB_sStartDeviceTempPatFile, sexdb, sLast, sFirst, ddodb, sid, scomment1, scomment2, scomment3, scomment4, scomment5, bIsCompressed, iCodePageFromPat, iZipSizeFromPat)
                                    sNewPatientFileName = sRightOfPath + GLB_sStartDevicePatientFileName

                                    bForceCreateNewFile = False
                                    ' If a backup file with the same name exists but holds a
                                    ' different patient, a hash-based name for this patient is
                                    ' looked up. A new file is forced only when none is found. An
                                    ' identical existing file is merged into as it is.
                                    If File.Exists(sNewPatientFileName) = True Then
                                        ' file found on destination - check the file content and replace if needed
                                        If (CheckIdentical(sNewPatientFileName, sLast, sFirst, ddodb, sid) = False) Then
                                            bNewFilenameFound = (GetHashFileName(sNewPatientFileName, sRightOfPath, sLast, sFirst, ddodb, sid) = True)
                                            sNewPatientFileName = sRightOfPath & sNewPatientFileName
                                            ' if file is already used but has different content then we must resolve the name conflict
                                            If (bNewFilenameFound = False) Then
                                                bForceCreateNewFile = True
                                            End If
                                        End If
                                    Else
                                        ' keep the original filename - file does not exist in destination path
                                        bForceCreateNewFile = True
                                    End If
                                    ' if file does not exist then create it with corrected name
                                    If bForceCreateNewFile = True Then
                                        Try
                                            GeneratePatientFile(sNewPatientFileName, sexdb, sLast, sFirst, sid, scomment1, scomment2, scomment3, scomment4, scomment5, ddodb, iCodePageFromPat, iZipSizeFromPat)
                                        Catch ex As Exception
                                            ExceptionMessage(ex, "DeviceHasFinished. GeneratePatientFile failed. >" + sLast + ", " + sFirst, True)
                                            bBMPCreateFailed = True
                                        End Try
                                    End If

                                    ' write the patient.dat file to backup-folder with the correct name
                                    Try
                                        ' The bitmaps are copied into the BMP folder only when
                                        ' boolIncludeBitmaps is set.
                                        MergePatFile(GLB_sStartDeviceTempPatFile, sNewPatientFileName, Main.GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, sBMPPath, Nothing, Main.GLB_Settings.boolIncludeBitmaps, False, False, False, "", False, False, MergePatAuditLogMode.NoLog)
                                    Catch ex As Exception
                                        ' it may happen that two or more patients with the same name but different DOB are using the same patient.dat file
                                        Dim exMess As String
                                        exMess = "DeviceHasFinished. MergePatFile failed. >" + GLB_sStartDeviceTempPatFile + "<, >" + sNewPatientFileName + "<"
                                        ExceptionMessage(ex, exMess, True)
                                        bBMPCreateFailed = True
                                    End Try

                                    ' After a write error, Retry clears the flag to repeat the
                                    ' backup attempt. Cancel keeps the True set after the
                                    ' directory check.
                                    If bBMPCreateFailed Then
                                        If MessageBox.Show("Write Error. Check data storage.", Language.T(3421, "Error"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Retry Then
                                            boolDeviceFinishedOK = False
                                        End If
                                    End If
                                Else
                                    ' If the directory cannot be created, Cancel ends the loop
                                    ' with True. Retry leaves the flag False and tries again.
                                    If MessageBox.Show(Language.T(3958, "Destination does not exist"), Language.T(3954, "Automatic backup"), MessageBoxButtons.RetryCancel, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Cancel Then
                                        Application.DoEvents()
                                        boolDeviceFinishedOK = True
                                    End If
                                End If
                            Loop Until boolDeviceFinishedOK = True
                        End If

                        ' The return file is written only when default patient values are enabled.
                        If GLB_DefaultPat.Enabled = True Then
                            WriteReturnPat(GLB_sStartDeviceTempPatFile, "", "")
                        End If
                    End If
                Else
                    ' On a mismatch nothing is merged. The flag stays False, so the temp file is
                    ' kept on disk.
                    LogInfoMessage("temp_pat.dat differs from StartPatient: PatFile=" + sSourcePatFile + " temp_pat.dat: " + Patient.sFirstName + "," + Patient.sLastName + "," + Patient.dDOB.ToShortDateString + "PatientSoll: " + oPatient.sFirstName + "," + oPatient.sLastName + "," + oPatient.dDOB.ToShortDateString)
                    ' if patient differs from the one selected delete temp_pat.dat
                    MessageBox.Show(Language.T(1200, "Patient file (temp_pat.dat) changed! This could be caused by a wrong configuration of the transfer-folder (Settings/Devices)."), Language.T(1201, "Examination data could not be saved."), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    boolDeviceFinishedOK = False
                End If
            End If
        End If

        ' Only a fully successful run, or a cancelled backup, removes the temp file.
        If boolDeviceFinishedOK Then
            File.Delete(GLB_sStartDeviceTempPatFile)
        End If

        ' make the row selectable again (event finished with subroutine RefreshExaminationList)
        DataGridView_ExaminationList.ClearSelection()
    End Sub

End Class
