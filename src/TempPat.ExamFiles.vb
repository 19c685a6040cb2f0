' Decodes and formats patient exam data from fixed-layout binary buffers and files, and maintains
' those exam files. Readers turn raw header bytes into localized text for viewing distance, vision
' aids, tint and refraction. The file routines walk one layout: a 1024-byte file header followed
' by records, each a 256-byte header whose byte 6 gives the record length in 256-byte blocks and
' whose byte 9 holds a device number. CopyPatFile2TempPat filters records through
' DeviceNumberValid and rewrites bitmap pointers, DeleteExamination drops chosen records and their
' images, and PatchBMPPointer, PatchBitmapFile and the zip helper write names and headers back.
' New file names come from a counter persisted by SetFileNum and GetFileNum.
Imports System.IO
Imports System.IO.Compression

Partial Public Class TempPat

    ''' <summary>
    ''' Converts one byte into a distance text in metres: 84000 divided by the byte plus 5, then a
    ''' tenth of that, formatted in hundredths. Example: b = 90 gives CInt(933.3 + 5) = 938, then
    ''' CInt(93.8) = 94, shown as "0.94m". Bytes 17 and 34 are pinned to 500 and 250, giving "5.00m"
    ''' and "2.50m".
    ''' </summary>
    Public Shared Function Bino3Pos2Entf(ByVal b As Byte) As String
        ' Zero is returned as this localized "far" text; only positive bytes reach the arithmetic,
        ' which also keeps the division away from zero.
        Dim e As String = Language.T(21601, "far")
        Dim t As Integer
        t = b
        If (b > 0) Then
            ' CInt rounds to the nearest integer (half to even), so both steps lose precision
            ' before formatting.
            t = CInt(84000 / t + 5)
            t = CInt(t * 0.1)
            ' These two cases overwrite whatever the formula produced, so for them the division
            ' result is discarded.
            Select Case b
                Case 17
                    t = 500
                Case 34
                    t = 250
            End Select
            ' Multiplying by 0.01 gives the displayed value with two decimals, e.g. 500 becomes
            ' "5.00m".
            e = Format(t * 0.01, "##0.00") & "m"
        End If
        Return (e)
    End Function

    ''' <summary>
    ''' Decodes up to fifteen vision-aid entries from bytes 151 to 255 of a buffer into a
    ''' comma-separated localized list, each shown as aid name plus tint text. Only bit 0 of each
    ''' byte carries data, so one entry spans seven bytes: byte 0 flags validity, byte 2 the tint,
    ''' and bytes 3 to 6 form a four-bit aid code, least significant bit first. The buffer must hold
    ''' at least 256 bytes or the copy loop throws.
    ''' </summary>
    Public Shared Function Bino3GrabSehhilfeNewFormat(ByVal bBuffer() As Byte) As String
        Dim erg As String = ""
        Dim bB(105) As Byte
        Dim b(8) As Byte
        Dim i As Integer
        Dim j As Integer
        Dim k As Byte

        ' Sized above the at most 15 entries the loop can collect; k counts valid entries and
        ' indexes sh and t in parallel.
        Dim sh(30) As Byte
        Dim t(30) As Byte

        Dim bOK As Boolean

        ' Takes the 105-byte region (15 entries of 7 bytes) starting at offset 151.
        For i = 0 To 104
            bB(i) = bBuffer(151 + i)
        Next i

        k = 0 : i = 0
        Do
            ' An entry counts only when bit 0 of its first byte is set; invalid entries do not
            ' advance k, so the results stay packed.
            bOK = False
            ' Entry i starts at i * 7 in the region and is copied into the seven-byte scratch
            ' array.
            For j = 0 To 6
                b(j) = bB(i * 7 + j)
            Next j
            ' Datensatz g?ltig?
            If ((b(0) And 1) = 1) Then
                bOK = True
            End If

            If bOK Then
                t(k) = b(2) And 1
                sh(k) = 0
                For j = 3 To 6
                    ' Bit 0 of byte 3 has weight 1, byte 4 weight 2, byte 5 weight 4, byte 6
                    ' weight 8. Example: low bits 1,1,0,0 give 3, which
                    ' Bino3GetSehhilfeNeuesFormat shows as the multifocals text.
                    sh(k) += (b(j) And 1) << (j - 3)
                Next j
                ' Codes 9 to 15 are clamped to 8, which, like 0, falls to the "None" text of the
                ' formatter.
                If (sh(k) > 8) Then
                    sh(k) = 8
                End If
                k += 1
            End If
            i += 1
        Loop Until (i > 14)   '14: 15 mal => 105 Bytes
        '-----------------------------------------------------------------------------

        '? Doppelte Sehhilfen beseitigen

        For i = 0 To k - 1
            ' Starting j at i and skipping i = j compares each pair once; every later entry
            ' matching an earlier one in both aid code and tint is blanked to 0/0.
            For j = i To k - 1
                If ((i <> j) AndAlso (sh(i) = sh(j)) And (t(i) = t(j))) Then
                    sh(j) = 0 : t(j) = 0
                End If
            Next j
        Next i

        For i = 0 To k - 1
            ' Entries blanked as duplicates are skipped here, and so is any genuine entry whose
            ' aid code and tint are both 0.
            If (Not ((sh(i) = 0) And (t(i) = 0))) Then
                If (erg <> "") Then
                    erg = erg + ", "
                End If
                ' The tint text comes from Bino3GetToenung, which only knows 0 and 1; t always
                ' holds one of those because it was masked to bit 0.
                erg = erg + Bino3GetSehhilfeNeuesFormat(sh(i)) + " (" + Bino3GetToenung(t(i)) + ")"
            End If
        Next i
        ' The joined list is cut to at most 100 characters, which can end it mid-word.
        erg = Left$(erg, 100)

        Return (erg)
    End Function

    ''' <summary>
    ''' Maps an aid code from the newer buffer layout to localized text. Compared with
    ''' Bino3GetSehhilfe, code 1 uses a different text id, code 5 means workplace-screen glasses
    ''' instead of reading plus distance glasses, and code 7 exists only here. Any code outside 1 to
    ''' 7, including 0 and the clamped 8, yields the "None" text.
    ''' </summary>
    Public Shared Function Bino3GetSehhilfeNeuesFormat(ByVal bSH As Byte) As String
        Dim sh As String = ""
        Select Case bSH
            Case 1
                sh = Language.T(21540, "Reading glasses") 'sh(k) = "Lesebrille"
            Case 2
                sh = Language.T(21512, "Distance glasses") 'sh(k) = "Fernbrille"
            Case 3
                sh = Language.T(21513, "Multifocals") 'sh(k) = "Gleitsichtbrille"
            Case 4
                sh = Language.T(21514, "Progressive glasses") 'sh(k) = "Gleitsichtbrille"
            Case 5
                sh = Language.T(21541, "Glasses for workplace screen") 'sh(k) = "Arbeitsplatzbrille"
            Case 6
                sh = Language.T(21516, "Contact lenses") 'sh(k) = "Kontaktlinsen"
            Case 7
                sh = Language.T(21542, "Contact lenses and Reading glasses") 'Kontaktlinsen und Lesebrille
            Case Else
                sh = Language.T(21510, "None") 'sh(k) = "Keine"
        End Select
        Return (sh)
    End Function

    ''' <summary>
    ''' Older mapping of aid codes 1 to 6; every other value, including 0, gives the "None" text.
    ''' </summary>
    Public Shared Function Bino3GetSehhilfe(ByVal bSH As Byte) As String
        Dim sh As String = ""
        Select Case bSH
            Case 1
                sh = Language.T(21511, "Reading glasses") 'sh(k) = "Lesebrille"
            Case 2
                sh = Language.T(21512, "Distance glasses") 'sh(k) = "Fernbrille"
            Case 3
                sh = Language.T(21513, "Multifocals") 'sh(k) = "Gleitsichtbrille"
            Case 4
                sh = Language.T(21514, "Progressive glasses") 'sh(k) = "Gleitsichtbrille"
            Case 5
                sh = Language.T(21515, "Reading+dist. glasses") 'sh(k) = "Les.+Fernbrille"
            Case 6
                sh = Language.T(21516, "Contact lenses") 'sh(k) = "Kontaktlinsen"
            Case Else
                sh = Language.T(21510, "None") 'sh(k) = "Keine"
        End Select
        Return (sh)
    End Function

    ''' <summary>
    ''' Returns an empty string for any value other than 0 or 1, so callers passing unmasked bytes
    ''' get no tint text.
    ''' </summary>
    Public Shared Function Bino3GetToenung(ByVal bT As Byte) As String
        Dim T As String = ""
        Select Case bT
            Case 0
                T = Language.T(21530, "not tinted") 'nicht get?nt
            Case 1
                T = Language.T(21531, "tinted") 'get?nt
        End Select
        Return (T)
    End Function

    ''' <summary>
    ''' Builds "aid (tint)" text from a separate code pair whose table differs from both Bino3
    ''' formatters, e.g. 4 is contact lenses and 6 workplace-screen glasses. Code 0 returns only
    ''' "None" with no tint; codes above 6 leave the aid part empty, giving just " (tinted)" or "
    ''' (not tinted)". Any nonzero tint byte counts as tinted.
    ''' </summary>
    Public Shared Function Bino2GetCorrection(ByVal bSH As Byte, ByVal bT As Byte) As String
        Dim s As String = ""
        If (bSH = 0) Then
            s = Language.T(21510, "None")
        Else
            Select Case bSH
                Case 1
                    s = Language.T(21511, "Reading glasses") 'sh(k) = "Lesebrille"
                Case 2
                    s = Language.T(21512, "Distance glasses") 'sh(k) = "Fernbrille"
                Case 3
                    s = Language.T(21513, "Multifocals") 'sh(k) = "Gleitsichtbrille"
                Case 4
                    s = Language.T(21516, "Contact lenses")
                Case 5
                    s = Language.T(21515, "Reading+dist. glasses")
                Case 6
                    s = Language.T(21541, "Glasses for workplace screen")
            End Select
            If (bT = 0) Then
                s = s & " (" & Language.T(21530, "not tinted") & ")"
            Else
                s = s & " (" & Language.T(21531, "tinted") & ")"
            End If
        End If
        Return (s)
    End Function

    ''' <summary>
    ''' Formats a sphere, cylinder and axis prescription; an empty string comes back only when both
    ''' sphere and cylinder are zero, so an axis on its own is not shown.
    ''' </summary>
    Public Shared Function PeriCorrection2Text(ByVal dSph As Double, ByVal dCyl As Double, ByVal iAxs As Integer) As String
        Dim sCorr As String = ""
        If (dSph = 0 And dCyl = 0) Then
            sCorr = ""
        Else
            ' Language setting 1 selects the "sph … zyl … A" style; every other setting uses DS/DC
            ' suffixes. Example with sphere -1.25, cylinder 0.5, axis 90: "sph -1.25  zyl +0.50  A
            ' 90°" versus "-1.25 DS +0.50 DC  90°". Str puts a leading space before a non-negative
            ' axis, hence the double space.
            If (GLB_Settings.iLanguage = 1) Then
                sCorr = "sph "
                ' A plus sign is added only for positive values; negatives carry their minus from
                ' Format and zero shows as unsigned "0.00". Format uses the current culture's
                ' decimal separator.
                If (dSph > 0) Then sCorr = sCorr & "+"
                sCorr = sCorr & Format(dSph, "0.00") & "  "
                sCorr = sCorr & "zyl "
                If (dCyl > 0) Then sCorr = sCorr & "+"
                sCorr = sCorr & Format(dCyl, "0.00") & "  "
                sCorr = sCorr & "A "
                sCorr = sCorr & Str(iAxs) & "°"
            Else
                If (dSph > 0) Then sCorr = sCorr & "+"
                sCorr = sCorr & Format(dSph, "0.00") & " DS "
                If (dCyl > 0) Then sCorr = sCorr & "+"
                sCorr = sCorr & Format(dCyl, "0.00") & " DC "
                sCorr = sCorr & Str(iAxs) & "°"
            End If
        End If
        Return (sCorr)
    End Function

    ''' <summary>
    ''' Returns False for six reserved file names, compared case-insensitively by upper-casing
    ''' first; every other name, including an empty one, is accepted.
    ''' </summary>
    Public Shared Function FileOK(ByVal sFile As String) As Boolean
        sFile = sFile.ToUpper()
        Dim fOk As Boolean = True

        Select Case sFile
            Case "TEMP_PAT.DAT"
                fOk = False
            Case "CATALOG.DAT"
                fOk = False
            Case "GO_CALL.NFO"
                fOk = False
            Case "$GO-LOC.DAT"
                fOk = False
            Case "BACKUP2.DAT"
                fOk = False
            Case "CATALOG.MDB"
                fOk = False
        End Select

        Return fOk
    End Function

    ''' <summary>
    ''' Copies a patient exam file to a temporary file, keeping the 1024-byte file header and only
    ''' the records whose device number passes DeviceNumberValid for the requested device; headers
    ''' of bitmap-bearing devices get their bitmap name rewritten first. Returns the position, among
    ''' copied records, of the source record with 1-based index iExamIndex, or 0 if that record was
    ''' not copied or does not exist. Example: source devices 5, 11, 11, requested device 11,
    ''' iExamIndex 3: the first is skipped, so the third becomes output record 2 and 2 is returned.
    ''' </summary>
    Public Shared Function CopyPatFile2TempPat(ByVal bDeviceNumber As Byte, ByVal sPatFile As String, ByVal sTempPatFile As String, ByVal iExamIndex As Integer, Optional ByVal boolBitmapAbsolutFolder As Boolean = True, Optional ByVal bKnowsMultipleDevices As Boolean = True) As Integer
        Dim i As Integer
        Dim bBuffer() As Byte
        Dim bDeviceNr As Byte
        Dim boolEOFPatFile As Boolean
        Dim brIn As BinaryReader
        Dim bwOut As BinaryWriter
        Dim fsPatFile As FileStream
        Dim fsTempPatFile As FileStream
        Dim iFileSize As Integer
        Dim iNewPosition As Integer
        Dim iPositionPointer As Integer
        Dim sBMPFile As String
        Dim sBMPPointer As String
        Dim iLetztePosSIF As Integer
        Dim iEndPosBMP As Integer
        Dim iRecordSize As Integer
        Dim iIndexNewExam As Integer = 0
        Dim iCountWrittenExams As Integer
        Dim iIndexRealExam As Integer
        fsPatFile = Nothing
        fsTempPatFile = Nothing
        Try
        fsPatFile = New FileStream(sPatFile, FileMode.Open, FileAccess.Read)
        brIn = New BinaryReader(fsPatFile)
        ' FileMode.Create truncates any existing temp file, so the output always starts empty.
        fsTempPatFile = New FileStream(sTempPatFile, FileMode.Create, FileAccess.Write)
        bwOut = New BinaryWriter(fsTempPatFile)
        iFileSize = CInt(brIn.BaseStream.Length)

        ' The 1024-byte file header is passed through unchanged.
        bBuffer = brIn.ReadBytes(1024)
        bwOut.Write(bBuffer)

        boolEOFPatFile = False
        ' The loop ends when input is exhausted, when fewer than 256 bytes remain for a header,
        ' when a header's block count is 0, or when the announced record would run past the file
        ' end.
        Do While (brIn.BaseStream.Position < iFileSize And boolEOFPatFile = False)
            iLetztePosSIF = CInt(brIn.BaseStream.Position) 'letzte Position im IO-Puffer merken
            If (iLetztePosSIF + 256 > iFileSize) Then
                boolEOFPatFile = True    '? kein Zugriff m?glich
            End If
            If (boolEOFPatFile = False) Then
                bBuffer = brIn.ReadBytes(256)
                iEndPosBMP = bBuffer(6)
                If (iEndPosBMP = 0) Then Exit Do
                ' Byte 6 counts 256-byte blocks including the header, so the body is (blocks - 1)
                ' * 256 bytes; e.g. 5 blocks give a 1024-byte body.
                iRecordSize = (iEndPosBMP - 1) * 256
                bDeviceNr = bBuffer(9)
                If (DeviceHasBitmaps(bDeviceNr)) Then   'Kein Ger?te-Kennzeichen?
                    Select Case bDeviceNumber
                        ' For these requested devices the 12-byte name at 62 to 73 is only read,
                        ' not written back; a header whose byte 89 is 1 or less jumps straight to
                        ' the length check. Either way the header is copied unchanged.
                        Case 11, 12, 24, 29, 34
                            sBMPFile = ""
                            If (bBuffer(89) > 1) Then
                                For i = 62 To 62 + 11
                                    sBMPFile = sBMPFile & Chr(bBuffer(i))
                                Next i
                            Else
                                GoTo ExitFalsch
                            End If
                        Case Else
                            ' Byte 31 is the name length and the name starts at byte 32, with the
                            ' end index capped at 128. Example: length 20 reads bytes 32 to 51;
                            ' length 0 gives end 31, so nothing is read.
                            iPositionPointer = Math.Min(128, 32 + bBuffer(31) - 1)
                            sBMPFile = ""
                            For i = 32 To iPositionPointer
                                sBMPFile = sBMPFile & Chr(bBuffer(i))                 'Zeichen des Dateinamens machen
                            Next i
                            ' Only the part after the last backslash is kept, so any folder stored
                            ' in the source header is dropped.
                            iNewPosition = InStrRev(sBMPFile, "\")       'Verzeichnis rausschmeissen
                            If iNewPosition > 0 Then
                                sBMPFile = Mid$(sBMPFile, iNewPosition + 1)
                            End If
                            Select Case bDeviceNumber
                                Case 30, 31         'Exporte bei BT und SL
                                    sBMPPointer = sBMPFile
                                Case Else
                                    ' Otherwise the name gets the active database's short bitmap
                                    ' path in front, unless the caller asked for bare names.
                                    If (boolBitmapAbsolutFolder = True) Then
                                        sBMPPointer = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPathShort + "\" + sBMPFile
                                    Else
                                        sBMPPointer = sBMPFile
                                    End If
                            End Select
                            ' Pointers longer than 96 characters fall back to the bare file name.
                            If (Len(sBMPPointer) > 96) Then    'Ordnerstruktur zu tief => nur Dateiname
                                sBMPPointer = sBMPFile
                            End If

                            ' Length byte and characters are written back into the header; bytes
                            ' past the new length keep their old contents.
                            bBuffer(31) = Len(sBMPPointer)
                            For i = 1 To bBuffer(31)
                                bBuffer(31 + i) = Asc(Mid(sBMPPointer, i, 1))
                            Next i
                    End Select
                End If
ExitFalsch:
                ' Header and body must both fit inside the file; otherwise the record is dropped
                ' and the loop ends.
                If (iLetztePosSIF + 256 + iRecordSize > iFileSize) Then
                    boolEOFPatFile = True    '? kein Zugriff m?glich
                End If
                If (boolEOFPatFile = False) Then
                    ' iIndexNewExam counts every complete source record, iIndexRealExam only those
                    ' written, which turns the requested source index into an output index.
                    iIndexNewExam += 1
                    'logic: if you have already an exam with the requested device number, you need the
                    '       indexes from the newly created file and you have to count them
                    If (DeviceNumberValid(bDeviceNr, bDeviceNumber, , bKnowsMultipleDevices) = True) Then
                        bwOut.Write(bBuffer)                             'den Header unver?ndert schreiben
                        iIndexRealExam += 1
                        If (iIndexNewExam = iExamIndex) Then
                            iCountWrittenExams = iIndexRealExam
                        End If
                    End If
                    ' The body is read even for skipped records, so the stream stays aligned on
                    ' the next header.
                    bBuffer = brIn.ReadBytes(iRecordSize)
                    If (DeviceNumberValid(bDeviceNr, bDeviceNumber, , bKnowsMultipleDevices) = True) Then
                        bwOut.Write(bBuffer)                             '? Datensatz unver?ndert schreiben
                    End If
                End If
            End If
        Loop
        bwOut.Close()
        fsTempPatFile.Close()
        brIn.Close()
        fsPatFile.Close()
        Finally
            ' Closing again here covers exceptions; on the normal path the streams are already
            ' closed and a second Close has no effect. Exceptions still reach the caller.
            If (fsTempPatFile IsNot Nothing) Then fsTempPatFile.Close()
            If (fsPatFile IsNot Nothing) Then fsPatFile.Close()
        End Try

        Return (iCountWrittenExams)
    End Function

    'Pr?ft, ob der Exam bei der Auswahl mit dbmOCULUS angezeigt werden soll
    Public Shared Function DeviceNumberValid(ByVal bDeviceNumberExam As Byte, ByVal bDeviceNumber As Byte, Optional ByVal bStartWithPointerCondition As Boolean = False, Optional ByVal bKnowsMultipleDevices As Boolean = True) As Boolean
        Dim boolAdd As Boolean = False

        ' An exact device match is always accepted; the cases below only add further exam devices
        ' that a requested device also shows.
        If (bDeviceNumberExam = bDeviceNumber) Then
            boolAdd = True
        End If

        ' Example: a request for 30 accepts exam devices 10, 18, 20, 30 and 31, while 31 accepts
        ' only 18, 20 and 31. Unlisted requested numbers accept exact matches only.
        Select Case bDeviceNumber
            Case 29 'ND-Optik
                Select Case bDeviceNumberExam
                    Case 19, 24, 29
                        boolAdd = True
                End Select
            Case 11 '3Care Pachy Top sichtbar rechtes
                ' With bKnowsMultipleDevices False, requests for 11 and 12 fall back to exact
                ' matches only.
                If (bKnowsMultipleDevices) Then
                    Select Case bDeviceNumberExam
                        Case 11, 24 '3Care Pachy Top sichtbar rechtes
                            boolAdd = True
                    End Select
                End If
            Case 12 '3Care Pachy Top sichtbar linkes
                If (bKnowsMultipleDevices) Then
                    Select Case bDeviceNumberExam
                        Case 12, 24 '3Care Pachy sichtbar linkes
                            boolAdd = True
                    End Select
                End If
            Case 24 '3Care alle Pachyaufnahmen
                Select Case bDeviceNumberExam
                    Case 1, 11, 12, 19, 24, 29, 34 '3care alle Pachyaufnahmen
                        boolAdd = True
                End Select
            Case 13 'Keratographenbilder rechtes
                Select Case bDeviceNumberExam
                    Case 3, 13 'Keratographenbilder rechtes
                        boolAdd = True
                End Select
            Case 14 'Keratographenbilder linkes
                Select Case bDeviceNumberExam
                    Case 4, 14 'Keratographenbilder linkes
                        boolAdd = True
                End Select
            Case 15 'IOL-Vermessung rechtes
                Select Case bDeviceNumberExam
                    Case 5, 15 'IOL-Vermessung rechtes
                        boolAdd = True
                End Select
            Case 16 'IOL-Vermessung linkes
                Select Case bDeviceNumberExam
                    Case 6, 16 'IOL-Vermessung linkes
                        boolAdd = True
                End Select
            Case 26 'RTA
                ' Device 21 is accepted for a request of 26 only when bStartWithPointerCondition
                ' is False and bKnowsMultipleDevices is True.
                If Not bStartWithPointerCondition Then  'hier wurde vorher PointerCondition als Condition verwendet, das ist aber falsch.
                    If (bKnowsMultipleDevices) Then
                        Select Case bDeviceNumberExam
                            Case 21, 26     'pentacam 3D, RTA
                                boolAdd = True
                        End Select
                    End If
                End If

            Case 28 'IOL-Vermessung
                Select Case bDeviceNumberExam
                    Case 6, 16, 17, 28 'IOL-Vermessung
                        boolAdd = True
                End Select
            Case 30 'BinoScreen alle (neu)
                Select Case bDeviceNumberExam
                    Case 10, 18, 20, 30, 31
                        boolAdd = True
                End Select
            Case 31 'BinoScreen SL Determination
                Select Case bDeviceNumberExam
                    Case 18, 20, 31
                        boolAdd = True
                End Select
            Case 32 'Scheimpflug-Koordinatoren
                Select Case bDeviceNumberExam
                    Case 17, 32    'Scheimpflug-Koordinatoren
                        boolAdd = True
                End Select
            Case 33 '?????? was ist das Ger?t enth?lt doch nur Keratographen
                Select Case bDeviceNumberExam
                    Case 6, 16, 33 '?????? was ist das Ger?t enth?lt doch nur Keratographen
                        boolAdd = True
                End Select
            Case 35
                Select Case bDeviceNumberExam
                    Case 25, 35  ' st?ckl. Vermessung
                        boolAdd = True
                End Select
        End Select

        Return (boolAdd)
    End Function

    ''' <summary>
    ''' Persists the file-name counter as one text line in a vendor folder under the user's
    ''' application data folder, creating the folder if needed and overwriting the previous value.
    ''' </summary>
    Public Shared Sub SetFileNum(ByVal iFileNum As Integer)
        Dim sPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\OCULUS Optikgeraete GmbH"
        If (Directory.Exists(sPath) = False) Then
            Directory.CreateDirectory(sPath)
        End If
        Dim sNumFile As String = sPath + "\GOFILE.num"

        Using sr As StreamWriter = New StreamWriter(sNumFile)
            sr.WriteLine(iFileNum)
        End Using
    End Sub

    ''' <summary>
    ''' Reads the counter written by SetFileNum; a missing file or read error yields 0, and Val also
    ''' turns non-numeric text into 0. Read errors are logged, not thrown.
    ''' </summary>
    Public Shared Function GetFileNum() As Integer
        Dim iNum As Integer = 0
        Dim sPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\OCULUS Optikgeraete GmbH"
        If (Directory.Exists(sPath) = False) Then
            Directory.CreateDirectory(sPath)
        End If
        Dim sNumFile As String = sPath + "\GOFILE.num"
        If (File.Exists(sNumFile)) Then
            Dim sData As String = ""
            Try
                Using sr As StreamReader = New StreamReader(sNumFile)
                    sData = sr.ReadLine()
                End Using
                iNum = Val(sData)
            Catch ex As Exception
                PatientDataManagement.ExceptionMessage(ex, "TempPat.GetFileNum failed", False)
            End Try
        End If
        Return iNum
    End Function

    Public Shared Function CreateNewFile(ByVal sPath As String, ByVal sPrefix As String, ByVal sExt As String) As String
        ' The Static counter is loaded from disk only on the first call in the process; later
        ' calls continue from memory and do not see changes made to the counter file meanwhile.
        Static iFileNumber As Integer = GetFileNum()
        Dim sFilename As String = ""
        ' Digit count is 8 minus prefix length, never below 4. Example: prefix "EX" gives six
        ' digits, so counter 42 with extension "bmp" yields sPath & "EX000042.bmp"; sPath must end
        ' with a separator since it is concatenated directly.
        Dim iFill As Integer = 8 - Len(sPrefix)
        If (iFill < 4) Then iFill = 4
        Dim sFormat As String = Left$("00000000", iFill)
        Do
            sFilename = sPath & sPrefix & Format(iFileNumber, sFormat) & "." & sExt
            ' The counter advances past each tried name, so the saved value is one beyond the
            ' returned number; numbers wider than the format simply produce longer names.
            iFileNumber += 1

        Loop While (File.Exists(sFilename))
        ' Saving after every call lets the next process continue from here instead of reusing
        ' numbers.
        SetFileNum(iFileNumber)
        Return (sFilename)
    End Function

    Public Shared Function CreateNewBMPName(ByVal sPath As String, ByVal sExt As String) As String
        Return (CreateNewFile(sPath, "EX", sExt))
    End Function

    ''' <summary>
    ''' Removes the exams whose indices appear in iIndizes from a patient file in the active
    ''' database's data folder, optionally deleting their bitmap files first, and records the
    ''' removed exam dates in the audit log. The file is rebuilt into a temp file, then copied back
    ''' over the original. If GetExaminationInfo reports failure, nothing changes.
    ''' </summary>
    Public Shared Sub DeleteExamination(ByVal sFileName As String, ByVal iIndizes() As Integer, Optional ByVal boolKeepPictures As Boolean = False)
        Dim i As Integer
        Dim bBuffer() As Byte '//Bytepuffer zum Speichern vom SIF- bzw. C2-Header
        Dim boolCopy As Boolean
        Dim bReader As BinaryReader
        Dim bWriter As BinaryWriter
        Dim sTempFile As String
        Dim boolOk As Boolean
        Dim ei As Examination = New Examination
        Dim fsRead As FileStream
        Dim fsWrite As FileStream
        Dim iIndizeSIF As Integer
        Dim iStartExamProcPos As Integer
        Dim sFileO As String
        Dim sFileU As String
        Dim sBildPath As String
        Dim dDeletedExamDates As List(Of DateTime)
        ' GetTempFileName creates an empty file, which is why every path out deletes it.
        sTempFile = IO.Path.GetTempFileName()
        sFileName = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName
        Dim oProband As AuditLog.Proband
        oProband.LastName = ""
        oProband.FirstName = ""
        oProband.Id = ""
        oProband.DateOfBirth = #1/1/1801#

        sFileO = ""
        sFileU = ""
        sBildPath = ""

        Dim iExamNr As Integer
        Dim iRasterDataID As Integer


        ' Patient name, id and birth date are read only to fill the audit-log entry.
        GetPatientInfoFromFile(sFileName, 0, oProband.LastName, oProband.FirstName, oProband.DateOfBirth, oProband.Id, sFileO, sFileU, sBildPath, "", "", False, iExamNr, iRasterDataID)

        ei = GetExaminationInfo(sFileName, boolOk)
        If (boolOk) Then
            If Not boolKeepPictures Then
                For Each iIndizeSIF In iIndizes
                    ' -1 marks an unused slot; it is skipped here and never matches a loop counter
                    ' in the copy below.
                    If (iIndizeSIF <> -1) Then
                        sBildPath = Trim$(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath + "\" + ei.ExamInfo(iIndizeSIF).sBMPFile)
                        ' Missing files are ignored; attribute-reset and deletion failures are
                        ' swallowed so one locked image does not stop the exam removal.
                        If File.Exists(sBildPath) Then
                            PatientDataManagement.LogInfoMessage("DeleteExamination(" + sFileName + "), >" + sBildPath + ")")
                            Try
                                IO.File.SetAttributes(sBildPath, IO.FileAttributes.Normal)
                            Catch

                            End Try
                            Try
                                IO.File.Delete(sBildPath)
                            Catch

                            End Try

                        End If
                    End If
                Next
            End If

            'copy all (except one) to temp file
            fsRead = Nothing
            fsWrite = Nothing
            Try
            fsRead = New FileStream(sFileName, FileMode.Open, FileAccess.Read)
            bReader = New BinaryReader(fsRead) '//?ffnen der IOCopy-Datei zum Lesen

            bBuffer = bReader.ReadBytes(1024) '//Bereich vor Exam

            fsWrite = New FileStream(sTempFile, FileMode.Create, FileAccess.Write)
            bWriter = New BinaryWriter(fsWrite) '//?ffnen der temp2-Datei zum Schreiben
            bWriter.Write(bBuffer, 0, 1024)
            dDeletedExamDates = New List(Of DateTime)()

            ' Records are walked by the exam count from GetExaminationInfo rather than by file
            ' length; each body size comes from header byte 6 as in CopyPatFile2TempPat.
            For i = 1 To ei.iExamCount
                bBuffer = bReader.ReadBytes(256)
                iStartExamProcPos = (bBuffer(6) - 1) * 256

                boolCopy = True

                ' The loop counter is 1-based, so indices in iIndizes match 1-based record
                ' positions; duplicate entries have no extra effect.
                For Each iIndizeSIF In iIndizes
                    If (iIndizeSIF = i) Then
                        boolCopy = False
                    End If
                Next iIndizeSIF

                If (boolCopy) Then
                    bWriter.Write(bBuffer, 0, 256)

                    bBuffer = bReader.ReadBytes(iStartExamProcPos)
                    bWriter.Write(bBuffer, 0, iStartExamProcPos)
                Else 'skip this exam
                    ' A skipped record's body is still read so the reader moves on to the next
                    ' header.
                    bBuffer = bReader.ReadBytes(iStartExamProcPos)
                    dDeletedExamDates.Add(ei.ExamInfo(i).dExamDate)
                End If
            Next i

            bWriter.Close()
            fsWrite.Close()
            bReader.Close()
            fsRead.Close()
            Catch
                ' On any copy error the temp file is removed and the exception rethrown, leaving
                ' the original file untouched.
                If (fsWrite IsNot Nothing) Then fsWrite.Close()
                If (fsRead IsNot Nothing) Then fsRead.Close()
                IO.File.Delete(sTempFile)
                Throw
            End Try
            ' The original is replaced by deleting it and copying the temp file to its path;
            ' attributes are then reset to Normal.
            IO.File.Delete(sFileName)
            IO.File.Copy(sTempFile, sFileName, True)
            Try
                IO.File.SetAttributes(sFileName, IO.FileAttributes.Normal)
            Catch

            End Try
            IO.File.Delete(sTempFile)

            ' An audit entry is written only when at least one record was actually removed.
            If (dDeletedExamDates.Count > 0) Then
                GLB_AuditLog.ExaminationsDeleted(AuditLog.Status.STATUS_SUCCESS, oProband, dDeletedExamDates)
            End If
        Else
            IO.File.Delete(sTempFile)
        End If
    End Sub


    ''' <summary>
    ''' Lists the device numbers whose record headers carry a bitmap name; any other number returns
    ''' False.
    ''' </summary>
    Public Shared Function DeviceHasBitmaps(ByVal bDeviceNr As Byte) As Boolean
        Dim boolHasBitmaps As Boolean = False
        Select Case bDeviceNr
            Case 10, 11, 12, 18, 20, 21, 22, 24, 25, 26, 30, 31, 35
                boolHasBitmaps = True
            Case Else '13, 14, 15, 16, 17, 19, 23, 27, 28, 29, 32, 33, 34
                boolHasBitmaps = False
        End Select
        Return (boolHasBitmaps)
    End Function

    ''' <summary>
    ''' Writes a bitmap name into the record header starting at iStartIndex in bBuffer, choosing the
    ''' layout by the device number at header offset 9. Devices 11, 12, 24, 30 and 31 get only the
    ''' bare file name; others get the full path unless it exceeds 96 characters.
    ''' </summary>
    Public Shared Sub PatchBMPPointer(ByRef bBuffer() As Byte, ByVal iStartIndex As Integer, ByVal sBMPFileWithPath As String)
        Dim j As Integer
        Dim iEndsInFolderPosition As Integer
        Dim sFolder As String
        Dim sFileName As String
        Dim sBMPFile As String

        sFolder = ""
        sFileName = sBMPFileWithPath

        iEndsInFolderPosition = InStrRev(sBMPFileWithPath, "\")
        If (iEndsInFolderPosition > 0) Then 'folder found => cut folder and separate filename
            sFolder = Mid(sBMPFileWithPath, 1, iEndsInFolderPosition)
            sFileName = Mid$(sFileName, iEndsInFolderPosition + 1)
        End If

        ' Offsets match CopyPatFile2TempPat: length byte at 31, name from 32, and for the first
        ' group a fixed 12-byte name at 62 to 73.
        Select Case bBuffer(iStartIndex + 9) '9=device number
            Case 11, 12, 24
                'pachymaps
                If (bBuffer(iStartIndex + 89) > 1) Then
                    ' Exactly 12 characters are written with no length byte; for a shorter name
                    ' Mid returns an empty string and Asc throws, so the name needs at least 12
                    ' characters.
                    For j = 1 To 12
                        bBuffer(iStartIndex + 61 + j) = CByte(Asc(Mid(sFileName, j, 1)))
                    Next j
                End If
            Case 30, 31
                'Binoscreen BT szene
                For j = 1 To Math.Min(20, Len(sFileName))
                    ' The name is cut to 20 characters, and the length byte below records the cut
                    ' length.
                    bBuffer(iStartIndex + 31 + j) = CByte(Asc(Mid(sFileName, j, 1)))
                Next j
                bBuffer(iStartIndex + 31) = CByte(Math.Min(20, Len(sFileName)))
            Case Else
                sBMPFile = sBMPFileWithPath
                If (Len(sBMPFile) > 96) Then
                    sBMPFile = sFileName
                End If
                ' Characters past the new length keep whatever the buffer held before.
                For j = 1 To Len(sBMPFile)
                    bBuffer(iStartIndex + 31 + j) = CByte(Asc(Mid(sBMPFile, j, 1)))
                Next j
                bBuffer(iStartIndex + 31) = CByte(Len(sBMPFile))
        End Select
    End Sub

    ''' <summary>
    ''' Copies the first 1024 bytes of bSourceBuffer over the start of a companion file: for device
    ''' 26 a .CST file, for device 21 an .SPR or .ITR file, or an .SPR inside a .ZIP. The extension
    ''' test uses the last three characters, upper-cased; missing files and other devices or
    ''' extensions are left alone.
    ''' </summary>
    Public Shared Sub PatchBitmapFile(ByVal bDeviceNumber As Byte, ByVal bSourceBuffer() As Byte, ByVal sBMPFile As String)
        Dim fsBitmap As FileStream
        Dim bwBitmap As BinaryWriter
        Dim sFileExtension As String = (Right$(sBMPFile, 3)).ToUpper()
        If (bDeviceNumber = 26) Then     'Hornhautscheitelbr.D.
            If (File.Exists(sBMPFile) And sFileExtension = "CST") Then
                ' FileMode.Open with write access overwrites in place without truncating, so bytes
                ' after the first 1024 are kept; bSourceBuffer must hold at least 1024 bytes.
                fsBitmap = New FileStream(sBMPFile, FileMode.Open, FileAccess.Write)
                bwBitmap = New BinaryWriter(fsBitmap)
                bwBitmap.Write(bSourceBuffer, 0, 1024)
                bwBitmap.Close()
                fsBitmap.Close()
            End If
        ElseIf (bDeviceNumber = 21) Then     'Pentacam
            If File.Exists(sBMPFile) Then
                If (sFileExtension = "SPR" Or sFileExtension = "ITR") Then
                    fsBitmap = New FileStream(sBMPFile, FileMode.Open, FileAccess.Write)
                    bwBitmap = New BinaryWriter(fsBitmap)
                    bwBitmap.Write(bSourceBuffer, 0, 1024)
                    bwBitmap.Close()
                    fsBitmap.Close()
                End If
                If (sFileExtension = "ZIP") Then
                    PatchPentacamSprInZipFile(bSourceBuffer, sBMPFile)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes a folder tree depth first: files, then subfolders recursively, then the folder
    ''' itself, which must be empty by then for Directory.Delete to succeed. A missing path does
    ''' nothing.
    ''' </summary>
    Public Shared Sub DeleteDirectory(ByVal path As String)
        If Directory.Exists(path) Then
            'Delete all files from the Directory
            For Each filename As String In Directory.GetFiles(path)
                File.Delete(filename)
            Next
            'Delete all child Directories
            For Each folder As String In Directory.GetDirectories(path)
                DeleteDirectory(folder)
            Next
            'Delete a Directory
            Directory.Delete(path)
        End If
    End Sub
    ''' <summary>
    ''' Returns a fresh path under the temp folder naming neither a file nor a folder; the folder
    ''' itself is not created here.
    ''' </summary>
    Public Shared Function GetTempFolderGuid() As String
        Dim sPath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString)
        While (Directory.Exists(sPath) Or File.Exists(sPath))
            sPath = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString)
        End While
        Return sPath
    End Function

    Public Shared Sub PatchPentacamSprInZipFile(ByVal bSourceBuffer() As Byte, ByVal sPointerFile As String)
        Dim sNewTempPath As String
        Dim sNewFilePath As String
        sNewTempPath = GetTempFolderGuid()
        ' ExtractToDirectory creates the temp folder and fails if an entry would overwrite an
        ' existing file.
        ZipFile.ExtractToDirectory(sPointerFile, sNewTempPath)

        Dim sNameinZip As String()
        ' Only top-level .SPR files are searched; the zip is rewritten only when exactly one is
        ' found, otherwise it stays as it was.
        sNameinZip = IO.Directory.GetFiles(sNewTempPath, "*.SPR")
        If (sNameinZip.Length = 1) Then
            Dim fsImage As FileStream
            Dim bwImage As BinaryWriter

            For Each sNewFilePath In sNameinZip 'path should only contain 1 file!

                ' As in PatchBitmapFile, the first 1024 bytes are overwritten in place.
                fsImage = New FileStream(sNewFilePath, FileMode.Open, FileAccess.Write)
                bwImage = New BinaryWriter(fsImage)
                bwImage.Write(bSourceBuffer, 0, 1024)
                bwImage.Close()
                fsImage.Close()
            Next

            'new zip file
            File.Delete(sPointerFile)
            ' The zip is rebuilt from the folder contents with entries at the root, since the base
            ' folder name is excluded.
            ZipFile.CreateFromDirectory(sNewTempPath, sPointerFile, CompressionLevel.Fastest, False)
        End If

        ' The extraction folder is removed whether or not the zip was rebuilt.
        DeleteDirectory(sNewTempPath)
    End Sub

End Class
