' ManageDefaultPat carries out one pending request held in GLB_DefaultPat against the patient
' grid, the patient table and the patient data files. It splits the command text at its first
' equals sign and handles DELETE_EXAMS, SYNC, DELETE_PAT or EXPORT_U12; each of these four writes
' a reply through WriteReturnPat. Any other command text finds the patient, brings the stored
' record in line with the request or creates a new patient, and then may start a device on that
' patient. Each branch finds its patient either by matching ExternalID in the grid rows or through
' SearchPatientFromDataGridView, depending on boolDefaultPatSelectByID. After the branch runs,
' default.pat in sExePath is deleted along with any device info file written on the way, and the
' result is True only when the request names a device number other than zero.
Imports System.Data.OleDb
Imports System.IO
Imports Xceed.Zip
Imports System.IO.Compression

Partial Public Class PatientDataManagement
    Inherits Form

    ''' <summary>
    ''' Returns False at once when GLB_DefaultPat is disabled. Otherwise it returns True whenever
    ''' GLB_DefaultPat.bDevice is not zero, whether or not the command worked; command failures are
    ''' reported only through the reply text and the log.
    ''' </summary>
    Private Function ManageDefaultPat() As Boolean

        Dim bRet As Boolean
        Dim sRetMessage As String
        Dim sCommand As String
        Dim sCommandArgs As String
        Dim iEqualSignPos As Object
        Dim sDefaultPatExportFile As String
        Dim i As Integer
        Dim bExamExists As Boolean
        Dim oInfo As TempPat.Examination
        Dim iExamIndex As Integer = -1
        Dim oValue As Object
        Dim sFile As String = ""
        Dim iExamFound As Integer
        Dim aIndexArr() As Integer
        Dim k As Integer
        Dim bNewExamInfoNeeded As Boolean
        Dim dDateTime As Date
        Dim iTime As Integer
        Dim iDeviceIndex As Byte = 0
        Dim bValid As Boolean
        Dim iExamNumber As Integer
        Dim sBMPfile As String

        ' The result stays False unless the check at the end of the enabled branch finds a device
        ' number.
        ManageDefaultPat = False

        If GLB_DefaultPat.Enabled Then

            ' Get command info
            sCommand = GLB_DefaultPat.sCommand
            sCommandArgs = ""

            ' Only the first equals sign splits the text, so "EXPORT_U12=a=b" gives the command
            ' EXPORT_U12 and the arguments "a=b". Text with no equals sign is taken whole as the
            ' command, with empty arguments.
            iEqualSignPos = InStr(sCommand, "=")

            If iEqualSignPos > 0 Then
                sCommandArgs = Mid(sCommand, iEqualSignPos + 1)
                sCommand = Mid(sCommand, 1, iEqualSignPos - 1)
            End If

            ' DELETE_EXAMS finds the patient, turns each date slot in GLB_DefaultPat.sCommandArgs
            ' into a date, marks every exam of the requested device whose date matches exactly,
            ' and hands their indexes to TempPat.DeleteExamination.
            If sCommand = "DELETE_EXAMS" Then
                ' Delete a specified patient exam (can be more than one exam)

                sRetMessage = ""
                sDefaultPatExportFile = ""
                iExamIndex = -1

                ' In ID mode the loop does not stop at the first hit, so when several rows share
                ' the ExternalID (compared without case) the last one wins. A row with no
                ' ExternalID value would fail on ToString.
                If Main.GLB_Settings.boolDefaultPatSelectByID Then
                    For i = 0 To DataGridView_Patients.Rows.Count - 1
                        oValue = DataGridView_Patients.Rows(i).Cells("ExternalID").Value
                        If oValue.ToString.ToUpper = GLB_DefaultPat.sID.ToUpper Then
                            iExamIndex = i
                        End If
                    Next
                Else
                    iExamIndex = SearchPatientFromDataGridView(GLB_DefaultPat)
                End If

                ' SearchPatientFromDataGridView and the ID loop both leave -1 when nothing
                ' matches. In that case the reply carries an empty file path.
                If iExamIndex = -1 Then
                    sRetMessage = "FAILED; PATIENT NOT FOUND"
                Else
                    ' Read info
                    ' Loop through all arguments to determine exam date

                    Dim oDefPatExamInfoTemp() As TempPat.ExamInfo
                    ' Slot 0 of the date array is never filled or read; parsed dates go into slots
                    ' 1 to n, and n ends up in iExamIndex.
                    ReDim oDefPatExamInfoTemp(1)

                    Dim oTemp As Object
                    Dim sArg As String

                    ' The dates come from GLB_DefaultPat.sCommandArgs, not from the local
                    ' sCommandArgs split off the command text above.
                    oTemp = GLB_DefaultPat.sCommandArgs
                    sArg = DataGridView_Patients.Rows(iExamIndex).Cells("FileName").Value.ToString
                    ' iExamIndex is reused from here on as the count of parsed date slots, since
                    ' the grid row is no longer needed once its file name is held in sArg.
                    iExamIndex = 0

                    While Len(oTemp) > 0
                        iExamIndex += 1
                        ReDim Preserve oDefPatExamInfoTemp(iExamIndex)
                        oDefPatExamInfoTemp(iExamIndex).bDevice = GLB_DefaultPat.bDevice
                        dDateTime = Nothing
                        ' Each requested exam takes a fixed 23-character slot: day at 2-3, month
                        ' at 5-6, year at 8-11, hour at 13-14, minute at 16-17, second at 19-20.
                        ' Characters 1 and 21-23 are not read. The date is built up from
                        ' 0001-01-01, so "x05.03.2021 14:30:00" adds 2020 years, 2 months and 4
                        ' days, giving 2021-03-05 14:30:00.
                        iTime = Val(Mid$(oTemp, 8, 4))
                        ' Val returns 0 for blank or non-numeric text, and Mid$ past the end
                        ' returns an empty string, so missing fields leave the date at year 1,
                        ' January, day 1 or midnight. A short last slot still produces a date.
                        If iTime > 1 Then dDateTime = dDateTime.AddYears(iTime - 1)
                        iTime = Val(Mid$(oTemp, 5, 2))
                        If iTime > 1 Then dDateTime = dDateTime.AddMonths(iTime - 1)
                        iTime = Val(Mid$(oTemp, 2, 2))
                        If iTime > 1 Then dDateTime = dDateTime.AddDays(iTime - 1)
                        iTime = Val(Mid$(oTemp, 13, 2))
                        If iTime > 0 Then dDateTime = dDateTime.AddHours(iTime)
                        iTime = Val(Mid$(oTemp, 16, 2))
                        If iTime > 0 Then dDateTime = dDateTime.AddMinutes(iTime)
                        iTime = Val(Mid$(oTemp, 19, 2))
                        If iTime > 0 Then dDateTime = dDateTime.AddSeconds(iTime)
                        oDefPatExamInfoTemp(iExamIndex).dExamDate = dDateTime

                        ' Dropping 23 characters moves to the next slot. Once fewer than 24
                        ' characters remain the string becomes empty and the loop ends, so a
                        ' trailing partial slot is parsed exactly once.
                        oTemp = Mid(oTemp, 24)
                    End While
                    ' Find exams
                    sDefaultPatExportFile = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sArg
                    ' The path is the main data path of the active database plus the grid's file
                    ' name. bRet is tested next as the flag for whether the exam information could
                    ' be read.
                    oInfo = TempPat.GetExaminationInfo(sDefaultPatExportFile, bRet)

                    If bRet Then
                        ' aIndexArr is resized to exactly iExamFound + 1 on each match, so it ends
                        ' up holding the matched exam indexes in slots 0 to iExamFound - 1 with no
                        ' gaps.
                        ReDim aIndexArr(1)
                        iExamFound = 0
                        ' Compare exam dates
                        For i = 1 To oInfo.iExamCount
                            ' determine device
                            If GLB_DefaultPat.bDevice = oInfo.ExamInfo(i).bDevice Then
                                ' Check date / time
                                For k = 1 To iExamIndex
                                    ' Dates must match to the second. An exam is added once for
                                    ' each request slot carrying its date, so two identical slots
                                    ' list the same exam twice and count it twice.
                                    If oInfo.ExamInfo(i).dExamDate = oDefPatExamInfoTemp(k).dExamDate Then
                                        ReDim Preserve aIndexArr(iExamFound)
                                        aIndexArr(iExamFound) = oInfo.ExamInfo(i).iIndex
                                        iExamFound += 1
                                    End If
                                Next
                            End If
                        Next
                        If iExamFound > 0 Then
                            ' Delete exams
                            sRetMessage = "OK; " & CStr(iExamFound) & " EXAMS DELETED"
                            LogInfoMessage("DefaultPat : DELETE_EXAMS " & GLB_DefaultPat.sLastname & ", " & GLB_DefaultPat.sFirstname & " >" & sArg & "<")
                            ' DeleteExamination receives the bare file name from the grid cell
                            ' together with the collected indexes, not the full path built for
                            ' GetExaminationInfo.
                            TempPat.DeleteExamination(sArg, aIndexArr, False)
                        Else
                            ' This branch can only report "FAILED; 0 EXAMS FOUND". When
                            ' GetExaminationInfo reports failure, neither message is set and the
                            ' reply text stays empty.
                            sRetMessage = "FAILED; " & CStr(iExamFound) & " EXAMS FOUND"
                        End If
                    End If
                End If
                ' The reply carries the full data file path, which is still empty when the patient
                ' was not found.
                WriteReturnPat(sDefaultPatExportFile, sCommand, sRetMessage)

            ElseIf sCommand = "SYNC" Then
                ' SYNC changes nothing. It finds the patient the same way and replies OK with the
                ' full path of the patient's data file.
                sRetMessage = "FAILED"
                sDefaultPatExportFile = ""
                iExamIndex = -1

                If Main.GLB_Settings.boolDefaultPatSelectByID Then
                    For i = 0 To DataGridView_Patients.Rows.Count - 1
                        oValue = DataGridView_Patients.Rows(i).Cells("ExternalID").Value
                        If oValue.ToString.ToUpper = GLB_DefaultPat.sID.ToUpper Then
                            iExamIndex = i
                        End If
                    Next
                Else
                    iExamIndex = SearchPatientFromDataGridView(GLB_DefaultPat)
                End If

                If iExamIndex = -1 Then
                    sRetMessage = "FAILED; PATIENT NOT FOUND"
                Else
                    sRetMessage = "OK"
                    sDefaultPatExportFile = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + DataGridView_Patients.Rows(iExamIndex).Cells("FileName").Value
                End If
                WriteReturnPat(sDefaultPatExportFile, sCommand, sRetMessage)

            ElseIf sCommand = "DELETE_PAT" Then
                ' DELETE_PAT removes the patient's exam bitmaps, then the patient's database rows,
                ' then the patient data file. The reply is OK unless deleting the data file
                ' throws.
                sRetMessage = "FAILED"
                iExamIndex = -1

                If Main.GLB_Settings.boolDefaultPatSelectByID Then
                    For i = 0 To DataGridView_Patients.Rows.Count - 1
                        oValue = DataGridView_Patients.Rows(i).Cells("ExternalID").Value
                        If oValue.ToString.ToUpper = GLB_DefaultPat.sID.ToUpper Then
                            iExamIndex = i
                        End If
                    Next
                Else
                    iExamIndex = SearchPatientFromDataGridView(GLB_DefaultPat)
                End If

                If iExamIndex = -1 Then
                    sRetMessage = "FAILED; PATIENT NOT FOUND"
                Else
                    oInfo = New TempPat.Examination()
                    sDefaultPatExportFile = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + DataGridView_Patients.Rows(iExamIndex).Cells("FileName").Value
                    ' When the exam information cannot be read, the bitmap step is skipped but the
                    ' database rows and the data file are still deleted.
                    oInfo = TempPat.GetExaminationInfo(sDefaultPatExportFile, bExamExists)
                    If bExamExists Then
                        ' Delete bitmaps
                        For i = 1 To oInfo.iExamCount
                            ' Each exam's bitmap sits under the main bitmap path of the active
                            ' database. Trim removes stray spaces around the built path before
                            ' File.Exists checks it.
                            sBMPfile = Trim(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath & "\" & oInfo.ExamInfo(i).sBMPFile)
                            ' Delete file
                            If File.Exists(sBMPfile) Then
                                ' File.Delete throws on a read-only file, so that attribute is
                                ' cleared first.
                                If (File.GetAttributes(sBMPfile) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                                    File.SetAttributes(sBMPfile, FileAttributes.Normal)
                                End If
                                LogInfoMessage("DefaultPat : DELETE_PAT " & GLB_DefaultPat.sLastname & ", " & GLB_DefaultPat.sFirstname & " >" & sBMPfile & "<")
                                File.Delete(sBMPfile)
                            End If
                        Next
                    End If

                    Dim iInternalID As Integer
                    ' InternalID, not the grid row, identifies the database rows to delete.
                    iInternalID = CInt(DataGridView_Patients.Rows(iExamIndex).Cells("InternalID").Value)
                    Dim aConn = Main.GLB_Settings.getConnectionString(Main.GLB_Settings.iUsedDatabaseIndex)
                    Dim strSelect As String = "SELECT * FROM tblPatient WHERE InternalID = " & iInternalID.ToString

                    Dim aDS As New DataSet
                    Dim aDA As New OleDbDataAdapter(strSelect, aConn)
                    ' The command builder derives the DELETE statement from the SELECT, which
                    ' requires the table's key to be part of the selected columns.
                    Dim builder As New OleDbCommandBuilder(aDA)
                    aDA.Fill(aDS, "DT_Patients")

                    Dim aTable = aDS.Tables("DT_Patients")
                    ' Delete only marks each row as Deleted and leaves it in the collection, so
                    ' deleting inside For Each is allowed. The Update that follows sends one
                    ' DELETE per marked row.
                    For Each oRow As DataRow In aTable.Rows
                        oRow.Delete()
                    Next
                    aDA.Update(aDS, "DT_Patients")

                    ' A data file that is already missing still counts as success.
                    bValid = True
                    ' Delete patient file
                    If File.Exists(sDefaultPatExportFile) Then
                        Try
                            LogInfoMessage("DefaultPat : DELETE_PAT " & GLB_DefaultPat.sLastname & ", " & GLB_DefaultPat.sFirstname & " >" & sDefaultPatExportFile & "<")
                            File.Delete(sDefaultPatExportFile)
                            bValid = True
                        Catch ex As Exception
                            ExceptionMessage(ex, "Delete file failed: >" & sDefaultPatExportFile & "<", False)
                            bValid = False
                            sRetMessage = "FAILED; >" & sDefaultPatExportFile & " could not been deleted"
                        End Try
                    End If
                    If bValid Then
                        sRetMessage = "OK"
                    End If
                End If
                ' Unlike the other commands, DELETE_PAT always replies with an empty file path.
                WriteReturnPat("", sCommand, sRetMessage)

            ElseIf sCommand = "EXPORT_U12" Then

                Dim sExamFilename As String
                Dim aDefPatExamInfo() As TempPat.ExamInfo
                Dim oExp As Export
                Dim sTmp As Object
                Dim sTarget As String
                Dim sOpt As String
                Dim iCharPos As Integer
                Dim iWaitTime As Integer
                Dim bRetVal As Boolean

                ' EXPORT_U12 finds the patient by search only, even in ID mode, parses the same
                ' date slots, and passes them to Export.NoWin_ExportExamsToU12 with the export
                ' target.
                sExamFilename = ""
                sRetMessage = "FAILED"

                ' When the arguments start with a double quote, the target is the text up to the
                ' next quote, so "\"abc\" rest" gives abc. With no closing quote the whole
                ' argument text is kept, opening quote included.
                sTarget = sCommandArgs
                If Mid(sCommandArgs, 1, 1) = Chr(34) Then
                    ' iEqualSignPos is reused here to hold the closing quote's position.
                    iEqualSignPos = InStr(2, sCommandArgs, Chr(34))
                    If iEqualSignPos > 0 Then
                        sTarget = Mid(sCommandArgs, 2, iEqualSignPos - 2)
                    End If
                End If

                iExamIndex = SearchPatientFromDataGridView(GLB_DefaultPat)

                If iExamIndex = -1 Then
                    sRetMessage = "FAILED; PATIENT NOT FOUND"
                Else
                    ' Read info
                    ' Loop through all arguments to determine exam date

                    ReDim aDefPatExamInfo(1)
                    ' iCharPos counts date slots and iWaitTime holds each parsed field. As with
                    ' DELETE_EXAMS, slot 0 of aDefPatExamInfo stays unfilled.
                    oExp = New Export()
                    sTmp = GLB_DefaultPat.sCommandArgs
                    sExamFilename = DataGridView_Patients.Rows(iExamIndex).Cells("FileName").Value.ToString
                    iCharPos = 0
                    While Len(sTmp) > 0
                        iCharPos += 1
                        ReDim Preserve aDefPatExamInfo(iCharPos)
                        aDefPatExamInfo(iCharPos).bDevice = GLB_DefaultPat.bDevice
                        dDateTime = Nothing
                        ' Same 23-character slot layout as DELETE_EXAMS. Year, month and day are
                        ' added as offsets from 0001-01-01, then hour, minute and second.
                        iWaitTime = Val(Mid$(sTmp, 8, 4))
                        If iWaitTime > 1 Then dDateTime = dDateTime.AddYears(iWaitTime - 1)
                        iWaitTime = Val(Mid$(sTmp, 5, 2))
                        If iWaitTime > 1 Then dDateTime = dDateTime.AddMonths(iWaitTime - 1)
                        iWaitTime = Val(Mid$(sTmp, 2, 2))
                        If iWaitTime > 1 Then dDateTime = dDateTime.AddDays(iWaitTime - 1)
                        iWaitTime = Val(Mid$(sTmp, 13, 2))
                        If iWaitTime > 0 Then dDateTime = dDateTime.AddHours(iWaitTime)
                        iWaitTime = Val(Mid$(sTmp, 16, 2))
                        If iWaitTime > 0 Then dDateTime = dDateTime.AddMinutes(iWaitTime)
                        iWaitTime = Val(Mid$(sTmp, 19, 2))
                        If iWaitTime > 0 Then dDateTime = dDateTime.AddSeconds(iWaitTime)
                        aDefPatExamInfo(iCharPos).dExamDate = dDateTime
                        sTmp = Mid(sTmp, 24)
                    End While
                    sOpt = ""
                    ' sOpt starts empty, and whatever it holds after the export is added to the OK
                    ' reply. The file name passed in is the bare grid value, not a full path.
                    bRetVal = oExp.NoWin_ExportExamsToU12(sExamFilename, sTarget, aDefPatExamInfo, sOpt)
                    If bRetVal Then
                        sRetMessage = "OK, " & sOpt
                    End If
                End If
                ' When the patient is not found, sExamFilename is still empty, so the reply has no
                ' file name.
                WriteReturnPat(sExamFilename, sCommand, sRetMessage)

            Else
                ' In ID mode a row whose ExternalID matches is rewritten when its last name, first
                ' name (case ignored) or date of birth differs from the request. The first
                ' matching row whose data already agrees ends the search with no change.
                If Main.GLB_Settings.boolDefaultPatSelectByID Then
                    For i = 0 To DataGridView_Patients.Rows.Count - 1
                        oValue = DataGridView_Patients.Rows(i).Cells("ExternalID").Value
                        If oValue.ToString.ToUpper = GLB_DefaultPat.sID.ToUpper Then
                            iExamIndex = i

                            bNewExamInfoNeeded = False
                            If DataGridView_Patients.Rows(i).Cells("LastName").Value.ToString.ToUpper <> GLB_DefaultPat.sLastname.ToUpper Then bNewExamInfoNeeded = True
                            If DataGridView_Patients.Rows(i).Cells("FirstName").Value.ToString.ToUpper <> GLB_DefaultPat.sFirstname.ToUpper Then bNewExamInfoNeeded = True

                            If Not (DataGridView_Patients.Rows(i).Cells("DateOfBirth").Value = GLB_DefaultPat.dDOB) Then bNewExamInfoNeeded = True

                            If Not bNewExamInfoNeeded Then Exit For

                            ' Update datagridview
                            Dim oDS1 As New DataSet
                            Dim oDA1 As OleDbDataAdapter
                            Dim oCB1 As OleDbCommandBuilder

                            Dim sTmpSex As Byte
                            Dim dLastDOB As Date
                            Dim bLastInvalidNames As Byte
                            Dim iLastInternalPatID As Integer
                            Dim iLastExternalPatID As Integer
                            Dim sTmpLastName As String = ""
                            Dim sTmpFirstName As String = ""
                            Dim sTmpID As String = ""
                            Dim sTmpComment1 As String = ""
                            Dim sTmpComment2 As String = ""
                            Dim sTmpComment3 As String = ""
                            Dim sTmpComment4 As String = ""
                            Dim sTmpComment5 As String = ""

                            Dim sFileName As String = DataGridView_Patients.Rows(iExamIndex).Cells("FileName").Value
                            ' Sex, comments and the stored internal and external IDs come from the
                            ' patient data file. Only the ID, names and date of birth are then
                            ' replaced with the requested values.
                            TempPat.GetPatientInfoFromFile(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sTmpSex, sTmpLastName, sTmpFirstName, dLastDOB,
                                                           sTmpID, sTmpComment1, sTmpComment2, sTmpComment3, sTmpComment4, sTmpComment5, bLastInvalidNames, iLastInternalPatID, iLastExternalPatID)

                            Dim iTempInt As Integer
                            iTempInt = DataGridView_Patients.Rows(iExamIndex).Cells("InternalID").Value
                            ' The patient row is replaced rather than edited: the row found by
                            ' InternalID is deleted here and a new row is added further down. The
                            ' table must return a row, since Rows(0) is read without a check.
                            oDA1 = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" & Format(iTempInt, ""), GLB_objConn)
                            oCB1 = New OleDbCommandBuilder(oDA1)

                            oDA1.Fill(oDS1, "tblPatient")

                            Dim oTbl As DataTable
                            oTbl = oDS1.Tables("tblPatient")

                            oTbl.Rows(0).Delete()
                            ' A successful Update accepts the deletion, which removes that row
                            ' from the table, so the later Fill into the same table does not
                            ' resend it.
                            oDA1.Update(oDS1, "tblPatient")

                            sTmpID = GLB_DefaultPat.sID
                            sTmpLastName = GLB_DefaultPat.sLastname
                            sTmpFirstName = GLB_DefaultPat.sFirstname
                            dLastDOB = GLB_DefaultPat.dDOB

                            ' The refill loads every patient into the existing "tblPatient" table,
                            ' which gives NewRow its schema. Only the new row is in the Added
                            ' state, so the Update below inserts just that row.
                            oDA1 = New OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
                            oCB1 = New OleDbCommandBuilder(oDA1)
                            oDA1.Fill(oDS1, "tblPatient")
                            oTbl = oDS1.Tables("tblPatient")
                            Dim oRow As DataRow
                            oRow = oTbl.NewRow()

                            oRow("Sex") = sTmpSex
                            ' Empty names, IDs and comments are not assigned, which leaves those
                            ' columns at their defaults instead of writing empty strings. FileName
                            ' keeps the old name so the data file can stay in place.
                            If Len(sTmpLastName) <> 0 Then oRow("LastName") = sTmpLastName
                            If Len(sTmpFirstName) <> 0 Then oRow("FirstName") = sTmpFirstName
                            oRow("DateOfBirth") = dLastDOB
                            If Len(sTmpID) <> 0 Then oRow("ExternalID") = sTmpID
                            oRow("FileName") = sFileName
                            If Len(sTmpComment1) <> 0 Then oRow("Comment1") = sTmpComment1
                            If Len(sTmpComment2) <> 0 Then oRow("Comment2") = sTmpComment2
                            If Len(sTmpComment3) <> 0 Then oRow("Comment3") = sTmpComment3
                            If Len(sTmpComment4) <> 0 Then oRow("Comment4") = sTmpComment4
                            If Len(sTmpComment5) <> 0 Then oRow("Comment5") = sTmpComment5
                            oTbl.Rows.Add(oRow)
                            oDA1.Update(oDS1, "tblPatient")

                            sTmpID = GLB_DefaultPat.sID

                            Dim sTempFile As String
                            ' GetTempFileName creates an empty file. It is removed so that
                            ' GeneratePatientFile starts with no file at that path.
                            sTempFile = Path.GetTempFileName

                            If File.Exists(sTempFile) Then File.Delete(sTempFile)
                            TempPat.GeneratePatientFile(sTempFile, sTmpSex, sTmpLastName, sTmpFirstName, sTmpID,
                                                        sTmpComment1, sTmpComment2, sTmpComment3, sTmpComment4, sTmpComment5, dLastDOB, iLastInternalPatID, iLastExternalPatID)
                            ' The existing data file is merged with the newly generated patient
                            ' file. Afterwards the original is deleted and the merged temp file is
                            ' copied over it under the same name, so the FileName column stays
                            ' valid.
                            TempPat.MergePatFile(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sTempFile,
                                                 Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath,
                                                 Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                            LogInfoMessage("DefaultPat : NoCommand " & GLB_DefaultPat.sLastname & ", " & GLB_DefaultPat.sFirstname &
                                           " >" & Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName & "<")
                            File.Delete(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName)
                            File.Copy(sTempFile, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, True)
                            File.Delete(sTempFile)

                            ' The grid is rebound after the table change, so row positions may
                            ' have shifted. That is why the ID search below runs again from the
                            ' start.
                            ResetDataBinding("")
                            Exit For
                        End If
                    Next
                    ' This second scan takes the first row whose ExternalID matches, whether or
                    ' not a rewrite happened, and that row is the one selected below.
                    iExamIndex = -1
                    For i = 0 To DataGridView_Patients.Rows.Count - 1
                        oValue = DataGridView_Patients.Rows(i).Cells("ExternalID").Value
                        If oValue.ToString.ToUpper = GLB_DefaultPat.sID.ToUpper Then
                            iExamIndex = i
                            Exit For
                        End If
                    Next
                Else
                    ' In name mode a found patient whose ExternalID differs (case ignored) gets
                    ' the requested ID only when boolDefaultPatReplacePatID is set. Names and date
                    ' of birth are then kept from the data file.
                    iExamIndex = SearchPatientFromDataGridView(GLB_DefaultPat)

                    If iExamIndex <> -1 Then
                        ' Patiens found by name
                        If Main.GLB_Settings.boolDefaultPatReplacePatID Then
                            ' Change Patient ID, if different.
                            oValue = DataGridView_Patients.Rows(iExamIndex).Cells("ExternalID").Value
                            If oValue.ToString.ToUpper <> GLB_DefaultPat.sID.ToUpper Then
                                ' Update datagridview
                                Dim oDS1 As New DataSet
                                Dim oDA1 As OleDbDataAdapter
                                Dim oCB1 As OleDbCommandBuilder

                                Dim sTmpSex As Byte
                                Dim dLastDOB As Date
                                Dim bLastInvalidNames As Byte
                                Dim iLastInternalPatID As Integer
                                Dim iLastExternalPatID As Integer
                                Dim sTmpLastName As String = ""
                                Dim sTmpFirstName As String = ""
                                Dim sTmpID As String = ""
                                Dim sTmpComment1 As String = ""
                                Dim sTmpComment2 As String = ""
                                Dim sTmpComment3 As String = ""
                                Dim sTmpComment4 As String = ""
                                Dim sTmpComment5 As String = ""

                                Dim sFileName As String = DataGridView_Patients.Rows(iExamIndex).Cells("FileName").Value
                                TempPat.GetPatientInfoFromFile(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sTmpSex, sTmpLastName, sTmpFirstName, dLastDOB,
                                                               sTmpID, sTmpComment1, sTmpComment2, sTmpComment3, sTmpComment4, sTmpComment5, bLastInvalidNames, iLastInternalPatID, iLastExternalPatID)

                                Dim iTempInt As Integer
                                iTempInt = DataGridView_Patients.Rows(iExamIndex).Cells("InternalID").Value
                                ' The same replace-by-delete-and-insert sequence is used as in ID
                                ' mode, except that only sTmpID is overwritten with the request's
                                ' value.
                                oDA1 = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" & Format(iTempInt, ""), GLB_objConn)
                                oCB1 = New OleDbCommandBuilder(oDA1)

                                oDA1.Fill(oDS1, "tblPatient")

                                Dim oTbl As DataTable
                                oTbl = oDS1.Tables("tblPatient")

                                oTbl.Rows(0).Delete()
                                oDA1.Update(oDS1, "tblPatient")

                                sTmpID = GLB_DefaultPat.sID

                                oDA1 = New OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
                                oCB1 = New OleDbCommandBuilder(oDA1)
                                oDA1.Fill(oDS1, "tblPatient")
                                oTbl = oDS1.Tables("tblPatient")
                                Dim oRow As DataRow
                                oRow = oTbl.NewRow()

                                oRow("Sex") = sTmpSex
                                If Len(sTmpLastName) <> 0 Then oRow("LastName") = sTmpLastName
                                If Len(sTmpFirstName) <> 0 Then oRow("FirstName") = sTmpFirstName
                                oRow("DateOfBirth") = dLastDOB
                                If Len(sTmpID) <> 0 Then oRow("ExternalID") = sTmpID
                                oRow("FileName") = sFileName
                                If Len(sTmpComment1) <> 0 Then oRow("Comment1") = sTmpComment1
                                If Len(sTmpComment2) <> 0 Then oRow("Comment2") = sTmpComment2
                                If Len(sTmpComment3) <> 0 Then oRow("Comment3") = sTmpComment3
                                If Len(sTmpComment4) <> 0 Then oRow("Comment4") = sTmpComment4
                                If Len(sTmpComment5) <> 0 Then oRow("Comment5") = sTmpComment5
                                oTbl.Rows.Add(oRow)
                                oDA1.Update(oDS1, "tblPatient")

                                sTmpID = GLB_DefaultPat.sID

                                Dim sTempFile As String
                                sTempFile = Path.GetTempFileName
                                If File.Exists(sTempFile) Then File.Delete(sTempFile)
                                TempPat.GeneratePatientFile(sTempFile, sTmpSex, sTmpLastName, sTmpFirstName, sTmpID,
                                                        sTmpComment1, sTmpComment2, sTmpComment3, sTmpComment4, sTmpComment5, dLastDOB, iLastInternalPatID, iLastExternalPatID)
                                TempPat.MergePatFile(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sTempFile,
                                                     Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath,
                                                     Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                                LogInfoMessage("DefaultPat : NoCommand2 " & GLB_DefaultPat.sLastname & ", " & GLB_DefaultPat.sFirstname &
                                               " >" & Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName & "<")
                                File.Delete(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName)
                                File.Copy(sTempFile, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, True)
                                File.Delete(sTempFile)

                                ResetDataBinding("")

                                ' After rebinding, the patient is found again by the search,
                                ' because the old row index may no longer point to it.
                                iExamIndex = SearchPatientFromDataGridView(GLB_DefaultPat)
                            End If
                        End If
                    End If
                End If

                ' Selecting the row and moving the current cell to it makes UpdateExaminationView
                ' show this patient, and the device step below reads the file name from the
                ' selected row.
                If iExamIndex <> -1 Then
                    DataGridView_Patients.Rows(iExamIndex).Selected = True
                    DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(iExamIndex).Cells("LastName")
                    UpdateExaminationView(False)
                Else
                    ' Patient not found, store new patient info in edit boxes
                    ed_LastName.Text = GLB_DefaultPat.sLastname
                    ed_FirstName.Text = GLB_DefaultPat.sFirstname
                    ed_ID.Text = GLB_DefaultPat.sID

                    DateTimePicker_DOB.Value = GLB_DefaultPat.dDOB
                    TextBox_DOB.Text = GLB_DefaultPat.dDOB.ToShortDateString

                    TextBox_Option1.Text = GLB_DefaultPat.sComment1
                    TextBox_Option2.Text = GLB_DefaultPat.sComment2
                    TextBox_Option3.Text = GLB_DefaultPat.sComment3
                    TextBox_Option4.Text = GLB_DefaultPat.sComment4
                    TextBox_Option5.Text = GLB_DefaultPat.sComment5

                    ' The sex codes M, F and O map to combo positions 1, 2 and 3. Any other value,
                    ' including empty, selects position 0.
                    Select Case GLB_DefaultPat.sSex
                        Case "M"
                            ComboBox_Sex.SelectedIndex = 1
                        Case "F"
                            ComboBox_Sex.SelectedIndex = 2
                        Case "O"
                            ComboBox_Sex.SelectedIndex = 3
                        Case Else
                            ComboBox_Sex.SelectedIndex = 0
                    End Select

                    btn_SavePatient_Click(Me, EventArgs.Empty)
                End If

                ' The requested device number is looked up among the configured devices, and the
                ' last entry with that iNumber wins. A result of 0 means no device will be
                ' started.
                iDeviceIndex = 0
                ' Check device index
                For i = 1 To Devices.iDevicesCount
                    If Main.GLB_Settings.Devices.aDevices(i).iNumber = GLB_DefaultPat.bDevice Then
                        iDeviceIndex = i
                    End If
                Next

                ' A disabled device is swapped for its paired entry when that entry is enabled.
                ' The pairs are 1 with 22, 7 with 25, 8 with 24 and 10 with 21, each way round.
                ' For example, index 8 disabled with 24 enabled gives 24.
                If iDeviceIndex > 0 AndAlso Not Main.GLB_Settings.Devices.aDevices(iDeviceIndex).bEnabled Then
                    Select Case iDeviceIndex
                        Case 1
                            If Main.GLB_Settings.Devices.aDevices(22).bEnabled Then iDeviceIndex = 22
                        Case 7
                            If Main.GLB_Settings.Devices.aDevices(25).bEnabled Then iDeviceIndex = 25
                        Case 8
                            If Main.GLB_Settings.Devices.aDevices(24).bEnabled Then iDeviceIndex = 24
                        Case 10
                            If Main.GLB_Settings.Devices.aDevices(21).bEnabled Then iDeviceIndex = 21
                        Case 21
                            If Main.GLB_Settings.Devices.aDevices(10).bEnabled Then iDeviceIndex = 10
                        Case 22
                            If Main.GLB_Settings.Devices.aDevices(1).bEnabled Then iDeviceIndex = 1
                        Case 24
                            If Main.GLB_Settings.Devices.aDevices(8).bEnabled Then iDeviceIndex = 8
                        Case 25
                            If Main.GLB_Settings.Devices.aDevices(7).bEnabled Then iDeviceIndex = 7
                    End Select
                End If

                ' Index 0 is also read here when no device matched, so aDevices must have an entry
                ' at 0. This check leaves a disabled device at 0, so no device starts.
                If Not Main.GLB_Settings.Devices.aDevices(iDeviceIndex).bEnabled Then
                    iDeviceIndex = 0
                End If

                If iDeviceIndex > 0 Then
                    ' The device starts only when exactly one grid row is selected.
                    ' TextBox_FileName is filled from that row.
                    If DataGridView_Patients.SelectedRows.Count = 1 Then
                        sDefaultPatExportFile = DataGridView_Patients.SelectedRows(0).Cells("FileName").Value
                        TextBox_FileName.Text = sDefaultPatExportFile

                        oInfo = TempPat.GetExaminationInfo(Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sDefaultPatExportFile, bExamExists)
                        iExamNumber = 0

                        If bExamExists Then
                            For i = 1 To oInfo.iExamCount
                                ' The exam to open is the last one that is not deleted, whose
                                ' device passes DeviceNumberValid for the requested device, and
                                ' whose date equals dateExamPointer according to
                                ' Export.CompareDatesEqual. When no exam qualifies, iExamNumber
                                ' stays 0.
                                If (TempPat.DeviceNumberValid(oInfo.ExamInfo(i).bDevice, GLB_DefaultPat.bDevice, False, True)) Then
                                    If Not oInfo.ExamInfo(i).boolIsDeleted Then
                                        If Export.CompareDatesEqual(oInfo.ExamInfo(i).dExamDate, GLB_DefaultPat.dateExamPointer) Then
                                            iExamNumber = i
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' Setting sFile here marks this info file for deletion after StartDevice
                        ' returns. Any old copy is removed first so that a request without DICOM
                        ' text leaves no file from an earlier run.
                        sFile = sExePath & "\MWLDCMGO.nfo"
                        If File.Exists(sFile) Then File.Delete(sFile)
                        Dim sData As String
                        If GLB_DefaultPat.sDICOM <> "" Then
                            Dim fs As FileStream = New FileStream(sFile, FileMode.Create, FileAccess.Write)
                            Dim reader As StreamWriter = New StreamWriter(fs)

                            ' Each non-empty line returned by ParseDICOM is written as its own
                            ' line. Closing the writer before the stream flushes the buffered text
                            ' to disk.
                            For Each sData In ParseDICOM(GLB_DefaultPat.sDICOM)
                                If sData <> "" Then
                                    reader.WriteLine(sData)
                                End If
                            Next
                            reader.Close()
                            fs.Close()
                        End If

                        ' With no matching exam, the device starts with False and -1 for the exam.
                        ' Otherwise it starts with True and the chosen exam number.
                        If iExamNumber = 0 Then
                            StartDevice(iDeviceIndex, False, -1, 0, True, False, Nothing)
                        Else
                            StartDevice(iDeviceIndex, True, iExamNumber, 0, True, False, Nothing)
                        End If
                    End If
                End If
            End If

            ' The request file is removed after every command, whether or not it succeeded, so it
            ' is processed only once.
            File.Delete(sExePath & "\default.pat")

            ' sFile is set only in the device-start path, so the info file exists only while
            ' StartDevice runs and is gone once this method returns.
            If sFile <> "" Then
                If File.Exists(sFile) Then
                    File.Delete(sFile)  ' Delete last mwldcmgo.nfo file
                End If
            End If

            ' A request with device number 0 returns False even when its command succeeded.
            If GLB_DefaultPat.bDevice <> 0 Then
                ManageDefaultPat = True
            End If

        End If

    End Function

End Class
