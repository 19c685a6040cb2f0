' Reads a binary examination file and builds an Examination whose ExamInfo array holds one summary
' for each examination record found. GetExaminationInfo skips a 1024-byte header and then walks
' the file record by record. Each record starts with a 256-byte page. Byte 6 of that page gives
' the record's page count, and the device byte 9 decides which fixed offsets supply the type
' label, result, correction and title text. Some devices need further 256-byte pages; these are
' read in order while lAvailableBytesForDataRead tracks what is left of the record, and the unread
' rest is skipped so the stream lands on the next record.
Partial Public Class TempPat
#Region "Lese Informationen über eine Untersuchung aus"
    'Achtung: Die ExamInfo() sind 1-basiert (Arrayindex = Untersuchungsnummer)
    Public Shared Function GetExaminationInfo(ByVal sFile As String, ByRef bResult As Boolean) As Examination
        ' ba always holds the block read most recently, and every later ReadBytes replaces it, so
        ' an offset inside a branch refers to whichever page that branch read last, not
        ' necessarily the record's first page.
        Dim ba() As Byte
        Dim bDevice As Byte
        ' Declared outside the loop, so the version byte stored by a device 26 record's first page
        ' is still there when that record's structured-data page is evaluated further down.
        Dim bPACHY_Version As Byte


        ' Info is returned on every path, including the missing-file and exception paths, so
        ' callers always get an object; only bResult tells whether its ExamInfo list was read to
        ' the end.
        Dim Info As New Examination
        bResult = False
        ' A missing file returns the empty Examination with bResult still False; no stream is
        ' opened in that case.
        If Not System.IO.File.Exists(sFile) Then Return Info

        ' The file is opened read-only and shared for reading and deleting, so other readers and a
        ' delete request by another process are not blocked while it is parsed.
        Dim fDPC As New System.IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read Or IO.FileShare.Delete)
        Dim badr As New System.IO.BinaryReader(fDPC)
        Try
            Dim szText As String
            Dim bMM As Integer
            Dim bDay As Integer
            Dim i As Integer
            Dim sName As String
            Dim stArea() As Byte
            Dim iIndex As Integer
            Dim bLayout As Byte
            ' Date(0) is midnight on 1 January of year 1; every record's date is built by adding
            ' offsets to this base, which is why the year, month and day bytes are each reduced by
            ' one before being added.
            Dim dDeviceDate As Date = New Date(0)
            Dim length As Integer


            Dim iPos As Integer
            Dim iDataSetLength As Integer
            Dim sInfoText As String
            Dim sTitle As String
            Dim sResult As String
            Dim sCorrType As String
            Dim bHasAdditionalData As Boolean

            ' CountryCodePage is only reassigned in the branches that read a code page from the
            ' record, so otherwise it keeps its previous value, starting from the 1252 default set
            ' below.
            Dim CountryCodePage As Integer
            Dim iAreaPointCnt As Integer
            Dim sBMPFile As String
            Dim bComplete As Boolean

            Dim bIsInStructuredData As Boolean
            Dim bIsSTL As Boolean
            Dim bCompression As Byte
            Dim sInfotextBytes() As Byte
            Dim iValue As Integer
            Dim dValue As Double
            Dim iCentury As Integer

            ' These flags are reset again for every record further down; this first assignment
            ' only covers their initial state.
            bHasAdditionalData = False
            bIsInStructuredData = False
            bIsSTL = False
            CountryCodePage = &H4E4     '1252 Latin I western Europe

            ' The file size in bytes, converted to Integer; every bounds check in the loop
            ' compares a record's start plus its declared size against this value.
            length = CInt(badr.BaseStream.Length)
            ' The first 1024 bytes are treated as a file header, and the record loop starts right
            ' after them. A file shorter than 0x4B bytes makes the index below throw, which the
            ' Catch turns into bResult False.
            ba = badr.ReadBytes(1024)

            szText = ""
            ' Only ASCII digits from header bytes 0x40 to 0x4A are kept. For example, bytes
            ' reading "1990-05-12" leave "19900512".
            For i = &H40 To &H4A
                If ba(i) > Asc("/"c) And ba(i) < Asc(":") Then szText &= Chr(ba(i))
            Next
            ' Mid$ is 1-based, so the day comes from digits 7–8 and the month from digits 5–6:
            ' "19900512" gives bDay 12 and bMM 5. A string that is too short makes Val return 0,
            ' and a zero day is replaced by 19.
            bDay = Val(Mid$(szText, 7, 2))
            bMM = Val(Mid$(szText, 5, 2))
            If bDay = 0 Then bDay = 19

            bComplete = False
            Info.iExamCount = 0
            ' The loop stops at end of file or when a record check sets bComplete; records after a
            ' malformed page count are never examined.
            While (badr.BaseStream.Position < length And Not bComplete)
                'Abspeichern der Position in der Datei
                Dim lCurrentPos As Integer = CInt(badr.BaseStream.Position)
                ' Fewer than 256 bytes left cannot hold a first page, so the walk ends there.
                If (lCurrentPos + 256) > length Then bComplete = True

                If Not bComplete Then
                    Dim bCurrentPageNumber As Byte
                    Dim lAvailableBytesForDataRead As Integer

                    'Erster Block der Untersuchung
                    ba = badr.ReadBytes(256)
                    ' The page count includes the first page, so the bytes still available after
                    ' it are (pages − 1) × 256. For example, ba(6) = 4 leaves 768 bytes, which the
                    ' device branches may read as three further pages.
                    bCurrentPageNumber = ba(6)
                    lAvailableBytesForDataRead = (bCurrentPageNumber - 1) * &H100
                    bDevice = ba(9)

                    Dim bExamNotActive As Boolean
                    ' Any nonzero value in byte 5 marks the examination as deleted; the record is
                    ' still listed.
                    bExamNotActive = CBool(ba(5) And 255)

                    ' A zero page count would give a negative remaining size, so the walk stops
                    ' instead of counting this record.
                    If bCurrentPageNumber = 0 Then bComplete = True '...now this is an error...
                    ' A record whose declared pages run past the end of the file is dropped
                    ' entirely, and the walk ends.
                    If (lCurrentPos + &H100 + lAvailableBytesForDataRead) > length Then
                        bComplete = True
                    End If

                    If Not bComplete Then
                        ' ExamInfo is 1-based: ReDim Preserve to iExamCount keeps element 0
                        ' unused, so the record number equals the array index.
                        Info.iExamCount += 1
                        ReDim Preserve Info.ExamInfo(Info.iExamCount)

                        Info.ExamInfo(Info.iExamCount).iIndex = Info.iExamCount
                        Info.ExamInfo(Info.iExamCount).bPages = bCurrentPageNumber
                        Info.ExamInfo(Info.iExamCount).bDevice = bDevice
                        Info.ExamInfo(Info.iExamCount).boolIsDeleted = bExamNotActive
                        Info.ExamInfo(Info.iExamCount).bEye = ba(10)
                        ' Reset so that devices without bitmaps store an empty file name.
                        Info.ExamInfo(Info.iExamCount).sBMPFile = ""


                        'Ermittle den eigentlichen Untersuchungstyp...
                        sInfoText = ""
                        ' Cleared for every record so that a device 26, 11 or 12 record does not
                        ' pass its additional-page requests on to the next record.
                        bHasAdditionalData = False
                        bIsInStructuredData = False
                        bIsSTL = False
                        If DeviceHasBitmaps(bDevice) Then
                            sBMPFile = ""

                            'Es gibt (z.Zt) bestimmte Geräte, bei denen die Information, daß ein vorhergehendes Bild existiert
                            'noch an anderer Stelle liegt (NICHT im Vorgängerbild!!!
                            Select Case bDevice
                                ' For devices 11, 12 and 24 the file name is taken only when byte
                                ' 89 exceeds 1; it is read from bytes 62–73 and ends at the first
                                ' NUL, so it is at most 12 characters.
                                Case 11, 12, 24
                                    If ba(89) > 1 Then
                                        For iPos = 62 To 73
                                            If ba(iPos) = 0 Then Exit For
                                            sBMPFile &= Chr(ba(iPos))
                                        Next
                                    End If
                                Case Else
                                    ' Byte 31 is a length prefix for the name starting at byte 32,
                                    ' capped at byte 131. For example, ba(31) = 20 reads bytes
                                    ' 32–51, and ba(31) = 0 gives the empty range 32 to 31.
                                    iAreaPointCnt = Math.Min(131, 31 + ba(31))
                                    For iPos = 32 To iAreaPointCnt
                                        If ba(iPos) = 0 Then Exit For
                                        sBMPFile &= Chr(ba(iPos))
                                    Next
                                    ' Only the part after the last backslash is kept, so a stored
                                    ' path is reduced to its file name.
                                    i = InStrRev(sBMPFile, "\")
                                    If i > 0 Then sBMPFile = Mid$(sBMPFile, i + 1)
                                    ' Device 18 gets its type label from the file extension,
                                    ' compared in upper case. Device 18 has no branch in the type
                                    ' Select below, so this label survives.
                                    If bDevice = 18 Then
                                        sName = sBMPFile.ToUpper
                                        If sName.EndsWith(".AVI") Or sName.EndsWith(".MPG") Or sName.EndsWith(".MKV") Or sName.EndsWith(".MP4") Then
                                            sInfoText = Language.T(24012, "Movie") 'eine Movie-Kino
                                        Else
                                            sInfoText = Language.T(24013, "Image only") 'ein Kamera
                                        End If
                                    End If
                            End Select
                            ' Applies to both branches above, so spaces padding the fixed-width
                            ' name fields are removed before storing.
                            sBMPFile = Trim$(sBMPFile)
                            Info.ExamInfo(Info.iExamCount).sBMPFile = sBMPFile
                        End If


                        ' ExamName has 25 bytes. Bytes 0–11 come from the first page for devices
                        ' 28, 32 and 33, bytes 12–23 from their additional page, and the last byte
                        ' stays 0.
                        Dim ExamName(24) As Byte
                        Select Case bDevice
                            Case 10, 20
                                sInfoText = Language.T(24014, "Topography")
                                ' The order of these tests matters: 0xC0 sets both bits, so the
                                ' third test overrides the first two; with only bit 0x80 set the
                                ' result is the near-portion label.
                                If ((ba(8) And &H40) = &H40) Then sInfoText = Language.T(24009, "Pupillometry")
                                If (ba(8) And &H80) = &H80 Then sInfoText = Language.T(24011, "Near-portion height")
                                If (ba(8) And &HC0) = &HC0 Then sInfoText = Language.T(24010, "Lidangle")
                                ' Bits 2–4 form a 3-bit field shifted up by 3. For example, ba(8)
                                ' = 0x08 gives field 2, then 5, which is "Image only". Field
                                ' values 5–7 (cases 8–10) match no case and keep the label chosen
                                ' above.
                                If (ba(8) And &H1C) > 0 Then
                                    Select Case CByte(((ba(8) >> 2) And 7) + 3)
                                        Case 4 : sInfoText = Language.T(24012, "Movie") 'eine Movie-Kino
                                        Case 5 : sInfoText = Language.T(24013, "Image only") 'ein Kamera
                                        Case 6 : sInfoText = Language.T(24015, "NIK-BUT")
                                        Case 7 : sInfoText = Language.T(24016, "Tearmeniscus")
                                    End Select
                                End If
                            Case 30, 31
                                ' Codes not listed, such as 0 or 11, leave sInfoText empty for
                                ' devices 30 and 31.
                                Select Case ba(8)
                                    Case 1 : sInfoText = Language.T(24014, "Topography") 'PRC_TOP
                                    Case 2 : sInfoText = Language.T(24009, "Pupillometry") 'PRC_PUP
                                    Case 3 : sInfoText = Language.T(24011, "Near-portion height") 'PRC_NHV
                                    Case 4 : sInfoText = Language.T(24010, "Lidangle") 'PRC_LID
                                    Case 5 : sInfoText = Language.T(24012, "Movie") 'PRC_VIDEO : eine Movie-Kino
                                    Case 6 : sInfoText = Language.T(24013, "Image only") 'PRC_IMAGE eine Kamera
                                    Case 7 : sInfoText = Language.T(24015, "NIK-BUT") 'PRC_NIK : eine Kamera
                                    Case 8 : sInfoText = Language.T(24016, "Tearmeniscus") 'PRC_MIRROR
                                    Case 9 : sInfoText = Language.T(24017, "Redness") 'PRC_C7
                                    Case 10 : sInfoText = Language.T(24018, "Meibo") '(PRC_MEI)
                                    Case 12 : sInfoText = Language.T(24020, "Pupillometry (asym.)")
                                    Case 13 : sInfoText = Language.T(24021, "Pupillometry (manual)")
                                    Case 14 : sInfoText = Language.T(24022, "DEQ OSDI")
                                    Case 15 : sInfoText = Language.T(24023, "DEQ McMonnies")
                                    Case 16 : sInfoText = Language.T(24024, "Dry Eye Report")
                                    Case 17 : sInfoText = Language.T(24025, "DEQ Speed")
                                    Case 18 : sInfoText = Language.T(24026, "Dry Eye Report")
                                End Select
                            Case 11, 12, 24, 29, 34
                                ' bCompression is set only in this branch, and the title section
                                ' below tests it for the same device list, so the two device lists
                                ' must be kept in step.
                                bCompression = ba(89)
                                ' With value 2 the label is stored as text in bytes 90–119; NUL
                                ' bytes are skipped rather than ending the text.
                                If bCompression = 2 Then
                                    For iPos = 90 To 119
                                        If ba(iPos) <> 0 Then sInfoText &= Chr(ba(iPos))
                                    Next
                                Else
                                    ' Bit 0 of byte 8 selects an area label from byte 15: 1–9
                                    ' become numbered areas and 60 and 61 fixed names; other
                                    ' values add nothing.
                                    If (ba(8) And 1) = &H1 Then
                                        Select Case ba(15)
                                            Case 1 To 9
                                                sInfoText = Language.T(23720, "Area") & " " & Format(ba(15), "")
                                            Case 60 : sInfoText = Language.T(23721, "Sector")
                                            Case 61 : sInfoText = Language.T(23722, "Singlepoints")
                                        End Select
                                    End If
                                    ' Bit 1 replaces any area label with the kinetic label.
                                    ' Otherwise a strategy name from byte 14 is appended, with ",
                                    ' " only when text already exists.
                                    If ((ba(8) And 2) = 2) Then
                                        sInfoText = Language.T(23723, "Kinetic")
                                    Else
                                        ' Only the single values 1, 2, 4 and 8 are recognised; any
                                        ' other byte adds no strategy.
                                        Select Case ba(14)
                                            Case 1
                                                If sInfoText <> "" Then sInfoText &= ", "
                                                sInfoText &= Language.T(23724, "Classes")
                                            Case 2
                                                If sInfoText <> "" Then sInfoText &= ", "
                                                sInfoText &= Language.T(23725, "Threshold")
                                            Case 4
                                                If sInfoText <> "" Then sInfoText &= ", "
                                                sInfoText &= Language.T(23726, "Fast Threshold")
                                            Case 8
                                                If sInfoText <> "" Then sInfoText &= ", "
                                                sInfoText &= Language.T(23727, "CLIP")
                                        End Select
                                    End If
                                End If
                            Case 19
                                ' The device 19 label has two parts: a pattern from byte 0x8E and
                                ' a strategy from byte 0x8F. For example, 1 and 4 give "24-2, "
                                ' followed by the threshold label; values 4–11 of the first byte
                                ' all give the quadrant label.
                                Select Case ba(&H8E)
                                    Case 0 : sInfoText = "10-2"
                                    Case 1 : sInfoText = "24-2"
                                    Case 2 : sInfoText = "30-2"
                                    Case 3 : sInfoText = Language.T(23722, "Singlepoints") 'also die Einzelfelder...
                                    Case 4 To 11 : sInfoText = Language.T(23745, "Quadrant") 'die Einzelfelder quadrantenweise...
                                End Select
                                Select Case ba(&H8F)
                                    Case 0
                                        If sInfoText <> "" Then sInfoText &= ", "
                                        sInfoText &= Language.T(23728, "Supra threshold 2-zones")
                                    Case 1
                                        If sInfoText <> "" Then sInfoText &= ", "
                                        sInfoText &= Language.T(23729, "Supra threshold 3-zones")
                                    Case 2
                                        If sInfoText <> "" Then sInfoText &= ", "
                                        sInfoText &= Language.T(23730, "Supra threshold quantify defects")
                                    Case 3
                                        If sInfoText <> "" Then sInfoText &= ", "
                                        sInfoText &= Language.T(23726, "Fast Threshold")
                                    Case 4
                                        If sInfoText <> "" Then sInfoText &= ", "
                                        sInfoText &= Language.T(23725, "Threshold")
                                End Select
                            Case 14
                                ' Bytes 24–26 are appended as raw characters without NUL
                                ' filtering, followed by ", " and a method name that depends only
                                ' on whether byte 68 is zero.
                                For iPos = 24 To 26
                                    sInfoText &= Chr(ba(iPos))
                                Next
                                sInfoText &= ", "
                                Select Case ba(68)
                                    Case 0 : sInfoText &= "Rayleigh"
                                    Case Else : sInfoText &= "Moreland"
                                End Select

                            Case 5, 15
                                Select Case ba(14)
                                    Case 0 : sInfoText = Language.T(23000, "All")
                                    Case 1 : sInfoText = "G37"
                                    Case 2 : sInfoText = "G25"
                                    Case 3 : sInfoText = "StVO"
                                    Case 4
                                        ' For selection 4 the label comes from bytes 82–97,
                                        ' keeping only letters, digits, space, '-', '.', '/' and a
                                        ' few listed high byte values; every other byte is
                                        ' dropped.
                                        For iPos = 82 To 97
                                            Select Case ba(iPos)
                                                Case 65 To 90, 97 To 122, 48 To 57, 129, 132, 142, 148, 153 To 154, 32, 45 To 47
                                                    sInfoText &= Chr(ba(iPos))
                                            End Select
                                        Next
                                End Select
                            Case 16
                                ' Text is read only when byte 0x85 is zero and ends at the first
                                ' NUL within bytes 141–150. HHU_ToPCString is applied to the whole
                                ' string after every appended character, so earlier characters
                                ' pass through it repeatedly.
                                If ba(&H85) = 0 Then
                                    Dim bTextEnd As Boolean
                                    bTextEnd = False
                                    For iPos = 141 To 150
                                        If ba(iPos) = 0 Then bTextEnd = True
                                        If Not bTextEnd Then
                                            Select Case ba(iPos)
                                                Case 1 To 254
                                                    sInfoText &= Chr(ba(iPos))
                                                    sInfoText = HHU_ToPCString(sInfoText)
                                            End Select
                                        End If
                                    Next
                                End If
                            Case 21
                                Dim sSuffix As String
                                sSuffix = ""

                                Dim bMeasurementMode As Byte

                                ' The low three bits of byte 24 select the OCT suffix; values 0
                                ' and 5–7 add none.
                                Select Case ba(24) And 7
                                    Case 1, 3 : sSuffix = " (OCT)"
                                    Case 2, 4 : sSuffix = " (OCT fine)"
                                End Select

                                Dim sSuffix2 As String = ""
                                ' sSuffix2 collects the " HR" marker (byte 18 equal to 1 or 2) and
                                ' the " (AXL)" marker, which is added when the low nibble of byte
                                ' 23 is in 1–10.
                                If ba(18) = 1 Or ba(18) = 2 Then sSuffix2 = " HR"
                                bMeasurementMode = (ba(23) >> 4) And 15
                                Dim bSelProgAxl As Byte = ba(23) And 15
                                If bSelProgAxl > 0 And bSelProgAxl < 11 Then
                                    sSuffix2 = sSuffix2 & " (AXL)"
                                End If

                                ' Byte 8 values 2–4 give fixed labels, and neither suffix is
                                ' appended to them.
                                If ba(8) = 2 Then
                                    sInfoText = Language.T(22610, "Full Sequence")
                                ElseIf ba(8) = 3 Then
                                    sInfoText = Language.T(22613, "IOL Treatment")
                                ElseIf ba(8) = 4 Then
                                    sInfoText = Language.T(22614, "CXL Treatment")
                                Else

                                    ' A nonzero value in bits 0–2 of byte 0x19 takes precedence
                                    ' over bits 3–5; if both are zero, sInfoText stays empty
                                    ' unless byte 17 sets it.
                                    If (ba(&H19) And 7) > 0 Then
                                        sInfoText = Language.T(22611, "Aberrometry")
                                    ElseIf ((ba(&H19) >> 3) And 7) > 0 Then
                                        sInfoText = Language.T(22612, "Retro Illumination")
                                    End If

                                    ' Byte 17 overrides the label from byte 0x19 only for the
                                    ' listed values, and value 0 does so only when the AXL nibble
                                    ' is set; unlisted values keep the earlier text.
                                    Select Case ba(17)

                                        Case 0
                                            If bSelProgAxl <> 0 Then
                                                sInfoText = "AXL"
                                            End If
                                        Case 11
                                            sInfoText = "(1) " & Language.T(22600, "Single Image") & sSuffix2
                                        Case 21
                                            sInfoText = "(5) " & Language.T(22601, "Enhanced Dyn.") & sSuffix2

                                        Case 22
                                            sInfoText = "(10) " & Language.T(22601, "Enhanced Dyn.") & sSuffix2

                                        Case 23
                                            sInfoText = "(15) " & Language.T(22601, "Enhanced Dyn.") & sSuffix2
                                        Case 31, 32, 33
                                            ' For these programs byte 16 supplies the count shown
                                            ' in parentheses.
                                            sInfoText = "(" & Format(ba(16), "") & ") " & Language.T(22604, "3D-Scan") & sSuffix2

                                        Case 34, 35
                                            sInfoText = "(" & Format(ba(16), "") & ") " & Language.T(22606, "Multi Rot.") & sSuffix2

                                        Case 36
                                            sInfoText = "(25) " & Language.T(22604, "3D-Scan") & sSuffix2 & " (CSP)"

                                        Case 37
                                            sInfoText = "(3x25) " & Language.T(22604, "3D-Scan") & sSuffix2 & " (CSP)"

                                        Case 38
                                            sInfoText = "(5x25) " & Language.T(22604, "3D-Scan") & sSuffix2 & " (CSP)"

                                        Case 41, 42
                                            sInfoText = "(" & Format(ba(16), "") & ") " & Language.T(22608, "Cornea Fine") & sSuffix2

                                        Case 51
                                            sInfoText = "(" & Format(ba(16), "") & ") " & Language.T(22609, "Accomodation") & sSuffix2

                                        Case 52
                                            sInfoText = "OCT Average"

                                        Case 53
                                            sInfoText = "(25) OCT Sector (25°)"

                                        Case 70
                                            sInfoText = Language.T(22615, "CSP Pro")

                                        Case 80
                                            sInfoText = "(1) " & Language.T(22600, "Single Image") & " XHR"

                                        Case 81
                                            sInfoText = "(25) " & Language.T(22604, "3D-Scan") & " XHR"

                                        Case 82
                                            sInfoText = "(50) " & Language.T(22604, "3D-Scan") & " XHR"

                                    End Select 'bSelProg
                                    ' The OCT suffix comes last. For example, byte 17 = 31, byte
                                    ' 16 = 25, byte 18 = 1, a byte 23 low nibble of 3 and byte 24
                                    ' = 1 give "(25) " plus the 3D-scan label, " HR (AXL) (OCT)".
                                    sInfoText = sInfoText & sSuffix
                                End If

                            Case 23
                                ' Byte 41 is shown as a letter offset from '@': 1 gives "A", 2
                                ' gives "B".
                                sInfoText = Chr(ba(41) + 64)

                            Case 25
                                ' bExamTyp keeps the low three bits of byte 17; each set bit also
                                ' appends a "+"-prefixed part to the label.
                                Info.ExamInfo(Info.iExamCount).bExamTyp = ba(17) And 7 'Pachy Untersuchungstyp 
                                'I) Name je nachdem ob Pachy oder Kombi Pachy-Aberrometrie
                                If (ba(17) And 2) <> 0 Then sInfoText = sInfoText & "+P"
                                If (ba(17) And 1) <> 0 Then sInfoText = sInfoText & "+AR"
                                If (ba(17) And 4) <> 0 Then sInfoText = sInfoText & "+K"
                                ' The leading '+' is removed unless the label is only "+P", which
                                ' becomes "Pachy". For example, byte 17 = 3 builds "+P+AR", which
                                ' becomes "P+AR"; byte 17 = 0 stays empty because Mid$ of "" is
                                ' "".
                                If sInfoText = "+P" Then
                                    sInfoText = "Pachy"
                                Else
                                    sInfoText = Mid$(sInfoText, 2)
                                End If
                                'II) falls klassische Pachy...
                                If ba(18) <> 1 Then sInfoText &= " PC"

                            Case 26
                                ' Device 26 takes no label here; the version byte and the STL flag
                                ' (byte 27 = 1) are kept for the structured-data page, and
                                ' bHasAdditionalData requests the next page.
                                bPACHY_Version = ba(22)
                                If ba(27) = 1 Then bIsSTL = True
                                bHasAdditionalData = True

                            Case 28, 32, 33
                                ' Copies bytes 128–139 into ExamName 0–11; the second half comes
                                ' from the additional page.
                                For iPos = 1 To 12
                                    ExamName(iPos - 1) = ba(iPos + 127)
                                Next
                                bHasAdditionalData = True

                        End Select

                        ' sResult starts empty for every record, so devices without a branch below
                        ' store an empty result.
                        sResult = ""
                        Select Case bDevice
                            Case 11, 12, 24, 29, 34
                                ' For format 2 with byte 31 in 4–12, each figure is a
                                ' little-endian 16-bit value minus 10000, times 0.01. For example,
                                ' bytes 132/133 = 0x74/0x27 give 0x2774 = 10100, so "MS: 1.00";
                                ' 10000 gives 0.00.
                                If ba(89) = 2 Then
                                    Select Case ba(31)
                                        Case 4 To 12
                                            iValue = ba(133)
                                            iValue = (iValue << 8) + ba(132) - 10000
                                            dValue = iValue * 0.01
                                            sResult = "MS: " & Format(dValue, "0.00")
                                            iValue = ba(135)
                                            iValue = (iValue << 8) + ba(134) - 10000
                                            dValue = iValue * 0.01
                                            sResult = sResult & " (" & Format(dValue, "0.00") & ")"
                                            iValue = ba(137)
                                            iValue = (iValue << 8) + ba(136) - 10000
                                            dValue = iValue * 0.01
                                            sResult = sResult & ", MD: " & Format(dValue, "0.00")
                                            iValue = ba(145)
                                            iValue = (iValue << 8) + ba(144) - 10000
                                            dValue = iValue * 0.01
                                            sResult = sResult & ", PSD: " & Format(dValue, "0.00")
                                    End Select
                                End If
                            Case 14
                                ' When byte 15 exceeds 1, bytes 43–59 are decoded as UTF-8 from an
                                ' 18-byte array whose last byte stays 0, then trimmed. Otherwise
                                ' the non-NUL bytes are appended as characters and right-trimmed.
                                If ba(15) > 1 Then
                                    Dim bytName(17) As Byte
                                    For iPos = 0 To 16
                                        bytName(iPos) = ba(iPos + 43)
                                    Next
                                    sResult = Trim$(ztrim(System.Text.Encoding.UTF8.GetString(bytName)))
                                Else
                                    For iPos = 43 To 59
                                        If ba(iPos) <> 0 Then sResult &= Chr(ba(iPos))
                                    Next
                                    sResult = RTrim$(sResult)
                                End If
                            Case 5, 15
                                ' For these devices the result string comes from helpers that
                                ' receive the whole first page.
                                sResult = Bino2GetResult(ba)
                            Case 16
                                sResult = Bino3GetResult(ba)
                            Case 17
                                sResult = MesoGetResult(ba)
                            Case 23
                                ' Device 23 shows its three fixed-width ASCII fields (66–70,
                                ' 71–82, 83–87) only when byte 66 is nonzero; NUL bytes inside the
                                ' fields are skipped.
                                If ba(66) <> 0 Then
                                    sResult = "Log(s): "
                                    For iPos = 66 To 70
                                        If ba(iPos) <> 0 Then sResult &= Chr(ba(iPos))
                                    Next
                                    sResult &= ", Esd: "
                                    For iPos = 71 To 82
                                        If ba(iPos) <> 0 Then sResult &= Chr(ba(iPos))
                                    Next
                                    sResult &= ", Q: "
                                    For iPos = 83 To 87
                                        If ba(iPos) <> 0 Then sResult &= Chr(ba(iPos))
                                    Next
                                End If
                        End Select

                        ' The date is built from bytes 11–14 and 28–30 by adding to the year-1
                        ' base.
                        Info.ExamInfo(Info.iExamCount).dExamDate = dDeviceDate
                        ' Byte 13 is the year within the century. For example, 5 adds 4 years to
                        ' reach year 5, and adding 20 × 100 then gives 2005.
                        If ba(13) > 0 Then
                            Info.ExamInfo(Info.iExamCount).dExamDate = Info.ExamInfo(Info.iExamCount).dExamDate.AddYears(ba(13) - 1)
                        End If
                        ' The century byte comes from byte 14 for most listed devices. Perimetry
                        ' devices use byte 14 only when byte 89 is between 2 and 254, and
                        ' otherwise use byte 80.
                        iCentury = 0
                        Select Case bDevice
                            Case 11, 12, 24, 29, 34
                                If ba(89) > 1 And Not (ba(89) = 255) Then
                                    iCentury = ba(14)
                                Else
                                    iCentury = ba(80)
                                End If
                            Case 21, 22, 26, 27, 28, 30, 31, 32, 33
                                iCentury = ba(14)
                        End Select
                        ' Without a century byte, two-digit years above 90 fall into the 1900s and
                        ' all others into the 2000s: 95 gives 1995 and 5 gives 2005.
                        If iCentury = 0 Then
                            If ba(13) > 90 Then
                                iCentury = 19
                            Else
                                iCentury = 20
                            End If
                        End If
                        iCentury = iCentury * 100
                        ' Year byte 0 adds no years, so the base stays at year 1; subtracting one
                        ' century-unit year lands exactly on the century. For example, century 20
                        ' gives 1 + 1999 = 2000.
                        If ba(13) = 0 Then iCentury = iCentury - 1
                        Info.ExamInfo(Info.iExamCount).dExamDate = Info.ExamInfo(Info.iExamCount).dExamDate.AddYears(iCentury)
                        ' Month and day follow the same rule: a value of 0 leaves the base January
                        ' or day 1, and n moves to month or day n.
                        If ba(12) > 0 Then
                            Info.ExamInfo(Info.iExamCount).dExamDate = Info.ExamInfo(Info.iExamCount).dExamDate.AddMonths(ba(12) - 1)
                        End If
                        If ba(11) > 0 Then
                            Info.ExamInfo(Info.iExamCount).dExamDate = Info.ExamInfo(Info.iExamCount).dExamDate.AddDays(ba(11) - 1)
                        End If
                        ' Hours, minutes and seconds are added as raw byte values with no range
                        ' check, so out-of-range values roll over into the next day or hour.
                        Info.ExamInfo(Info.iExamCount).dExamDate = Info.ExamInfo(Info.iExamCount).dExamDate.AddHours(ba(28))
                        Info.ExamInfo(Info.iExamCount).dExamDate = Info.ExamInfo(Info.iExamCount).dExamDate.AddMinutes(ba(29))
                        Info.ExamInfo(Info.iExamCount).dExamDate = Info.ExamInfo(Info.iExamCount).dExamDate.AddSeconds(ba(30))
                        Select Case bDevice
                            Case 18
                                ' For device 18, byte 132 adds hundredths of a second, for example
                                ' 25 adds 250 ms.
                                Info.ExamInfo(Info.iExamCount).dExamDate = Info.ExamInfo(Info.iExamCount).dExamDate.AddMilliseconds(ba(132) * 10)
                        End Select

                        sCorrType = ""
                        Dim sBuffer As String = ""
                        Dim dSph As Double = 0
                        Dim dK1 As Double = 0
                        Dim iIntBuffer As Integer = 0
                        Select Case bDevice
                            Case 11, 12, 24
                                ' Format 2 records keep their correction on the additional page,
                                ' so only the flag is set here; the correction is computed there.
                                Select Case ba(89)
                                    Case 2
                                        bHasAdditionalData = True
                                    Case Else
                                        ' Three 6-character ASCII fields are parsed with Val,
                                        ' which reads a leading number and stops at the first
                                        ' character it cannot use. For example, "-2.50 " gives
                                        ' −2.5; a field with no leading number gives 0.
                                        For i = 41 To 46
                                            sBuffer += Chr(ba(i))
                                        Next
                                        dSph = Val(sBuffer)
                                        sBuffer = ""
                                        For i = 47 To 52
                                            sBuffer += Chr(ba(i))
                                        Next
                                        dK1 = Val(sBuffer)
                                        sBuffer = ""
                                        For i = 53 To 58
                                            sBuffer += Chr(ba(i))
                                        Next
                                        iIntBuffer = Val(sBuffer)
                                        sCorrType = PeriCorrection2Text(dSph, dK1, iIntBuffer)
                                End Select
                            Case 5, 15
                                sCorrType = Bino2GetCorrection(ba(15), ba(16))
                            Case 16
                                ' Byte 129 selects the vision-aid format: 254 uses the newer
                                ' layout parsed from the whole page, 255 uses bits 3–7 of byte 140
                                ' plus a tint from bit 0, and any other value leaves the
                                ' correction empty.
                                If ba(129) = 254 Then
                                    sCorrType = Bino3GrabSehhilfeNewFormat(ba)
                                ElseIf ba(129) = 255 Then
                                    bLayout = ba(140) >> 3
                                    sCorrType = Bino3GetSehhilfe(bLayout)
                                    If bLayout <> 0 Then sCorrType &= " (" & Bino3GetToenung(ba(140) And 1) & ")"
                                End If
                            Case 23
                                If ba(43) = 255 Then
                                    ' Device 23 stores magnitudes in eighths with a separate sign
                                    ' byte of 255. For example, byte 42 = 10 and byte 43 = 255
                                    ' give −1.25.
                                    dSph = CDbl(ba(42) * -1) / 8
                                Else
                                    dSph = CDbl(ba(42)) / 8
                                End If
                                If ba(45) = 255 Then
                                    dK1 = CDbl(ba(44) * -1) / 8
                                Else
                                    dK1 = CDbl(ba(44)) / 8
                                End If
                                ' Little-endian 16-bit value from bytes 46 and 47.
                                iIntBuffer = ba(46) + ba(47) * 256
                                sCorrType = PeriCorrection2Text(dSph, dK1, iIntBuffer)
                        End Select

                        '
                        ' Bei den meisten Geräten kann man eine Titelzeile aus den Daten extrahieren
                        sTitle = ""
                        Select Case bDevice
                            Case 10, 20
                                ' Byte 140 is the title length, and the text starts at byte 141,
                                ' capped at the page's last byte 255. CR and NUL are dropped and
                                ' LF becomes a space. For example, length 20 reads bytes 141–160.
                                iDataSetLength = Math.Min(255, 140 + ba(140))
                                For iPos = 141 To iDataSetLength
                                    Select Case ba(iPos)
                                        Case 0, 13
                                        Case 10 : sTitle &= " "
                                        Case Else : sTitle &= Chr(ba(iPos))
                                    End Select
                                Next
                                sTitle = RTrim$(sTitle)

                            Case 30, 31
                                ' The strict comparison reads the next page only when more than
                                ' one further page remains in the record.
                                If (lAvailableBytesForDataRead > &H100) Then
                                    ba = badr.ReadBytes(&H100)
                                    lAvailableBytesForDataRead -= &H100
                                    Dim iTag As UInt16
                                    ' The first four bytes of the page hold a little-endian length
                                    ' and a little-endian tag, and only tag 0x1001 carries the
                                    ' title.
                                    iTag = ba(3) * &H100 + ba(2)
                                    If iTag = &H1001 Then
                                        Dim iTagDataSetLength As UInt16
                                        ' The length includes the 4-byte header and is capped at
                                        ' 0xFB, so at most 247 text bytes are decoded. For
                                        ' example, length 0x0A decodes bytes 4–9 as UTF-8, while a
                                        ' length of 4 or less leaves the title empty.
                                        iTagDataSetLength = ba(1) * &H100 + ba(0)
                                        If iTagDataSetLength > &HFB Then iTagDataSetLength = &HFB
                                        If iTagDataSetLength > 4 Then
                                            ReDim sInfotextBytes(iTagDataSetLength - 4 - 1)
                                            For iPos = 0 To iTagDataSetLength - 5
                                                sInfotextBytes(iPos) = ba(iPos + 4)
                                            Next
                                            sTitle = System.Text.Encoding.UTF8.GetString(sInfotextBytes)
                                        End If
                                    End If
                                End If

                            Case 11, 12, 24, 29, 34
                                If (bCompression = 2) Then
                                    ' The code page is a little-endian 32-bit value from bytes
                                    ' 154–157 of the first page, read before ba is replaced by the
                                    ' next page.
                                    CountryCodePage = ba(154) + ba(155) * 256 + ba(156) * 65536 + ba(157) * 16777216
                                    If (lAvailableBytesForDataRead > &H100) Then
                                        ba = badr.ReadBytes(&H100)
                                        lAvailableBytesForDataRead -= &H100
                                        ' With code page 0 the first 128 bytes are mapped with
                                        ' Chr, dropping CR and NUL and turning LF into a space.
                                        If CountryCodePage = 0 Then
                                            For iPos = &H0 To &H7F
                                                Select Case ba(iPos)
                                                    Case 0, 13
                                                    Case 10 : sTitle &= " "
                                                    Case Else : sTitle &= Chr(ba(iPos))
                                                End Select
                                            Next
                                            sTitle = RTrim$(sTitle)
                                        Else
                                            ' Two passes over the same 128 bytes: the first counts
                                            ' the bytes to keep so the array can be sized exactly,
                                            ' and the second copies them. NULs are dropped and
                                            ' runs of spaces collapse to one.
                                            Dim ii As Integer = 0
                                            ' piOld starts as a space, so leading spaces are also
                                            ' dropped. For example, "  AB  C" becomes "AB C".
                                            Dim piOld As Byte = 32
                                            For iPos = &H0 To &H7F
                                                Select Case ba(iPos)
                                                    Case 0
                                                    Case Else
                                                        ' Für mehrfache Leerzeichen
                                                        If (ba(iPos) = 32) And (piOld = ba(iPos)) Then
                                                        Else
                                                            ii += 1
                                                        End If
                                                        piOld = ba(iPos)
                                                End Select
                                            Next
                                            ' A page of only NULs and spaces gives ii = 0, and
                                            ' ReDim to −1 creates an empty array, so the title
                                            ' becomes "".
                                            ReDim sInfotextBytes(ii - 1)
                                            ii = 0
                                            piOld = 32
                                            For iPos = &H0 To &H7F
                                                Select Case ba(iPos)
                                                    Case 0
                                                    Case Else
                                                        ' Für mehrfache Leerzeichen
                                                        If (ba(iPos) = 32) And (piOld = ba(iPos)) Then
                                                        Else
                                                            sInfotextBytes(ii) = ba(iPos)
                                                            ii += 1
                                                        End If
                                                        piOld = ba(iPos)
                                                End Select
                                            Next
                                            ' A code page number that GetEncoding does not support
                                            ' raises an exception, which ends the whole walk
                                            ' through the Catch with bResult False.
                                            Dim codecCodePage1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(CountryCodePage)

                                            sTitle = codecCodePage1.GetString(sInfotextBytes)
                                            sTitle = RTrim$(sTitle)
                                        End If
                                    End If
                                End If
                            Case 22, 25, 26, 35
                                ' These devices copy the length-prefixed title byte for byte with
                                ' Chr and no filtering, capped at byte 240.
                                iDataSetLength = Math.Min(240, 140 + ba(140))
                                For iPos = 141 To iDataSetLength
                                    sTitle &= Chr(ba(iPos))
                                Next
                            Case 28, 32, 33
                                ' The array has ba(140) + 1 bytes, but copying stops at byte 240,
                                ' so at most 100 bytes are filled and the rest stay 0 before UTF-8
                                ' decoding.
                                Dim bytText(ba(140)) As Byte
                                iDataSetLength = Math.Min(240, 140 + ba(140))
                                For iPos = 141 To iDataSetLength
                                    bytText(iPos - 141) = ba(iPos)
                                Next
                                sTitle = System.Text.Encoding.UTF8.GetString(bytText)
                            Case 21
                                iDataSetLength = Math.Min(240, 140 + ba(140))
                                Dim ArrayLength As UInt16
                                Dim ArrayCounter As Integer
                                Dim bytText() As Byte

                                ArrayLength = 0
                                ' ArrayCounter is the number of title bytes; a zero length byte
                                ' skips the decoding and leaves an empty title.
                                ArrayCounter = iDataSetLength - 140

                                If (ArrayCounter > 0) Then
                                    ' ReDim to n creates n + 1 bytes, so the array ends with one
                                    ' zero byte; the NUL removal after decoding strips it and any
                                    ' embedded NULs.
                                    ReDim bytText(ArrayCounter)
                                    For iPos = 141 To iDataSetLength
                                        bytText(ArrayLength) = ba(iPos)
                                        ArrayLength += 1
                                    Next

                                    ' The title is decoded only when a further page exists,
                                    ' because the code page is taken from bytes 200–203 of that
                                    ' page as a little-endian 32-bit value.
                                    If (lAvailableBytesForDataRead > &H100) Then
                                        ba = badr.ReadBytes(&H100)
                                        lAvailableBytesForDataRead -= &H100

                                        CountryCodePage = ba(200) + ba(201) * 256 + ba(202) * 65536 + ba(203) * 16777216


                                        ' Unterstützt Code Pages 
                                        If (CountryCodePage > 0) And (CountryCodePage < 65536) Then
                                            Dim codecCodePage1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(CountryCodePage)

                                            sTitle = codecCodePage1.GetString(bytText)
                                        Else
                                            CountryCodePage = 0
                                            Dim codecCodePage1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(CountryCodePage)

                                            sTitle = codecCodePage1.GetString(bytText)
                                        End If
                                        sTitle = sTitle.Replace(vbNullChar, "")

                                    End If
                                Else
                                    sTitle = ""
                                End If

                            Case 18, 23
                                ' Devices 18 and 23 take the title from all 256 bytes of the next
                                ' page, with the same CR, NUL and LF handling as above.
                                If (lAvailableBytesForDataRead > &H100) Then
                                    ba = badr.ReadBytes(&H100)
                                    lAvailableBytesForDataRead -= &H100
                                    For iPos = 0 To &HFF
                                        Select Case ba(iPos)
                                            Case 0, 13
                                            Case 10 : sTitle &= " "
                                            Case Else : sTitle &= Chr(ba(iPos))
                                        End Select
                                    Next
                                    sTitle = RTrim$(sTitle)
                                End If
                            Case 27
                                ' Device 27 skips the second and third pages when available and
                                ' reads its text fields from the fourth. Here > 0xFF means at
                                ' least one full page remains.
                                If lAvailableBytesForDataRead > &HFF Then
                                    ba = badr.ReadBytes(&H100)
                                    lAvailableBytesForDataRead -= &H100
                                End If
                                If lAvailableBytesForDataRead > &HFF Then
                                    ba = badr.ReadBytes(&H100)
                                    lAvailableBytesForDataRead -= &H100
                                End If
                                If lAvailableBytesForDataRead > &HFF Then
                                    ba = badr.ReadBytes(&H100)
                                    lAvailableBytesForDataRead -= &H100
                                    ' The result, type and title come from fixed ASCII fields at
                                    ' 42–44, 45–55 and 56–58. The locals sResult and sInfoText are
                                    ' set as well, so the final assignments after the page reads
                                    ' store the same values.
                                    sResult = ""
                                    For iPos = 42 To 44
                                        If ba(iPos) <> 0 Then sResult &= Chr(ba(iPos))
                                    Next
                                    sResult = "GFS: " & sResult
                                    Info.ExamInfo(Info.iExamCount).sResult = sResult

                                    sInfoText = ""
                                    For iPos = 45 To 55
                                        If ba(iPos) <> 0 Then sInfoText &= Chr(ba(iPos))
                                    Next
                                    Info.ExamInfo(Info.iExamCount).sExamTyp = sInfoText
                                    sTitle = ""
                                    For iPos = 56 To 58
                                        If ba(iPos) <> 0 Then sTitle &= Chr(ba(iPos))
                                    Next
                                    sTitle = Language.T(23800, "Contrast") & ": " & sTitle
                                End If
                            Case 14
                                ' When byte 15 exceeds 1, the title is 128 bytes starting at
                                ' offset 24 of the next page (offset 280 of the record), decoded
                                ' as UTF-8 from a 129-byte array whose last byte stays 0.
                                If ba(15) > 1 Then
                                    If (lAvailableBytesForDataRead > &HFF) Then
                                        ba = badr.ReadBytes(&H100)
                                        lAvailableBytesForDataRead -= &H100
                                        ReDim stArea(128)
                                        For iPos = 0 To 127
                                            stArea(iPos) = ba(280 - 256 + iPos)
                                        Next
                                        sTitle = Trim$(ztrim(System.Text.Encoding.UTF8.GetString(stArea)))
                                    End If
                                End If
                        End Select
                        ' The title is stored in the field named sInfoText, while the local
                        ' sInfoText, the type label, ends up in sExamTyp.
                        Info.ExamInfo(Info.iExamCount).sInfoText = sTitle

                        If bHasAdditionalData Then
                            'Datenteil mit zusätzlichen Informationen / Untersuchungstyp
                            If lAvailableBytesForDataRead >= &H100 Then
                                ba = badr.ReadBytes(&H100)
                                lAvailableBytesForDataRead -= &H100
                                Select Case bDevice
                                    Case 11, 12
                                        ' Magnitudes are in eighths, and both low bits of the
                                        ' following byte set mean negative. For example, byte 5 =
                                        ' 20 with byte 6 = 3 gives −2.5.
                                        dSph = CDbl(ba(5)) / 8
                                        If (ba(6) And 3) = 3 Then dSph = dSph * -1
                                        dK1 = CDbl(ba(7)) / 8
                                        If (ba(8) And 3) = 3 Then dK1 = dK1 * -1
                                        iIntBuffer = ba(9) + ba(10) * 256
                                        sCorrType = PeriCorrection2Text(dSph, dK1, iIntBuffer)
                                    ' For device 26 this page is only passed over; its flag
                                    ' requests the next page, which holds the structured values.
                                    Case 26 : bIsInStructuredData = True
                                    Case 28, 32, 33
                                        ' Fills ExamName 12–23 from bytes 53–64, then decodes all
                                        ' 25 bytes as UTF-8 and trims, replacing any label set
                                        ' earlier.
                                        For i = 0 To &HB
                                            ExamName(12 + i) = ba(i + 53)
                                        Next
                                        sInfoText = Trim$(ztrim(System.Text.Encoding.UTF8.GetString(ExamName)))
                                End Select
                            End If
                        End If

                        ' The structured page must be read after the additional page, because each
                        ' ReadBytes advances the stream and this page follows it in the record.
                        If bIsInStructuredData Then
                            If lAvailableBytesForDataRead >= &H100 Then
                                ba = badr.ReadBytes(&H100)
                                lAvailableBytesForDataRead -= &H100

                                Select Case bDevice
                                    Case 26
                                        Dim iOfPatchDescript As Int32
                                        Dim iOfReqNumber As Int32
                                        Dim iOfStatus As Int32
                                        sInfoText = ""
                                        sResult = ""

                                        ' The first value is little-endian (byte 16 low), while
                                        ' the other two have their high byte first (bytes 18 and
                                        ' 0x14).
                                        iOfPatchDescript = ba(16) + (&HFF And ba(17)) * &H100
                                        iOfReqNumber = ba(19) + (&HFF And ba(18)) * &H100
                                        iOfStatus = ba(&H15) + (&HFF And ba(&H14)) * &H100

                                        If (iOfPatchDescript) > 0 Then
                                            Select Case iOfPatchDescript
                                                Case 1
                                                    sInfoText = "T+P, DCR"
                                                    If bPACHY_Version = 1 Then sInfoText &= " (Lite)"
                                                    ' Pressure is the value cut to whole tenths, then
                                                    ' divided by 10, and thickness is the status value
                                                    ' divided by 10 and rounded. For example, 1534 gives
                                                    ' " 15.3 mmHg" and 5423 gives " 542 µm"; Str puts a
                                                    ' leading space before positive numbers.
                                                    sResult = Str(Int(iOfReqNumber / 10) / 10) & " mmHg / " & Str(Math.Round(CDbl(iOfStatus) / 10)) & " µm"
                                                Case 2
                                                    sInfoText = "T+P"
                                                    If bPACHY_Version = 1 Then sInfoText &= " (Lite)"
                                                    sResult = Str(Int(iOfReqNumber / 10) / 10) & " mmHg / " & Str(Math.Round(CDbl(iOfStatus) / 10)) & " µm"
                                                Case 3
                                                    sInfoText = "P"
                                                    sResult = Str(Math.Round(CDbl(iOfStatus) / 10)) & " µm"
                                            End Select
                                            ' The STL marker is appended for any positive
                                            ' descriptor, including codes other than 1–3, which
                                            ' then leave only " (STL)".
                                            If bIsSTL Then sInfoText &= " (STL)"
                                        End If


                                End Select
                            End If

                        End If
                        ' The correction is stored last, so a value found on the additional page
                        ' replaces the one from the first page.
                        Info.ExamInfo(Info.iExamCount).sCorrection = sCorrType

                        'Nun springe auf das Ende des Untersuchungsdatensatzes, das sind die Bilddaten bzw. die Results
                        ba = badr.ReadBytes(lAvailableBytesForDataRead)

                        ' The type label is trimmed before storing; the result string is stored as
                        ' built.
                        sInfoText = Trim(sInfoText)
                        Info.ExamInfo(Info.iExamCount).sExamTyp = sInfoText
                        Info.ExamInfo(Info.iExamCount).sResult = sResult
                    End If
                End If
            End While
            ' Set only when the loop ends normally, after the last complete record.
            bResult = True
        Catch ex As Exception
            ' On an exception, the records counted so far remain in Info, but bResult reports
            ' failure.
            bResult = False
        End Try
        ' Reached on both paths because the Catch handles every exception, so the reader and the
        ' stream are closed before returning.
        badr.Close()
        fDPC.Close()
        Return Info
    End Function

#End Region
End Class
