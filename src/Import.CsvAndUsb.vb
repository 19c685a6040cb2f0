' Imports patient records into temporary import folders from three sources: a semicolon-separated
' CSV file with a header row, an attached USB device, and a folder tree of U12 files. The CSV path
' matches header names to column positions and writes one patient file per complete data row
' through TempPat.GeneratePatientFile. The USB path writes patient files for the rows selected in
' the patient grid. For each chosen examination it then appends a 256-byte record to the patient
' file and streams the device data into a new BMP file, with the whole transfer placed between
' USB_DisableTimerIrq and USB_EnableTimerIrq. The folder path collects U12 files recursively,
' decompresses each one into the temporary path and runs the regular import on it.
Imports System.IO
Imports System.IO.Compression
Imports Xceed.Zip '.Library
Imports System.Text 'Neu: Unicode Fehler '24.02.2009
Imports System.Globalization
Imports NewReportSystem
Imports GO_Oculus.PAT_Support.Examination_Files
Imports GO_Oculus.Files.USBData

Partial Public Class Import
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sends the enable command that BuildPatFilesFromUSB issues once its transfer loop ends,
    ''' pairing the USB_DisableTimerIrq call made before the loop.
    ''' </summary>
    Private Sub USB_EnableTimerIrq()
        '---------------------------------------------------------------------------------------
        '   Prozedur: EnableTimerIRQ()
        '   USB Commando: 'EnablerTimerIRQ'
        ' OutBuffer[0]=0x10
        ' OutBuffer[1]='P'
        ' OutBuffer[2]='1'

        ' OutBuffer[3]=wert = 0x00 -> disable IRQ, <> 0x00 enable IRQ (in USB04 only) 
        '---------------------------------------------------------------------------------------
        Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
        Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, Asc("P"))
        Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, Asc("1"))
        ' Only when cUSBDeviceID is 24 is the fourth byte set and sent. The count passed to Write
        ' matches the number of bytes placed in pWriteBuffer, which is also used by the transfer
        ' command in BuildPatFilesFromUSB.
        If (cUSBDeviceID = 24) Then
            Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 3, &H1)
            MyUSBIO.Write(4)
        Else
            MyUSBIO.Write(3)
        End If


    End Sub




    ''' <summary>
    ''' Reads a CSV file and writes one .UDM patient file into sTempFolder\TOPO.DAT\ for each data
    ''' row that has a surname, a given name and a parseable date of birth.
    ''' </summary>
    Private Sub BuildPatFilesFromCSV(ByVal sImportFile As String, ByVal sTempFolder As String)
        Dim bSex As Byte = 0
        Dim dDOB As Date
        Dim sTemp As String = sTempFolder & "\TOPO.DAT\"

        ' Files from an earlier run are removed first, with attributes reset so read-only files
        ' can be deleted. The folder then holds only this import's output.
        If Directory.Exists(sTemp) Then
            Dim dirInfo As DirectoryInfo = New DirectoryInfo(sTemp)
            For Each fInfo As FileInfo In dirInfo.GetFiles
                File.SetAttributes(sTemp & fInfo.Name, FileAttributes.Normal)
                File.Delete(sTemp & fInfo.Name)
            Next
        Else
            Directory.CreateDirectory(sTemp)
        End If

        Dim DefaultEncoding As Encoding

        ' Code page 1252 (Windows Western European) decodes the file; the same page number is
        ' handed to GeneratePatientFile below.
        DefaultEncoding = Encoding.GetEncoding(1252)


        Dim sSurname As String = ""
        Dim sGivenName As String = ""
        Dim sPatId As String = ""
        Dim sDOB As String = ""
        Dim bCounter As Integer
        Dim sAttrib As String

        Dim sComment1 As String = ""
        Dim sComment2 As String = ""
        Dim sComment3 As String = ""
        Dim sComment4 As String = ""
        Dim sComment5 As String = ""

        Dim iCol_SurName As Integer
        Dim iCol_GivenName As Integer
        Dim iCol_PatId As Integer
        Dim iCol_DOB As Integer
        Dim iCol_Sex As Integer

        Dim iCol_Comment1 As Integer
        Dim iCol_Comment2 As Integer
        Dim iCol_Comment3 As Integer
        Dim iCol_Comment4 As Integer
        Dim iCol_Comment5 As Integer


        Dim CIDE As CultureInfo = CultureInfo.InvariantCulture
        ' -1 marks a column missing from the header. The column counter starts at 0, so a -1 entry
        ' never matches in the data Select Case.
        iCol_SurName = -1
        iCol_GivenName = -1
        iCol_PatId = -1
        iCol_DOB = -1
        iCol_Sex = -1

        iCol_Comment1 = -1
        iCol_Comment2 = -1
        iCol_Comment3 = -1
        iCol_Comment4 = -1
        iCol_Comment5 = -1

        Dim iLine As Integer = 0
        ' If the file is missing, nothing is written, but the folder has already been emptied.
        If (File.Exists(sImportFile)) Then
            Dim fstm As New FileStream(sImportFile,
                                        FileMode.Open,
                                        FileAccess.Read)

            Dim srFile = New StreamReader(fstm, DefaultEncoding)
            While (srFile.EndOfStream = False)
                Dim sLine As String = srFile.ReadLine

                If iLine = 0 Then
                    'Pruefung es gibt die erste Zeile = Column Headline

                    Dim iColumn As Object = 0
                    Dim iOffset As Integer = 0
                    Dim iLastOffset As Integer = 1
                    Dim sElement As String = ""

                    ' Splits on ';' with 1-based InStr/Mid. For "A;B": InStr finds 2, so the
                    ' element is "A" and the offset becomes 2. The next InStr returns 0, so the
                    ' element is Mid from 3, "B", and the loop ends. A trailing ';' yields a final
                    ' empty element.
                    While (iLastOffset <> 0)
                        iLastOffset = InStr(iOffset + 1, sLine, ";")
                        If (iLastOffset = 0) Then
                            sElement = Mid$(sLine, iOffset + 1)
                        Else
                            sElement = Mid$(sLine, iOffset + 1, iLastOffset - iOffset - 1)
                        End If
                        iOffset = iLastOffset
                        ' Uppercasing makes the header match case-insensitive. If a header name
                        ' appears twice, the later column wins.
                        sElement = sElement.ToUpper
                        If (sElement = "LAST NAME:" Or sElement = "LAST NAME" Or sElement = "LASTNAME") Then
                            iCol_SurName = iColumn
                        ElseIf (sElement = "FIRST NAME:" Or sElement = "FIRST NAME" Or sElement = "FIRSTNAME") Then
                            iCol_GivenName = iColumn
                        ElseIf (sElement = "PAT-ID:" Or sElement = "PAT-ID" Or sElement = "PATID") Then
                            iCol_PatId = iColumn
                        ElseIf (sElement = "D.O.BIRTH:" Or sElement = "D.O.BIRTH" Or sElement = "DOB") Then
                            iCol_DOB = iColumn
                        ElseIf (sElement = "SEX:" Or sElement = "SEX" Or sElement = "GENDER:" Or sElement = "GENDER") Then
                            iCol_Sex = iColumn

                        ElseIf (sElement = "COMMENT1:" Or sElement = "COMMENT1") Then
                            iCol_Comment1 = iColumn
                        ElseIf (sElement = "COMMENT2:" Or sElement = "COMMENT2") Then
                            iCol_Comment2 = iColumn
                        ElseIf (sElement = "COMMENT3:" Or sElement = "COMMENT3") Then
                            iCol_Comment3 = iColumn
                        ElseIf (sElement = "COMMENT4:" Or sElement = "COMMENT4") Then
                            iCol_Comment4 = iColumn
                        ElseIf (sElement = "COMMENT5:" Or sElement = "COMMENT5") Then
                            iCol_Comment5 = iColumn

                        End If
                        iColumn += 1
                    End While
                Else
                    'Analyse Data

                    bCounter = 0
                    Dim iColumn As Object = 0
                    Dim iOffset As Integer = 0
                    Dim iLastOffset As Integer = 1
                    Dim sElement As String = ""
                    While (iLastOffset <> 0)
                        iLastOffset = InStr(iOffset + 1, sLine, ";")
                        If (iLastOffset = 0) Then
                            sElement = Mid$(sLine, iOffset + 1)
                        Else
                            sElement = Mid$(sLine, iOffset + 1, iLastOffset - iOffset - 1)
                        End If
                        iOffset = iLastOffset

                        ' The cases are checked in order against the mapped column indexes, so
                        ' each data column fills at most one field.
                        Select Case (iColumn)
                            Case iCol_SurName
                                sSurname = sElement
                                bCounter += 1
                            Case (iCol_GivenName)
                                sGivenName = sElement
                                bCounter += 1
                            Case (iCol_DOB)
                                sDOB = sElement
                                Try
                                    ' Date.Parse with no provider uses the current culture. On
                                    ' failure the error is reported, the counter is not raised and
                                    ' the row produces no file.
                                    dDOB = Date.Parse(sDOB)
                                    bCounter += 1
                                Catch ex As Exception
                                    PatientDataManagement.ExceptionMessage(ex, "BuildPatFilesFromCSV DOB failed. >" & sDOB & "<", False)
                                End Try
                            ' The patient ID, sex and comments are optional and do not count
                            ' toward the three required fields.
                            Case (iCol_PatId)
                                sPatId = sElement
                            Case (iCol_Sex)

                                ' Any value other than MALE, FEMALE or OTHER (case-insensitive)
                                ' leaves 0.
                                bSex = 0 'unknown
                                If (sElement.ToUpper = "MALE") Then
                                    bSex = 1
                                End If
                                If (sElement.ToUpper = "FEMALE") Then
                                    bSex = 2
                                End If
                                If (sElement.ToUpper = "OTHER") Then
                                    bSex = 3
                                End If

                            Case (iCol_Comment1)
                                sComment1 = sElement
                            Case (iCol_Comment2)
                                sComment2 = sElement
                            Case (iCol_Comment3)
                                sComment3 = sElement
                            Case (iCol_Comment4)
                                sComment4 = sElement
                            Case (iCol_Comment5)
                                sComment5 = sElement

                        End Select
                        iColumn += 1
                    End While
                    ' All three of surname, given name and parsed date must be present. Rows with
                    ' fewer than three are skipped.
                    If (bCounter = 3) Then
                        sAttrib = sTemp & Format$(iLine, "00000000") & ".UDM"

                        TempPat.GeneratePatientFile(sAttrib, bSex, sSurname, sGivenName, sPatId, sComment1, sComment2, sComment3, sComment4, sComment5, dDOB, 0, 1252)
                    End If
                End If
                iLine += 1
            End While
            srFile.Close()
            fstm.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds patient files and exam data from the USB device for the selected patients and
    ''' examinations, writing patient files to sImportPath and one BMP file per examination to
    ''' sImportBMPPath.
    ''' </summary>
    Private Sub BuildPatFilesFromUSB(ByVal sImportPath As String, ByVal sImportBMPPath As String)
        Dim MyBuffer() As Byte = New Byte(256) {}
        Dim byBmpHeadl As Byte = 1
        Dim iCounter As Integer = 0

        'pass 1
        Dim aExam As TempPat.Examination
        Dim bTemp As Byte
        Dim bOE As Byte()
        Dim bRE As Byte()
        Dim bREBMP As Byte()
        Dim bOEBMP As Byte()
        Dim bBMP() As Byte
        Dim iOEBMP As Integer
        Dim sSurame As String
        Dim sGiven As String
        Dim bName() As Char
        Dim bST30() As Char = New Char(30) {}
        Dim tsExamDuration As TimeSpan

        Dim MyOutputStreamPat As FileStream
        Dim MyBinaryWriterPat As BinaryWriter

        Dim MyOutputStreamBMP As FileStream
        Dim MyBinaryWriterBMP As BinaryWriter

        Dim i As Integer
        Dim j As Integer
        Dim lTotalSoll As UInteger
        Dim iREBMP As Integer
        Dim iExamCounter As Integer

        Dim iProgressBarValue As Integer

        Dim iPackage As Integer
        Dim iBMPOffs As Integer
        Dim iNumberOfBytesToRead As Integer
        Dim iBytesRead As Integer
        Dim bSuccess As Boolean
        Dim sBMPFileName As String


        ' Both paths must end in a backslash, because file names are appended to them directly
        ' below.
        If (Strings.Right(sImportPath, 1) <> "\") Then
            sImportPath = sImportPath & "\"
        End If
        If (Strings.Right(sImportBMPPath, 1) <> "\") Then
            sImportBMPPath = sImportBMPPath & "\"
        End If


        'Loesche alle Files in den Zielverzeichnissen
        Dim dirInfo As DirectoryInfo
        Dim fInfo As FileInfo
        ' Both target folders are emptied or created, so each run starts from empty folders.
        If (Directory.Exists(sImportPath)) Then
            dirInfo = New DirectoryInfo(sImportPath)
            For Each fInfo In dirInfo.GetFiles
                File.SetAttributes(sImportPath & fInfo.Name, FileAttributes.Normal)
                File.Delete(sImportPath & fInfo.Name)
            Next
        Else
            Directory.CreateDirectory(sImportPath)
        End If
        If (Directory.Exists(sImportBMPPath)) Then
            dirInfo = New DirectoryInfo(sImportBMPPath)
            For Each fInfo In dirInfo.GetFiles
                File.SetAttributes(sImportBMPPath & fInfo.Name, FileAttributes.Normal)
                File.Delete(sImportBMPPath & fInfo.Name)
            Next
        Else
            Directory.CreateDirectory(sImportBMPPath)
        End If
        ToolStripStatusLabel_Import.Text = T(3915, "Transfering raw data") 'Transfering raw data
        Application.DoEvents()
        Dim mySelectedRowsCollectionPatientList As DataGridViewSelectedRowCollection
        Dim mySelectedRowsCollectionExaminations As DataGridViewSelectedRowCollection
        mySelectedRowsCollectionPatientList = DataGridView_PatientList.SelectedRows
        mySelectedRowsCollectionExaminations = DataGridView_Examinations.SelectedRows
        Dim iExams As Integer
        iExams = mySelectedRowsCollectionExaminations.Count

        ' With one patient selected, progress counts that patient's examinations; with several, it
        ' counts patients.
        If (mySelectedRowsCollectionPatientList.Count = 1) Then
            'Progressbar auf Zahl der selektierten Examination setzen
            'nur ein Proband aber mehrere Examinationen koennen selektiert sein.
            ToolStripProgressBar_Import.Maximum = mySelectedRowsCollectionExaminations.Count
        Else
            'Progressbar auf Zahl aller selektierten Patienten setzen
            ToolStripProgressBar_Import.Maximum = mySelectedRowsCollectionPatientList.Count
        End If
        ToolStripProgressBar_Import.Value = 0
        iProgressBarValue = 0 'Init ProgressBar


        Dim dStartTime As Date
        Dim cBerechnet As TimeSpan

        dStartTime = Date.Now
        iCounter = 0 'Counter for Performance Check

        ' The disable call comes before any device transfer. The matching enable follows the
        ' patient loop.
        USB_DisableTimerIrq()


        For Each mySelectedRow As DataGridViewRow In mySelectedRowsCollectionPatientList

            ' The hidden "Index" cell links a grid row to its entry in aPatientList.
            i = CInt(mySelectedRow.Cells("Index").Value)

            ' Empty names are replaced with placeholders so that the patient file and the 30-byte
            ' name fields in the BMP header always carry text.
            If (aPatientList(i).FirstName = "") Then
                aPatientList(i).FirstName = "noFirstName"
            End If
            If (aPatientList(i).LastName = "") Then
                aPatientList(i).LastName = "noLastName"
            End If
            ' Records from this source are written with code page 437, which also encodes the BMP
            ' name fields below.
            aPatientList(i).iCodePage = 437 'Altsoftware = CP=IBM 437
            If Not (aPatientList(i).LastName = "" And aPatientList(i).FirstName = "") Then
                'ImportPat um das Patientenfile zu generieren
                TempPat.GeneratePatientFile(sImportPath & aPatientList(i).FileName, aPatientList(i).bSex, aPatientList(i).LastName, aPatientList(i).FirstName, aPatientList(i).Id,
                aPatientList(i).sComment1, aPatientList(i).sComment2,
                aPatientList(i).sComment3, aPatientList(i).sComment4, aPatientList(i).sComment5,
                aPatientList(i).DateOfBirth, 0, 437)

            End If


            'Read Examination
            Dim sPatientFilename As String
            sPatientFilename = aPatientList(i).FileName
            ' The returned examination list is 1-based, so ExamInfo runs from 1 to iExamCount.
            aExam = GetExaminationInfoUSB(sPatientFilename)

            'For SelectedExaminations
            For iExamCounter = 1 To aExam.iExamCount
                lTotalSoll = 0
                Dim bWriteExam As Boolean = False

                ' With no examination selected, every examination is written. Otherwise a
                ' selection counts only when one patient is selected and the grid lists exactly
                ' this patient's examinations, with grid row k-1 standing for examination k.
                If (iExams = 0) Then
                    bWriteExam = True
                ElseIf (mySelectedRowsCollectionPatientList.Count = 1 AndAlso
                        DataGridView_Examinations.Rows.Count = aExam.iExamCount AndAlso
                        DataGridView_Examinations.Rows(iExamCounter - 1).Selected = True) Then
                    bWriteExam = True
                End If
                If (bWriteExam = True) Then
                    ' Append mode adds the record after the patient header that
                    ' GeneratePatientFile wrote above.
                    MyOutputStreamPat = New FileStream(sImportPath & sPatientFilename,
                                                    FileMode.Append,
                                                    FileAccess.Write)

                    MyBinaryWriterPat = New BinaryWriter(MyOutputStreamPat)

                    ' The record is zeroed for each examination, so fields left unset are 0.
                    For j = 0 To 255
                        MyBuffer(j) = 0
                    Next

                    'Neu: dBase File anpassen Anfang
                    MyBuffer(6) = &H8 ' Examination Used
                    MyBuffer(7) = &H0 ' = kein Kommentar gesetzt
                    MyBuffer(9) = aExam.ExamInfo(iExamCounter).bDevice 'The Machine
                    MyBuffer(10) = aExam.ExamInfo(iExamCounter).bEye

                    ' The year is split into two bytes. For 2009, byte 13 is 9 and byte 14 is
                    ' CByte(20.09) = 20.
                    MyBuffer(11) = CByte(aExam.ExamInfo(iExamCounter).dExamDate.Day)
                    MyBuffer(12) = CByte(aExam.ExamInfo(iExamCounter).dExamDate.Month)
                    MyBuffer(13) = CByte(aExam.ExamInfo(iExamCounter).dExamDate.Year Mod 100)
                    MyBuffer(14) = CByte(aExam.ExamInfo(iExamCounter).dExamDate.Year / 100)

                    MyBuffer(17) = aExam.ExamInfo(iExamCounter).bExamTyp
                    MyBuffer(18) = 1

                    MyBuffer(28) = CByte(aExam.ExamInfo(iExamCounter).dExamDate.Hour)
                    MyBuffer(29) = CByte(aExam.ExamInfo(iExamCounter).dExamDate.Minute)
                    MyBuffer(30) = CByte(aExam.ExamInfo(iExamCounter).dExamDate.Second)

                    ' Only the last 12 characters of the generated path are kept. That name is
                    ' stored at byte 31 (length) and bytes 32–43 (characters), and the BMP file is
                    ' opened under it.
                    sBMPFileName = TempPat.CreateNewBMPName(sImportBMPPath, "PRK") 'Vorbereiten des Filenames
                    sBMPFileName = Strings.Right(sBMPFileName, 12)

                    MyBuffer(31) = 12 'Namenslaenge
                    For j = 1 To 12
                        MyBuffer(31 + j) = Asc(Mid$(sBMPFileName, j, 1))
                    Next
                    ' byBmpHeadl is 1 here and is not changed later, which decides the branch
                    ' taken in the package loop.
                    MyBuffer(89) = byBmpHeadl
                    'Neu: dBase File anpassen Ende

                    'Bmp File

                    'Create Header into BMP-File

                    MyOutputStreamBMP = New FileStream(sImportBMPPath & sBMPFileName,
                                                        FileMode.Append,
                                                        FileAccess.Write)

                    MyBinaryWriterBMP = New BinaryWriter(MyOutputStreamBMP)


                    ' The patient file receives the 256-byte record first. The seven device blocks
                    ' read below follow it.
                    MyBinaryWriterPat.Write(MyBuffer, 0, 256)


                    ' The name is cut or null-padded to exactly 30 characters. A 3-letter name
                    ' gives 3 characters plus 27 nulls.
                    bName = aPatientList(i).LastName.ToCharArray()
                    For j = 0 To 29
                        If (j > bName.GetUpperBound(0)) Then
                            bST30(j) = vbNullChar
                        Else
                            bST30(j) = bName(j)
                        End If
                    Next
                    ' The field is encoded with the record's code page (437), one byte per
                    ' character, so it is always 30 bytes.
                    MyBinaryWriterBMP.Write(Encoding.GetEncoding(aPatientList(i).iCodePage).GetBytes(bST30, 0, 30))

                    bName = aPatientList(i).FirstName.ToCharArray()
                    For j = 0 To 29
                        If (j > bName.GetUpperBound(0)) Then
                            bST30(j) = vbNullChar
                        Else
                            bST30(j) = bName(j)
                        End If
                    Next
                    MyBinaryWriterBMP.Write(Encoding.GetEncoding(aPatientList(i).iCodePage).GetBytes(bST30, 0, 30))

                    ' The BMP header is 30 name bytes, 30 name bytes, day, month, a 2-byte
                    ' little-endian year and the 256-byte record, 320 bytes in all before any
                    ' device data.
                    bTemp = CByte(aPatientList(i).DateOfBirth.Day)
                    MyBinaryWriterBMP.Write(bTemp)
                    bTemp = CByte(aPatientList(i).DateOfBirth.Month)
                    MyBinaryWriterBMP.Write(bTemp)
                    Dim sTemp As Short
                    sTemp = aPatientList(i).DateOfBirth.Year
                    MyBinaryWriterBMP.Write(sTemp)
                    MyBinaryWriterBMP.Write(MyBuffer, 0, 256)


                    'Copy Data from USB to Project
                    Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
                    ' The third byte is the number 4, not the character '4'. Bytes 3 and 4 carry
                    ' the zero-based examination index.
                    Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, Asc("P"))
                    Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, 4)
                    'HighByte
                    bTemp = CByte((iExamCounter - 1) \ 256)
                    ' The index is split high/low. Examination 300 gives index 299, so the high
                    ' byte is 1 and the low byte is 43.
                    Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 3, bTemp)
                    'LowByte
                    bTemp = CByte((iExamCounter - 1) Mod 256)
                    Runtime.InteropServices.Marshal.WriteByte(MyUSBIO.pWriteBuffer, 4, bTemp)

                    MyUSBIO.Write(5)

                    For j = 1 To 7
                        'Vorläufig OD und OS direkt hier einlesen, da da die Headelements vorhanden
                        bSuccess = MyUSBIO.Read(256, iBytesRead)
                        If iBytesRead <> 256 Then 'Errorhandling Read oder Write File not ok
                            MessageBox.Show("01 Error while reading = " & CStr(iBytesRead))
                        End If
                        If bSuccess = False Then 'Errorhandling Read oder Write File not ok
                            MessageBox.Show("01 Error within USB-ReadFile")
                        End If
                        iCounter += 256

                        Runtime.InteropServices.Marshal.Copy(MyUSBIO.pReadBuffer, MyBuffer, 0, 256)

                        If (j = 1) Then
                            ' Bytes 8 and 9 of the first block form a big-endian count that sets
                            ' how many packages are read next.
                            iREBMP = (MyBuffer(8) * 256)
                            iREBMP += MyBuffer(9)
                        End If

                        'Schreiben ins File ExamName.JPK
                        MyBinaryWriterPat.Write(MyBuffer, 0, 256)
                        'Schreiben auf das FileExamName.BMP
                        MyBinaryWriterBMP.Write(MyBuffer, 0, 256)
                    Next

                    ' The patient file is complete after the record and the seven blocks. The
                    ' remaining packages go only to the BMP file.
                    MyBinaryWriterPat.Close()
                    MyOutputStreamPat.Close()

                    'Files to be read
                    iPackage = ((((iREBMP - 1) * 2) * 1052) / 256)
                    ' The Double result is rounded into the Integer. For iREBMP = 3: 2·2·1052/256
                    ' = 16.4375 → 16, minus 1 gives 15 packages. For iREBMP = 1 or 0 the count is
                    ' negative, so no packages are read.
                    iPackage -= 1 'Wegen Berechnung PRK correct

                    ' Each package is one 256-byte read. DoEvents keeps the form responsive during
                    ' long transfers.
                    For j = 1 To iPackage
                        iNumberOfBytesToRead = 256
                        iBMPOffs = 0
                        Application.DoEvents()
                        bSuccess = MyUSBIO.Read(256, iBytesRead)
                        lTotalSoll += 256
                        If iBytesRead <> 256 Then 'Errorhandling Read oder Write File not ok
                            MessageBox.Show("02 Reading Error Count= " & CStr(iBytesRead) & " Desired Count=" & CStr(256))
                        End If
                        If bSuccess = False Then 'Errorhandling Read oder Write File not ok
                            MessageBox.Show("02 Error within USB-ReadFile")
                        End If
                        iCounter += 256

                        Runtime.InteropServices.Marshal.Copy(MyUSBIO.pReadBuffer, MyBuffer, 0, 256)


                        ' In this branch each package is cut down: iBMPOffs and
                        ' iNumberOfBytesToRead pick a slice of the 256 bytes, and a length of 0
                        ' writes nothing for that package.
                        If (byBmpHeadl = 0) Then 'By Default 1 in PatentImport
                            Select Case (j)
                                Case 1 'OE BMP
                                    iNumberOfBytesToRead = 0
                                Case 2 'RE BMP
                                    iBMPOffs = 56
                                    iNumberOfBytesToRead = 200
                            End Select
                            If (aExam.ExamInfo(iExamCounter).bExamTyp And &H1) = 1 Then
                                'OEBMP
                                Select Case j
                                    Case 302
                                        iNumberOfBytesToRead = 56
                                    Case 303, 304, 305
                                        iNumberOfBytesToRead = 0

                                    Case 306

                                        iBMPOffs = 80
                                        iNumberOfBytesToRead = 176
                                    Case 831, 1357, 1883, 2409
                                        iNumberOfBytesToRead = 80
                                    Case 832, 1358, 1884, 2410

                                        iBMPOffs = 80
                                        iNumberOfBytesToRead = 176
                                End Select

                            End If
                            'set the correct number and offsets for the RE Header copy
                            If (aExam.ExamInfo(iExamCounter).bExamTyp And &H3) = 2 Then
                                ' This test uses the low two bits of the exam type (value 2),
                                ' while the one above uses bit 0. A type can meet both, and the
                                ' later Select Case then overrides the earlier one.
                                Select Case j
                                    Case 527, 1053, 1579, 2105 'BMP1, BMP2 ....
                                        iNumberOfBytesToRead = 56

                                    Case 528, 1054, 1580, 2106
                                        iBMPOffs = 56

                                        iNumberOfBytesToRead = 200
                                End Select
                            End If
                        Else
                            ' With byBmpHeadl set to 1, every package is copied whole.
                            iBMPOffs = 0
                            iNumberOfBytesToRead = 256
                        End If

                        ' Flush after each package writes its bytes to the file before the next
                        ' read.
                        MyBinaryWriterBMP.Write(MyBuffer, iBMPOffs, iNumberOfBytesToRead)
                        MyBinaryWriterBMP.Flush()
                    Next


                    MyBinaryWriterBMP.Close()
                    MyOutputStreamBMP.Close()


                End If
                ' The value is capped at Maximum - 1, and it advances once per examination whether
                ' or not that examination was written.
                If (mySelectedRowsCollectionPatientList.Count = 1) Then
                    If (ToolStripProgressBar_Import.Value + 1 < ToolStripProgressBar_Import.Maximum) Then
                        ToolStripProgressBar_Import.Value += 1
                    End If
                    Application.DoEvents()
                End If
            Next
            ' With several patients, progress moves once per patient instead.
            If (mySelectedRowsCollectionPatientList.Count > 1) Then

                If (ToolStripProgressBar_Import.Value + 1 < ToolStripProgressBar_Import.Maximum) Then
                    ToolStripProgressBar_Import.Value += 1
                End If
            End If
        Next


        ' Control reaches this point only when no exception was raised in the loop above.
        USB_EnableTimerIrq()


        'Zeitmessung 
        cBerechnet = Date.Now - dStartTime

    End Sub

    ''' <summary>
    ''' Returns full paths of the files under Root, with files of a folder listed before those of
    ''' its subfolders, depth-first.
    ''' </summary>
    Private Shared Function GetFileList(ByVal Root As String, Optional ByVal SubFolders As Boolean = True) As List(Of String)
        Dim oReturn As New List(Of String)
        SeekFiles(Root, oReturn, SubFolders)
        Return oReturn
    End Function

    ''' <summary>
    ''' Adds Root's files to FileArray, then recurses into each subfolder when SubFolders is set.
    ''' </summary>
    Private Shared Sub SeekFiles(ByVal Root As String, ByRef FileArray As List(Of String), ByVal SubFolders As Boolean)
        Dim oFiles() As String
        Dim oFolders() As String

        Dim iFileIndex As Integer
        Dim iFolderIndex As Integer


        Try
            ' Both listings are taken before anything is added. If either call fails, none of this
            ' folder's files or subfolders are added, but the error stays inside this call, so
            ' sibling folders still load.
            oFiles = IO.Directory.GetFiles(Root)
            oFolders = IO.Directory.GetDirectories(Root)
            For iFileIndex = 0 To UBound(oFiles)
                FileArray.Add(oFiles(iFileIndex).ToString)
            Next iFileIndex

            If SubFolders Then 'dann noch unterordner!
                For iFolderIndex = 0 To UBound(oFolders)
                    SeekFiles(oFolders(iFolderIndex), FileArray, SubFolders)
                Next iFolderIndex
            End If
        Catch ex As Exception
            ' Errors are reported without rethrowing, so GetFileList returns whatever was
            ' collected.
            PatientDataManagement.ExceptionMessage(ex, "SeekFiles failed.", False)
        End Try
    End Sub


    ''' <summary>
    ''' Lets the user pick a folder, counts the U12 files under it, and after confirmation imports
    ''' each one in turn, then closes the form.
    ''' </summary>
    Private Sub Import_U12fromFolder()
        Dim i As Integer
        FolderBrowserDialog.SelectedPath = GLB_Settings.sImportExportPath

        Dim ret As DialogResult
        ret = FolderBrowserDialog.ShowDialog()

        Dim p As String
        p = FolderBrowserDialog.SelectedPath
        Application.DoEvents()

        ' If the folder dialog is cancelled, nothing is imported and the form stays open.
        If (ret = System.Windows.Forms.DialogResult.OK) Then
            Dim a As List(Of String) = GetFileList(p, True)
            Dim u12 As Integer = 0
            For i = 0 To a.Count - 1
                Dim sName As String = a(i)
                ' The match is on the last three characters, case-insensitive. It does not check
                ' for a dot before them.
                If Strings.Right(sName, 3).ToUpper = "U12" Then
                    u12 += 1
                End If
            Next

            Dim ret2 As DialogResult
            ' Yes imports; No skips the import but still closes the form with OK; Cancel returns
            ' and leaves the form open.
            ret2 = MessageBox.Show(T(3918, "Do you want") & " " & u12 & " " & T(3919, "files to be imported completely?"), T(3309, "Import"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If ret2 = DialogResult.Yes Then
                Dim iComment As Integer = 0
                For i = 0 To a.Count - 1
                    Dim sName As String = a(i)
                    If Strings.Right(sName, 3).ToUpper = "U12" Then
                        Dim sTempName As String
                        ' The file's folder relative to the chosen root is derived. Root D:\Exp
                        ' and file D:\Exp\Sub\Deep\a.u12 give "\Sub\Deep\a.u12", then
                        ' "\Sub\Deep\", then "Sub\Deep". A file directly in the root gives "". The
                        ' text is cut to its last 50 characters.
                        sTempName = Replace(sName, p, "")
                        sTempName = Strings.Left(sTempName, InStrRev(sTempName, "\"))

                        If Strings.Left(sTempName, 1) = "\" Then sTempName = Mid(sTempName, 2)
                        If Len(sTempName) > 0 Then sTempName = Strings.Left(sTempName, Len(sTempName) - 1)
                        If Len(sTempName) > 50 Then sTempName = Strings.Right(sTempName, 50)
                        TextBox_Path.Text = TextBox_Path.Text & sName
                        Dim iFiles As Integer
                        ' Each file is unpacked into the shared temporary path and imported from
                        ' there before the next file is processed. InsertComment receives the
                        ' relative folder for that file.
                        If DecompressU12(PatientDataManagement.sTempPath, sName, iFiles, True) Then
                            InsertComment(PatientDataManagement.sTempPath, sTempName, iComment)
                            ShowPathContent(PatientDataManagement.sTempPath)
                            DoImport()
                        End If
                    End If
                Next
            ElseIf ret2 = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            ' Any confirmation other than Cancel ends with the form closed and DialogResult set to
            ' OK.
            Me.Cursor = Cursors.Arrow
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub


End Class
