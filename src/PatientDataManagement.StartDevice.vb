' StartDevice launches the external program configured for a device slot, handing it the patient
' selected in the grid. It first checks the selection. For a few legacy device numbers it may move
' the slot's settings to a replacement slot when the installed executable has a nonzero major
' version. It then writes the GO_CALL.NFO handshake file, copies the patient into temp_pat.dat in
' the device data folder and builds a long argument string from many settings before starting
' Process_StartDevice. It reads the temp file back for the audit log and for an identity check
' against a GDT record, and it either returns at once or waits for the process to exit and calls
' DeviceHasFinished. countActiveDatabases counts the enabled entries of GLB_Settings.OcuDB and
' returns 0 for an empty list.
Imports System.IO
Imports PatientDataManagement.Main
Imports Xceed.Zip

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

#Region "GLB variables"
#End Region

    ''' <summary>
    ''' Start a Device, choose a patient first
    ''' </summary>
    Public Sub StartDevice(iDevice As Integer, boolNoExamPointer As Boolean, Optional iExamIndex As Integer = -1, Optional iMode As Integer = 0, Optional bDefaultPat As Boolean = False, Optional calledFromMWL As Boolean = False, Optional GDT As GDTsatz = Nothing)

        ' Extra default-patient arguments apply only when bDefaultPat is set and the command is
        ' ADDCMDLINEPARAMETER. They are appended at the very end of the argument string; otherwise
        ' an empty string is appended after a space.
        Dim sMainArguments As String = ""
        If bDefaultPat AndAlso GLB_DefaultPat.sCommand = "ADDCMDLINEPARAMETER" Then
            sMainArguments = GLB_DefaultPat.sCommandArgs
        End If

        Dim sArguments As String
        Dim sProgramFileName As String
        Dim sMainPath As String
        Dim shortName As String
        Dim shortPathIndex As Integer
        Dim lastName As String
        Dim iExamNumber As Integer
        Dim boolIsNewPatient As Boolean

        Dim declTextFilePath As String
        Dim sDeviceDataPath As String

        ' The global flag is stored before the selection is checked, so it is set even when the
        ' method ends with the "select a patient" message.
        GLB_calledFromWML = calledFromMWL

        Dim linkResult As DialogResult = DialogResult.OK

        Dim boolValidSelection As Boolean
        boolValidSelection = False
        Dim selectedRows As DataGridViewSelectedRowCollection = DataGridView_Patients.SelectedRows
        ' Exactly one selected row is valid. Zero rows is valid only when starting without a
        ' patient is allowed; two or more rows always fall through to the message at the end.
        boolValidSelection = (selectedRows.Count = 1)
        If selectedRows.Count = 0 And GLB_Settings.boolAllowStartWithoutPatient Then
            boolValidSelection = True
        End If
        If boolValidSelection Then

            If GLB_boolSearchMode Then
                ' In search mode the grid stays disabled while the launch is prepared and is
                ' re-enabled near the end of the method.
                DataGridView_Patients.Enabled = False
            End If

            Dim fullVersion As FileVersionInfo
            ' GetVersionInfo throws if the configured executable does not exist. The version is
            ' used only to decide whether a legacy device number must be remapped.
            fullVersion = FileVersionInfo.GetVersionInfo(GLB_Settings.Devices.aDevices(iDevice).sProgramFile)

            ' Device renaming: IO and Topo-CFP have been merged
            Select Case GLB_Settings.Devices.aDevices(iDevice).iNumber
                ' Legacy numbers map as 10→30, 16→33, 17→32, 19→29 and 20→31; 30 is the starting
                ' value, so 10 keeps it. Remapping is attempted only when the executable reports a
                ' nonzero major version.
                Case 10, 16, 17, 19, 20 ' IO, Topo, AL1, OQAS (before Vx), PolarizeD
                    Dim iNewDeviceNumber As Integer = 30
                    If GLB_Settings.Devices.aDevices(iDevice).iNumber = 10 Then ' Inner Optical
                        iNewDeviceNumber = 30
                    End If
                    If GLB_Settings.Devices.aDevices(iDevice).iNumber = 19 Then ' OQAS (before Vx)
                        iNewDeviceNumber = 29
                    End If
                    If GLB_Settings.Devices.aDevices(iDevice).iNumber = 20 Then ' PolarizeD
                        iNewDeviceNumber = 31
                    End If
                    If GLB_Settings.Devices.aDevices(iDevice).iNumber = 17 Then ' AL1
                        iNewDeviceNumber = 32
                    End If
                    If GLB_Settings.Devices.aDevices(iDevice).iNumber = 16 Then ' Topo
                        iNewDeviceNumber = 33
                    End If
                    If fullVersion.FileMajorPart <> 0 Then
                        Dim iNewDevice2 As Integer = -1
                        Dim iIntDevice As Integer = iDevice
                        Dim i As Integer
                        ' Finds the first slot whose device number equals the target, or leaves -1
                        ' when no slot has it.
                        For i = 1 To Devices.iDevicesCount
                            If GLB_Settings.Devices.aDevices(i).iNumber = iNewDeviceNumber Then
                                iNewDevice2 = i
                                Exit For
                            End If
                        Next
                        Dim boolDeviceTypeChange As Boolean = False
                        ' Slots are switched automatically only when a replacement slot exists, it
                        ' is disabled, the current slot is enabled and default-patient mode is
                        ' off. In every other case the user only gets the "does not fit" message.
                        If (iNewDevice2 <> -1) And Not GLB_DefaultPat.Enabled Then
                            If Not GLB_Settings.Devices.aDevices(iNewDevice2).bEnabled Then
                                If GLB_Settings.Devices.aDevices(iDevice).bEnabled Then
                                    ' Each of the nine ranking positions that points at the
                                    ' original slot is redirected to the replacement, which
                                    ' receives the program and data paths. The old slot is
                                    ' disabled, the button bar is rebuilt and iDevice is switched,
                                    ' so everything below works on the new slot. iIntDevice keeps
                                    ' the original index for the comparison and the message.
                                    For i = 1 To 9
                                        If GLB_Settings.aDeviceRanking(i) = iIntDevice Then
                                            GLB_Settings.aDeviceRanking(i) = CByte(iNewDevice2)
                                            GLB_Settings.Devices.aDevices(iNewDevice2).sProgramFile = GLB_Settings.Devices.aDevices(iDevice).sProgramFile
                                            GLB_Settings.Devices.aDevices(iNewDevice2).sProgramFileShort = GLB_Settings.Devices.aDevices(iDevice).sProgramFileShort
                                            GLB_Settings.Devices.aDevices(iNewDevice2).sDataPath = GLB_Settings.Devices.aDevices(iDevice).sDataPath
                                            GLB_Settings.Devices.aDevices(iNewDevice2).sDataPathShort = GLB_Settings.Devices.aDevices(iDevice).sDataPathShort

                                            GLB_Settings.Devices.aDevices(iDevice).bEnabled = False
                                            GLB_Settings.Devices.aDevices(iNewDevice2).bEnabled = True
                                            AssignDeviceButtons()
                                            iDevice = iNewDevice2
                                            boolDeviceTypeChange = True
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' After either message the launch carries on; the mismatch does not stop
                        ' the device from starting.
                        Dim sMSG As String = ""
                        If boolDeviceTypeChange Then
                            sMSG = Language.T(1900, "The device type") + " """ + GLB_Settings.Devices.aDevices(iIntDevice).sName + """ "
                            sMSG += Language.T(1901, "was changed automatically to") + " """ + GLB_Settings.Devices.aDevices(iNewDevice2).sName + """"
                            sMSG += Language.T(1902, ", because the installed software at") + " """ + GLB_Settings.Devices.aDevices(iIntDevice).sProgramPath + """ "
                            sMSG += Language.T(1903, "requires this device type.")
                            MessageBox.Show(sMSG, Language.T(1904, "Device type changed"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            sMSG = Language.T(1905, "Device type does not fit the installed software at") + " """ + GLB_Settings.Devices.aDevices(iIntDevice).sProgramPath + """"
                            If GLB_DefaultPat.Enabled AndAlso iNewDevice2 <> -1 Then
                                sMSG += vbNewLine & vbNewLine
                                ' The IDs are shown only in default-patient mode, where automatic
                                ' switching is suppressed and the user has to change the setting
                                ' by hand.
                                sMSG += Language.T(1907, "Current setting") + ": """ + GLB_Settings.Devices.aDevices(iIntDevice).sName + """ (ID: " & GLB_Settings.Devices.aDevices(iIntDevice).iNumber & ")" + vbNewLine
                                sMSG += Language.T(1908, "Installed software requires") + ": """ + GLB_Settings.Devices.aDevices(iNewDevice2).sName + """ (ID: " & GLB_Settings.Devices.aDevices(iNewDevice2).iNumber & ")"
                            End If
                            MessageBox.Show(sMSG, Language.T(1906, "Device type does not fit"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If
            End Select

            ' If no patient was selected, but starting without patient is allowed:
            ' The following properties need a value: GLB_sStartDevicePatientFileName
            Dim boolNoPatientIsSelectedButAllowed As Boolean = False
            Dim sSelectedPatientInListFilename As String
            Dim sSelectedPatientInTextFilename As String
            ' With no row selected both names are empty, so they compare equal and the launch
            ' block below is still entered.
            If selectedRows.Count = 0 Then
                sSelectedPatientInListFilename = ""
                sSelectedPatientInTextFilename = ""
                If GLB_Settings.boolAllowStartWithoutPatient Then
                    boolNoPatientIsSelectedButAllowed = True
                End If
            Else
                ' The grid row's FileName must match the file name shown in the text box. If they
                ' differ, the whole launch block is skipped without any message.
                sSelectedPatientInListFilename = selectedRows.Item(0).Cells("FileName").Value
                sSelectedPatientInTextFilename = TextBox_FileName.Text
            End If

            Dim boolPatientIsUnchanged As Boolean = True
            If sSelectedPatientInListFilename <> sSelectedPatientInTextFilename Then
                boolPatientIsUnchanged = False
            End If
            Dim idoc As String = ""
            If boolPatientIsUnchanged Then

                GLB_sStartDevicePatientFileName = sSelectedPatientInTextFilename

                If selectedRows.Count > 0 Then
                    ' The ExternalID cell is used later as RealFileName when iRealFileNameMode is
                    ' 1.
                    idoc = selectedRows.Item(0).Cells("ExternalID").Value.ToString
                End If

                ' This Exit Sub returns before the grid is re-enabled at the end of the method.
                If GLB_sStartDevicePatientFileName = "" And Not GLB_Settings.boolAllowStartWithoutPatient Then
                    Exit Sub
                End If

                ' The patient folder is the active database's main data path plus "\" plus the
                ' file name. Without a patient it ends in a bare backslash and is not used for
                ' copying.
                sMainPath = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & GLB_sStartDevicePatientFileName

                declTextFilePath = GLB_Settings.Devices.aDevices(iDevice).sDataPath
                declTextFilePath = GLB_Settings.Devices.resubstSystemPaths(declTextFilePath)
                ' temp_pat.dat is the exchange file shared with the device program, kept in the
                ' device's data folder after resubstSystemPaths.
                GLB_sStartDeviceTempPatFile = declTextFilePath & "\temp_pat.dat"
                If Not bDefaultPat Then
                    ' An index beyond the number of examination rows is reset to 0. -1 means "not
                    ' given" and is replaced by the Index cell of the selected exam row, not by
                    ' its visual row position.
                    If iExamIndex > objExaminations.Rows.Count Then
                        iExamIndex = 0
                    End If

                    If DataGridView_ExaminationList.SelectedRows.Count = 1 Then
                        If iExamIndex = -1 Then
                            iExamIndex = DataGridView_ExaminationList.SelectedRows.Item(0).Index
                            iExamIndex = CInt(DataGridView_ExaminationList.Rows(iExamIndex).Cells("Index").Value)
                        End If
                    End If
                End If


                ' A leftover temp_pat.dat is handed to saveOldExamdata. On False the method
                ' aborts; on True it jumps to the closing label, so no device starts and the grid
                ' is not re-enabled, and the user has to start again.
                If File.Exists(GLB_sStartDeviceTempPatFile) Then
                    If saveOldExamdata(GLB_sStartDeviceTempPatFile) = False Then
                        Exit Sub
                    End If
                    GoTo md_No_Patient
                End If

                ' supply information about your plattform:
                Dim sAllDevices As String
                ' Builds a space-separated list of the numbers of all enabled devices; for
                ' example, enabled numbers 2 and 30 give "2 30".
                sAllDevices = ""
                Dim i As Integer
                For i = 1 To Devices.iDevicesCount
                    If GLB_Settings.Devices.aDevices(i).bEnabled Then
                        If sAllDevices = "" Then
                            sAllDevices += GLB_Settings.Devices.aDevices(i).iNumber.ToString
                        Else
                            sAllDevices += " " & GLB_Settings.Devices.aDevices(i).iNumber.ToString
                        End If

                    End If
                Next

                sDeviceDataPath = GLB_Settings.Devices.aDevices(iDevice).sDataPath
                sDeviceDataPath = GLB_Settings.Devices.resubstSystemPaths(declTextFilePath)
                ' FileMode.Create truncates any earlier GO_CALL.NFO. The file gets three lines:
                ' this program's folder with a trailing backslash, the enabled device list, and
                ' this form's window handle as a number.
                Dim fs As New FileStream(sDeviceDataPath & "\GO_CALL.NFO", FileMode.Create, FileAccess.Write)
                Dim strm As New StreamWriter(fs)

                sProgramFileName = sExePath
                If GLB_Settings.bool16bitCompatibility = True Then
                    ' In 16-bit compatibility mode the short path form is written instead of the
                    ' long one.
                    sProgramFileName = ocu32ext.ShortPathName(sExePath)
                End If
                If Microsoft.VisualBasic.Right(sProgramFileName, 1) <> "\" Then
                    sProgramFileName += "\"
                End If
                strm.Write(sProgramFileName)
                strm.WriteLine()
                strm.Write(sAllDevices)
                strm.WriteLine()
                strm.Write(Handle)
                strm.WriteLine()

                strm.Close()
                fs.Close()

                ' The patient is copied into the temp file only when one is selected. The boolean
                ' passed is the inverse of bKnowsRelFolder. The returned exam number is used as
                ' the exam pointer and for the audit entry; without a patient iExamNumber stays 0.
                If Not boolNoPatientIsSelectedButAllowed Then
                    Dim boolKnowsMultipleDevices As Boolean = GLB_Settings.Devices.aDevices(iDevice).bKnowsMultipleDevices
                    If GLB_Settings.Devices.aDevices(iDevice).bKnowsRelFolder Then
                        iExamNumber = TempPat.CopyPatFile2TempPat(GLB_Settings.Devices.aDevices(iDevice).iNumber, sMainPath, GLB_sStartDeviceTempPatFile, iExamIndex, False, boolKnowsMultipleDevices)
                    Else
                        iExamNumber = TempPat.CopyPatFile2TempPat(GLB_Settings.Devices.aDevices(iDevice).iNumber, sMainPath, GLB_sStartDeviceTempPatFile, iExamIndex, True, boolKnowsMultipleDevices)
                    End If

                End If

                sProgramFileName = GLB_Settings.Devices.aDevices(iDevice).sProgramFileShort
                ' Computes the folder part of the path: InStrRev gives the 1-based position of the
                ' last backslash, so subtracting one gives the folder length without that
                ' backslash. For "C:\DEV\RUN.EXE" the position is 7, Left takes 6 characters and
                ' the result is "C:\DEV". A path with no backslash yields an empty string.
                shortPathIndex = InStrRev(sProgramFileName, "\", , CompareMethod.Binary) - 1
                If shortPathIndex < 0 Then
                    shortPathIndex = 0
                End If
                shortName = Strings.Left(sProgramFileName, shortPathIndex)

                sProgramFileName = GLB_Settings.Devices.aDevices(iDevice).sProgramFile
                shortPathIndex = InStrRev(sProgramFileName, "\", , CompareMethod.Binary) - 1
                If shortPathIndex < 0 Then
                    shortPathIndex = 0
                End If
                lastName = Strings.Left(sProgramFileName, shortPathIndex)

                ' The arguments are ": ", the program folder, the data folder, the bitmap folder
                ' and the program folder again. Devices that accept quotes get quoted long paths;
                ' the others get the stored short paths without quotes.
                If GLB_Settings.Devices.aDevices(iDevice).bKnowsQuotes Then
                    sArguments = ": """ & lastName & """" & " """ & sDeviceDataPath & """" & " """ &
                    GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath & """" & " """ & lastName & """" & " "
                Else
                    sArguments = ": " & shortName & " " & GLB_Settings.Devices.aDevices(iDevice).sDataPathShort & " " & GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPathShort & " " & shortName & " "
                End If

                sArguments += "1"
                Dim boolExamIsActive As Boolean
                boolExamIsActive = False
                ' The exam pointer follows the constant "1". When an exam is selected or given,
                ' Str adds a leading space for non-negative numbers, so 3 becomes " 3". Otherwise
                ' iMode picks a negative code; modes 2 and 4 both give -5, and any unknown mode
                ' gives 0.
                If boolNoExamPointer = False Then
                    sArguments += " 0"
                Else
                    If DataGridView_ExaminationList.SelectedRows.Count = 1 Or (iExamIndex <> -1) Then
                        sArguments += Str(iExamNumber)
                        boolExamIsActive = True
                    Else
                        If iMode = 0 Then
                            sArguments += " 0"
                        Else
                            Select Case iMode
                                Case 1 ' review
                                    sArguments += " -6"
                                Case 2 ' Adjust
                                    sArguments += " -5"
                                Case 3 ' Exam
                                    sArguments += " -4"
                                Case 4 ' print
                                    sArguments += " -5"
                                Case 5 ' import
                                    sArguments += " -8"
                                Case 6 ' visual field - ROI
                                    sArguments += " -9"
                                Case 7 ' visual field + topography + keratometry - ROI
                                    sArguments += " -10"
                                Case Else
                                    sArguments += " 0"
                            End Select
                        End If ' iMode = 0
                    End If
                End If
                ' Handling additional parameters for DICOM - task
                '_______________________________________________________________________
                If GLB_Settings.boolHL7enabled = True AndAlso Directory.Exists(GLB_Settings.sHL7outputPath) Then
                    ' The cases test the slot index iDevice, not the device number. The HL7 path
                    ' is added only when HL7 is enabled and the output folder exists.
                    Select Case iDevice
                        Case 2, 3, 12 ' O800, Topo, OPD-Staves III
                            If GLB_Settings.Devices.aDevices(iDevice).bKnowsQuotes Then
                                sArguments += " HL7OutputPath=""" & GLB_Settings.sHL7outputPath & """"
                            Else
                                sArguments += " HL7OutputPath=" & GLB_Settings.sHL7outputPath
                            End If
                    End Select
                End If

                '_______________________________________________________________________
                If GLB_Settings.boolDCMTKenabled Then
                    Dim documentui_filepath As String
                    Dim documentot_filepath As String
                    ' If MWLDCMGO.nfo exists in this program's folder, it is moved into the device
                    ' program folder as MWLDCM.nfo. Any existing target is deleted first, because
                    ' File.Move fails when the destination exists. With no source file, a leftover
                    ' MWLDCM.nfo is deleted so none remains from an earlier launch.
                    documentui_filepath = sExePath & "\MWLDCMGO.nfo"
                    documentot_filepath = GLB_Settings.Devices.aDevices(iDevice).sProgramPath & "\MWLDCM.nfo"
                    If File.Exists(documentui_filepath) Then
                        If documentui_filepath = documentot_filepath Then
                        Else
                            If IO.File.Exists(documentot_filepath) Then
                                IO.File.Delete(documentot_filepath)
                            End If
                            IO.File.Move(documentui_filepath, documentot_filepath)
                        End If
                    Else
                        If IO.File.Exists(documentot_filepath) Then
                            IO.File.Delete(documentot_filepath)
                        End If
                    End If
                End If
                '_______________________________________________________________________
                If GLB_Settings.boolDICOMenabled = True AndAlso Directory.Exists(GLB_Settings.sDICOMoutputPath) Then
                    Select Case iDevice
                        ' The DICOM output path is added only for these slot indices, and only
                        ' when DICOM is enabled and the folder exists.
                        Case 1, 2, 3, 9, 11, 12, 13, 18, 21, 22, 23, 26 ' HRT, O800, Topo, SBusi, NIDEK, OPD-Staves III, Galilei, Cassini, ORA, Longbow, Macari, Tomey TMS-4
                            If GLB_Settings.Devices.aDevices(iDevice).bKnowsQuotes Then
                                sArguments += " DICOMOutputPath=""" & GLB_Settings.sDICOMoutputPath & """"
                            Else
                                sArguments += " DICOMOutputPath=" & GLB_Settings.sDICOMoutputPath
                            End If
                    End Select
                End If
                '_______________________________________________________________________
                Dim sDocPath As String
                If GLB_Settings.boolBackupEnabled = True And GLB_Settings.sBackupPath.Length <> 0 Then

                    ' Directory.Exists is used, so TOPO.BMP must be a folder under the backup path
                    ' for the argument to be added.
                    sDocPath = GLB_Settings.sBackupPath & "\TOPO.BMP"
                    If Directory.Exists(sDocPath) Then
                        Select Case iDevice
                            Case 2, 12  ' O800 , OPD-Staves
                                'Topography-Analysator
                                If GLB_Settings.Devices.aDevices(iDevice).bKnowsQuotes Then
                                    sArguments += " GOBackupBitmapPath=""" & sDocPath & """"
                                Else
                                    sArguments += " GOBackupBitmapPath=" & sDocPath
                                End If
                        End Select
                    End If
                End If

                ' Mode 1 passes the ExternalID instead of the patient file name; without a
                ' selected patient that value is empty.
                Dim sRealFileName As String = GLB_sStartDevicePatientFileName
                Select Case GLB_Settings.iRealFileNameMode
                    Case 1
                        sRealFileName = idoc
                End Select
                ' These values are never quoted, so a value containing spaces reaches the device
                ' as several arguments.
                Select Case iDevice
                    Case 1, 11
                        sArguments += " RealFileName=" + sRealFileName
                    Case 12, 18
                        sArguments += " GO-Version=" + sVersion
                        sArguments += " RealFileName=" + sRealFileName
                    Case 22, 23
                        sArguments += " GO-Version=" + sVersion
                        sArguments += " RealFileName=" + sRealFileName
                End Select


                ' When this program was started with ":IGNORE_GO_OPEN", its second command-line
                ' argument is passed through to the device.
                If GLB_CommandLine.sArg(1) = ":IGNORE_GO_OPEN" Then
                    sArguments += " " + GLB_CommandLine.sArg(2)
                End If
                If GLB_boolSearchMode Then

                    ' Leaves search mode before the launch and rebinds the grid to the launched
                    ' patient while the grid is hidden.
                    CheckBox_ExtendedSearch.Checked = False
                    DisableSearchMode(-1)
                    PatientDataManagement_Resize(Me, EventArgs.Empty)
                    DataGridView_Patients.Visible = False
                    Dim newSourceFileName As String = GLB_sStartDevicePatientFileName
                    ResetDataBinding(newSourceFileName)

                    DataGridView_Patients.Visible = True

                End If

                ' special Settings for special devices:


                If GLB_Settings.Devices.aDevices(iDevice).sAdditionalArguments.Length > 0 Then
                    ' Per-device extra arguments come after all generated ones. The no-patient
                    ' flag and then the default-patient arguments follow them.
                    sArguments += " " + GLB_Settings.Devices.aDevices(iDevice).sAdditionalArguments
                End If
                If boolNoPatientIsSelectedButAllowed Then
                    sArguments += " --noPatientData"
                End If

                sArguments = sArguments & " " & sMainArguments
                If GLB_Settings.boolShowStartDeviceInfo Then

                    ' Diagnostic mode lets the user edit the arguments; cancelling the InputBox
                    ' returns an empty string, so the device then starts with none. It also
                    ' overwrites getenvironment.txt in the current working directory with every
                    ' environment variable.
                    sArguments = InputBox("Arguments:", "Startdevice", sArguments)

                    Dim oEnvironVars As System.Collections.IDictionary = Environment.GetEnvironmentVariables()
                    Dim w2 As New StreamWriter("getenvironment.txt")
                    Dim envVar As DictionaryEntry
                    For Each envVar In oEnvironVars
                        w2.WriteLine("Key='" & envVar.Key & "', value='" & envVar.Value & "'")
                    Next
                    w2.Close()

                End If


                Process_StartDevice.StartInfo.FileName = GLB_Settings.Devices.aDevices(iDevice).sProgramFile
                Process_StartDevice.StartInfo.WorkingDirectory = GLB_Settings.Devices.aDevices(iDevice).sProgramPath
                Process_StartDevice.StartInfo.Arguments = sArguments
                Process_StartDevice.StartInfo.UseShellExecute = GLB_Settings.boolUseShellExecute

                Dim sysName As String = ""
                Dim dataName As String = ""
                Dim Model As String = ""
                Dim version As String = ""
                Dim verson2 As String = ""
                ' The placeholder values give the audit log and the identity comparison defined
                ' values when no patient is selected.
                Dim proband As AuditLog.Proband
                proband.LastName = ""
                proband.FirstName = ""
                proband.Id = ""
                proband.DateOfBirth = #1/1/1801#
                Dim LoadEx As Boolean
                Dim iPatNumber As Byte
                Dim oExamInfo As TempPat.Examination
                Dim iEdit As Integer
                Dim iNewExam As Integer
                If Not boolNoPatientIsSelectedButAllowed Then
                    ' Patient and exam data are read back from the temp file just written, so the
                    ' audit and the check below use what the device will receive.
                    oExamInfo = TempPat.GetExaminationInfo(GLB_sStartDeviceTempPatFile, LoadEx)
                    TempPat.GetPatientInfoFromFile(GLB_sStartDeviceTempPatFile, iPatNumber, proband.LastName, proband.FirstName, proband.DateOfBirth, proband.Id, sysName, dataName, Model, version, verson2, boolIsNewPatient, iEdit, iNewExam)
                End If


                ' For a worklist call with a GDT record, any difference in last name, first name,
                ' date of birth or ID blocks the launch; for example, equal names with a different
                ' ID are rejected.
                If calledFromMWL = True And Not GDT Is Nothing Then
                    If proband.LastName <> GDT.sNachname Then
                        boolPatientIsUnchanged = False
                    End If
                    If proband.FirstName <> GDT.sVorname Then
                        boolPatientIsUnchanged = False
                    End If
                    If proband.DateOfBirth <> GDT.dDOB Then
                        boolPatientIsUnchanged = False
                    End If
                    If proband.Id <> GDT.sPatID Then
                        boolPatientIsUnchanged = False
                    End If
                End If

                ' This block is entered only when the flag was True, so here it can only have
                ' turned False through the GDT check, and GDT is always set. The temp file is
                ' deleted and no device is started.
                If Not boolPatientIsUnchanged Then
                    File.Delete(GLB_sStartDeviceTempPatFile)
                    If Not GDT Is Nothing Then
                        LogInfoMessage("Patientdata is not unique: " & proband.LastName & ", " & proband.FirstName & ", " & proband.DateOfBirth & ", " & proband.Id & " <-> " & GDT.sNachname & ", " & GDT.sVorname & ", " & GDT.dDOB & ", " & GDT.sPatID)
                        MessageBox.Show("Patientdata is not unique:" & vbNewLine & proband.LastName & ", " & proband.FirstName & ", " & proband.DateOfBirth & ", " & proband.Id & " <-> " & GDT.sNachname & ", " & GDT.sVorname & ", " & GDT.dDOB & ", " & GDT.sPatID,
                            Language.T(3421, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    End If
                Else

                    ' In normal start mode the process raises its exit event and the method
                    ' returns right after starting. In mode 0 the main form is also disabled while
                    ' the device runs.
                    If GLB_DefaultPat.boolStartNormal Then
                        Process_StartDevice.EnableRaisingEvents = True
                        If iMode = 0 Then
                            Me.Enabled = False '   disable the main form
                        End If
                    End If


                    ShowExamActive(iDevice, iMode)

                    If Not boolNoPatientIsSelectedButAllowed Then
                        ' log the process of opening a patient data Set
                        GLB_AuditLog.PatientViewed(AuditLog.Status.STATUS_SUCCESS, proband)
                        ' An examination entry is logged only when an exam pointer was passed and
                        ' the exam number is positive; the date is looked up by that number.
                        If boolExamIsActive = True And iExamNumber > 0 Then
                            GLB_AuditLog.ExaminationViewed(AuditLog.Status.STATUS_SUCCESS, oExamInfo.ExamInfo(iExamNumber).dExamDate, proband)
                        End If
                    End If

                    ' These flags are set before the start attempt, so they are already set if
                    ' both start attempts throw.
                    GLB_boolEvaluateSmartcard = False
                    GLB_boolDeviceActive = True
                    Dim w3 As String = GLB_Settings.Devices.aDevices(iDevice).sProgramPath & "\arglist.txt"
                    Try
                        ' If the first start throws, the arguments are written to arglist.txt in
                        ' the device program folder and the process is started again with no
                        ' arguments. A second failure propagates out of StartDevice.
                        Process_StartDevice.Start()
                    Catch Ex As Exception
                        ExceptionMessage(Ex, "Warning: Argumentlist is too long", False)
                        Dim fs2 As New FileStream(w3, FileMode.Create, FileAccess.Write)
                        Dim strm2 As New StreamWriter(fs2)
                        strm2.Write(sArguments)
                        strm2.WriteLine()
                        strm2.Close()
                        fs2.Close()
                        Process_StartDevice.StartInfo.Arguments = ""
                        Process_StartDevice.Start()
                    End Try

                    ' Outside normal start mode the UI thread blocks until the device exits, then
                    ' DeviceHasFinished runs directly.
                    If GLB_DefaultPat.boolStartNormal = False Then
                        Process_StartDevice.WaitForExit()
                        Me.DeviceHasFinished()
                    End If

                End If

            End If

        Else
            ' Shown when two or more rows are selected, or when none is selected and starting
            ' without a patient is not allowed.
            MessageBox.Show(Language.T(1011, "Click patient to transfer patient data from list."), Language.T(1010, "Select a patient !"))
        End If

        ' Re-enables the grid that search mode disabled; the early Exit Sub and the jump to
        ' md_No_Patient both bypass this line.
        DataGridView_Patients.Enabled = True
md_No_Patient:
    End Sub

    Private Function countActiveDatabases() As Integer
        Dim count As Integer = 0
        For Each ocuDatabase As DB In GLB_Settings.OcuDB
            If ocuDatabase.boolEnabled Then
                count += 1
            End If
        Next
        Return count
    End Function
End Class
