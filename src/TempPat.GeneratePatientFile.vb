' Rebuilds and keeps in step the patient database with the patient data files in the main data
' directory, and creates new patient files. GeneratePatientFile writes a fixed 1024-byte header
' that holds sex, names, birth date, ID, five comments, flags and code page. SyncDatabaseMaster
' compares tblPatient with the directory. It deletes rows that have no file, then adds rows for
' files that have no row. GenerateDatabaseFromFiles empties the database and refills tblPatient
' and then tblExamination from the files. The examination pass needs the patient rows saved and
' read back first, so that each row carries its InternalID.
Imports System.Data.OleDb
Imports System.IO

Partial Public Class TempPat

    Enum MergePatErrorCode As Integer
        None = 0
        StoringNeeded = 1
        Failed = 2 ' any fatalerror while backup of Patient/Examination
    End Enum

    ''' <summary>
    ''' Selects the kind of audit log entry. NoLog is the first member and so has the value 0.
    ''' </summary>
    Enum MergePatAuditLogMode As Integer
        NoLog   'no audit log entry
        StoreTempPat
        Import
        Export
        Backup
        MoveExam
        CopyExam
    End Enum

    Structure Proband
        Public Id As String
        Public bSex As Byte
        Public FirstName As String
        Public LastName As String
        Public DateOfBirth As Date
        Public bY2K_OK As Boolean
        Public FileName As String
        Public iCodePage As Integer
        Public iFlags As Integer
        Public sComment1 As String
        Public sComment2 As String
        Public sComment3 As String
        Public sComment4 As String
        Public sComment5 As String
    End Structure

    Structure ExaminationInfo
        Public iPointer As Integer
        Public iLength As Integer
        Public bDeviceNumber As Byte
        Public sBMPFile As String
        Public sBMPFileWithOriginalPath As String
        Public dDate As Date
        Public bIsDeleted As Boolean
        Public bHasChanged As Boolean
        Public bSaved As Boolean
        Public iIndex As Integer
        Public iDateIndex As Integer
    End Structure

    ''' <summary>
    ''' One examination as GenerateDatabaseFromFiles writes it to tblExamination. Entries with
    ''' boolIsDeleted set get no row, and sBMPFile is cut to its last 12 characters when it is
    ''' longer.
    ''' </summary>
    Structure ExamInfo
        Public sBMPFile As String
        Public bDevice As Byte
        Public bEye As Byte
        Public sInfoText As String          ' Info-Text
        Public sExamTyp As String
        Public sResult As String
        Public sCorrection As String        ' Brillenangaben
        Public boolIsDeleted As Boolean
        Public dExamDate As Date
        Public bPages As Byte
        Public iIndex As Integer
        Public bExamTyp As Byte
    End Structure


#Region "Make database from files"

    ''' <summary>
    ''' Examinations read from one patient file. GenerateDatabaseFromFiles reads ExamInfo from index
    ''' 1 to iExamCount, so element 0 is never read there.
    ''' </summary>
    Class Examination
        Public ExamInfo() As ExamInfo
        Public iExamCount As Integer        ' bez. die Anzahl der gelesenen Untersuchungen
    End Class

    ''' <summary>
    ''' Creates a new patient file of exactly 1024 bytes. Text fields are encoded with the given
    ''' code page and cut to their slot size, and the code page itself is stored in the last four
    ''' bytes. The method shows a message and returns without writing anything if the code page is
    ''' rejected or the file already exists.
    ''' </summary>
    Public Shared Sub GeneratePatientFile(ByVal sFileName As String, ByVal bSex As Byte, ByVal sLastName As String, ByVal sFirstName As String, ByVal sID As String, ByVal sComment1 As String, ByVal sComment2 As String, ByVal sComment3 As String, ByVal sComment4 As String, ByVal sComment5 As String, ByVal dDOB As Date, ByVal iFlags As Integer, ByVal iCodePage As Integer)
        ' PatientenDatei erzeugen
        Dim FStream As FileStream
        Dim FWriter As BinaryWriter
        ' Header layout: sex at 3, last name 4–33, first name 34–63, birth date from 64, flags
        ' 100–101, ID 337–368, comments in 50-byte slots from 400 to 649, code page 1020–1023.
        Dim bytFileHeader(1023) As Byte
        Dim bytPatientHeader(30) As Byte
        Dim byteTemp() As Byte
        Dim i As Integer
        Dim sDOB As String

        ' Check forbidden data (Codepage 538976288 is ASCII)
        If (iCodePage = 538976288) Then
            iCodePage = 437
        End If
        ' Remember encoding so it can be stored in Codepage-Database-Field
        Dim enc As System.Text.Encoding

        ' UTF-8 (straight detection is faster)
        If (iCodePage = 65001) Then
            enc = System.Text.Encoding.UTF8
        Else
            ' This check runs before the file is opened. A rejected code page therefore leaves no
            ' file behind.
            If (iCodePage > 65535) Then
                System.Windows.Forms.MessageBox.Show("Error: Forbidden data in file: " & sFileName & "  """ & sLastName & ", " & sFirstName & """")
                Exit Sub
            End If
            ' Other Codepage
            enc = System.Text.Encoding.GetEncoding(iCodePage)
        End If
        ' An existing file is never overwritten; the caller only gets a message.
        If File.Exists(sFileName) Then
            System.Windows.Forms.MessageBox.Show("Error: File already exists: >" & sFileName & "<  """ & sLastName & ", " & sFirstName & """")
            Exit Sub
        End If

        FStream = New FileStream(sFileName, FileMode.Create, FileAccess.Write)
        FWriter = New BinaryWriter(FStream)
        ' Every byte not set below stays zero. Text shorter than its slot is therefore padded with
        ' zeros, the form that ztrim cuts off.
        For i = 0 To 1023
            bytFileHeader(i) = 0
        Next i
        ' Geschlecht
        bytFileHeader(3) = bSex

        ' Nachname schreiben
        byteTemp = enc.GetBytes(sLastName)
        ' Bytes 4 to 33. Encoded bytes past 30 are dropped, and an empty name writes nothing
        ' because the loop runs 1 To 0.
        For i = 1 To Math.Min(30, byteTemp.Length)
            bytFileHeader(i + 3) = byteTemp(i - 1)
        Next i
        ' Vorname schreiben
        byteTemp = enc.GetBytes(sFirstName)
        ' Same scheme as the last name, at bytes 34 to 63.
        For i = 1 To Math.Min(30, byteTemp.Length)
            bytFileHeader(i + 33) = byteTemp(i - 1)
        Next i

        ' DOB schreiben
        sDOB = Format(dDOB.Day, "00") & "." & Format(dDOB.Month, "00") & "." & Format(dDOB.Year Mod 100, "00") & "." & Format(Int(dDOB.Year / 100), "00")

        For i = 1 To Len(sDOB)
            bytFileHeader(i + 63) = Asc(Mid(sDOB, i, 1))
        Next i

        ' Patientenindex schreiben
        byteTemp = enc.GetBytes(sID)
        ' The ID gets 32 bytes (337–368), two more than each name.
        For i = 1 To Math.Min(32, byteTemp.Length)
            bytFileHeader(i + 336) = byteTemp(i - 1)
        Next i

        ' Patienten-Kommentar 1 schreiben
        byteTemp = enc.GetBytes(sComment1)
        ' Comment slots start at 400, 450, 500, 550 and 600, each 50 bytes long. The loop starts
        ' at 0 here, while the name loops start at 1.
        For i = 0 To Math.Min(50, byteTemp.Length) - 1
            bytFileHeader(i + 400) = byteTemp(i)
        Next i

        ' Patienten-Kommentar 2 schreiben
        byteTemp = enc.GetBytes(sComment2)
        For i = 0 To Math.Min(50, byteTemp.Length) - 1
            bytFileHeader(i + 450) = byteTemp(i)
        Next i

        ' Patienten-Kommentar 3 schreiben
        byteTemp = enc.GetBytes(sComment3)
        For i = 0 To Math.Min(50, byteTemp.Length) - 1
            bytFileHeader(i + 500) = byteTemp(i)
        Next i

        ' Patienten-Kommentar 4 schreiben
        byteTemp = enc.GetBytes(sComment4)
        For i = 0 To Math.Min(50, byteTemp.Length) - 1
            bytFileHeader(i + 550) = byteTemp(i)
        Next i

        ' Patienten-Kommentar 5 schreiben
        byteTemp = enc.GetBytes(sComment5)
        For i = 0 To Math.Min(50, byteTemp.Length) - 1
            bytFileHeader(i + 600) = byteTemp(i)
        Next i

        ' The flags are stored high byte first. For iFlags = &H0120, byte 100 is 01 and byte 101
        ' is 20.
        bytFileHeader(100) = (iFlags >> 8) And &HFF     ' 00 01 = Flags active, "1" means only one patient-data set is saved within .CMO file (= BMP-Filename Mode will be activated)
        bytFileHeader(101) = (iFlags) And &HFF          ' 20 = Default (DCI)
        ' The code page is stored big-endian. For 65001 (&H0000FDE9) bytes 1020–1023 are 00 00 FD
        ' E9.
        bytFileHeader(1020) = (iCodePage >> 24) And &HFF
        bytFileHeader(1021) = (iCodePage >> 16) And &HFF
        bytFileHeader(1022) = (iCodePage >> 8) And &HFF
        bytFileHeader(1023) = (iCodePage) And &HFF

        ' The whole zero-padded array is written, so the file is always 1024 bytes long.
        FWriter.Write(bytFileHeader)
        FWriter.Close()
        FStream.Close()

    End Sub

    ''' <summary>
    ''' Returns everything up to and including the last backslash. For "C:\Data\A.DAT" it gives
    ''' "C:\Data\". With no backslash InStrRev yields 0, and the result is "".
    ''' </summary>
    Public Shared Function GetPathFromFile(ByVal sFile As String) As String
        ' Extract patch from filename
        Dim iPos As Integer
        iPos = InStrRev(sFile, "\")
        Return Microsoft.VisualBasic.Left(sFile, iPos)
    End Function

    ''' <summary>
    ''' Brings tblPatient of database 0 in line with the directory in two steps, each saved with its
    ''' own adapter Update. First it deletes rows whose FileName has no accepted file. Then it
    ''' inserts rows, read from the file headers, for accepted files that have no row.
    ''' </summary>
    Public Shared Sub SyncDatabaseMaster()
        ' Tables in db are synced with the existingfiles in the MainDataPath
        Dim dirInfo As DirectoryInfo
        Dim filesi() As FileInfo
        Dim fileA As FileInfo
        Dim DS As New DataSet()
        Dim dataArray() As FileStatus
        Dim MyDataAdapter As OleDbDataAdapter
        Dim cmdBuilder As OleDbCommandBuilder
        Dim MyTable As DataTable
        Dim i, j, iAntFiles, iAntElements As Integer
        Dim DBRow As DataRow
        Dim sConnString, sFileName, sLastName, sFirstName, sID As String
        Dim sComment1, sComment2, sComment3, sComment4, sComment5 As String
        Dim dDOB As Date
        Dim bSex As Byte
        Dim bInfoLine1Start, bInfoLine2Start, bInfoLine3Start, bInfoLine1Length, bInfoLine2Length, bInfoLine3Length As Integer
        Dim bIDindexLine, bIDindexStart, bIDindexLen As Integer
        Dim bY2K_OK As Boolean
        Dim myConnection As OleDbConnection
        Dim MyArray() As FileStatus

        ' This method always works on database entry 0, not on GLB_Settings.iUsedDatabaseIndex.
        dirInfo = New DirectoryInfo(GLB_Settings.OcuDB(0).sMainDataPath) 'get directory-information
        ' Returns before any connection is opened, so the database is left unchanged.
        If Not dirInfo.Exists Then Exit Sub ' directory not exists
        filesi = dirInfo.GetFiles() ' read the files

        sConnString = GLB_Settings.getConnectionString(0)
        myConnection = New OleDbConnection(sConnString)
        myConnection.Open()
        Try
        ' Den Adapter initialisieren
        MyDataAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient", myConnection)
        cmdBuilder = New OleDbCommandBuilder(MyDataAdapter)

        ' Read table tblPatient
        MyDataAdapter.Fill(DS, "tblPatient")
        MyTable = DS.Tables("tblPatient")

        ' First check which files are missing in the filesystem
        iAntElements = MyTable.Rows.Count
        ' ReDim gives iAntElements + 1 slots. The loops below only use indexes 0 to iAntElements -
        ' 1.
        ReDim dataArray(iAntElements)

        i = 0
        For Each DBRow In MyTable.Rows
            dataArray(i).sFileName = DBRow.Item("FileName")
            dataArray(i).boolSyncOK = False
            i += 1
        Next

        iAntFiles = filesi.Length   'get number of existing files
        ReDim MyArray(iAntFiles)

        i = 0
        For Each fileA In filesi
            ' Only names of exactly 12 characters that FileOK accepts are collected here. Other
            ' files are neither matched nor imported.
            If (fileA.Name.Length = 12) And FileOK(fileA.Name) Then
                ' This is a real OKULOMETER-data file
                MyArray(i).sFileName = fileA.Name
                MyArray(i).boolSyncOK = False
                i += 1
            End If
        Next

        ' From here on iAntFiles counts only the accepted files, which sit in MyArray(0) to
        ' MyArray(iAntFiles - 1).
        iAntFiles = i
        ' Every row name is compared with every file name, and a match flags both sides. A row for
        ' "A.DAT" with "A.DAT" on disk marks both entries; a row without a file stays False and is
        ' deleted below.
        For j = 0 To iAntElements - 1
            For i = 0 To iAntFiles - 1
                If (dataArray(j).sFileName = MyArray(i).sFileName) Then
                    ' File is present
                    dataArray(j).boolSyncOK = True
                    MyArray(i).boolSyncOK = True
                End If
            Next
        Next
        ' Delete only marks the row as deleted, which the adapter then turns into a DELETE. Exit
        ' For stops after the first matching entry for this row.
        For Each DBRow In MyTable.Rows
            For j = 0 To iAntElements - 1
                If ((DBRow.Item("FileName") = dataArray(j).sFileName) And (dataArray(j).boolSyncOK = False)) Then
                    ' Delete this row
                    DBRow.Delete()
                    Exit For
                End If
            Next
        Next

        ' The deletions go to the database before any new row is added.
        MyDataAdapter.Update(DS, "tblPatient")

        ' -------------------------------------------------------------------------
        sLastName = ""
        ' These start empty so that each one has a value before it is first handed to
        ' GetPatientInfoFromFile.
        sFirstName = ""
        sID = ""
        sComment1 = ""
        sComment2 = ""
        sComment3 = ""
        sComment4 = ""
        sComment5 = ""

        ' Secondly, check which rows are missing in the datatable
        For i = 0 To iAntFiles - 1  ' Loop for all files which are not in the database yet
            ' Only files that matched no row become new rows.
            If (Not MyArray(i).boolSyncOK) Then
                sFileName = GLB_Settings.OcuDB(0).sMainDataPath & "\" & MyArray(i).sFileName
                ' Read patient info from file
                GetPatientInfoFromFile(sFileName, bSex, sLastName, sFirstName, dDOB, sID, sComment1, sComment2, sComment3, sComment4, sComment5, bY2K_OK, bIDindexStart, bIDindexLen)

                DBRow = MyTable.NewRow
                ' An empty name or ID leaves that column unset in the new row.
                If (Len(sLastName) <> 0) Then DBRow("LastName") = sLastName
                If (Len(sFirstName) <> 0) Then DBRow("FirstName") = sFirstName
                DBRow("Sex") = bSex
                DBRow("DateOfBirth") = dDOB
                If (Len(sID) <> 0) Then DBRow("ExternalID") = sID
                DBRow("FileName") = MyArray(i).sFileName
                ' The comments are written even when empty, unlike in GenerateDatabaseFromFiles.
                DBRow("Comment1") = sComment1
                DBRow("Comment2") = sComment2
                DBRow("Comment3") = sComment3
                DBRow("Comment4") = sComment4
                DBRow("Comment5") = sComment5

                MyTable.Rows.Add(DBRow)
            End If
        Next
        ' Sends the added rows as INSERT commands built by cmdBuilder.
        MyDataAdapter.Update(DS, "tblPatient")
        Finally
            ' The connection is closed even when reading, matching or an Update throws.
            myConnection.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the text before the first null character. "AB" &amp; vbNullChar &amp; "CD" gives
    ''' "AB", and text without a null comes back unchanged.
    ''' </summary>
    Public Shared Function ztrim(ByVal sTxt As String) As String
        ' Extrahiert den Text bis zum ersten &H00-Zeichen
        Dim iPos As Integer
        iPos = InStr(sTxt, vbNullChar)
        If (iPos > 0) Then
            Return Microsoft.VisualBasic.Left(sTxt, iPos - 1)
        End If
        Return sTxt
    End Function

    ''' <summary>
    ''' Empties the selected database and rebuilds it from the files in two passes. Pass one adds a
    ''' tblPatient row for each accepted file that has both names. Pass two reads those rows back
    ''' and inserts one tblExamination row for each examination in that patient's file that is not
    ''' marked deleted.
    ''' </summary>
    Public Shared Sub GenerateDatabaseFromFiles(ByRef ProgressBar_Status As ProgressBar, ByRef MyMainForm As Form)
        Dim dirInfo As DirectoryInfo
        Dim filesi() As FileInfo
        Dim fileA As FileInfo
        Dim DS As New DataSet()
        Dim sFirstName, sID, sLastName, sComment1, sComment2, sComment3, sComment4, sComment5, sTemp1, sName, sConnString As String
        Dim myConnection As OleDbConnection
        Dim myCommand As OleDbCommand
        Dim MyDataAdapter As OleDbDataAdapter
        Dim cmdBuilder As OleDbCommandBuilder
        Dim MyTable As DataTable
        Dim i As Integer
        Dim iAnzFiles As Integer = 0
        Dim Exam As Examination
        Dim bUseMDB, bExamIsPresent, bLongFileError As Boolean
        Dim bSex As Byte
        Dim DBRow As DataRow
        Dim dDOB As Date
        Dim iAntErrors As Integer
        Dim bY2K_OK As Boolean
        Dim iLenID, iStartID As Integer
        Dim iInternalID As Integer

        dirInfo = New DirectoryInfo(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath) 'get directory-information
        If Not dirInfo.Exists Then Exit Sub ' directory not exists

        bSex = 0
        sFirstName = ""
        sLastName = ""
        sComment1 = ""
        sComment2 = ""
        sComment3 = ""
        sComment4 = ""
        sComment5 = ""
        sID = ""
        ' This chooses how the database is emptied: by replacing the file with empty.mdb, or by
        ' running TRUNCATE on both tables.
        bUseMDB = GLB_Settings.isMDBVariant(GLB_Settings.iUsedDatabaseIndex)    ' True if JET-Query

        ' Connect KDS file
        sConnString = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)

        ' -------------------- mdb variant -------------------------------
        If bUseMDB Then
            ' The method stops here, before anything is deleted, when the template database is
            ' missing.
            If Not File.Exists(PatientDataManagement.sExePath & "\empty.mdb") Then
                MessageBox.Show("Error: empty.mdb does not exist")
                Exit Sub
            End If

            ' The database file is only deleted and replaced when it exists. If it is absent,
            ' nothing is copied and the connection below uses whatever the connection string
            ' points to.
            If File.Exists(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sDataBaseFile) And File.Exists(PatientDataManagement.sExePath & "\empty.mdb") Then
                File.Delete(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sDataBaseFile)
                File.Copy(PatientDataManagement.sExePath & "\empty.mdb", GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sDataBaseFile)
                Try
                    ' Resets the copy's attributes. Any failure here is ignored.
                    File.SetAttributes(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sDataBaseFile, FileAttributes.Normal)
                Catch
                End Try
            End If
            ' -------------------- Other database (not mdb) variant -------------------------------
        Else
            ' Both tables are emptied through their own connection, which is closed before the
            ' rebuild opens a new one.
            myConnection = New OleDbConnection(sConnString)
            myConnection.Open()
            sName = "TRUNCATE TABLE tblPatient"
            myCommand = New OleDbCommand(sName, myConnection)
            myCommand.ExecuteNonQuery()

            sName = "TRUNCATE TABLE tblExamination"
            myCommand = New OleDbCommand(sName, myConnection)
            myCommand.ExecuteNonQuery()
            myConnection.Close()
        End If

        ' ---------------------------- anytime ----------------------------------
        If Not ProgressBar_Status Is Nothing Then ProgressBar_Status.Maximum = dirInfo.GetFiles().Length * 2      ' Two loops...

        ' The progress maximum is twice the file count because iAnzFiles keeps rising through both
        ' passes and is never reset.
        myConnection = New OleDbConnection(sConnString)
        myConnection.Open()

        ' Den Adapter initialisieren
        MyDataAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient", myConnection)
        cmdBuilder = New OleDbCommandBuilder(MyDataAdapter)

        ' Read table tblPatient
        MyDataAdapter.Fill(DS, "tblPatient")
        MyTable = DS.Tables("tblPatient")

        iAntErrors = 0
        ' Loop for all files with proband information in the maindata directory
        For Each fileA In dirInfo.GetFiles()
            ' This pass accepts names of 11 or 12 characters, while SyncDatabaseMaster accepts
            ' only 12.
            If (Len(fileA.Name) = 12 Or Len(fileA.Name) = 11) And FileOK(fileA.Name) Then
                iAnzFiles += 1
                'Read patient info from file
                GetPatientInfoFromFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & fileA.Name, bSex, sLastName, sFirstName, dDOB, sID, sComment1, sComment2, sComment3, sComment4, sComment5, bY2K_OK, iStartID, iLenID)
                ' A file missing either name is counted in iAntErrors, gets no row and does not
                ' move the progress bar.
                If ((Len(sFirstName) = 0) Or (Len(sLastName) = 0)) Then
                    iAntErrors += 1
                Else
                    ' Add a new record to the Proband-table
                    DBRow = MyTable.NewRow

                    If (Len(sLastName) <> 0) Then DBRow("LastName") = sLastName
                    If (Len(sFirstName) <> 0) Then DBRow("FirstName") = sFirstName
                    DBRow("Sex") = bSex
                    DBRow("DateOfBirth") = dDOB
                    If (Len(sID) <> 0) Then DBRow("ExternalID") = sID
                    If (Len(sComment1) <> 0) Then DBRow("Comment1") = sComment1
                    If (Len(sComment2) <> 0) Then DBRow("Comment2") = sComment2
                    If (Len(sComment3) <> 0) Then DBRow("Comment3") = sComment3
                    If (Len(sComment4) <> 0) Then DBRow("Comment4") = sComment4
                    If (Len(sComment5) <> 0) Then DBRow("Comment5") = sComment5
                    DBRow("FileName") = fileA.Name
                    MyTable.Rows.Add(DBRow)

                    If Not ProgressBar_Status Is Nothing Then ProgressBar_Status.Value = iAnzFiles
                    MyMainForm.Update()
                End If
            End If
        Next

        ' Update all files
        MyDataAdapter.Update(DS, "tblPatient")

        ' -------------------------------------------------------------------------

        DS.Clear()

        ' Den Adapter initialisieren
        MyDataAdapter.Fill(DS, "tblPatient")
        ' The table is filled again after the Update so that each row carries the InternalID the
        ' database supplied. The rows added in pass one never set that column.
        MyTable = DS.Tables("tblPatient")

        ' This flag is reset after each patient file, so each file shows at most one message.
        bLongFileError = False
        For Each DBRow In MyTable.Rows
            sName = DBRow.Item("FileName")
            iInternalID = DBRow.Item("InternalID")
            MyMainForm.Update()
            Exam = GetExaminationInfo(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sName, bExamIsPresent)

            ' Any exam-data in file?
            If bExamIsPresent Then
                ' Examinations are numbered from 1. ExamIndex stores that number, so deleted
                ' entries leave gaps: with exam 2 deleted out of 3, rows get ExamIndex 1 and 3.
                For i = 1 To Exam.iExamCount
                    If Not Exam.ExamInfo(i).boolIsDeleted Then
                        sTemp1 = "INSERT INTO tblExamination (InternalID, Eye, DeviceNumber, DateOfExam, ExamTyp, Comment, Result, BitmapFile, ExamIndex) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"

                        ' A name longer than 12 characters keeps its rightmost 12, so
                        ' "C:\X\ABCDEFGH.BMP" becomes "ABCDEFGH.BMP".
                        If (Exam.ExamInfo(i).sBMPFile.Length > 12) Then
                            bLongFileError = True
                            Exam.ExamInfo(i).sBMPFile = Microsoft.VisualBasic.Right(Exam.ExamInfo(i).sBMPFile, 12)
                        End If
                        ' OleDb binds "?" placeholders by position, not by name. The Add calls
                        ' must stay in the same order as the column list.
                        myCommand = New OleDbCommand(sTemp1, myConnection)
                        myCommand.Parameters.AddWithValue("@InternalID", iInternalID)
                        myCommand.Parameters.AddWithValue("@Eye", CInt(Exam.ExamInfo(i).bEye))
                        myCommand.Parameters.AddWithValue("@DeviceNumber", CInt(Exam.ExamInfo(i).bDevice))
                        myCommand.Parameters.Add("@DateOfExam", OleDbType.Date).Value = Exam.ExamInfo(i).dExamDate
                        myCommand.Parameters.AddWithValue("@ExamTyp", If(Exam.ExamInfo(i).sExamTyp, ""))
                        ' The info text is cut to 100 characters first, then cut at the first
                        ' null, then trimmed of spaces.
                        myCommand.Parameters.AddWithValue("@Comment", Trim(ztrim(Left(Exam.ExamInfo(i).sInfoText, 100))))
                        myCommand.Parameters.AddWithValue("@Result", Left(Exam.ExamInfo(i).sResult, 50))
                        myCommand.Parameters.AddWithValue("@BitmapFile", Exam.ExamInfo(i).sBMPFile)
                        myCommand.Parameters.AddWithValue("@ExamIndex", i)
                        myCommand.ExecuteNonQuery()
                    End If
                Next
            End If

            ' The message names the patient file once, after all its examinations are inserted.
            If bLongFileError Then
                bLongFileError = False
                MessageBox.Show("File " & sName & " is possibly defect. (Large bitmap-filename)")
            End If
            ' Counting continues from the first pass, so both passes together fill the bar toward
            ' its doubled maximum.
            iAnzFiles += 1
            If Not ProgressBar_Status Is Nothing Then ProgressBar_Status.Value = iAnzFiles
        Next

        ' Update all files
        MyDataAdapter.Update(DS, "tblPatient")
        myConnection.Close()
        ' Forces the bar full, because skipped files in the first pass leave it short of Maximum.
        If Not ProgressBar_Status Is Nothing Then ProgressBar_Status.Value = ProgressBar_Status.Maximum
    End Sub

#End Region


End Class
