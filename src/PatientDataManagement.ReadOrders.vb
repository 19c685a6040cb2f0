' Reads incoming patient orders from HL7 and GDT files and turns each file into one GDTsatz
' record, which ProcessGDT adds or changes in the patient database. HL7_ReadFile and GDT_ReadFile
' read the file as Windows-1252 and call ProcessGDT only after the whole read finished without an
' exception. ProcessGDT then picks AddGDTPatient or ChangeGDTPatient by the record type. For HL7
' order messages a one-segment reply header is also written to the configured output folder.
' ChangeGDTPatient finds the patient in DataGridView_Patients by external ID, moves its file to a
' backup folder, rebuilds the file under a new name and replaces the database row, while the two
' search helpers match grid rows by name, birth date and ID.
Imports System.IO
Imports System.Data.OleDb
Imports System.Text

Partial Public Class PatientDataManagement

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the first line as the MSH header and, depending on the message type, scans on to the
    ''' first PID segment to fill HL7Patient. It returns True whenever the file exists and no
    ''' exception occurred, even if no MSH or PID was found. HL7Parts is declared outside the Try
    ''' because the reply header is built from it after the input is closed.
    ''' </summary>
    Private Function HL7_ReadFile(ByVal sFile As String) As Boolean
        Dim MyDate As Date
        Dim HL7Patient As New GDTsatz
        Dim found As Boolean = False
        ' Code page 1252 is used both for reading the message and for writing the reply file
        ' below.
        Dim defaultEnc As Encoding = Encoding.GetEncoding(1252)
        Dim recentPatient As Boolean = False
        ' Index 0 is never used. HL7Parts(n) holds the n-th '|'-separated entry after "MSH", so
        ' HL7Parts(1) is the encoding-character field.
        Dim HL7Parts(9) As String

        HL7_ReadFile = False
        Dim line As String = ""
        ' readStream lets the Catch close the input, because fstream is declared inside the Try
        ' and is out of scope there.
        Dim readStream As FileStream = Nothing
        If File.Exists(sFile) Then
            Try
                Dim fstream As New FileStream(sFile, FileMode.Open, FileAccess.Read)
                readStream = fstream
                Dim strm As New StreamReader(fstream, defaultEnc)

                Dim name As String
                Dim sSurName As String
                Dim nP As Integer = 0
                Dim nP2 As Integer
                Dim nVal As Integer

                'Read MSH line
                line = strm.ReadLine

                ' HL7_GetEntry removes the entry it returns from line, so each later call on the
                ' same line yields the next field.
                Dim sPart As String = HL7_GetEntry(line)

                ' A file whose first segment is not MSH is read no further, yet the function still
                ' returns True.
                If sPart = "MSH" Then
                    For nP = 1 To 9
                        HL7Parts(nP) = HL7_GetEntry(line)
                    Next
                    '8	Message_Type |ADT|
                    '9	Message_Control_ID |XX12B|
                    Select Case HL7Parts(8)
                        'Aktion = Get Worklist
                        Case "ORM^O01"
                            ' Only order messages addressed to this receiving application are
                            ' parsed. Others leave HL7Patient unfilled and get no reply.
                            If HL7Parts(4) = "OCULUS" Then
                                'HL7Parts(3) = Sending Facility = $Image Center Code
                                'HL7Parts(4) = Receiving Application = OCULUS
                                'HL7Parts(5) = Receiving Facility = $Facility
                                found = False
                                'Find patient info 
                                Do
                                    ' Segments are skipped until PID. HL7_GetEntry runs on each
                                    ' line that was read before end of file.
                                    line = strm.ReadLine
                                    If line IsNot Nothing Then sPart = HL7_GetEntry(line)
                                    If sPart = "PID" Then
                                        found = True
                                    End If
                                Loop Until line Is Nothing Or found

                                ' The loop consumes PID-1 to PID-5. PID-3 is kept as the patient
                                ' ID, and sPart is left holding PID-5, the name.
                                If found Then
                                    For nP = 1 To 5
                                        sPart = HL7_GetEntry(line)
                                        If nP = 3 Then HL7Patient.sPatID = sPart

                                    Next

                                    ' PID-5 is read as Family^Given^Middle. The text before the
                                    ' first "^" becomes sNachname. Given and, if non-empty, middle
                                    ' are joined with a space into sVorname. Anything after the
                                    ' third component is dropped. A name without any "^" is taken
                                    ' as the family name alone.
                                    nP2 = InStr(sPart, "^")             'Name
                                    If nP2 = 0 Then nP2 = Len(sPart) + 1
                                    HL7Patient.sNachname = Mid(sPart, 1, nP2 - 1)
                                    sPart = Mid(sPart, nP2 + 1)
                                    nP2 = InStr(sPart, "^")
                                    If nP2 > 0 Then
                                        HL7Patient.sVorname = Mid(sPart, 1, nP2 - 1)
                                        sPart = Mid(sPart, nP2 + 1)
                                        nP2 = InStr(sPart, "^")
                                        If nP2 > 0 Then
                                            name = Mid(sPart, 1, nP2 - 1)
                                        Else
                                            name = sPart
                                        End If
                                        If Len(name) > 0 Then HL7Patient.sVorname = HL7Patient.sVorname & " " & name
                                    Else
                                        HL7Patient.sVorname = sPart
                                    End If

                                    ' The first call skips PID-6. The second returns PID-7, whose
                                    ' first eight characters are read as YYYYMMDD.
                                    sPart = HL7_GetEntry(line)
                                    sPart = HL7_GetEntry(line)        'DOB
                                    ' MyDate is never assigned, so it is the default Date, 1
                                    ' January of year 1, and each part is added as an offset from
                                    ' it. Example: 19850312 adds 1984 years, 2 months and 11 days,
                                    ' giving 12 March 1985. A part of 0 or 1, or one Val can't
                                    ' read, adds nothing, so an empty field leaves the default
                                    ' date.
                                    HL7Patient.dDOB = MyDate
                                    nVal = Val(Mid(sPart, 1, 4))
                                    If nVal > 1 Then HL7Patient.dDOB = HL7Patient.dDOB.AddYears(nVal - 1)
                                    nVal = Val(Mid(sPart, 5, 2))
                                    If nVal > 1 Then HL7Patient.dDOB = HL7Patient.dDOB.AddMonths(nVal - 1)
                                    nVal = Val(Mid(sPart, 7, 2))
                                    If nVal > 1 Then HL7Patient.dDOB = HL7Patient.dDOB.AddDays(nVal - 1)


                                    ' PID-8 is also read with HL7_GetEntry, so a '|' must follow
                                    ' it. Without one the call throws and the whole file counts as
                                    ' failed.
                                    sPart = HL7_GetEntry(line)        'Gender
                                    Select Case sPart
                                        Case "M"
                                            ' Sex code is 1 for M and 2 for F. Anything else,
                                            ' including lower case, gives 0.
                                            HL7Patient.bGeschlecht = 1
                                        Case "F"
                                            HL7Patient.bGeschlecht = 2
                                        Case Else
                                            HL7Patient.bGeschlecht = 0
                                    End Select

                                    '  IISatzart= 6301                                         
                                    HL7Patient.iSatzart = 6301
                                    ' Version 100 is within ProcessGDT's limit of 210, so the
                                    ' record passes that check whatever the ignore-version setting
                                    ' is. Record type 6301 routes it to AddGDTPatient.
                                    HL7Patient.iVersionGDT = 100
                                    HL7Patient.sComment1 = ""
                                    HL7Patient.sComment2 = ""
                                    HL7Patient.sComment3 = ""
                                    HL7Patient.sComment4 = ""
                                    HL7Patient.sComment5 = ""
                                    HL7Patient.bDeviceToStart = 0
                                    ' The exam pointer also gets the default Date.
                                    HL7Patient.dateExamPointer = MyDate

                                    ' Only this path sets recentPatient, so only order messages
                                    ' lead to a reply file.
                                    recentPatient = True

                                End If
                            End If
                        ' Registration and update messages use the same PID parsing, but without
                        ' the receiving-application check and without a reply.
                        Case "ADT^A04", "ADT^A01", "ADT^A28", "ADT^A31"
                            found = False
                            'Find patient info 
                            Do
                                line = strm.ReadLine
                                If line IsNot Nothing Then sPart = HL7_GetEntry(line)
                                If sPart = "PID" Then
                                    found = True
                                End If
                            Loop Until line Is Nothing Or found
                            ' If no PID segment exists, HL7Patient stays unfilled, but ProcessGDT
                            ' is still called with it later.
                            If found Then
                                For nP = 1 To 5
                                    sPart = HL7_GetEntry(line)
                                    If nP = 3 Then
                                        ' PID-3 	Patient_ID
                                        HL7Patient.sPatID = sPart
                                    End If
                                Next
                                '   PID-5 	Patient_Name
                                nP2 = InStr(sPart, "^")             'Name
                                If nP2 = 0 Then nP2 = Len(sPart) + 1
                                ' Same splitting as in the order branch: the family name comes
                                ' before the first '^', and given and middle names are joined by a
                                ' space.
                                HL7Patient.sNachname = Mid(sPart, 1, nP2 - 1)
                                sPart = Mid(sPart, nP2 + 1)
                                nP2 = InStr(sPart, "^")
                                If nP2 > 0 Then
                                    HL7Patient.sVorname = Mid(sPart, 1, nP2 - 1)
                                    sPart = Mid(sPart, nP2 + 1)
                                    nP2 = InStr(sPart, "^")
                                    If nP2 > 0 Then
                                        sSurName = Mid(sPart, 1, nP2 - 1)
                                    Else
                                        sSurName = sPart
                                    End If
                                    If Len(sSurName) > 0 Then HL7Patient.sVorname = HL7Patient.sVorname & " " & sSurName
                                Else
                                    HL7Patient.sVorname = sPart
                                End If

                                ' PID-7 	Date/Time_of_Birth
                                sPart = HL7_GetEntry(line)
                                sPart = HL7_GetEntry(line)        'DOB
                                HL7Patient.dDOB = MyDate
                                ' Same date arithmetic as above: YYYYMMDD as offsets from year 1,
                                ' with parts of 0 or 1 skipped.
                                nVal = Val(Mid(sPart, 1, 4))
                                If nVal > 1 Then HL7Patient.dDOB = HL7Patient.dDOB.AddYears(nVal - 1)
                                nVal = Val(Mid(sPart, 5, 2))
                                If nVal > 1 Then HL7Patient.dDOB = HL7Patient.dDOB.AddMonths(nVal - 1)
                                nVal = Val(Mid(sPart, 7, 2))
                                If nVal > 1 Then HL7Patient.dDOB = HL7Patient.dDOB.AddDays(nVal - 1)

                                ' PID-8 	Sex
                                sPart = HL7_GetEntry(line)        'Gender
                                Select Case sPart
                                    Case "M"
                                        HL7Patient.bGeschlecht = 1
                                    Case "F"
                                        HL7Patient.bGeschlecht = 2
                                    Case Else
                                        HL7Patient.bGeschlecht = 0
                                End Select

                                ' A31 gets 90001, which ProcessGDT routes to ChangeGDTPatient. The
                                ' other three types get 6301 and are added.
                                Select Case HL7Parts(8)
                                    Case "ADT^A04", "ADT^A01", "ADT^A28"
                                        HL7Patient.iSatzart = 6301
                                    Case "ADT^A31"
                                        HL7Patient.iSatzart = 90001  'Change
                                End Select

                                HL7Patient.iVersionGDT = 100
                                HL7Patient.sComment1 = ""
                                HL7Patient.sComment2 = ""
                                HL7Patient.sComment3 = ""
                                HL7Patient.sComment4 = ""
                                HL7Patient.sComment5 = ""
                                HL7Patient.bDeviceToStart = 0
                                HL7Patient.dateExamPointer = MyDate
                            End If
                    End Select
                End If
                ' Both streams are closed before ProcessGDT and the reply write, so the input file
                ' is not held open during database work.
                strm.Close()
                fstream.Close()
                HL7_ReadFile = True
            Catch ex As Exception
                ' The logged text is what is left of the current line after HL7_GetEntry consumed
                ' fields, not necessarily the whole line.
                ExceptionMessage(ex, "HL7_ReadFile failed: >" & line & "<", False)
                HL7_ReadFile = False
                If readStream IsNot Nothing Then readStream.Close()
            End Try
            ' ProcessGDT runs after any successful read, even when no patient data was found. Only
            ' record types it lists lead to an add or change.
            If HL7_ReadFile Then
                ProcessGDT(HL7Patient)

                ' The reply is skipped without notice when the output folder does not exist.
                If recentPatient And Directory.Exists(GLB_Settings.sHL7outputPath) Then
                    Dim sTarget As String = GetNewHL7File(GLB_Settings.sHL7outputPath)
                    Dim sOutLine As String
                    ' FileMode.Create replaces an existing file. These writes lie outside the Try,
                    ' so an I/O error here reaches the caller.
                    Dim fstream As New FileStream(sTarget, FileMode.Create, FileAccess.Write)
                    Dim strm As New StreamWriter(fstream, defaultEnc)

                    ' The reply swaps roles. The incoming receiving application and facility
                    ' (HL7Parts 4 and 5) become the sender, the incoming sender (HL7Parts 2 and 3)
                    ' becomes the receiver, and HL7Parts(1) is repeated as the encoding field.
                    sOutLine = "MSH|" & HL7Parts(1) & "|" & HL7Parts(4) & "|" & HL7Parts(5) & "|" & HL7Parts(2)

                    ' The timestamp is local time as fourteen zero-padded digits, from year
                    ' through second. It is followed by an empty field and ORU^R01 as the message
                    ' type.
                    sOutLine = sOutLine & "|" & HL7Parts(3) & "|" _
                                & Format(Date.Now.Year, "0000") & Format(Date.Now.Month, "00") & Format(Date.Now.Day, "00") _
                                & Format(Date.Now.Hour, "00") & Format(Date.Now.Minute, "00") & Format(Date.Now.Second, "00") _
                                & "||ORU^R01|"

                    ' The incoming control ID is echoed back, with P and 2.3 as the processing ID
                    ' and version. The single segment ends with a carriage return only.
                    sOutLine = sOutLine & HL7Parts(9) & "|P|2.3|" & vbCr
                    strm.Write(sOutLine)
                    strm.Close()
                    fstream.Close()

                End If

            End If


        End If
    End Function

    ''' <summary>
    ''' Returns the first name from go000000.hl7 to go002000.hl7 in sPath that does not exist yet;
    ''' for example, go000007.hl7 when 0 to 6 are taken. If all 2001 exist, the loop ends on
    ''' go002000.hl7, an existing name. If sPath does not exist, the result is an empty string.
    ''' </summary>
    Private Function GetNewHL7File(ByVal sPath As String) As String
        Dim nH As Integer
        Dim sFileName As String = ""

        If Directory.Exists(sPath) Then
            For nH = 0 To 2000
                sFileName = sPath + "\go" & Format(nH, "000000") & ".hl7"
                If Not File.Exists(sFileName) Then
                    Exit For
                End If
            Next
        End If

        GetNewHL7File = sFileName


    End Function

    ''' <summary>
    ''' Returns the text before the first '|' and cuts it, together with the '|', from sText.
    ''' Example: "PID|1||123|" gives "PID" and leaves "1||123|". A '|' must remain; with none, InStr
    ''' gives 0, Mid gets a length of -1 and throws.
    ''' </summary>
    Private Function HL7_GetEntry(ByRef sText As String) As String
        Dim nP1 As Integer

        nP1 = InStr(sText, "|")
        HL7_GetEntry = Mid(sText, 1, nP1 - 1)
        sText = Mid(sText, nP1 + 1)

    End Function

    ''' <summary>
    ''' Splits off the text before the first '='. When there is no '=', it returns an empty string
    ''' and leaves sText unchanged.
    ''' </summary>
    Private Function DICOM_GetEntry(ByRef sText As String) As String
        Dim nP1 As Integer

        DICOM_GetEntry = ""

        nP1 = InStr(sText, "=")  'Meist @ in den Kopfzeilen, aber egal
        If nP1 > 0 Then
            DICOM_GetEntry = Mid(sText, 1, nP1 - 1)
            sText = Mid(sText, nP1 + 1)
        End If

    End Function


    ''' <summary>
    ''' Reads a GDT file line by line and keeps only the field IDs listed below; all others are
    ''' ignored. A field that appears twice keeps its last value.
    ''' </summary>
    Private Function GDT_ReadFile(ByVal sFile As String) As Boolean
        Dim sTyp As String = ""
        Dim sLine As String = ""
        Dim sDevice As String = ""
        Dim MyDate As Date
        Dim defaultEnc As Encoding = Encoding.GetEncoding(1252)
        Dim NewGDT As New GDTsatz
        Dim nID As Integer

        GDT_ReadFile = False
        If File.Exists(sFile) Then
            Try
                Dim fstream As New FileStream(sFile, FileMode.Open, FileAccess.Read)
                Dim strm As New StreamReader(fstream, defaultEnc)

                Do
                    sLine = strm.ReadLine
                    ' The loop body also runs for the Nothing that marks end of file, so
                    ' GetGDTLine is called once with Nothing before the loop stops.
                    GetGDTLine(sLine, nID, sTyp)
                    Select Case nID
                        Case 8000   'Create new patient or change patient                  
                            NewGDT.iSatzart = Val(sTyp)
                        Case 9218
                            ' The version is scaled by 100 to match ProcessGDT's limit of 210; for
                            ' example, "1.00" becomes 100.
                            NewGDT.iVersionGDT = Val(sTyp) * 100
                        Case 3000
                            NewGDT.sPatID = sTyp
                        Case 3101
                            NewGDT.sNachname = sTyp
                        Case 3102
                            NewGDT.sVorname = sTyp
                        Case 3103
                            ' GDT dates are DDMMYYYY, so the offsets differ from HL7. For
                            ' 12031985, characters 5-8 give 1985, 3-4 give 03 and 1-2 give 12,
                            ' which yields 12 March 1985 from the default Date.
                            NewGDT.dDOB = MyDate
                            Dim nValue As Integer = Val(Mid(sTyp, 5, 4))
                            If nValue > 1 Then NewGDT.dDOB = NewGDT.dDOB.AddYears(nValue - 1)
                            nValue = Val(Mid(sTyp, 3, 2))
                            If nValue > 1 Then NewGDT.dDOB = NewGDT.dDOB.AddMonths(nValue - 1)
                            nValue = Val(Mid(sTyp, 1, 2))
                            If nValue > 1 Then NewGDT.dDOB = NewGDT.dDOB.AddDays(nValue - 1)

                        ' 6330 names a setting and a later 6331 gives its value. sDevice keeps the
                        ' latest name, so a 6331 counts only when the last 6330 before it was
                        ' DeviceToStart.
                        Case 6330 'Device To Start
                            sDevice = sTyp
                        Case 6331
                            If sDevice = "DeviceToStart" Then
                                NewGDT.bDeviceToStart = Val(sTyp)
                            End If

                    End Select
                Loop Until sLine Is Nothing

                strm.Close()
                fstream.Close()
                GDT_ReadFile = True
            Catch ex As Exception
                ExceptionMessage(ex, "GDT_ReadFile failed: >" & sLine & "<", False)
                GDT_ReadFile = False
            End Try

            ' Nothing is stored unless the whole file was read without an exception.
            If GDT_ReadFile Then
                ProcessGDT(NewGDT)
            End If
        End If
    End Function

    ''' <summary>
    ''' Records with a version above 210 are dropped unless boolGDTignoreVersion is set. 6301, 6302,
    ''' 6310 and 90002 add a patient, 90001 changes one, and any other record type is ignored.
    ''' </summary>
    Private Sub ProcessGDT(ByVal GDT As GDTsatz)

        If (GDT.iVersionGDT <= 210) Or GLB_Settings.boolGDTignoreVersion Then

            Dim nSatz As Integer = GDT.iSatzart

            Select Case nSatz
                Case 6301, 6302, 6310, 90002
                    AddGDTPatient(GDT)
                Case 90001
                    ChangeGDTPatient(GDT)
            End Select

        End If

    End Sub


    ' Get the GDT-Backup folder
    Private Function GDTBackupFolder() As String
        ' The folder sits next to the executable and is created on first use, so every caller gets
        ' an existing folder.
        Dim sBak As String = sExePath & "\GDTBackup"
        If Not Directory.Exists(sBak) Then
            Directory.CreateDirectory(sBak)
        End If
        Return sBak
    End Function


    ' Return a temporary filename for the GDT-Backup
    Private Function GetGDTTempFile(sTargetFolder As String, sOriginalFilename As String) As String
        ' The original name is used when it is free. Otherwise the first four characters, a
        ' four-digit counter from 0000 upward and 'udm' are tried; for example, a taken
        ' 'abcd1234.pat' gives 'abcd0000udm' next. Only the target folder is checked.
        Dim result As Object = sOriginalFilename
        Dim counter As Integer = 0
        While File.Exists(sTargetFolder + "\" + result)
            ' Add leading zeros to the counter
            result = Mid(sOriginalFilename, 1, 4) + String.Format("{0:D4}", counter) + "udm"
            counter = counter + 1
        End While
        Return result
    End Function

    ''' <summary>
    ''' Renames a patient found by external ID. Its file is moved to the backup folder, a new file
    ''' named from the new data is generated, the old content is merged in and the database row is
    ''' replaced. Returns the new file name, or an empty string when no row or file was found.
    ''' </summary>
    Private Function ChangeGDTPatient(ByVal GDT As GDTsatz) As String

        Dim result As Boolean
        Dim objCB As OleDbCommandBuilder
        Dim daPatient As OleDbDataAdapter
        Dim workdataset As New DataSet
        Dim workTable As DataTable
        Dim row As DataRow
        Dim setHash As String = ""


        ' Fields are trimmed first, so the ID comparison and the stored values both use the
        ' trimmed text.
        GDT.sNachname = Trim(GDT.sNachname)
        GDT.sVorname = Trim(GDT.sVorname)
        GDT.sPatID = Trim(GDT.sPatID)
        GDT.sComment1 = Trim(GDT.sComment1)
        GDT.sComment2 = Trim(GDT.sComment2)
        GDT.sComment3 = Trim(GDT.sComment3)
        GDT.sComment4 = Trim(GDT.sComment4)
        GDT.sComment5 = Trim(GDT.sComment5)

        Dim defEnc As Encoding = Encoding.Default
        Dim nVisusParam As Integer = 0
        Dim nCodePages As Integer = defEnc.CodePage
        ' This code page is passed to GeneratePatientFile. It is the system default, except that
        ' 1252 is replaced by 437.
        If nCodePages = 1252 Then nCodePages = 437

        Dim nRow As Integer
        Dim sID As String
        Dim foundRow As Integer = -1
        Dim IDObj As Object

        ' The loop has no Exit For, so if several rows share the external ID, the last one is
        ' used.
        For nRow = 0 To DataGridView_Patients.Rows.Count - 1
            IDObj = DataGridView_Patients.Rows(nRow).Cells("ExternalID").Value
            sID = Trim(IDObj.ToString)
            If sID = GDT.sPatID Then foundRow = nRow
        Next

        If foundRow <> -1 Then      'Patient ist vorhanden

            DataGridView_Patients.Rows(foundRow).Selected = True

            ' Setting CurrentCell moves the grid to the found row, with column 1 as the focused
            ' cell.
            DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(foundRow).Cells(1)

            Dim oldfilename As String
            Dim BackupFile As String


            oldfilename = DataGridView_Patients.Rows(foundRow).Cells("FileName").Value

            ' If the file is missing, nothing is changed, not even the database row.
            If File.Exists(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + oldfilename) Then

                BackupFile = GetGDTTempFile(GDTBackupFolder(), oldfilename)
                LogInfoMessage("ChangeGDTPatient: >" + GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + oldfilename + "< to " + GDT.sNachname + ", " + GDT.sVorname + ", ID=" + GDT.sPatID + ", Backup to: >" + GDTBackupFolder() + "\" + BackupFile + "<")
                ' The file is moved, not copied, before the new name is checked. Its original
                ' location stays empty until the file is restored or replaced.
                File.Move(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + oldfilename, GDTBackupFolder() + "\" + BackupFile)

                ' setHash receives the file name built from the new name, birth date and ID. A
                ' True result is handled as "patient already exists".
                result = TempPat.GetHashFileName(setHash, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\", GDT.sNachname, GDT.sVorname, GDT.dDOB, GDT.sPatID)

                ' On True the old file is restored by copying, so the backup also stays in
                ' GDTBackup, and the database is left unchanged.
                If (result = True) Then
                    ' Something Went Wrong!
                    File.Copy(GDTBackupFolder() + "\" + BackupFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + oldfilename)
                    MessageBox.Show(Language.T(1620, "Patient already exist"))
                    LogInfoMessage("ChangeGDTPatient: Reverted. 'Patient already exist'")
                Else
                    ' The grid row's InternalID selects the single database row to replace.
                    Dim intPatientID As Integer = DataGridView_Patients.Rows(foundRow).Cells("InternalID").Value

                    Dim strSQL As String
                    Dim strConnectionPatient As String = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)

                    Dim objConn As New OleDbConnection(strConnectionPatient)

                    ' The command builder supplies the DELETE command that the later Update needs.
                    daPatient = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" + Format(intPatientID, ""), objConn)
                    objCB = New OleDbCommandBuilder(daPatient)
                    daPatient.Fill(workdataset, "tblPatient")

                    workTable = workdataset.Tables("tblPatient")

                    'Re-Create the Hashfile

                    TempPat.GeneratePatientFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + setHash, GDT.bGeschlecht, GDT.sNachname, GDT.sVorname, GDT.sPatID, GDT.sComment1, GDT.sComment2, GDT.sComment3, GDT.sComment4, GDT.sComment5, GDT.dDOB, nVisusParam, nCodePages)

                    ' The new file is generated under setHash first. The moved-away file is then
                    ' merged into it from the backup, so the existing content carries over to the
                    ' new name.
                    TempPat.MergePatFile(GDTBackupFolder() + "\" + BackupFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + setHash, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, False, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)

                    ' Rows(0) requires the SELECT to have returned the row. The old row is deleted
                    ' and a new one inserted below, rather than updated in place.
                    workTable.Rows(0).Delete()

                    ' After this Update the deleted row is gone from workTable, so the next Fill
                    ' into the same table name loads the full patient table.
                    daPatient.Update(workdataset, "tblPatient")
                    strSQL = "SELECT * FROM tblPatient"

                    ' The re-read uses GLB_objConn, a different connection from objConn above.
                    daPatient = New OleDbDataAdapter(strSQL, GLB_objConn)
                    objCB = New OleDbCommandBuilder(daPatient)
                    daPatient.Fill(workdataset, "tblPatient")

                    workTable = workdataset.Tables("tblPatient")

                    row = workTable.NewRow

                    ' Len serves as the condition: names and ID are written only when non-empty,
                    ' otherwise those columns keep their defaults. DateOfBirth, the comments and
                    ' Sex are always written.
                    If Len(GDT.sNachname) Then row("LastName") = GDT.sNachname
                    If Len(GDT.sVorname) Then row("FirstName") = GDT.sVorname
                    row("DateOfBirth") = GDT.dDOB
                    If Len(GDT.sPatID) Then row("ExternalID") = GDT.sPatID
                    row("FileName") = setHash
                    row("Comment1") = GDT.sComment1
                    row("Comment2") = GDT.sComment2
                    row("Comment3") = GDT.sComment3
                    row("Comment4") = GDT.sComment4
                    row("Comment5") = GDT.sComment5
                    'When the patientrecord contains neither a ExternalID nor a Birthdate then Search.vb (Button1_Click) throws a "System.InvalidCastException: 'Specified Cast is not Valid'". So we have to fill this entries too
                    'This makes finding back of patientfiles that were imported via GDT easier
                    row("Sex") = GDT.bGeschlecht

                    workTable.Rows.Add(row)

                    ' This Update inserts the new row through the second adapter's command
                    ' builder.
                    daPatient.Update(workdataset, "tblPatient")

                    workdataset.Dispose()
                    daPatient.Dispose()
                    ' Only objConn is closed here; GLB_objConn is left as it is.
                    objConn.Close()

                    ' ResetDataBinding receives the new file name, and success is logged only
                    ' after it returns.
                    ResetDataBinding(setHash)
                    LogInfoMessage("ChangeGDTPatient: Rename succeeded")
                End If
            End If
        End If

        Return setHash

    End Function

    ''' <summary>
    ''' Finds a grid row for a worklist patient. The first pass requires last name and first name
    ''' (both case-insensitive), birth date and external ID to match. If nothing matches and
    ''' boolMWLignoreID is set, a second pass drops the ID. The first match in grid order wins, and
    ''' -1 means none.
    ''' </summary>
    Private Function SearchPatientFromDataGridViewMWL(patient As GDTsatz) As Integer
        Dim foundRow As Integer = -1
        Dim comparableValue

        For nRow = 0 To DataGridView_Patients.Rows.Count - 1
            If (DataGridView_Patients.Rows(nRow).Cells("LastName").Value.ToString.ToUpper = patient.sNachname.ToUpper) _
                    AndAlso (DataGridView_Patients.Rows(nRow).Cells("FirstName").Value.ToString.ToUpper = patient.sVorname.ToUpper) _
                    AndAlso (DataGridView_Patients.Rows(nRow).Cells("DateOfBirth").Value = patient.dDOB) Then
                comparableValue = DataGridView_Patients.Rows(nRow).Cells("ExternalID").Value
                ' IDs are compared case-insensitively, so 'ab12' and 'AB12' match.
                If comparableValue.ToString.ToUpper = patient.sPatID.ToUpper Then
                    foundRow = nRow
                    Exit For
                End If
            End If
        Next
        'ALLOW MATCH ALSO PATIENT WITHOUT THE CORRECT ID
        If GLB_Settings.boolMWLignoreID And foundRow = -1 Then
            ' This pass runs only when the first pass found nothing, so a match that includes the
            ' ID always takes precedence.
            For nRow = 0 To DataGridView_Patients.Rows.Count - 1
                If (DataGridView_Patients.Rows(nRow).Cells("LastName").Value.ToString.ToUpper = patient.sNachname.ToUpper) _
                    AndAlso (DataGridView_Patients.Rows(nRow).Cells("FirstName").Value.ToString.ToUpper = patient.sVorname.ToUpper) _
                    AndAlso (DataGridView_Patients.Rows(nRow).Cells("DateOfBirth").Value = patient.dDOB) Then
                    foundRow = nRow
                    Exit For
                End If
            Next
        End If
        Return foundRow
    End Function

    ''' <summary>
    ''' Same matching as the worklist search, except that the ID-free second pass depends on
    ''' boolGDTignoreID.
    ''' </summary>
    Private Function SearchPatientFromDataGridViewGDT(patient As GDTsatz) As Integer
        Dim foundRow As Integer = -1
        Dim comparableValue

        For nRow = 0 To DataGridView_Patients.Rows.Count - 1
            If (DataGridView_Patients.Rows(nRow).Cells("LastName").Value.ToString.ToUpper = patient.sNachname.ToUpper) _
                    AndAlso (DataGridView_Patients.Rows(nRow).Cells("FirstName").Value.ToString.ToUpper = patient.sVorname.ToUpper) _
                    AndAlso (DataGridView_Patients.Rows(nRow).Cells("DateOfBirth").Value = patient.dDOB) Then
                comparableValue = DataGridView_Patients.Rows(nRow).Cells("ExternalID").Value
                If comparableValue.ToString.ToUpper = patient.sPatID.ToUpper Then
                    foundRow = nRow
                    Exit For
                End If
            End If
        Next
        'ALLOW MATCH ALSO PATIENT WITHOUT THE CORRECT ID
        If GLB_Settings.boolGDTignoreID And foundRow = -1 Then
            ' Reached only when no row matched with its ID and boolGDTignoreID is set.
            For nRow = 0 To DataGridView_Patients.Rows.Count - 1
                If (DataGridView_Patients.Rows(nRow).Cells("LastName").Value.ToString.ToUpper = patient.sNachname.ToUpper) _
                    AndAlso (DataGridView_Patients.Rows(nRow).Cells("FirstName").Value.ToString.ToUpper = patient.sVorname.ToUpper) _
                    AndAlso (DataGridView_Patients.Rows(nRow).Cells("DateOfBirth").Value = patient.dDOB) Then
                    foundRow = nRow
                    Exit For
                End If
            Next
        End If
        Return foundRow
    End Function

End Class
