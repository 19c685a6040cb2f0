Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class TempPat


    ''' <summary>
    ''' Returns the text after the last backslash, forward slash or colon, so "C:\IMG\A1.BMP" gives
    ''' "A1.BMP". With no separator, LastIndexOfAny gives -1 and the whole string is kept. A name
    ''' that trims to "." or ".." returns "", so it can never point at a folder.
    ''' </summary>
    Private Shared Function BitmapNameOnly(ByVal sName As String) As String
        Dim iPos As Integer = sName.LastIndexOfAny(New Char() {"\"c, "/"c, ":"c})
        Dim sResult As String = sName.Substring(iPos + 1)
        If sResult.Trim() = "." OrElse sResult.Trim() = ".." Then Return ""
        Return sResult
    End Function

    ''' <summary>
    ''' Reads the whole file into bSourceBuffer and fills SourceExam from index 1 upward, one entry
    ''' per record, with index 0 left unused. It returns the number of entries. Both arrays are
    ''' passed ByRef and are later handed to updateExistingExams and addNewExams, which locate each
    ''' record's bytes through iPointer and iLength.
    ''' </summary>
    Public Shared Function AnalysePatFile(ByVal sSourceFile As String, ByRef bSourceBuffer As Byte(), ByRef SourceExam() As ExaminationInfo) As Integer
        Dim iSourceCount As Integer = 0
        Dim bTopoCP As Byte
        Dim i, j, iDataStart As Integer
        Dim iYear, iMonth As Integer
        Dim iTempYear As Integer
        Dim sTempMonth As String

        ' Return Nothing in an Integer function yields 0, so a missing file reports zero exams and
        ' leaves both ByRef arguments unchanged.
        If Not File.Exists(sSourceFile) Then
            PatientDataManagement.LogInfoMessage("AnalysePatFile: File does not exist: " & sSourceFile)
            Return Nothing
        End If

        ' templ, the file length, is also the bound of the record walk below.
        Dim fs As New FileStream(sSourceFile, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(fs)
        Dim templ As Integer
        templ = CInt(br.BaseStream.Length)
        bSourceBuffer = br.ReadBytes(templ)
        br.Close()
        fs.Close()

        ' Keeps only ASCII digits (48 to 57) from header bytes 64 to 74 and skips every other
        ' byte. A file shorter than 75 bytes throws here.
        sTempMonth = ""
        For i = 64 To 74
            If bSourceBuffer(i) > 47 And bSourceBuffer(i) < 58 Then sTempMonth = sTempMonth & Chr(bSourceBuffer(i))
        Next i

        ' Digits 7 and 8 give the header century and digits 5 and 6 give iMonth. Val of a short or
        ' empty string returns 0.
        iTempYear = CInt(Val(Mid(sTempMonth, 7, 2)))
        iMonth = CInt(Val(Mid(sTempMonth, 5, 2)))
        ' With no century digits in the header, 19 is assumed.
        If iTempYear = 0 Then iTempYear = 19

        iSourceCount = 0
        ' Records begin after the 0x400-byte header and follow each other without gaps.
        iDataStart = &H400
        While iDataStart < templ
            iSourceCount += 1
            ' The upper bound is kept one above the count, so the array always has one spare entry
            ' past the last exam.
            ReDim Preserve SourceExam(iSourceCount + 1)

            SourceExam(iSourceCount).iPointer = iDataStart
            SourceExam(iSourceCount).iIndex = iSourceCount
            SourceExam(iSourceCount).bIsDeleted = False
            ' And with &HFFFFFFFF (-1) leaves the byte as it is, so any nonzero byte at +5 marks
            ' the record deleted.
            If (bSourceBuffer(iDataStart + 5) And &HFFFFFFFF) <> 0 Then SourceExam(iSourceCount).bIsDeleted = True
            bTopoCP = bSourceBuffer(iDataStart + 6)
            ' A page count of 0 would give length 0, and iDataStart would never advance. The walk
            ' stops instead, but iSourceCount was already raised, so the returned count includes
            ' this entry with only its pointer, index and deletion flag set.
            If bTopoCP = 0 Then
                PatientDataManagement.LogInfoMessage("AnalysePatFile: PageCount=0. iSourceCount=" & CStr(iSourceCount) & "Merge canceled")
                MessageBox.Show("Error: Invalid PageCount.")
                Exit While
            End If
            ' Records are whole 256-byte pages, so a count of 4 gives 1024 bytes.
            SourceExam(iSourceCount).iLength = CInt(bTopoCP) * 256
            SourceExam(iSourceCount).bDeviceNumber = bSourceBuffer(iDataStart + 9)
            ' dDate starts at 1 January of year 1. Every field below is added as an offset, which
            ' is why the year, month and day bytes have 1 subtracted.
            SourceExam(iSourceCount).dDate = New System.DateTime
            SourceExam(iSourceCount).bSaved = False
            SourceExam(iSourceCount).bHasChanged = False
            ' Bit 0 of byte +7 is the changed flag. updateExistingExams clears it in the source
            ' buffer when it writes the exam.
            If (bSourceBuffer(iDataStart + 7) And 1) = 1 Then SourceExam(iSourceCount).bHasChanged = True

            ' Byte +13 is the year within the century. A value of 98 adds 97 years, giving year
            ' 98.
            If bSourceBuffer(iDataStart + 13) > 0 Then SourceExam(iSourceCount).dDate = SourceExam(iSourceCount).dDate.AddYears(CInt(bSourceBuffer(iDataStart + 13)) - 1)
            iYear = 0
            ' The century comes from the record where the device type provides it. Devices 11, 12
            ' and 24 read byte +14 or byte +80 depending on byte +89, and devices 21 and 22 read
            ' byte +14. Any other device keeps 0 and falls back to the header below.
            Select Case bSourceBuffer(iDataStart + 9)
                Case 11, 12, 24
                    If bSourceBuffer(iDataStart + 89) > 1 And bSourceBuffer(iDataStart + 89) <> 255 Then 'variable Format
                        iYear = bSourceBuffer(iDataStart + 14)
                    Else
                        iYear = bSourceBuffer(iDataStart + 80)
                    End If
                Case 21, 22
                    iYear = bSourceBuffer(iDataStart + 14)
            End Select
            ' Without a record century, the header century is used, raised by one when iMonth is
            ' greater than the record's byte +13.
            If iYear = 0 Then
                If iMonth > bSourceBuffer(iDataStart + 13) Then
                    iYear = iTempYear + 1
                Else
                    iYear = iTempYear
                End If
            End If

            iYear = iYear * 100
            If bSourceBuffer(iDataStart + 13) = 0 Then iYear = iYear - 1
            SourceExam(iSourceCount).dDate = SourceExam(iSourceCount).dDate.AddYears(iYear)
            ' Month and day are 1-based bytes, so a month of 3 adds 2 months to January, giving
            ' March. A zero byte adds nothing.
            If bSourceBuffer(iDataStart + 12) > 0 Then SourceExam(iSourceCount).dDate = SourceExam(iSourceCount).dDate.AddMonths(CInt(bSourceBuffer(iDataStart + 12)) - 1)
            If bSourceBuffer(iDataStart + 11) > 0 Then SourceExam(iSourceCount).dDate = SourceExam(iSourceCount).dDate.AddDays(CDbl(CInt(bSourceBuffer(iDataStart + 11)) - 1))
            SourceExam(iSourceCount).dDate = SourceExam(iSourceCount).dDate.AddHours(CDbl(bSourceBuffer(iDataStart + 28)))
            SourceExam(iSourceCount).dDate = SourceExam(iSourceCount).dDate.AddMinutes(CDbl(bSourceBuffer(iDataStart + 29)))
            SourceExam(iSourceCount).dDate = SourceExam(iSourceCount).dDate.AddSeconds(CDbl(bSourceBuffer(iDataStart + 30)))
            Select Case SourceExam(iSourceCount).bDeviceNumber
                Case 18
                    ' For device 18 only, byte +132 counts hundredths of a second, each worth 10
                    ' ms.
                    SourceExam(iSourceCount).dDate = SourceExam(iSourceCount).dDate.AddMilliseconds(bSourceBuffer(iDataStart + 132) * 10)
            End Select

            ' Numbers exams that share an identical timestamp as 0, 1, 2 in file order, regardless
            ' of device. Date, this index and device number together are the key
            ' updateExistingExams uses to pair source and target exams.
            SourceExam(iSourceCount).iDateIndex = 0
            For i = 1 To iSourceCount - 1
                If SourceExam(iSourceCount).dDate = SourceExam(i).dDate Then SourceExam(iSourceCount).iDateIndex += 1
            Next i
            SourceExam(iSourceCount).sBMPFile = ""
            If DeviceHasBitmaps(bSourceBuffer(iDataStart + 9)) Then
                Dim sTemp As String = ""
                Dim j2 As Integer
                Dim iPathStartsAt As Integer

                sTemp = ""
                Select Case bSourceBuffer(iDataStart + 9)
                    Case 11, 12, 24
                        ' For devices 11, 12 and 24 the name is at most 12 bytes from +62, ending
                        ' at the first zero byte. It is read only when byte +89 is above 1, and
                        ' sBMPFileWithOriginalPath is not assigned in this branch.
                        If bSourceBuffer(iDataStart + 89) > 1 Then
                            For j = iDataStart + 62 To iDataStart + 73
                                If bSourceBuffer(j) = 0 Then Exit For
                                sTemp = sTemp & Chr(bSourceBuffer(j))
                            Next
                        End If
                    Case Else
                        ' Byte +31 holds the path length, read from offset +32 but never past
                        ' offset +128. A length of 20 reads +32 to +51, and a length of 0 reads
                        ' nothing.
                        j2 = iDataStart + Math.Min(128, 32 + bSourceBuffer(iDataStart + 31) - 1)
                        For j = iDataStart + 32 To j2
                            If bSourceBuffer(j) = 0 Then Exit For
                            sTemp = sTemp & Chr(bSourceBuffer(j))
                        Next
                        ' The full stored path is kept here so that addNewExams can fall back to
                        ' the original location when the bitmap is missing from the source folder.
                        SourceExam(iSourceCount).sBMPFileWithOriginalPath = sTemp

                        iPathStartsAt = InStrRev(sTemp, "\")
                        If iPathStartsAt > 0 Then
                            sTemp = Mid(sTemp, iPathStartsAt + 1)
                        End If
                End Select
                ' BitmapNameOnly also strips forward slashes and drive colons, which the backslash
                ' cut above leaves in place.
                SourceExam(iSourceCount).sBMPFile = BitmapNameOnly(sTemp)
            End If

            ' Jumps to the next record by this record's page length.
            iDataStart += SourceExam(iSourceCount).iLength
        End While
        Return iSourceCount
    End Function
    ''' <summary>
    ''' Writes every target exam to binaryWriter in target order. A target exam is replaced by the
    ''' matching source exam when that source exam has its changed flag set and is selected by
    ''' iExamNr, where Nothing selects all. It returns StoringNeeded if any replacement was written
    ''' and Failed on an exception.
    ''' </summary>
    Public Shared Function updateExistingExams(ByVal binaryWriter As BinaryWriter, ByVal SourceExam() As ExaminationInfo, ByVal iSourceCount As Integer,
                                               ByVal TargetExam() As ExaminationInfo, ByVal iTargetCount As Integer, ByVal bSourceBuffer As Byte(),
                                               ByVal bTargetBuffer As Byte(), ByVal iExamNr() As Integer) As MergePatErrorCode
        Dim retVal As MergePatErrorCode = MergePatErrorCode.None
        Dim i, j, iIdxToSave, iNr As Integer

        Try
            For i = 1 To iTargetCount
                'Find matching Source-Exam
                iIdxToSave = 0
                For j = 1 To iSourceCount
                    ' A match needs the same timestamp, the same duplicate index from
                    ' AnalysePatFile and the same device number.
                    If TargetExam(i).dDate = SourceExam(j).dDate And TargetExam(i).iDateIndex = SourceExam(j).iDateIndex And TargetExam(i).bDeviceNumber = SourceExam(j).bDeviceNumber Then
                        ' If several source exams match, the last qualifying one wins. A match
                        ' that does not qualify is still marked saved, so addNewExams will not
                        ' append it as a new exam.
                        If SourceExam(j).bHasChanged AndAlso (iExamNr Is Nothing OrElse Array.IndexOf(iExamNr, SourceExam(j).iIndex) >= 0) Then
                            iIdxToSave = j
                        Else
                            SourceExam(j).bSaved = True
                        End If
                    End If
                Next
                If iIdxToSave = 0 Then
                    ' With no qualifying source exam, the target record is copied byte for byte.
                    binaryWriter.Write(bTargetBuffer, TargetExam(i).iPointer, TargetExam(i).iLength)
                Else
                    retVal = MergePatErrorCode.StoringNeeded
                    SourceExam(iIdxToSave).bSaved = True
                    ' Clears the changed bit in the caller's source buffer, because arrays are
                    ' passed by reference. The written record therefore no longer carries the
                    ' flag.
                    bSourceBuffer(SourceExam(iIdxToSave).iPointer + 7) = (bSourceBuffer(SourceExam(iIdxToSave).iPointer + 7) And &HFE)
                    If iExamNr Is Nothing Then
                        binaryWriter.Write(bSourceBuffer, SourceExam(iIdxToSave).iPointer, SourceExam(iIdxToSave).iLength)
                    Else
                        ' The record is written once for each occurrence of its index in iExamNr,
                        ' so a repeated number writes it again.
                        For Each iNr In iExamNr
                            If iNr = SourceExam(iIdxToSave).iIndex Then
                                binaryWriter.Write(bSourceBuffer, SourceExam(iIdxToSave).iPointer, SourceExam(iIdxToSave).iLength)
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            ' Output already written stays in the writer, and the caller only sees Failed.
            PatientDataManagement.ExceptionMessage(ex, "updateExistingExams failed.", True)
            retVal = MergePatErrorCode.Failed
        End Try
        Return retVal
    End Function
    ''' <summary>
    ''' Appends every source exam that updateExistingExams did not mark saved and brings its bitmap
    ''' into sTargetBMPPath. Before a record is written, its bitmap reference in bSourceBuffer is
    ''' rewritten through PatchBMPPointer. When sAddExportPath is set, exams of bitmap devices are
    ''' also written to a separate file there. It returns StoringNeeded once any exam is taken and
    ''' Failed on an exception.
    ''' </summary>
    Public Shared Function addNewExams(ByVal binaryWriter As BinaryWriter, ByVal sSourceFile As String, ByVal SourceExam() As ExaminationInfo,
                                       ByVal iSourceCount As Integer, ByVal TargetExam() As ExaminationInfo, ByVal iTargetCount As Integer,
                                       ByVal bSourceBuffer As Byte(), ByVal bTargetBuffer As Byte(), ByVal sSourceBMPPath As String, ByVal sTargetBMPPath As String, ByVal iExamNr() As Integer,
                                       ByVal sAddExportPath As String, ByVal boolIncludeBitmaps As Boolean, ByVal boolMergeIsTempPatDat As Boolean, ByVal boolCheckOriginalBitmapPath As Boolean,
                                       ByVal patchPatientHeaderInBinary As Boolean, ByVal boolMergeWithValidAttachmentOnly As Boolean) As MergePatErrorCode

        Dim retVal As MergePatErrorCode = MergePatErrorCode.None
        Dim bSourceExamExists As Boolean = False
        Dim fs As FileStream
        Dim bw As BinaryWriter
        Dim sSingleBMPFile As String
        ' Builds one log line with every input that affects the merge, for tracing a merge
        ' afterwards.
        Dim sQueryInfoMessage As String = "sSourceFile=""" & sSourceFile & """"
        Dim iError As Integer
        Dim newPath As String
        Dim i As Integer
        sQueryInfoMessage &= ", iSourceCount=" & iSourceCount
        For i = 1 To iSourceCount
            sQueryInfoMessage &= ", SourceExam(" & i & ").bHasChanged=" & SourceExam(i).bHasChanged & ", SourceExam(i).sBMPFile" & SourceExam(i).sBMPFile
        Next i
        sQueryInfoMessage &= ", iTargetCount=" & iTargetCount
        For i = 1 To iTargetCount
            sQueryInfoMessage &= ", TargetExam(" & i & ").bHasChanged=" & TargetExam(i).bHasChanged & ", TargetExam(i).sBMPFile" & TargetExam(i).sBMPFile
        Next i
        sQueryInfoMessage &= ", sSourceBMPPath=>" & sSourceBMPPath & "<"
        sQueryInfoMessage &= ", sTargetBMPPath=>" & sTargetBMPPath & "<"
        sQueryInfoMessage &= ", boolIncludeBitmaps=" & boolIncludeBitmaps
        sQueryInfoMessage &= ", boolMergeIsTempPatDat=" & boolMergeIsTempPatDat
        sQueryInfoMessage &= ", boolCheckOriginalBitmapPath=" & boolCheckOriginalBitmapPath
        sQueryInfoMessage &= ", patchPatientHeaderInBinary=" & patchPatientHeaderInBinary
        If iExamNr Is Nothing Then
            sQueryInfoMessage &= ", iExamNr=Nothing"
        End If
        PatientDataManagement.LogInfoMessage("Call addNewExams: " & sQueryInfoMessage)
        Try
            For i = 1 To iSourceCount
                If SourceExam(i).bSaved = False Then
                    Dim bPatInfoExists As Boolean = False
                    bPatInfoExists = File.Exists(sSourceBMPPath + SourceExam(i).sBMPFile)
                    ' This check looks only in sSourceBMPPath, not at the original path. The
                    ' patient data is read only to put the patient ID into the skip message.
                    If DeviceHasBitmaps(SourceExam(i).bDeviceNumber) And bPatInfoExists = False And boolMergeWithValidAttachmentOnly = True Then
                        Dim iTomoFileCount As Integer
                        Dim iBMPFileCount As Integer
                        Dim bLastChanged As Byte
                        Dim bHasTomoFile As Boolean
                        Dim datBirthDay As System.DateTime
                        Dim sLastName As Object = ""
                        Dim sFirstName As Object = ""
                        Dim sPatId As Object = ""
                        Dim sMidName As Object = ""
                        Dim sTitle As Object = ""
                        Dim sSex As Object = ""
                        Dim sDesLength As Object = ""
                        Dim sOperatorId As String = ""
                        'Patient require that only exams that contains exam are included in merge.
                        Call GetPatientInfoFromFile(sSourceFile, bLastChanged, sLastName, sFirstName, datBirthDay, sPatId, sMidName, sTitle, sSex, sDesLength, sOperatorId, bHasTomoFile, iBMPFileCount, iTomoFileCount)
                        sQueryInfoMessage = "Attachment does not exist. PatID: >" & sPatId & "<, Exam skipped: " & SourceExam(i).dDate
                        Call PatientDataManagement.LogInfoMessage("Call addNewExams: " & sQueryInfoMessage)
                        Continue For
                    End If

                    ' This is set before any write, so it signals StoringNeeded even if the bounds
                    ' check below later rejects the record.
                    retVal = MergePatErrorCode.StoringNeeded
                    ' Nothing means every unsaved exam, while a list limits the work to exams
                    ' whose iIndex appears in it (the Else branch).
                    If iExamNr Is Nothing Then
                        If sAddExportPath <> "" Then
                            Dim sTargetPath As String
                            Dim sDATFilename As String
                            Dim sBMPSourceFilename As String
                            Dim newBmpPath As String
                            Dim arrayWithPointerPatched As Byte()
                            Dim success2 As Boolean = False
                            ' Repeats the export step after an exception until it succeeds or the
                            ' user chooses Cancel. Because bSourceExamExists is already true after
                            ' a failure, a retry does not create a second export file.
                            Do
                                Try
                                    ' The export file is created only for the first exported exam.
                                    ' It starts with the target's 0x400-byte header and stays open
                                    ' until the close after the loop.
                                    If bSourceExamExists = False Then
                                        sTargetPath = sAddExportPath & "\TOPO.DAT\"
                                        If Not Directory.Exists(sTargetPath) Then
                                            Directory.CreateDirectory(sTargetPath)
                                        End If
                                        sDATFilename = CreateNewFile(sTargetPath, "", "bin")
                                        fs = New FileStream(sDATFilename, FileMode.Create, FileAccess.Write)
                                        bw = New BinaryWriter(fs)
                                        bw.Write(bTargetBuffer, 0, &H400)
                                        bSourceExamExists = True
                                    End If

                                    If DeviceHasBitmaps(SourceExam(i).bDeviceNumber) Then
                                        sTargetPath = sAddExportPath & "\TOPO.BMP\"
                                        If Not Directory.Exists(sTargetPath) Then
                                            Directory.CreateDirectory(sTargetPath)
                                        End If
                                        ' Only the last three characters of the bitmap name, its
                                        ' extension, are passed on for the new export name.
                                        newBmpPath = CreateNewBMPName(sTargetPath, Right(SourceExam(i).sBMPFile, 3))

                                        sBMPSourceFilename = SourceExam(i).sBMPFileWithOriginalPath

                                        ' The original path is tried first, and the file in the
                                        ' source folder is used only when the original is missing.
                                        If Not File.Exists(sBMPSourceFilename) Then
                                            sBMPSourceFilename = sSourceBMPPath + SourceExam(i).sBMPFile
                                        End If

                                        If bSourceExamExists Then
                                            If File.Exists(sBMPSourceFilename) Then
                                                File.Copy(sBMPSourceFilename, newBmpPath)

                                                ' The record is copied so that PatchBMPPointer
                                                ' changes only the exported copy, not bSourceBuffer,
                                                ' which is patched separately for the target below.
                                                ' The array gets iLength + 1 elements, but only
                                                ' iLength bytes are written.
                                                ReDim arrayWithPointerPatched(SourceExam(i).iLength)
                                                Array.Copy(bSourceBuffer, SourceExam(i).iPointer, arrayWithPointerPatched, 0, SourceExam(i).iLength)
                                                PatchBMPPointer(arrayWithPointerPatched, 0, newBmpPath)
                                                bw.Write(arrayWithPointerPatched, 0, SourceExam(i).iLength)
                                            Else
                                                ' When the bitmap is missing the record is left out
                                                ' of the export file, but it is still merged into
                                                ' the target below.
                                                PatientDataManagement.LogInfoMessage("AddExport Warning. File: >" & sBMPSourceFilename & "< does not exist")
                                            End If
                                        End If
                                    End If
                                    success2 = True
                                Catch ex2 As Exception
                                    PatientDataManagement.ExceptionMessage(ex2, "Export failed", False)
                                    Dim result As Integer = MessageBox.Show(ex2.Message, "", MessageBoxButtons.RetryCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button2)
                                    If result = DialogResult.Cancel Then
                                        success2 = True
                                    End If
                                End Try

                            Loop Until success2 = True
                        End If ' ExportPath 


                        If SourceExam(i).sBMPFile <> "" Then
                            ' For a temporary patient file no bitmap is copied and the pointer is
                            ' left unchanged. A missing source bitmap only raises a warning.
                            If boolMergeIsTempPatDat Then
                                If System.IO.File.Exists(sSourceBMPPath & SourceExam(i).sBMPFile) = False Then
                                    If Trim(SourceExam(i).sBMPFile) <> "" Then
                                        PatientDataManagement.LogInfoMessage("Temp_pat.dat Warning: >" & sSourceBMPPath & SourceExam(i).sBMPFile & "< does not exist")
                                        MessageBox.Show(">" & sSourceBMPPath & SourceExam(i).sBMPFile & "< does not exist", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    End If
                                End If
                            Else
                                ' When the name already exists in the target folder, a new name is
                                ' generated, the pointer is set to it, and the bitmap is copied
                                ' without overwriting.
                                If File.Exists(sTargetBMPPath & SourceExam(i).sBMPFile) Then
                                    sSingleBMPFile = CreateNewBMPName(sTargetBMPPath, Microsoft.VisualBasic.Right(SourceExam(i).sBMPFile, 3))
                                    PatchBMPPointer(bSourceBuffer, SourceExam(i).iPointer, sSingleBMPFile)
                                    If boolIncludeBitmaps = True Then
                                        If File.Exists(sSourceBMPPath & SourceExam(i).sBMPFile) Then
                                            File.Copy(sSourceBMPPath & SourceExam(i).sBMPFile, sSingleBMPFile)
                                            If patchPatientHeaderInBinary Then
                                                PatchBitmapFile(SourceExam(i).bDeviceNumber, bTargetBuffer, sSingleBMPFile)
                                            End If
                                            Try
                                                ' Clearing attributes such as read-only is
                                                ' attempted, and any failure is ignored.
                                                File.SetAttributes(sSingleBMPFile, FileAttributes.Normal)
                                            Catch ex As Exception

                                            End Try
                                            ' After a successful copy from the source folder, this
                                            ' skips the fallback to the original path.
                                            GoTo Merge
                                        End If
                                        If boolCheckOriginalBitmapPath Then
                                            If File.Exists(SourceExam(i).sBMPFileWithOriginalPath) Then
                                                File.Copy(SourceExam(i).sBMPFileWithOriginalPath, sSingleBMPFile)
                                                If patchPatientHeaderInBinary Then
                                                    PatchBitmapFile(SourceExam(i).bDeviceNumber, bTargetBuffer, sSingleBMPFile)
                                                End If
                                                Try
                                                    File.SetAttributes(sSingleBMPFile, FileAttributes.Normal)
                                                Catch ex As Exception

                                                End Try
                                            End If
                                        End If
                                    End If
Merge:
                                Else
                                    ' With no name clash, the bitmap keeps its name and is copied
                                    ' with overwrite allowed.
                                    If File.Exists(sSourceBMPPath & SourceExam(i).sBMPFile) Then
                                        PatchBMPPointer(bSourceBuffer, SourceExam(i).iPointer, sTargetBMPPath & SourceExam(i).sBMPFile)
                                        If boolIncludeBitmaps = True Then
                                            File.Copy(sSourceBMPPath & SourceExam(i).sBMPFile, sTargetBMPPath & SourceExam(i).sBMPFile, True)
                                            If patchPatientHeaderInBinary Then
                                                PatchBitmapFile(SourceExam(i).bDeviceNumber, bTargetBuffer, sTargetBMPPath & SourceExam(i).sBMPFile)
                                            End If
                                            Try
                                                File.SetAttributes(sTargetBMPPath & SourceExam(i).sBMPFile, FileAttributes.Normal)

                                            Catch ex As Exception

                                            End Try
                                        End If
                                    Else
                                        ' The pointer is set to the target path even if no file
                                        ' gets copied there, for example when bitmaps are excluded
                                        ' or the original path is also missing.
                                        If boolCheckOriginalBitmapPath Then
                                            newPath = sTargetBMPPath & SourceExam(i).sBMPFile
                                            ' Set pointer to path and set length
                                            PatchBMPPointer(bSourceBuffer, SourceExam(i).iPointer, newPath)
                                            If boolIncludeBitmaps AndAlso File.Exists(SourceExam(i).sBMPFileWithOriginalPath) Then
                                                Dim temp As Object

                                                If sAddExportPath <> "" Then
                                                    temp = sAddExportPath & "\TOPO.BMP\test.bmp"
                                                    File.Copy(SourceExam(i).sBMPFileWithOriginalPath, newPath)
                                                End If
                                                File.Copy(SourceExam(i).sBMPFileWithOriginalPath, newPath, True)
                                                If patchPatientHeaderInBinary Then
                                                    PatchBitmapFile(SourceExam(i).bDeviceNumber, bTargetBuffer, newPath)
                                                End If
                                                Try
                                                    File.SetAttributes(newPath, FileAttributes.Normal)
                                                Catch ex As Exception
                                                End Try
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' A record that would run past the end of the buffer is reported and not
                        ' written.
                        If bSourceBuffer.Length < SourceExam(i).iPointer + SourceExam(i).iLength Then
                            PatientDataManagement.LogInfoMessage("Error in Patientfile: " + ControlChars.Quote + sSourceFile + ControlChars.Quote)
                            MessageBox.Show("Error in Patientfile: " + ControlChars.Quote + sSourceFile + ControlChars.Quote)
                        Else
                            binaryWriter.Write(bSourceBuffer, SourceExam(i).iPointer, SourceExam(i).iLength)
                        End If
                    Else
                        ' Writes the exam once for each entry of iExamNr equal to its index. This
                        ' path does no export and no temporary-file warning.
                        For Each iError In iExamNr
                            If iError = SourceExam(i).iIndex Then
                                If SourceExam(i).sBMPFile <> "" Then
                                    If boolMergeIsTempPatDat = False Then
                                        If File.Exists(sTargetBMPPath & SourceExam(i).sBMPFile) Then
                                            sSingleBMPFile = CreateNewBMPName(sTargetBMPPath, Microsoft.VisualBasic.Right(SourceExam(i).sBMPFile, 3))
                                            PatchBMPPointer(bSourceBuffer, SourceExam(i).iPointer, sSingleBMPFile)
                                            If boolIncludeBitmaps = True Then
                                                If File.Exists(sSourceBMPPath & SourceExam(i).sBMPFile) Then
                                                    File.Copy(sSourceBMPPath & SourceExam(i).sBMPFile, sSingleBMPFile)
                                                    If patchPatientHeaderInBinary Then
                                                        PatchBitmapFile(SourceExam(i).bDeviceNumber, bTargetBuffer, sSingleBMPFile)
                                                    End If
                                                    Try
                                                        File.SetAttributes(sSingleBMPFile, FileAttributes.Normal)
                                                    Catch ex As Exception

                                                    End Try
                                                End If
                                            End If
                                        Else
                                            If File.Exists(sSourceBMPPath & SourceExam(i).sBMPFile) Then
                                                PatchBMPPointer(bSourceBuffer, SourceExam(i).iPointer, sTargetBMPPath & SourceExam(i).sBMPFile)
                                                If boolIncludeBitmaps = True Then
                                                    File.Copy(sSourceBMPPath & SourceExam(i).sBMPFile, sTargetBMPPath & SourceExam(i).sBMPFile, True)
                                                    If patchPatientHeaderInBinary Then
                                                        PatchBitmapFile(SourceExam(i).bDeviceNumber, bTargetBuffer, sTargetBMPPath & SourceExam(i).sBMPFile)
                                                    End If
                                                    Try
                                                        File.SetAttributes(sTargetBMPPath & SourceExam(i).sBMPFile, FileAttributes.Normal)
                                                    Catch ex As Exception

                                                    End Try
                                                End If
                                            Else
                                                ' The warning is skipped for names that are only
                                                ' blanks.
                                                If Trim(SourceExam(i).sBMPFile) <> "" Then
                                                    PatientDataManagement.LogInfoMessage("MergePat: Bitmapfile > " & SourceExam(i).sBMPFile & " < does Not exist")
                                                    MessageBox.Show("Bitmapfile >" & sSourceBMPPath & SourceExam(i).sBMPFile & "< does not exist")
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                binaryWriter.Write(bSourceBuffer, SourceExam(i).iPointer, SourceExam(i).iLength)
                            End If
                        Next
                    End If
                End If
            Next

            ' The export file is open only if an exam reached the export step, and only then is it
            ' closed here.
            If bSourceExamExists = True Then
                bw.Close()
                fs.Close()
            End If

        Catch ex As Exception
            ' On any exception the export writer is not closed here, and already written output
            ' stays in binaryWriter.
            PatientDataManagement.ExceptionMessage(ex, "addNewExams failed.", True)
            retVal = MergePatErrorCode.Failed
        End Try
        PatientDataManagement.LogInfoMessage("Finished addNewExams")
        Return retVal
    End Function

End Class
