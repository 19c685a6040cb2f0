' Merges examinations from one patient data file into another, and adds helpers that build
' fixed-length name, date and number codes and map text between code pages and character sets.
' MergePatFile reads both files, copies the target's first 1024 bytes into a temp file, and lets
' updateExistingExams and then addNewExams write into it through one BinaryWriter. When the merge
' reports StoringNeeded, the temp file replaces the target, and the audit log is written before
' that step. The hash, code-page and character-check functions are standalone shared helpers that
' keep no shared state.
Imports System.IO
Imports System.Text
Imports GWLIB21
Partial Public Class TempPat
    ''' <summary>
    ''' Normalises both bitmap folders, analyses source and target, builds the merged file in a temp
    ''' file and, when storing is needed and the size check passes, overwrites sTargetFile with it.
    ''' When iExamNr is Nothing, audit logging covers every source examination; otherwise it covers
    ''' only the listed indices. The temp file is deleted at the end whatever the outcome, so a
    ''' caller never sees partial output in sTargetFile.
    ''' </summary>
    Public Shared Sub MergePatFile(
                       ByVal sSourceFile As String, ByVal sTargetFile As String, ByVal sSourceBMPPath As String, ByVal sTargetBMPPath As String,
                       Optional ByVal iExamNr() As Integer = Nothing, Optional ByVal boolIncludeBitmaps As Boolean = True,
                       Optional ByVal boolMergeIsTempPatDat As Boolean = False, Optional ByVal boolCheckOriginalBitmapPath As Boolean = False,
                       Optional ByVal boolRemoveSourceExam As Boolean = False, Optional ByVal sAddExportPath As String = "",
                       Optional ByVal patchPatientHeaderInBinary As Boolean = False, Optional ByVal boolMergeWithValidAttachmentOnly As Boolean = False,
                       Optional ByVal auditLogMode As MergePatAuditLogMode = MergePatAuditLogMode.NoLog)
        Dim eErrorCode As MergePatErrorCode
        Dim sTargetBuf() As Byte, sSourceBuf() As Byte
        Dim BW As BinaryWriter
        Dim fs As FileStream
        Dim iSourceCount As Integer, iTargetCount As Integer
        Dim sTmp As String
        Dim Examination(1) As ExaminationInfo
        Dim sTempFile As String
        Dim TargetExam(1) As ExaminationInfo

        ' Both bitmap paths must end in a backslash, because bitmap file names are later appended
        ' directly, as with sSourceBMPPath & Examination(1).sBMPFile.
        If Right(sSourceBMPPath, 1) <> "\" Then
            sSourceBMPPath = sSourceBMPPath & "\"
        End If
        If Right(sTargetBMPPath, 1) <> "\" Then
            sTargetBMPPath = sTargetBMPPath & "\"
        End If
        sTmp = "sSourceFile=>" & sSourceFile & "<"
        sTmp = sTmp & ", sTargetFile=>" & sTargetFile & "<"
        sTmp = sTmp & ", sSourceBMPPath=>" & sSourceBMPPath & "<"
        sTmp = sTmp & ", sTargetBMPPath=>" & sTargetBMPPath & "<"
        sTmp = sTmp & ", boolIncludeBitmaps=" & boolIncludeBitmaps
        sTmp = sTmp & ", boolMergeIsTempPatDat=" & boolMergeIsTempPatDat
        sTmp = sTmp & ", boolCheckOriginalBitmapPath=" & boolCheckOriginalBitmapPath
        sTmp = sTmp & ", boolRemoveSourceExam=" & boolRemoveSourceExam
        sTmp = sTmp & ", sAddExportPath=>" & sAddExportPath & "<"
        sTmp = sTmp & ", patchPatientHeaderInBinary=" & patchPatientHeaderInBinary
        sTmp = sTmp & ", boolMergeWithValidAttachmentOnly=" & boolMergeWithValidAttachmentOnly
        PatientDataManagement.LogInfoMessage("Call MergePatFile: " & sTmp)

        ' The examination arrays are read from index 1 up to the returned count, as the audit
        ' loops below do, and the byte buffers hold the raw file content used by the merge steps.
        iSourceCount = AnalysePatFile(sSourceFile, sSourceBuf, Examination)
        iTargetCount = AnalysePatFile(sTargetFile, sTargetBuf, TargetExam)
        PatientDataManagement.LogInfoMessage("MergePatFile: iSourceCount=" & iSourceCount & ", iTargetCount=" & iTargetCount)

        ' The merge is written to a fresh temp file rather than to sTargetFile, so the target
        ' stays unchanged unless the final copy happens.
        sTempFile = System.IO.Path.GetTempFileName()
        fs = New FileStream(sTempFile, FileMode.Create, FileAccess.Write)
        BW = New BinaryWriter(fs)
        ' The first 1024 bytes of the target are copied unchanged as the header of the merged
        ' output, so sTargetBuf must hold at least 1024 bytes or this write throws.
        BW.Write(sTargetBuf, 0, 1024)

        ' Existing target examinations go first and new ones are appended after, both through the
        ' same writer, so this call order fixes the record order in the output.
        eErrorCode = updateExistingExams(BW, Examination, iSourceCount, TargetExam, iTargetCount, sSourceBuf, sTargetBuf, iExamNr)

        ' On Failed the new examinations are not added at all.
        If eErrorCode <> MergePatErrorCode.Failed Then
            Dim eRet As MergePatErrorCode
            eRet = eErrorCode
            eErrorCode = addNewExams(BW, sSourceFile, Examination, iSourceCount, TargetExam, iTargetCount, sSourceBuf, sTargetBuf, sSourceBMPPath, sTargetBMPPath, iExamNr, sAddExportPath, boolIncludeBitmaps, boolMergeIsTempPatDat, boolCheckOriginalBitmapPath, patchPatientHeaderInBinary, boolMergeWithValidAttachmentOnly)
            ' When addNewExams reports None, the update step's result is kept, so a StoringNeeded
            ' from either step is not lost; any other code from addNewExams wins.
            If eErrorCode = MergePatErrorCode.None Then
                eErrorCode = eRet
            End If
        End If

        ' The writer and stream must be closed before the temp file is size-checked, copied or
        ' deleted, or the copy may miss buffered bytes and the delete may fail on an open handle.
        BW.Close()
        fs.Close()

        If auditLogMode <> MergePatAuditLogMode.NoLog Then
            Dim eStatus As AuditLog.Status
            eStatus = AuditLog.Status.STATUS_FAILURE
            ' Only None and StoringNeeded count as success for the audit entry; every other code,
            ' including Failed, is logged as a failure.
            If eErrorCode = MergePatErrorCode.None Or eErrorCode = MergePatErrorCode.StoringNeeded Then
                eStatus = AuditLog.Status.STATUS_SUCCESS
            End If

            Dim Source As AuditLog.Proband = New AuditLog.Proband
            Dim Target As AuditLog.Proband = New AuditLog.Proband

            ' Both probands get empty names and ids and a fixed early date before the
            ' GetPatientInfoFromFile calls below.
            Source.LastName = ""
            Source.FirstName = ""
            Source.Id = ""
            Source.DateOfBirth = #1/1/1801#
            Target.LastName = ""
            Target.FirstName = ""
            Target.Id = ""
            Target.DateOfBirth = #1/1/1801#
            Dim iRet As Byte
            Dim sSex As String = ""
            Dim sHeight As String = ""
            Dim sWeight As String = ""
            Dim sStudy As String = ""
            Dim sBloodGroup As String = ""
            Dim bDummy As Boolean
            Dim iDummy1 As Integer
            Dim iDummy2 As Integer
            ' The sex, height, weight, study, blood group and dummy variables are shared by both
            ' calls and are not read afterwards.
            GetPatientInfoFromFile(sTargetFile, iRet, Target.LastName, Target.FirstName, Target.DateOfBirth, Target.Id, sSex, sHeight, sWeight, sStudy, sBloodGroup, bDummy, iDummy1, iDummy2)
            GetPatientInfoFromFile(sSourceFile, iRet, Source.LastName, Source.FirstName, Source.DateOfBirth, Source.Id, sSex, sHeight, sWeight, sStudy, sBloodGroup, bDummy, iDummy1, iDummy2)

            Dim ExaminationList As List(Of Date) = New List(Of Date)
            Dim ExaminationModifiedList As List(Of Date) = New List(Of Date)
            Dim ExaminationCreatedList As List(Of Date) = New List(Of Date)

            ' With no selection, every source examination 1..iSourceCount is listed; modified ones
            ' are those with bHasChanged, and created ones are those not yet bSaved.
            If iExamNr Is Nothing Then
                For idx As Integer = 1 To iSourceCount
                    ExaminationList.Add(Examination(idx).dDate)
                    If Examination(idx).bHasChanged Then
                        ExaminationModifiedList.Add(Examination(idx).dDate)
                    End If
                    If Not Examination(idx).bSaved Then
                        ExaminationCreatedList.Add(Examination(idx).dDate)
                    End If
                Next
            Else
                ' Each entry of iExamNr is used directly as an index into Examination, so it must
                ' lie within the analysed range.
                For Each i As Integer In iExamNr
                    ExaminationList.Add(Examination(i).dDate)
                    If Examination(i).bHasChanged Then
                        ExaminationModifiedList.Add(Examination(i).dDate)
                    End If
                    If Not Examination(i).bSaved Then
                        ExaminationCreatedList.Add(Examination(i).dDate)
                    End If
                Next
            End If

            ' Import, Export and Backup log only the source proband, MoveExam and CopyExam also
            ' log the target, and each mode logs the full ExaminationList.
            If auditLogMode = MergePatAuditLogMode.Import Then
                GLB_AuditLog.ExaminationsImported(eStatus, Source, ExaminationList)
            End If
            If auditLogMode = MergePatAuditLogMode.Export Then
                GLB_AuditLog.ExaminationsExported(eStatus, Source, ExaminationList)
            End If
            If auditLogMode = MergePatAuditLogMode.MoveExam Then
                GLB_AuditLog.ExaminationsMoved(eStatus, Source, Target, ExaminationList)
            End If
            If auditLogMode = MergePatAuditLogMode.CopyExam Then
                GLB_AuditLog.ExaminationsCopied(eStatus, Source, Target, ExaminationList)
            End If
            If auditLogMode = MergePatAuditLogMode.Backup Then
                GLB_AuditLog.ExaminationsBackedUp(eStatus, Source, ExaminationList)
            End If
            ' StoreTempPat logs no full list, only the modified and created subsets, and each is
            ' logged only when it is non-empty.
            If auditLogMode = MergePatAuditLogMode.StoreTempPat Then
                If ExaminationModifiedList.Count > 0 Then
                    GLB_AuditLog.ExaminationsModified(eStatus, Source, ExaminationModifiedList)
                End If
                If ExaminationCreatedList.Count > 0 Then
                    GLB_AuditLog.ExaminationsCreated(eStatus, Source, ExaminationCreatedList)
                End If
            End If
        End If

        ' Source removal and the final copy both run only when the merge did not return Failed.
        If eErrorCode <> MergePatErrorCode.Failed Then
            If boolRemoveSourceExam = True Then
                Dim sBmpFile As String
                ' Only the bitmap of the first source examination is deleted, together with the
                ' whole source file.
                sBmpFile = sSourceBMPPath & Examination(1).sBMPFile
                PatientDataManagement.LogInfoMessage("MergePat - RemoveSourceExam: >" & sBmpFile & "<, >" & sSourceFile & "<")
                If File.Exists(sBmpFile) Then
                    File.Delete(sBmpFile)
                End If
                If File.Exists(sSourceFile) Then
                    File.Delete(sSourceFile)
                End If
            End If

            If eErrorCode = MergePatErrorCode.StoringNeeded Then
                ' The merged temp file replaces the target only if the target is not larger than
                ' it; for example, with a 5000-byte target and a 4800-byte temp file the target is
                ' kept and a warning is logged.
                If checkFileSizesOK(sTempFile, sTargetFile) Then
                    File.Copy(sTempFile, sTargetFile, True) '10.02.2008, da sonst im Archiv die Daten gelöscht wurden, obwohl die temp_pat.dat größer war!! in diesem Fall muss zusätzlich auch noch sourcefilesize>targetfile getestet werden!
                    Try
                        ' A failure to set the file attributes is swallowed, so it cannot undo the
                        ' copy that has already happened.
                        File.SetAttributes(sTargetFile, FileAttributes.Normal Or FileAttributes.Archive)
                    Catch
                    End Try
                Else
                    PatientDataManagement.LogWarningMessage("Call MergePatFile failed: sourcefilesize is smaller than targetfilesize! temp_pat:" & boolMergeIsTempPatDat & ", tempFileName=" & sTempFile)
                End If
            End If
        End If

        ' The temp file is removed on every path that reaches this point, whether or not it was
        ' copied.
        If System.IO.File.Exists(sTempFile) Then
            File.Delete(sTempFile)
        End If
        PatientDataManagement.LogInfoMessage("Finished MergePatFile")
    End Sub
    ''' <summary>
    ''' Despite the parameter name, MergePatFile passes the temp file as sSourceFile; the result is
    ''' True when the target is at most as large as that file, so equal sizes pass.
    ''' </summary>
    Private Shared Function checkFileSizesOK(ByVal sSourceFile As String, ByVal sTargetFile As String) As Boolean
        Return (FileLen(sTargetFile) <= FileLen(sSourceFile))
    End Function

    ''' <summary>
    ''' Builds an eight-character code from a patient's names in one of two ways chosen by
    ''' GLB_Settings.uiHashVariant. The chosen eight-character base is encoded with shift-jis, and
    ''' each of the first eight bytes is then looked up in the 256-entry HashTrans table to pick one
    ''' output character. Because the table covers every byte value, the lookup can never go out of
    ''' range, and the result always has exactly eight characters.
    ''' </summary>
    Public Shared Function GetHashNameABC123(ByVal sName As String, ByVal sFirstName As String) As String
        Dim sHash As String
        Dim aNameCharBytes() As Byte
        Dim [char] As Char, j As Integer
        Dim b As Byte
        Dim sFullName, sHashBase As String
        Dim enc As System.Text.Encoding

        Dim HashTrans() As Byte
        'Mod 05.08.2003, damit z.B. die Umlaute täuschen.exm auch mit den korrekten Infos erkannt wird
        ReDim HashTrans(255)
        ' One entry exists for each possible byte value 0..255, and each maps that byte to the
        ' character code written into the hash.
        HashTrans(0) = 65 'A
        HashTrans(1) = 66 'B
        HashTrans(2) = 67 'C
        HashTrans(3) = 68 'D
        HashTrans(4) = 69 'E
        HashTrans(5) = 70 'F
        HashTrans(6) = 71 'G
        HashTrans(7) = 72 'H
        HashTrans(8) = 73 'I
        HashTrans(9) = 74 'J
        HashTrans(10) = 75 'K
        HashTrans(11) = 76 'L
        HashTrans(12) = 77 'M
        HashTrans(13) = 78 'N
        HashTrans(14) = 79 'O
        HashTrans(15) = 80 'P
        HashTrans(16) = 81 'Q
        HashTrans(17) = 82 'R
        HashTrans(18) = 83 'S
        HashTrans(19) = 84 'T
        HashTrans(20) = 85 'U
        HashTrans(21) = 86 'V
        HashTrans(22) = 87 'W
        HashTrans(23) = 88 'X
        HashTrans(24) = 89 'Y
        HashTrans(25) = 90 'Z
        HashTrans(26) = 48 '0
        HashTrans(27) = 49 '1
        HashTrans(28) = 50 '2
        HashTrans(29) = 51 '3
        HashTrans(30) = 52 '4
        HashTrans(31) = 53 '5
        HashTrans(32) = 95 ' _
        HashTrans(33) = 54 '6
        HashTrans(34) = 55 '7
        HashTrans(35) = 56 '8
        HashTrans(36) = 57 '9
        HashTrans(37) = 95 ' _
        HashTrans(38) = 65 'A
        HashTrans(39) = 66 'B
        HashTrans(40) = 67 'C
        HashTrans(41) = 68 'D
        HashTrans(42) = 69 'E
        HashTrans(43) = 70 'F
        HashTrans(44) = 71 'G
        HashTrans(45) = 72 'H
        HashTrans(46) = 73 'I
        HashTrans(47) = 74 'J
        HashTrans(48) = 48 '0
        HashTrans(49) = 49 '1
        HashTrans(50) = 50 '2
        HashTrans(51) = 51 '3
        HashTrans(52) = 52 '4
        HashTrans(53) = 53 '5
        HashTrans(54) = 54 '6
        HashTrans(55) = 55 '7
        HashTrans(56) = 56 '8
        HashTrans(57) = 57 '9
        HashTrans(58) = 75 'K
        HashTrans(59) = 76 'L
        HashTrans(60) = 77 'M
        HashTrans(61) = 78 'N
        HashTrans(62) = 79 'O
        HashTrans(63) = 80 'P
        HashTrans(64) = 81 'Q
        HashTrans(65) = 65 'A
        HashTrans(66) = 66 'B
        HashTrans(67) = 67 'C
        HashTrans(68) = 68 'D
        HashTrans(69) = 69 'E
        HashTrans(70) = 70 'F
        HashTrans(71) = 71 'G
        HashTrans(72) = 72 'H
        HashTrans(73) = 73 'I
        HashTrans(74) = 74 'J
        HashTrans(75) = 75 'K
        HashTrans(76) = 76 'L
        HashTrans(77) = 77 'M
        HashTrans(78) = 78 'N
        HashTrans(79) = 79 'O
        HashTrans(80) = 80 'P
        HashTrans(81) = 81 'Q
        HashTrans(82) = 82 'R
        HashTrans(83) = 83 'S
        HashTrans(84) = 84 'T
        HashTrans(85) = 85 'U
        HashTrans(86) = 86 'V
        HashTrans(87) = 87 'W
        HashTrans(88) = 88 'X
        HashTrans(89) = 89 'Y
        HashTrans(90) = 90 'Z
        HashTrans(91) = 82 'R
        HashTrans(92) = 83 'S
        HashTrans(93) = 84 'T
        HashTrans(94) = 85 'U
        HashTrans(95) = 95 ' _
        HashTrans(96) = 86 'V
        HashTrans(97) = 65 'A
        HashTrans(98) = 66 'B
        HashTrans(99) = 67 'C
        HashTrans(100) = 68 'D
        HashTrans(101) = 69 'E
        HashTrans(102) = 70 'F
        HashTrans(103) = 71 'G
        HashTrans(104) = 72 'H
        HashTrans(105) = 73 'I
        HashTrans(106) = 74 'J
        HashTrans(107) = 75 'K
        HashTrans(108) = 76 'L
        HashTrans(109) = 77 'M
        HashTrans(110) = 78 'N
        HashTrans(111) = 79 'O
        HashTrans(112) = 80 'P
        HashTrans(113) = 81 'Q
        HashTrans(114) = 82 'R
        HashTrans(115) = 83 'S
        HashTrans(116) = 84 'T
        HashTrans(117) = 85 'U
        HashTrans(118) = 86 'V
        HashTrans(119) = 87 'W
        HashTrans(120) = 88 'X
        HashTrans(121) = 89 'Y
        HashTrans(122) = 90 'Z
        HashTrans(123) = 87 'W
        HashTrans(124) = 88 'X
        HashTrans(125) = 89 'Y
        HashTrans(126) = 90 'Z
        HashTrans(127) = 48 '0
        HashTrans(128) = 95 ' _
        HashTrans(129) = 95 ' _
        HashTrans(130) = 49 '1
        HashTrans(131) = 50 '2
        HashTrans(132) = 51 '3
        HashTrans(133) = 52 '4
        HashTrans(134) = 53 '5
        HashTrans(135) = 54 '6
        HashTrans(136) = 55 '7
        HashTrans(137) = 56 '8
        HashTrans(138) = 83 'S
        HashTrans(139) = 57 '9
        HashTrans(140) = 79 'O
        HashTrans(141) = 95 ' _
        HashTrans(142) = 90 'Z
        HashTrans(143) = 95 ' _
        HashTrans(144) = 95 ' _
        HashTrans(145) = 95 ' _
        HashTrans(146) = 65 'A
        HashTrans(147) = 66 'B
        HashTrans(148) = 67 'C
        HashTrans(149) = 68 'D
        HashTrans(150) = 69 'E
        HashTrans(151) = 70 'F
        HashTrans(152) = 71 'G
        HashTrans(153) = 84 'T
        HashTrans(154) = 83 'S
        HashTrans(155) = 72 'H
        HashTrans(156) = 79 'O
        HashTrans(157) = 95 ' _
        HashTrans(158) = 90 'Z
        HashTrans(159) = 89 'Y
        HashTrans(160) = 95 ' _
        HashTrans(161) = 73 'I
        HashTrans(162) = 74 'J
        HashTrans(163) = 80 'P
        HashTrans(164) = 75 'K
        HashTrans(165) = 76 'L
        HashTrans(166) = 77 'M
        HashTrans(167) = 78 'N
        HashTrans(168) = 79 'O
        HashTrans(169) = 80 'P
        HashTrans(170) = 65 'A
        HashTrans(171) = 81 'Q
        HashTrans(172) = 82 'R
        HashTrans(173) = 83 'S
        HashTrans(174) = 84 'T
        HashTrans(175) = 69 'E
        HashTrans(176) = 85 'U
        HashTrans(177) = 86 'V
        HashTrans(178) = 50 '2
        HashTrans(179) = 78 'N
        HashTrans(180) = 87 'W
        HashTrans(181) = 77 'M
        HashTrans(182) = 88 'X
        HashTrans(183) = 65 'A
        HashTrans(184) = 89 'Y
        HashTrans(185) = 82 'R
        HashTrans(186) = 79 'O
        HashTrans(187) = 90 'Z
        HashTrans(188) = 52 '4
        HashTrans(189) = 50 '2
        HashTrans(190) = 48 '0
        HashTrans(191) = 49 '1
        HashTrans(192) = 65 'A
        HashTrans(193) = 65 'A
        HashTrans(194) = 65 'A
        HashTrans(195) = 65 'A
        HashTrans(196) = 65 'A
        HashTrans(197) = 65 'A
        HashTrans(198) = 65 'A
        HashTrans(199) = 67 'C
        HashTrans(200) = 69 'E
        HashTrans(201) = 69 'E
        HashTrans(202) = 69 'E
        HashTrans(203) = 69 'E
        HashTrans(204) = 73 'I
        HashTrans(205) = 73 'I
        HashTrans(206) = 73 'I
        HashTrans(207) = 73 'I
        HashTrans(208) = 50 '2
        HashTrans(209) = 78 'N
        HashTrans(210) = 79 'O
        HashTrans(211) = 79 'O
        HashTrans(212) = 79 'O
        HashTrans(213) = 79 'O
        HashTrans(214) = 79 'O
        HashTrans(215) = 51 '3
        HashTrans(216) = 52 '4
        HashTrans(217) = 85 'U
        HashTrans(218) = 85 'U
        HashTrans(219) = 85 'U
        HashTrans(220) = 85 'U
        HashTrans(221) = 89 'Y
        HashTrans(222) = 53 '5
        HashTrans(223) = 83 'S
        HashTrans(224) = 65 'A
        HashTrans(225) = 65 'A
        HashTrans(226) = 65 'A
        HashTrans(227) = 65 'A
        HashTrans(228) = 65 'A
        HashTrans(229) = 65 'A
        HashTrans(230) = 65 'A
        HashTrans(231) = 67 'C
        HashTrans(232) = 69 'E
        HashTrans(233) = 69 'E
        HashTrans(234) = 69 'E
        HashTrans(235) = 69 'E
        HashTrans(236) = 73 'I
        HashTrans(237) = 73 'I
        HashTrans(238) = 73 'I
        HashTrans(239) = 73 'I
        HashTrans(240) = 54 '6
        HashTrans(241) = 78 'N
        HashTrans(242) = 79 'O
        HashTrans(243) = 79 'O
        HashTrans(244) = 79 'O
        HashTrans(245) = 79 'O
        HashTrans(246) = 79 'O
        HashTrans(247) = 55 '7
        HashTrans(248) = 56 '8
        HashTrans(249) = 85 'U
        HashTrans(250) = 85 'U
        HashTrans(251) = 85 'U
        HashTrans(252) = 85 'U
        HashTrans(253) = 89 'Y
        HashTrans(254) = 84 'T
        HashTrans(255) = 89 'Y

        aNameCharBytes = HashTrans

        enc = System.Text.Encoding.GetEncoding("shift-jis")

        ' Variant 1 joins the trimmed upper-case first name and surname and keeps only their
        ' digits, so first name "AB12" and surname "X3" give "123".
        If GLB_Settings.uiHashVariant = 1 Then
            sHashBase = ""
            sFullName = Trim(sFirstName).ToUpper & Trim(sName).ToUpper
            For j = 1 To sFullName.Length
                [char] = Mid(sFullName, j, 1)
                Select Case [char]
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                        sHashBase = sHashBase & [char]
                    Case Else
                        'übergehen
                End Select
            Next

            ' Padding with underscores and cutting to 8 always yields eight characters, so "123"
            ' becomes "123_____" and a name with no digits becomes eight underscores.
            sHashBase = Left(sHashBase & "________", 8) 'Mod 10.09.2009 für den Test von 091999-09-10.exm gemacht

            ' Every character encodes to at least one byte, so the eight-character base always
            ' gives at least the eight bytes read below; a double-byte character can make the
            ' array longer, and then only its first eight bytes are used.
            aNameCharBytes = enc.GetBytes(sHashBase)
        Else
            ' The other variant takes six characters of the upper-case surname and two of the
            ' first name, each padded with underscores, so surname "Li" with first name "Bo" gives
            ' "LI____BO".
            sHashBase = Left(Trim(sName).ToUpper & "______", 6)
            Dim sFirst As String
            sFirst = Left(Trim(sFirstName).ToUpper & "__", 2)
            sHashBase = sHashBase & sFirst
            aNameCharBytes = enc.GetBytes(sHashBase)
        End If

        sHash = ""
        For j = 1 To 8
            'Mod 20020227, bei Abständen in den Namen ersetze durch _
            'Mod 20050815, Umpflanzung von TAG1310 und Tag 20 nun auch möglich und auch bei der Übertragung vom ZE
            'Wird in der HHU_ProcessEleGCPath() genauso gemacht, d.h. ich kann zum Prüfen die Method hier verwenden
            [char] = Mid(sHashBase, j, 1)
            'Mod 20050815
            b = aNameCharBytes(j - 1)
            ' Each byte of the base is mapped through HashTrans rather than copied, so characters
            ' outside the table's target set still give a character of the hash.
            sHash = sHash & Chr(HashTrans(b))
        Next

        Return sHash
    End Function

    ''' <summary>
    ''' Encodes a date as three characters: day, month combined with the year range, and the
    ''' two-digit year modulo 34, using ASCII codes. For example, day 15, month 7 and year 23 give
    ''' Chr(70) "F", then bucket 0 and month 7 give Chr(54) "6", then 23 gives Chr(78) "N", so the
    ''' result is "F6N".
    ''' </summary>
    Public Shared Function GetHashExt(ByVal dDate As Date) As String
        Dim sHash As String, b As Byte
        Dim iDay, iMonth, iYear As Integer

        ' When boolOldHash is off, the date is ignored and the fixed extension "UDM" is returned.
        If Not GLB_Settings.boolOldHash Then Return "UDM"
        ' Only the last two digits of the year are used, so years a hundred apart give the same
        ' code.
        iDay = dDate.Day : iMonth = dDate.Month : iYear = dDate.Year Mod 100
        ' Days 1..9 become "1".."9", and days 10..31 become "A".."V", since 10+55 is 65.
        If iDay < 10 Then
            sHash = Chr(iDay + 48)
        Else
            sHash = Chr(iDay + 55)
        End If
        ' The two-digit year 0..99 falls into bucket 0, 1 or 2 (0..33, 34..67, 68..99), and the
        ' bucket shifts the month character so that month and bucket share one character.
        b = Int(iYear / 34)
        Select Case b
            Case 0
                ' In bucket 0, months 1..10 give "0".."9" and months 11 and 12 give "A" and "B";
                ' bucket 1 gives "C".."N", and bucket 2 gives "O".."Z".
                If iMonth < 11 Then
                    sHash = sHash & Chr(iMonth + 47)
                Else
                    sHash = sHash & Chr(iMonth + 54)
                End If
            Case 1
                sHash = sHash & Chr(iMonth + 66)
            Case 2
                sHash = sHash & Chr(iMonth + 78)
        End Select
        ' The remaining year 0..33 becomes "0".."9" or "A".."X", so together with the bucket the
        ' year is recovered, for example 57 is bucket 1 with remainder 23.
        iYear = iYear Mod 34
        If iYear < 10 Then
            sHash = sHash & Chr(iYear + 48)
        Else
            sHash = sHash & Chr(iYear + 55)
        End If
        Return sHash
    End Function
    ''' <summary>
    ''' Maps a base-37 digit to one character: 0..9 to "0".."9", 10..35 to "A".."Z" and 36 to "_".
    ''' The checks run from largest to smallest, so the last matching one wins, and a value above 36
    ''' returns the default Char.
    ''' </summary>
    Private Shared Function Number37ToChar(ByVal iNumber As Integer) As Char
        Dim cRet As Char
        If iNumber = 36 Then cRet = "_"c
        If iNumber < 36 Then cRet = Chr(55 + iNumber)
        If iNumber < 10 Then cRet = Chr(48 + iNumber)
        Return cRet
    End Function
    ''' <summary>
    ''' Writes iNumber as five base-37 digits, most significant first, by repeatedly taking the
    ''' remainder and dividing. For example, 100 gives remainder 26 and quotient 2, so the result is
    ''' "0002Q". Values of 37^5 or more lose their higher digits.
    ''' </summary>
    Private Shared Function GetHashNumber(ByVal iNumber As Integer) As String
        Dim Number1, Number2, Number3, Number4, Number5 As Integer
        Dim sRet As String
        Number1 = iNumber Mod 37
        ' Subtracting the remainder first makes the division exact, so assigning the result back
        ' to an Integer does not round.
        iNumber = (iNumber - Number1) / 37
        Number2 = iNumber Mod 37
        iNumber = (iNumber - Number2) / 37
        Number3 = iNumber Mod 37
        iNumber = (iNumber - Number3) / 37
        Number4 = iNumber Mod 37
        iNumber = (iNumber - Number4) / 37
        Number5 = iNumber Mod 37
        sRet = Number37ToChar(Number5) & Number37ToChar(Number4) & Number37ToChar(Number3) & Number37ToChar(Number2) & Number37ToChar(Number1)
        Return sRet
    End Function
    ''' <summary>
    ''' Accepts the printable ASCII ranges listed below plus seven single bytes above 127 named in
    ''' the case comments, and rejects everything else, for example bytes 58..64 and 91..94.
    ''' </summary>
    Private Shared Function IsDOSchar(ByVal b As Byte) As Boolean
        Dim bRet As Boolean = False
        Select Case b
            Case 32 To 57 'Leerzeichen bis 9
                bRet = True
            Case 65 To 90 'A bis Z
                bRet = True
            Case 95 ' _
                bRet = True
            Case 97 To 122 'a bis z
                bRet = True
            Case 154 'Ü
                bRet = True
            Case 142 'Ä
                bRet = True
            Case 153 'Ö
                bRet = True
            Case 225 'ß
                bRet = True
            Case 132 'ä
                bRet = True
            Case 148 'ö
                bRet = True
            Case 129 'ü
                bRet = True
        End Select
        Return bRet
    End Function

    ''' <summary>
    ''' Converts text character by character, taking each character's Asc code as a byte and
    ''' replacing it with the byte chosen by HHU_ToPCCheckLetter, so the output has the same length
    ''' as the input.
    ''' </summary>
    Public Shared Function HHU_ToPCString(ByVal sTxt As String) As String
        Dim i, iLen As Integer
        Dim b As Byte, sRet As String
        iLen = Len(sTxt)
        sRet = ""
        For i = 1 To iLen
            b = Asc(Mid(sTxt, i, 1))
            sRet = sRet & Chr(HHU_ToPCCheckLetter(b))
        Next
        Return sRet
    End Function
    ''' <summary>
    ''' Digits and letters pass unchanged. Bytes 91..93 and 123..125 map to the same byte as their
    ''' paired case, so 91 and 142 both return 142. Bytes 0, 32, 46, 255 and 166..223 are kept, and
    ''' any other byte, for example 35, becomes 45, a hyphen in ASCII.
    ''' </summary>
    Public Shared Function HHU_ToPCCheckLetter(ByVal c As Byte) As Byte
        Dim b As Byte = 0
        Select Case c
            Case 48 To 57, 65 To 90, 97 To 122 'unverändert (0-9, A-Z, a-z)
                b = c
            Case 91, 142 'Ä
                Return 142
            Case 92, 153 'Ö
                Return 153
            Case 93, 154 'Ü
                Return 154
            Case 123, 132 'ä
                Return 132
            Case 124, 148 'ö
                Return 148
            Case 125, 129 'ü
                Return 129
            Case 46, 255, 0, 32  'Leerzeichen, Sonderzeichen ignorieren
                b = c
            Case 166 To 223 'unverändert übernehmen
                b = c
            Case Else
                b = 45
        End Select
        Return b
    End Function
    ''' <summary>
    ''' Encodes the text with code page 437 and reads those bytes back as code page 1252, so each
    ''' character's 437 byte value becomes a 1252 character. ASCII text below 128 comes out
    ''' unchanged, and characters that 437 cannot encode are replaced by the encoder's fallback
    ''' byte.
    ''' </summary>
    Public Shared Function WIN2DOS(ByVal sTxt As String) As String
        Dim enc, enc2 As System.Text.Encoding
        Dim byt() As Byte
        Dim sRet As String

        enc = System.Text.Encoding.GetEncoding(1252)
        enc2 = System.Text.Encoding.GetEncoding(437)
        byt = enc2.GetBytes(sTxt)
        sRet = enc.GetString(byt)
        Return sRet
    End Function
    ''' <summary>
    ''' Does the reverse of WIN2DOS by encoding with code page 1252 and reading the bytes as code
    ''' page 437. For ASCII text and for characters that both code pages can represent,
    ''' DOS2WIN(WIN2DOS(s)) gives back s.
    ''' </summary>
    Public Shared Function DOS2WIN(ByVal sTxt As String) As String
        Dim enc, enc2 As System.Text.Encoding
        Dim byt() As Byte
        Dim sRet As String
        enc = System.Text.Encoding.GetEncoding(1252)
        enc2 = System.Text.Encoding.GetEncoding(437)
        byt = enc.GetBytes(sTxt)
        sRet = enc2.GetString(byt)
        Return sRet
    End Function
    ''' <summary>
    ''' Returns True for every byte below 128, and for higher bytes defers to IsDOSchar, so only the
    ''' seven extra bytes listed there pass; for example, 128 returns False.
    ''' </summary>
    Public Shared Function IsAscii(ByVal b As Byte) As Boolean
        Dim bRet As Boolean = False
        If b < 128 Then
            bRet = True
        Else
            bRet = IsDOSchar(b)
        End If
        Return bRet
    End Function
End Class
