Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Partial Public Class Import
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decompress U12
    ''' </summary>
    ''' <param name="sTempPath">Path where the U12 file will be decompressed to</param>
    ''' <param name="sU12File">Filename with path</param>
    Public Function DecompressU12(ByVal sTempPath As String, sU12File As String, ByRef iU12inZIPcount As Integer, Optional boolDeleteTempPath As Boolean = True) As Boolean
        ' Returns True unless decoding fails. It returns False when a ZIP holds no U12, when the
        ' stream ends before the header skip completes, or when an entry fails the folder or
        ' length check. Exit Function on low disk space also yields False, because the function
        ' value is never assigned there. A missing sU12File skips all work and returns True. The
        ' U12 source is a text header of entry names and byte lengths, followed by the raw entry
        ' bytes laid end to end; each entry is written out as its own file under sTempPath.
        Dim arrBytes() As Byte
        Dim arrLastBytes(0 To 2) As Byte
        Dim BinaryReader As BinaryReader
        Dim boolRetVal As Boolean
        Dim BinaryWriter As BinaryWriter
        Dim dirInfo As DirectoryInfo
        Dim fileInfo As FileInfo
        Dim FileStream As FileStream
        Dim FileStreamDestination As FileStream
        Dim iCrLfCount As Integer
        Dim lLength As Long
        Dim lPos As Long
        Dim StreamReader As StreamReader
        Dim driveinfoCD As DriveInfo
        Dim lFreeSpace As Long
        Dim lFileSize As Long
        Dim lTotalFilesize As Long
        Dim sExt As String

        iCrLfCount = 0
        ' lFreeSpace starts at -1 and keeps that value when the drive is not ready, so OutOfSpace
        ' is then called with -1.
        lFreeSpace = -1
        lTotalFilesize = 0
        boolRetVal = True
        iU12inZIPcount = 0
        If File.Exists(sU12File) Then
            Me.Cursor = Cursors.WaitCursor
            ' The drive comes from the first character of sTempPath, so the space check expects a
            ' path that begins with a drive letter.
            driveinfoCD = New DriveInfo(Mid(sTempPath, 1, 1) & ":")
            If driveinfoCD.IsReady Then
                lFreeSpace = driveinfoCD.AvailableFreeSpace
            End If
            Dim fileinfoU12 As New FileInfo(sU12File)
            lTotalFilesize = fileinfoU12.Length
            ' Checks the source size against free space before anything is written. For a ZIP this
            ' is the compressed size, which is why the check is repeated after unzipping.
            If OutOfSpace(lFreeSpace, lTotalFilesize) Then
                Me.Cursor = Cursors.Arrow
                Exit Function
            End If
            ' The type comes from the last three characters of the name, upper-cased. When
            ' sAutoImportU12fileExt is non-empty, that value is used instead, whatever the real
            ' file name is.
            sExt = sU12File.Substring(sU12File.Length - 3).ToUpper
            If sAutoImportU12fileExt <> "" Then sExt = sAutoImportU12fileExt
            If sExt = "ZIP" Then
                ToolStripStatusLabel_Import.Text = Language.T(3914, "Decompress ZIP-file")
                System.Windows.Forms.Application.DoEvents()
                ' Old U12 files are removed from the temp folder first, so the scan after
                ' unzipping finds only the entries just extracted. SetAttributes clears a
                ' read-only flag that would make File.Delete fail.
                If Directory.Exists(sTempPath) Then
                    dirInfo = New DirectoryInfo(sTempPath & "\")
                    For Each fileInfo In dirInfo.GetFiles()
                        If fileInfo.Name.Substring(fileInfo.Name.Length - 3).ToUpper = "U12" Then
                            File.SetAttributes(sTempPath & "\" & fileInfo.Name, FileAttributes.Normal)
                            File.Delete(sTempPath & "\" & fileInfo.Name)
                        End If
                    Next
                End If
                ' Only entries matching *.u12 are extracted into sTempPath.
                Xceed.Zip.QuickZip.Unzip(sU12File, sTempPath, "*.u12")
                'jetzt das entpackte U12 einlesen...
                dirInfo = New DirectoryInfo(sTempPath & "\")
                ' sU12File is cleared so it can be replaced by the first extracted U12. If the
                ' archive held none, it stays empty and the function returns False below.
                sU12File = ""
                iU12inZIPcount = 0
                ' Example: an archive with two U12 entries leaves sU12File at whichever file
                ' GetFiles lists first and sets iU12inZIPcount to 2.
                For Each fileInfo In dirInfo.GetFiles()
                    If fileInfo.Name.Substring(fileInfo.Name.Length - 3).ToUpper = "U12" Then
                        'wir verwenden nur die erste U12 mit Namen in den Ordner. Falls das ZIP
                        'mehr als eine enthält, kann man die anderen aus dem verzeichnis entnhmen.
                        If sU12File = "" Then
                            sU12File = sTempPath & "\" & fileInfo.Name
                        End If
                        iU12inZIPcount = iU12inZIPcount + 1
                    End If
                Next
            ElseIf sExt = "CSV" Then
                ' A CSV source is converted by BuildPatFilesFromCSV and skips all U12 decoding
                ' below, so the result stays True.
                BuildPatFilesFromCSV(sU12File, sTempPath)
                boolDeleteTempPath = False
            End If

            If sExt <> "CSV" Then
                ' Free space is read again because unzipping has used some of it. The size now
                ' measured is that of the extracted U12, not the archive.
                If driveinfoCD.IsReady Then
                    lFreeSpace = driveinfoCD.AvailableFreeSpace
                End If
                If sU12File = "" Then
                    Me.Cursor = Cursors.Arrow
                    Return False
                End If
                Dim fileinfoU12x As New FileInfo(sU12File)
                lTotalFilesize = fileinfoU12x.Length
                If OutOfSpace(lFreeSpace, lTotalFilesize) Then
                    Me.Cursor = Cursors.Arrow
                    Exit Function
                End If
                ToolStripStatusLabel_Import.Text = Language.T(3909, "Decompress U12-file")
                System.Windows.Forms.Application.DoEvents()
                ' With boolDeleteTempPath True, the TOPO.DAT and TOPO.BMP subfolders are emptied,
                ' or created if missing, so a new import does not mix with earlier files. With
                ' False, existing files are kept and any same-named entry is overwritten by
                ' FileMode.Create.
                If boolDeleteTempPath Then
                    If Directory.Exists(sTempPath & "\TOPO.DAT") Then
                        dirInfo = New DirectoryInfo(sTempPath & "\TOPO.DAT")
                        For Each fileInfo In dirInfo.GetFiles()
                            File.SetAttributes(sTempPath & "\TOPO.DAT\" & fileInfo.Name, FileAttributes.Normal)
                            File.Delete(sTempPath & "\TOPO.DAT\" & fileInfo.Name)
                        Next
                    Else
                        Directory.CreateDirectory(sTempPath & "\TOPO.DAT")
                    End If
                    If Directory.Exists(sTempPath & "\TOPO.BMP") Then
                        dirInfo = New DirectoryInfo(sTempPath & "\TOPO.BMP")
                        For Each fileInfo In dirInfo.GetFiles()
                            File.SetAttributes(sTempPath & "\TOPO.BMP\" & fileInfo.Name, FileAttributes.Normal)
                            File.Delete(sTempPath & "\TOPO.BMP\" & fileInfo.Name)
                        Next
                    Else
                        Directory.CreateDirectory(sTempPath & "\TOPO.BMP")
                    End If
                End If
                ToolStripProgressBar_Import.Value = 0
                System.Windows.Forms.Application.DoEvents()
                Try
                ' The header is read as text. Line one is the entry count; then each entry has one
                ' line with its name and one with its byte length. Val turns a non-numeric line
                ' into 0, so a bad count line gives zero entries.
                FileStream = New FileStream(sU12File, FileMode.Open, FileAccess.Read)
                StreamReader = New StreamReader(FileStream)
                Dim iFileCount As Integer = Val(StreamReader.ReadLine)
                ' The arrays run 0 To iFileCount, one slot more than the loop fills.
                Dim sU12Files(0 To iFileCount) As String
                Dim iU12FileLen(0 To iFileCount) As Integer
                For i = 0 To iFileCount - 1
                    sU12Files(i) = StreamReader.ReadLine
                    iU12FileLen(i) = Val(StreamReader.ReadLine)
                Next
                ' A StreamReader buffers ahead, so its stream position does not show where the
                ' binary data starts. The file is closed and reopened, and the byte offset is
                ' found by counting line breaks instead.
                FileStream.Close()

                ToolStripProgressBar_Import.Maximum = iFileCount
                ' The binary data starts after iFileCount*2 + 4 CR LF pairs, three more than the
                ' header lines parsed above. With 3 entries, the loop below must pass 10 pairs
                ' before the first data byte.
                iCrLfCount = iFileCount * 2 + 4
                FileStream = New FileStream(sU12File, FileMode.Open, FileAccess.Read)
                BinaryReader = New BinaryReader(FileStream)

                ' arrLastBytes(1) is zeroed so the first byte read cannot pair with a leftover
                ' value; slot 0 is overwritten on every step.
                arrLastBytes(1) = 0
                arrLastBytes(2) = 0

                'Nach dem 2. CR/LF Schluss
                Do
                    ' Reads one byte at a time and keeps the last two. A pair counts only when 13
                    ' is immediately followed by 10, so a lone CR or LF leaves the count
                    ' unchanged.
                    arrBytes = BinaryReader.ReadBytes(1)
                    If arrBytes.Length = 0 Then
                        boolRetVal = False
                        Exit Do
                    End If
                    arrLastBytes(0) = arrLastBytes(1)
                    arrLastBytes(1) = arrBytes(0)
                    If arrLastBytes(0) = 13 And arrLastBytes(1) = 10 Then iCrLfCount = iCrLfCount - 1
                    If boolCancel Then Exit Do
                Loop Until iCrLfCount = 0

                ' Entries are taken in header order, each starting right after the previous one,
                ' so the declared lengths must match the data exactly. One wrong length shifts
                ' every following entry.
                For i = 0 To iFileCount - 1
                    Dim sDestination As String = sTempPath & "\" & sU12Files(i)
                    ' Rejects any entry name that resolves outside sTempPath, such as one
                    ' containing "..\", before a file is created for it.
                    If Not IsPathInsideFolder(sTempPath & "\", sDestination) Then
                        MessageBox.Show("Error: File is corrupt.")
                        boolRetVal = False
                        Exit For
                    End If
                    FileStreamDestination = New FileStream(sDestination, FileMode.Create, FileAccess.Write)
                    ' Counts the bytes left in the source after the current position. If fewer
                    ' remain than the entry declares, the source is treated as truncated and
                    ' decoding stops with False.
                    lLength = BinaryReader.BaseStream.Length - BinaryReader.BaseStream.Position
                    If lLength < iU12FileLen(i) Then
                        MessageBox.Show("Error: File is corrupt.")
                        boolRetVal = False
                        FileStreamDestination.Close()
                        Exit For
                    End If
                    arrBytes = BinaryReader.ReadBytes(iU12FileLen(i))
                    BinaryWriter = New BinaryWriter(FileStreamDestination)
                    BinaryWriter.Write(arrBytes, 0, iU12FileLen(i))
                    BinaryWriter.Close()
                    FileStreamDestination.Close()
                    ' Progress counts finished entries, matching the Maximum of iFileCount set
                    ' above.
                    ToolStripProgressBar_Import.Value = i + 1
                    ToolStripStatusLabel_Counter.Text = Str(i + 1) & "/" & Str(iFileCount)
                    System.Windows.Forms.Application.DoEvents()
                    ' Cancelling keeps the entries written so far on disk and returns the current
                    ' result value.
                    If boolCancel Then
                        Exit For
                    End If
                Next
                BinaryReader.Close()
                FileStream.Close()
                Finally
                    ' The Try has no Catch, so an I/O exception still reaches the caller, but only
                    ' after the source stream is closed. Closing an already closed FileStream has
                    ' no effect, so the repeated close after a normal run does nothing.
                    If FileStream IsNot Nothing Then FileStream.Close()
                End Try
                ToolStripStatusLabel_Import.Text = ""
                ToolStripStatusLabel_Counter.Text = ""
                ToolStripProgressBar_Import.Value = 0
            End If
            Me.Cursor = Cursors.Arrow

        End If
        Return boolRetVal
    End Function

    ''' <summary>
    ''' Decompress an U12-file
    ''' </summary>
    Public Sub DecompressU12_org(ByVal sTempPath As String, sU12File As String, Optional boolDeleteTempPath As Boolean = True)
        ' Reads the same U12 layout as DecompressU12, but loads the whole source into one byte
        ' array and copies entries out of it by offset. It has no free-space, ZIP or CSV handling
        ' and returns no result.
        Dim arrBytes() As Byte
        Dim BinaryReader As BinaryReader
        Dim BinaryWriter As BinaryWriter
        Dim dirInfo As DirectoryInfo
        Dim fileInfo As FileInfo
        Dim FileStream As FileStream
        Dim FileStreamDestination As FileStream
        Dim iArrayPosition As Integer
        Dim iArrLen As Integer
        Dim iCrLfCount As Integer
        Dim iPos As Integer
        Dim StreamReader As StreamReader
        iCrLfCount = 0
        If File.Exists(sU12File) Then
            Me.Cursor = Cursors.WaitCursor
            ToolStripStatusLabel_Import.Text = Language.T(3909, "Decompress U12-file")
            System.Windows.Forms.Application.DoEvents()
            If boolDeleteTempPath Then
                If Directory.Exists(sTempPath & "\TOPO.DAT") Then
                    dirInfo = New DirectoryInfo(sTempPath & "\TOPO.DAT")
                    For Each fileInfo In dirInfo.GetFiles()
                        File.SetAttributes(sTempPath & "\TOPO.DAT\" & fileInfo.Name, FileAttributes.Normal)
                        File.Delete(sTempPath & "\TOPO.DAT\" & fileInfo.Name)
                    Next
                Else
                    Directory.CreateDirectory(sTempPath & "\TOPO.DAT")
                End If
                If Directory.Exists(sTempPath & "\TOPO.BMP") Then
                    dirInfo = New DirectoryInfo(sTempPath & "\TOPO.BMP")
                    For Each fileInfo In dirInfo.GetFiles()
                        File.SetAttributes(sTempPath & "\TOPO.BMP\" & fileInfo.Name, FileAttributes.Normal)
                        File.Delete(sTempPath & "\TOPO.BMP\" & fileInfo.Name)
                    Next
                Else
                    Directory.CreateDirectory(sTempPath & "\TOPO.BMP")
                End If
            End If
            ToolStripProgressBar_Import.Value = 0
            FileStream = New FileStream(sU12File, FileMode.Open, FileAccess.Read)
            StreamReader = New StreamReader(FileStream)
            Dim iFileCount As Integer = Val(StreamReader.ReadLine)
            Dim sU12Files(0 To iFileCount) As String
            Dim iU12FileLen(0 To iFileCount) As Integer
            For i = 0 To iFileCount - 1
                sU12Files(i) = StreamReader.ReadLine
                iU12FileLen(i) = Val(StreamReader.ReadLine)
            Next
            FileStream.Close()
            ToolStripProgressBar_Import.Maximum = iFileCount
            FileStream = New FileStream(sU12File, FileMode.Open, FileAccess.Read)
            BinaryReader = New BinaryReader(FileStream)
            ' With the whole file in memory, the header text read above is skipped by scanning
            ' this array rather than a stream.
            arrBytes = BinaryReader.ReadBytes(FileStream.Length)
            BinaryReader.Close()
            FileStream.Close()
            ' Scanning starts at index 1 because each byte is compared with the one before it.
            ' When the last required CR LF ends at index k, iPos finishes at k + 1, which is the
            ' first data byte.
            iPos = 1
            iCrLfCount = iFileCount * 2 + 4
            Do
                If arrBytes(iPos) = 10 AndAlso arrBytes(iPos - 1) = 13 Then iCrLfCount = iCrLfCount - 1
                iPos += 1
                System.Windows.Forms.Application.DoEvents()
                If boolCancel Then
                    Exit Do
                End If
            Loop Until iCrLfCount = 0
            ' iPos advances by each entry's declared length, so entry i is copied from the bytes
            ' that follow entries 0 to i-1.
            For i = 0 To iFileCount - 1
                Dim sDestination As String = sTempPath & "\" & sU12Files(i)
                ' A rejected name only stops the loop here; the caller receives no result telling
                ' it so.
                If Not IsPathInsideFolder(sTempPath & "\", sDestination) Then
                    MessageBox.Show("Error: File is corrupt.")
                    Exit For
                End If
                FileStreamDestination = New FileStream(sDestination, FileMode.Create, FileAccess.Write)
                BinaryWriter = New BinaryWriter(FileStreamDestination)
                BinaryWriter.Write(arrBytes, iPos, iU12FileLen(i))
                iPos += iU12FileLen(i)
                BinaryWriter.Close()
                FileStreamDestination.Close()
                ToolStripProgressBar_Import.Value = i + 1
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Application.DoEvents()
                If boolCancel Then
                    Exit For
                End If
            Next
            ToolStripStatusLabel_Import.Text = ""
            ToolStripProgressBar_Import.Value = 0
            Me.Cursor = Cursors.Arrow
        End If
    End Sub

    Private Function IsPathInsideFolder(ByVal sBase As String, ByVal sCandidate As String) As Boolean
        ' Both paths are made absolute, which resolves "." and ".." segments. The base gets
        ' exactly one trailing separator, so a sibling such as C:\Temp2\x does not pass as inside
        ' C:\Temp. The comparison ignores case. Example: base C:\Temp\ with candidate
        ' C:\Temp\..\Windows\a resolves to C:\Windows\a and fails.
        Dim sFullBase As String = Path.GetFullPath(sBase).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim sFull As String = Path.GetFullPath(sCandidate)
        Return sFull.StartsWith(sFullBase, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Import patient data from Path
    ''' </summary>
    Public Sub ImportPatientPath(ByRef sPath As String, ByRef aPatientList() As TempPat.Proband, ByRef iPatientCount As Integer)
        ' Scans the TOPO.DAT folder for sPath and fills aPatientList from each accepted file
        ' through TempPat.GetPatientInfoFromFile. Entries are numbered from 1, so index 0 is never
        ' filled here and iPatientCount equals the highest index used.
        Dim bSex As Byte
        Dim bY2K_OK As Boolean
        Dim DateOfBirth As System.DateTime
        Dim DirInfo As System.IO.DirectoryInfo
        Dim FileInfo As FileInfo
        Dim iCodePage As Integer
        Dim iFlags As Integer
        Dim Lastname, Firstname, ID, Comment1, Comment2, Comment3, Comment4, Comment5, sDir As String
        Lastname = ""
        Firstname = ""
        ID = ""
        sDir = ""
        Comment1 = ""
        Comment2 = ""
        Comment3 = ""
        Comment4 = ""
        Comment5 = ""
        ' Accepts a path that already ends in TOPO.DAT, in any case, or its parent folder. Because
        ' sPath is ByRef, the caller gets the resolved TOPO.DAT path back.
        If Strings.Right(sPath.ToUpper(), 8) = "TOPO.DAT" Then
            sDir = sPath
        Else
            sDir = sPath & "\TOPO.DAT"
        End If
        sPath = sDir
        DirInfo = New System.IO.DirectoryInfo(sDir)
        ' A missing folder returns before iPatientCount is reset, so the caller's count and list
        ' stay as they were.
        If DirInfo.Exists = False Then Return
        iPatientCount = 0
        ToolStripStatusLabel_Import.Text = Language.T(3910, "Analysing Patient files")
        ' The bar's Maximum is the number of all files, but its value counts only accepted ones,
        ' so the bar can end short of full.
        ToolStripProgressBar_Import.Maximum = DirInfo.GetFiles.Length
        System.Windows.Forms.Application.DoEvents()
        For Each FileInfo In DirInfo.GetFiles()
            ' Only names of 11 or 12 characters that TempPat.FileOK accepts are read; all other
            ' files are skipped without notice.
            If (Len(FileInfo.Name) = 12 Or Len(FileInfo.Name) = 11) And TempPat.FileOK(FileInfo.Name) Then
                iPatientCount = iPatientCount + 1
                TempPat.GetPatientInfoFromFile(sDir & "\" & FileInfo.Name, bSex, Lastname, Firstname, DateOfBirth, ID,
                                      Comment1, Comment2, Comment3, Comment4, Comment5, bY2K_OK, iFlags, iCodePage)
                ' ReDim Preserve grows the array by one slot per accepted file and keeps the
                ' earlier entries.
                ReDim Preserve aPatientList(iPatientCount)
                aPatientList(iPatientCount).FileName = FileInfo.Name
                aPatientList(iPatientCount).bSex = bSex
                aPatientList(iPatientCount).LastName = Trim(Lastname)
                aPatientList(iPatientCount).FirstName = Trim(Firstname)
                aPatientList(iPatientCount).DateOfBirth = DateOfBirth
                aPatientList(iPatientCount).bY2K_OK = bY2K_OK
                aPatientList(iPatientCount).Id = Trim(ID)
                aPatientList(iPatientCount).sComment1 = Trim(Comment1)
                aPatientList(iPatientCount).sComment2 = Trim(Comment2)
                aPatientList(iPatientCount).sComment3 = Trim(Comment3)
                aPatientList(iPatientCount).sComment4 = Trim(Comment4)
                aPatientList(iPatientCount).sComment5 = Trim(Comment5)
                aPatientList(iPatientCount).iFlags = iFlags
                aPatientList(iPatientCount).iCodePage = iCodePage
                ToolStripProgressBar_Import.Value = iPatientCount
            End If
        Next FileInfo
        ToolStripStatusLabel_Import.Text = ""
        ToolStripProgressBar_Import.Value = 0
        System.Windows.Forms.Application.DoEvents()
        Return
    End Sub
    ''' <summary>
    ''' Import Patientdata from serial (Handbediente Teil)
    ''' </summary>
    Private Sub ImportHandbedientteil(ByVal sTempPath As String)
        ' Opens the configured serial port at 115200 baud, 8 data bits, one stop bit and no
        ' handshake. It waits for the unit to sync, reads a command and a 16-bit counter, clears
        ' the TOPO.DAT and TOPO.BMP folders, then reads data into them. The port is closed in
        ' Finally, but Open comes before the Try, so a failure to open propagates without reaching
        ' that Close.
        Dim DirInfo As System.IO.DirectoryInfo
        Dim FileInfo As System.IO.FileInfo
        Dim bCommand, bLastByte, bDeviceID As Byte
        Dim iDataCounter As Integer
        Dim sendbuf(0 To 10) As Byte
        Dim receivebuf(0 To 10) As Byte
        ' bDeviceID starts at 0 and is then set by HHU_SyncPCTrans from the sync byte it receives.
        bDeviceID = 0
        SerialPort_Import.BaudRate = 115200
        SerialPort_Import.DataBits = 8
        SerialPort_Import.Handshake = Handshake.None
        SerialPort_Import.StopBits = StopBits.One
        SerialPort_Import.PortName = GLB_Settings.sSerialPort
        ' The 5-second read timeout is how long the user has to start sending. HHU_SyncPCTrans
        ' reports that timeout as a failure, which leads to the message in the Else branch.
        SerialPort_Import.ReadTimeout = 5000
        SerialPort_Import.WriteTimeout = 1000
        ToolStripStatusLabel_Import.Text = Language.T(3930, "Waiting for connection")
        System.Windows.Forms.Application.DoEvents()
        SerialPort_Import.Open()
        Try
        'wait for sync character
        If HHU_SyncPCTrans(bDeviceID, bLastByte) = False Then
            ' HHU_SyncPCTrans returns False on success, so this branch is the connected case.
            ' After a successful sync, bLastByte is always 165, so the command and counter are
            ' read next.
            Select Case bLastByte
                Case 0, 165, 166, 167
                    'now get command and datacounter
                    HHU_ReadCommand(bCommand, iDataCounter)
            End Select

            ToolStripStatusLabel_Import.Text = Language.T(3931, "Importing")
            System.Windows.Forms.Application.DoEvents()
            ' The folders are cleared only after a successful sync, so a timeout leaves data from
            ' an earlier import in place.
            If Directory.Exists(sTempPath & "\TOPO.DAT") Then
                DirInfo = New DirectoryInfo(sTempPath & "\TOPO.DAT")
                For Each FileInfo In DirInfo.GetFiles()
                    File.SetAttributes(sTempPath & "\TOPO.DAT\" & FileInfo.Name, FileAttributes.Normal)
                    File.Delete(sTempPath & "\TOPO.DAT\" & FileInfo.Name)
                Next
            Else
                Directory.CreateDirectory(sTempPath & "\TOPO.DAT")
            End If
            If Directory.Exists(sTempPath & "\TOPO.BMP") Then
                DirInfo = New DirectoryInfo(sTempPath & "\TOPO.BMP")
                For Each FileInfo In DirInfo.GetFiles()
                    File.SetAttributes(sTempPath & "\TOPO.BMP\" & FileInfo.Name, FileAttributes.Normal)
                    File.Delete(sTempPath & "\TOPO.BMP\" & FileInfo.Name)
                Next
            Else
                Directory.CreateDirectory(sTempPath & "\TOPO.BMP")
            End If

            System.Windows.Forms.Application.DoEvents()
            ' Command 1 reads iDataCounter 128-byte blocks as one transfer. Command 2 treats
            ' iDataCounter as a number of patients, each with its own sync and command. Command
            ' 129 is accepted without action, and any other value is reported to the user.
            Select Case bCommand
                Case 1 '        M400_Cmd_NoData: 'nur ein Datensatz lesen

                    'reading data
                    HHU_ReadOnePatientData(bDeviceID, sTempPath, iDataCounter, True)
                    ' The listing reads PatientDataManagement.sTempPath rather than the sTempPath
                    ' parameter, so both must name the same folder for the new files to appear.
                    ShowPathContent(PatientDataManagement.sTempPath)

                Case 2 '        M400_Cmd_AllData: 'all data
                    'reading data
                    HHU_ReadAllPatientData(sTempPath, iDataCounter)
                    ShowPathContent(PatientDataManagement.sTempPath)

                Case 129 '        M400_Cmd_ResultChange

                Case Else
                    MessageBox.Show(Language.T(3904, "Wrong selection"))
            End Select
        Else
            MessageBox.Show(Language.T(3924, "Please initiate communication within 5 seconds."), Language.T(3923, "Communication Timeout."), MessageBoxButtons.OK, MessageBoxIcon.Error)
            RadioButton_Unit.Checked = False
        End If
        ToolStripStatusLabel_Import.Text = ""
        ToolStripProgressBar_Import.Value = 0
        System.Windows.Forms.Application.DoEvents()
        Finally
            SerialPort_Import.Close()
        End Try
    End Sub
    ''' <summary>
    ''' send sync charactew
    ''' </summary>
    Private Function HHU_SyncPCTrans(ByRef bDeviceID As Byte, ByRef bLastByte As Byte) As Boolean
        ' Reads single bytes until 165, 166 or 167 arrives. Each of these sets a device ID (19, 16
        ' or 25), answers with byte 90 and ends the loop by leaving bLastByte at 165; any other
        ' byte is ignored. The function returns True only on failure, meaning any port exception
        ' such as the read timeout, so callers treat False as success.
        Dim iBytesRead As Integer
        Dim receivebuf(0 To 1) As Byte
        Dim sendbuf(0 To 1) As Byte
        Dim boolFailedCommunication As Boolean
        boolFailedCommunication = False
        Try
            Do
                'read command
                iBytesRead = SerialPort_Import.Read(receivebuf, 0, 1)
                bLastByte = receivebuf(0)
                If receivebuf(0) = 165 Then
                    bDeviceID = 19
                    sendbuf(0) = 90
                    SerialPort_Import.Write(sendbuf, 0, 1)
                    'bDeviceID = device (M400,M405, M460)
                    bLastByte = 165
                End If

                If receivebuf(0) = 166 Then
                    bDeviceID = 16
                    sendbuf(0) = 90
                    SerialPort_Import.Write(sendbuf, 0, 1)
                    'bDeviceID = device (M400,M405, M460)
                    bLastByte = 165
                End If

                If receivebuf(0) = 167 Then
                    bDeviceID = 25
                    sendbuf(0) = 90
                    SerialPort_Import.Write(sendbuf, 0, 1)
                    'bDeviceID = device (M400,M405, M460)
                    bLastByte = 165
                End If
            Loop Until bLastByte = 165
        Catch ex As Exception
            PatientDataManagement.ExceptionMessage(ex, "HHU_SyncPCTrans failed", False)
            boolFailedCommunication = True
        End Try

        Return boolFailedCommunication
    End Function

    ''' <summary>
    ''' Read all patientdata
    ''' </summary>
    Private Sub HHU_ReadAllPatientData(ByVal sTempPath As String, ByVal iPatientCount As Integer)
        ' Reads iPatientCount patients in turn, each started by its own sync. The command is read
        ' when the sync leaves bLastByte at 165 or 0, and only command 1 leads to a block read.
        ' The first failed sync ends the loop, and patients already written stay on disk.
        Dim bLastByte, bDeviceID As Byte
        Dim bCommand As Byte
        Dim boolFailed As Boolean
        Dim iDataCounter, i As Integer
        ToolStripProgressBar_Import.Maximum = iPatientCount
        ToolStripProgressBar_Import.Value = 0
        For i = 1 To iPatientCount
            boolFailed = HHU_SyncPCTrans(bDeviceID, bLastByte)
            If boolFailed = False Then
                bCommand = bLastByte
                If bLastByte = 165 Or bLastByte = 0 Then
                    HHU_ReadCommand(bCommand, iDataCounter)
                End If
                ' The bar counts patients here. HHU_ReadOnePatientData is called with False so
                ' that it does not reset Maximum to its own block count.
                ToolStripProgressBar_Import.Value = i
                If bCommand = 1 Then
                    HHU_ReadOnePatientData(bDeviceID, sTempPath, iDataCounter, False)
                End If
            End If
            If boolFailed Then
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Read out data until Device has no 
    ''' </summary>
    Private Sub HHU_ReadOnePatientData(ByVal bDeviceID As Byte, ByVal sTempPath As String, ByVal iCount As Integer, Optional boolShowProgressbar As Boolean = True)
        ' Receives iCount blocks of 128 bytes, echoing every byte back. A block whose first byte
        ' has bit 7 set is a patient block: it produces a file name in TOPO.DAT and is passed to
        ' GeneratePatientFile. Any other block is rebuilt into a 256-byte record and appended to
        ' the file named by the latest patient block of this call.
        Dim receivebuf(0 To 128) As Byte
        Dim senddata(0 To 256) As Byte
        Dim readdata(0 To 1) As Byte
        Dim CRC As Integer
        Dim bAtlType, bCrCalc, bCRRead As Byte
        Dim bByte As Byte
        Dim bDate_Error As Boolean
        Dim boolOk As Boolean
        Dim BinaryWriter As BinaryWriter
        Dim DateOfBirth As Date
        Dim FileStreamDestination As FileStream
        Dim i, y As Integer
        Dim boolSuccess As Boolean
        Dim iBeginIndex As Integer
        Dim iCounter, iRecordCount As Integer
        Dim MinimumDate As System.DateTime
        Dim sFirstname, sLastname, sComment1, sComment2, sComment3 As String
        Dim sFilename As String = ""
        bAtlType = 0
        sFirstname = ""
        sLastname = ""
        sComment1 = ""
        sComment2 = ""
        sComment3 = ""
        If boolShowProgressbar Then
            ' With progress shown, every byte advances the bar. On the last byte, y + iBeginIndex
            ' reaches iCount*128 - 1, just under this Maximum.
            ToolStripProgressBar_Import.Maximum = iCount * 128
        End If
        For i = 1 To iCount
            iBeginIndex = (i - 1) * 128
            'Read 128 datas
            For y = 0 To 127
                ' Each byte is written back right after it is read. The port's current ReadTimeout
                ' applies, normally the 80 ms set by HHU_ReadCommand, and a timeout exception here
                ' is not caught in this method.
                SerialPort_Import.Read(readdata, 0, 1)
                receivebuf(y) = readdata(0)
                SerialPort_Import.Write(readdata, 0, 1)
                If boolShowProgressbar Then
                    ToolStripProgressBar_Import.Value = y + iBeginIndex
                End If
            Next y 'Seitenbyte < 0 > 0 ?
            If (receivebuf(0) And &H80) Then
                'Patient Data
                boolSuccess = True
                Dim sComment1x As String = ""
                Dim sLastNamex As String = ""
                ' iRecordCount reads the first two bytes high byte first, with the flag bit
                ' included. For bytes 0x80 and 0x05 it is 128*256 + 5 = 32773.
                iRecordCount = receivebuf(0) * 256 + receivebuf(1)
                ' Bytes 10 to 39 fill sLastNamex and bytes 40 to 69 fill sComment1x, 30 each. A
                ' 255 is treated as 0, and any byte that HHU_ToPCCheckLetter maps to 0 is dropped
                ' instead of ending the text.
                For y = 0 To 29
                    bByte = receivebuf(10 + y)
                    If bByte = 255 Then
                        bByte = 0
                    End If
                    bByte = HHU_ToPCCheckLetter(bByte)
                    If bByte > 0 Then
                        sLastNamex = sLastNamex & Chr(bByte)
                    End If
                    bByte = receivebuf(40 + y)
                    If bByte = 255 Then
                        bByte = 0
                    End If
                    bByte = HHU_ToPCCheckLetter(bByte)
                    If bByte > 0 Then
                        sComment1x = sComment1x & Chr(bByte)
                    End If

                Next

                'DateOfBirth
                'year = 0 : You are sure that You don`t know the year.
                'year = 1 : If You enter only the day and month of the child due the vaccination cards
                '          age, for aggregation od data is important (e.g. WHO).
                'year = 2..n-1=Jahr : You know the year
                'month = 0 : You are not sure that You don`t know the month, so that You enter only the year of birth.
                'month = 1-12 : You know the month of birth or it has no importance why You don`t know it.
                'day = 0 : You don`t know the day of birth or You forgot the document where the day of birth is written.
                'Put the day 1 of the month, so You need not adjust the month or year if You will lose the document.
                'day = 1-31 : The day of birth
                MinimumDate = DateOfBirth
                ' DateOfBirth is never assigned, so MinimumDate starts at the default Date, 1
                ' January of year 1, and each part is added as an offset. Bytes 72-73 give the
                ' year high byte first, byte 71 the month and byte 70 the day. For year 1990,
                ' month 3 and day 15, the result is 15 March 1990; a zero part leaves that part at
                ' 1.
                y = receivebuf(72) * 256 + receivebuf(73)
                If y > 0 Then
                    MinimumDate = MinimumDate.AddYears(y - 1)
                End If
                If receivebuf(71) > 0 Then
                    MinimumDate = MinimumDate.AddMonths(receivebuf(71) - 1)
                End If
                If receivebuf(70) > 0 Then
                    MinimumDate = MinimumDate.AddDays(receivebuf(70) - 1)
                End If
                'Hashfilename
                boolOk = GetHashFileName(sFilename, sTempPath & "\TOPO.DAT\", sLastNamex, sComment1x, MinimumDate, "")
                sFilename = sTempPath & "\TOPO.DAT\" & sFilename
                ' The remaining name and comment arguments are the empty strings set at the top,
                ' and iCounter is passed as 0.
                GeneratePatientFile(sFilename, bAtlType, sLastNamex, sComment1x, "", sFirstname, sLastname, sComment1, sComment2, sComment3, MinimumDate, iRecordCount, iCounter)
            Else
                ' The record is zeroed first because only some header offsets are filled below.
                ' Bytes 128 to 255 then carry the raw 128-byte block unchanged.
                For y = 0 To 255
                    senddata(y) = 0
                Next y
                Try
                    ' Each device ID copies received fields to fixed record offsets from a
                    ' different block layout. ID 25 fills no header fields, so they stay zero.
                    Select Case bDeviceID
                        Case 19
                            senddata(6) = receivebuf(4)
                            senddata(8) = 1
                            'M400 measuring result in kg/lbs/st
                            senddata(9) = bDeviceID
                            senddata(10) = receivebuf(8)
                            senddata(11) = receivebuf(22)
                            senddata(12) = receivebuf(23)
                            ' The year is stored low byte first in bytes 24-25 and split into its
                            ' last two digits and the rest. For example, 2023 gives 23 in byte 13
                            ' and 20 in byte 14.
                            y = receivebuf(24) + receivebuf(25) * 256
                            senddata(13) = y Mod 100
                            senddata(14) = (y - senddata(13)) / 100 '=Jahr-1900
                            senddata(28) = receivebuf(40) 'Gewicht in kg
                            senddata(29) = receivebuf(41)
                            senddata(30) = receivebuf(42)
                        Case 16
                            senddata(6) = receivebuf(4)
                            senddata(8) = 1
                            'M405 measuring result in kg
                            senddata(9) = bDeviceID
                            senddata(10) = &HA '=10
                            senddata(11) = receivebuf(6)
                            senddata(12) = receivebuf(7)
                            ' Same split for this layout, with the year in bytes 8-9.
                            y = receivebuf(8) + receivebuf(9) * 256
                            senddata(13) = y Mod 100
                            senddata(14) = (y - senddata(13)) / 100 '=Jahr-1900
                            senddata(28) = receivebuf(10) 'Gewicht in kg
                            senddata(29) = receivebuf(11)
                            senddata(30) = 0
                        Case 25
                    End Select
                    For y = 0 To 127
                        senddata(128 + y) = receivebuf(y)
                    Next y
                Catch ex As Exception
                    PatientDataManagement.ExceptionMessage(ex, "HHU_ReadOnePatientData failed", False)
                    boolSuccess = False
                End Try
                ' boolSuccess is set True only by a patient block, so measurement blocks that
                ' arrive before any patient block in this call are not written. After a failure in
                ' the Try, that block and the following ones are dropped until the next patient
                ' block.
                If boolSuccess Then
                    ' FileMode.Append places each record after those already in the patient file.
                    FileStreamDestination = New FileStream(sFilename, FileMode.Append, FileAccess.Write)
                    BinaryWriter = New BinaryWriter(FileStreamDestination)
                    BinaryWriter.Write(senddata, 0, 256)
                    BinaryWriter.Close()
                    FileStreamDestination.Close()
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Reads four bytes and echoes each one: the command, a byte marked as the inverted command
    ''' (echoed but not compared), then the counter high and low bytes. Counter bytes 0x01 and 0x02
    ''' give iCount = 258. The 80 ms ReadTimeout set here stays on SerialPort_Import for all later
    ''' reads until the port is configured again.
    ''' </summary>
    Private Sub HHU_ReadCommand(ByRef bCommand As Byte, ByRef iCount As Integer)
        Dim iBytesRead As Integer
        Dim receivebuf(0 To 1) As Byte
        SerialPort_Import.ReadTimeout = 80
        iBytesRead = SerialPort_Import.Read(receivebuf, 0, 1) 'command
        bCommand = receivebuf(0)
        SerialPort_Import.Write(receivebuf, 0, 1)
        iBytesRead = SerialPort_Import.Read(receivebuf, 0, 1) 'commandinverted
        SerialPort_Import.Write(receivebuf, 0, 1)
        iBytesRead = SerialPort_Import.Read(receivebuf, 0, 1) 'counter msb
        iCount = receivebuf(0) * 256
        SerialPort_Import.Write(receivebuf, 0, 1)
        iBytesRead = SerialPort_Import.Read(receivebuf, 0, 1) 'counterlsb
        iCount = iCount + receivebuf(0)
        SerialPort_Import.Write(receivebuf, 0, 1)
    End Sub

    ''' <summary>
    ''' Clicking the path box runs the same handler as the path-selection button.
    ''' </summary>
    Private Sub TextBox_Path_Click(sender As Object, e As EventArgs) Handles TextBox_Path.Click
        Call Button_PathSelect_Click(sender, e)
    End Sub

    ''' <summary>
    ''' For the Sex column only, picks a translated label from the cell's text: "1", "2" and "3"
    ''' each get their own label, and every other non-null value gets the "unknown" label. The label
    ''' is set as the cell's format string, and null values are left untouched.
    ''' </summary>
    Private Sub DataGridView_PatientList_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView_PatientList.CellFormatting

        'Nur für Spalte Sex und wenn Wert nicht NULL ist
        If e.ColumnIndex = DataGridView_PatientList.Columns("Sex").Index AndAlso e.Value IsNot Nothing Then

            Dim sex As String = e.Value.ToString()

            Select Case sex
                Case "1"
                    e.CellStyle.Format = Language.T(4008, "male")
                Case "2"
                    e.CellStyle.Format = Language.T(4009, "female")
                Case "3"
                    e.CellStyle.Format = Language.T(4011, "other")
                Case Else
                    e.CellStyle.Format = Language.T(4010, "unknown")
            End Select
        End If

    End Sub

End Class
