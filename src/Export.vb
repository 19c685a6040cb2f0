' Runs the patient export dialog. The caller fills the shared file and exam-index lists,
' Export_Load preselects a target from settings, and OK_Button_Click dispatches to the checked
' target. Folder export merges patient files and optional bitmaps into TOPO.DAT and TOPO.BMP
' subfolders. U12 export does the same in the temp path, then packs both folders into one file
' made of a text header and raw bytes. Email exports zip such an archive and send or link it.
' Control-unit export drives a USB device with packets or a serial device with echoed bytes, and
' Other launches a device program.
Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.InteropServices

Imports Xceed.Zip 'The licensed library for the compress functionality (ZIP files)
Imports System.Net.Mail

''' <summary>
''' All the dialog's input arrives through the shared fields below, so they must be filled before
''' the form is shown. Export_Load already reads sPatientfiles to estimate the export size.
''' </summary>
Public Class Export

    '---------------------------------------------------------------------------------------------------------------------------------------
    ' Public data:
    Public Shared sPatientfiles() As String      ' Liste aller Dateinamen der zu exportierenden Patientenvordrucke (beim Batch-Export)
    ''' <summary>
    ''' Used when exactly one patient file is exported. Each value is an index into that file's
    ''' ExamInfo array, not a position in it, and is read both by the size estimate and by the
    ''' merge.
    ''' </summary>
    Public Shared iExaminationIndex() As Integer ' Liste der Indizes der zu exportierenden Messungen des Patienten (leer = alle)
    ''' <summary>
    ''' Has one row per entry of sPatientfiles, in the same order, and each column holds an exam
    ''' index. A value of -1 ends the row early. It is read only when boolExportExamIndexList is
    ''' True.
    ''' </summary>
    Public Shared arExaminationIndex(,) As Integer ' Array mit zu exportierenden Messungen
    ''' <summary>
    ''' When True, the per-patient rows of arExaminationIndex are used instead of the single-patient
    ''' list or the whole-file batch. This holds for both the folder path and the USB device path.
    ''' </summary>
    Public Shared boolExportExamIndexList As Boolean


    '---------------------------------------------------------------------------------------------------------------------------------------
    ' Private data:
    Dim sPatientInfo() As String

    ''' <summary>
    ''' Every USB helper below shares this instance. Requests are placed in its write buffer with
    ''' Marshal.WriteByte before Write, and replies are taken from its read buffer after Read.
    ''' </summary>
    Dim MyUSBIO As New USBIO                      ' Zugriff auf das USB-Interface

    ''' <summary>
    ''' Holds the bitmap bytes counted by the last CalculateRequiredMemory run. USB export uses it
    ''' as the progress-bar maximum because TransferOneExam_USB advances the bar by each bitmap's
    ''' file length.
    ''' </summary>
    Dim GLB_iRequiredBMPMemory As Long = 0

    ''' <summary>
    ''' Selects the device for MyUSBIO. It stays 0 unless Export_Load finds one of its markers in
    ''' the serial port setting, which gives 3 or 24. Exams are transferred over USB only when the
    ''' device ID is 3.
    ''' </summary>
    Private cUSBDeviceID As UShort = 0

    '---------------------------------------------------------------------------------------------------------------------------------------
    ' Private sub/function
    Private Sub Export_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strPath As String

        ' The zip library key is applied on load, and ExportMinetia applies it again right before
        ' it zips.
        Licenser.LicenseKey = Main.GLB_Settings.sXCEED_LICENSEKEY

        ' Show title
        Text = Language.T(2302, "Export patient data:")
        ' Objekte alle ihre Beschriftungen zuweisen
        GroupBox_Target.Text = Language.T(2320, "Target")
        CheckBox_IncludeBitmaps.Text = Language.T(3205, "Including Bitmaps")
        CheckBox_ArnoNym.Text = Language.T(3207, "Anonymous data")
        Label_AnonymStart.Text = Language.T(3213, "Start:")
        RadioButton_Folder.Text = Language.T(1755, "Folder")
        RadioButton_U12.Text = Language.T(1756, "Single file (U12)")
        RadioButton_Unit.Text = Language.T(3908, "Control unit")
        RadioButton_Email.Text = Language.T(3955, "Email")
        Cancel_Button.Text = Language.T(1761, "Cancel")

        ' Disable email if format is not set yet
        If Main.GLB_Settings.bEmailFormat = Mail.Format.None Then
            RadioButton_Email.Enabled = False
        Else
            RadioButton_Email.Enabled = True
        End If

        RadioButton_Additional.Text = Language.T(2317, "Other")

        ' The item order is fixed: OK_Button_Click maps index 0 to ExportPDIF and index 1 to
        ' ExportGDT, so inserting an item here shifts both.
        ComboBox_AdditionalExport.Items.Clear()
        ComboBox_AdditionalExport.Items.Add("PeriData")
        ComboBox_AdditionalExport.Items.Add("GDT")
        ComboBox_AdditionalExport.SelectedIndex = 0

        ' The status text gets 40% of the form width, for example 200 pixels on a 500-pixel form.
        ' The product is converted to the Integer width property.
        ToolStripStatusLabel_Export.Width = Me.Width * 0.4
        ToolStripStatusLabel_Export.Text = ""

        ' Send button
        OK_Button.Text = Language.T(2311, "Export")

        Label_Path.Text = Language.T(1751, "Folder:")
        ' The folder comes from settings, and a backslash is ensured next so that
        ' GetNewU12FileName can append a file name directly to it.
        strPath = Main.GLB_Settings.sImportExportPath

        ' Always attach a backslash to the path
        If Strings.Right(strPath, 1) <> "\" Then
            strPath = strPath & "\"
        End If


        ' Setting 0 preselects folder export and setting 1 a fresh U12 name in that folder. Any
        ' other value leaves no target checked. The click handlers are called directly because
        ' setting Checked in code does not raise Click, and they also validate the path and set
        ' the OK button.
        Select Case Main.GLB_Settings.bExportFormat
            Case 0
                TextBox_Path.Text = strPath
                RadioButton_Folder.Checked = True
                RadioButton_Folder_Click(sender, e)

            Case 1
                TextBox_Path.Text = GetNewU12FileName(strPath)
                RadioButton_U12.Checked = True
                RadioButton_U12_Click(sender, e)

            Case Else

        End Select

        ' The path controls are shown again whatever case was taken above, so they also appear
        ' when no target was preselected.
        Label_Path.Visible = True
        TextBox_Path.Visible = True
        Button_PathSelect.Visible = True

        ' The USB marker is matched case-sensitively, while the device markers are matched in
        ' upper case. If both device markers occur, the later test wins and the ID becomes 24.
        If InStr(Main.GLB_Settings.sSerialPort, "USB") Then
            If InStr(Main.GLB_Settings.sSerialPort.ToUpper, "PARK") Then
                cUSBDeviceID = 3
            End If

            If InStr(Main.GLB_Settings.sSerialPort.ToUpper, "CORVIS") Then
                cUSBDeviceID = 24
            End If

        End If


        ' The start-number field appears only when the setting allows it. AnonymEnableLogic then
        ' ties its enabled state to the anonymous checkbox.
        Label_AnonymStart.Visible = Main.GLB_Settings.boolExportShowAnonymStart
        TextBox_AnonymStart.Visible = Main.GLB_Settings.boolExportShowAnonymStart

        AnonymEnableLogic()

        ' The estimate scans every selected file while the dialog opens, so a large batch delays
        ' the first display while the progress bar fills.
        Label_RequiredMemory.Text = Language.T(2308, "Memory required:") & "   " & CalculateRequiredMemory()

    End Sub

    ' Calculate required memory. iRequiredMemory parameter is optional but is modified when parameter is entered.
    Private Function CalculateRequiredMemory(Optional ByRef iRequiredMemory As Long = 0) As String

        Dim boolOK As Boolean
        Dim examStructure As New TempPat.Examination

        Dim iExam As Integer, iProgress As Integer, sFilename As String, iExamIndex As Integer
        Dim fiBMP As FileInfo

        ' Returns a readable size text and also fills the ByRef parameter with the raw byte count.
        ' OK_Button_Click uses that count for its free-space check and ignores the text.
        CalculateRequiredMemory = ""
        iRequiredMemory = 0
        ' This is reset on every call, so the USB progress maximum always matches the latest state
        ' of the bitmap checkbox.
        GLB_iRequiredBMPMemory = 0

        ' sPatientfiles must be assigned before the first call, because Length is read on it
        ' without any check.
        Dim iAnzahlPatienten As Integer = sPatientfiles.Length
        ToolStripProgressBar_Export.Maximum = iAnzahlPatienten
        ToolStripProgressBar_Export.Value = 0
        ToolStripStatusLabel_Export.Text = Language.T(3960, "Calculating required diskspace")

        ' DoEvents lets the status text paint before the file scan blocks the UI thread.
        Application.DoEvents()

        ' With no files the count stays 0, and the last formatting branch yields '0Byte (0
        ' Bytes)'.
        If iAnzahlPatienten > 0 Then
            If iAnzahlPatienten = 1 Then
                ' export single file

                iRequiredMemory = 1024 ' 1K

                ' A single export is estimated from page counts: 1024 bytes plus 256 bytes per
                ' page of each selected exam, plus the real size of each bitmap. For example, two
                ' exams with 4 and 6 pages give 1024 + 1024 + 1536 = 3584 bytes.
                sFilename = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(0)
                ' If the file cannot be parsed, boolOK is False and only the 1024-byte base
                ' remains in the estimate.
                examStructure = TempPat.GetExaminationInfo(sFilename, boolOK)

                If boolOK Then
                    ' Each list value indexes ExamInfo directly, so the list may pick exams in any
                    ' order and need not be contiguous.
                    For iProgress = 1 To iExaminationIndex.Length
                        iExamIndex = iExaminationIndex(iProgress - 1)

                        iRequiredMemory = iRequiredMemory + examStructure.ExamInfo(iExamIndex).bPages * 256

                        ' Bitmaps nur beachten, wenn die entsprechende Option gesetzt ist
                        If CheckBox_IncludeBitmaps.Checked Then
                            sFilename = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath & "\" & examStructure.ExamInfo(iExamIndex).sBMPFile
                            ' Bitmaps that are listed but missing on disk add nothing and raise no
                            ' error.
                            If File.Exists(sFilename) Then
                                fiBMP = New FileInfo(sFilename)
                                iRequiredMemory = iRequiredMemory + fiBMP.Length
                                GLB_iRequiredBMPMemory = GLB_iRequiredBMPMemory + fiBMP.Length
                            End If
                        End If

                    Next
                End If

            Else ' batch export
                ' A batch export uses the real size of each patient file instead of page counts,
                ' then adds the bitmaps of every exam in that file.
                For iExam = 1 To iAnzahlPatienten
                    ToolStripProgressBar_Export.Value = iExam
                    sFilename = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iExam - 1)

                    ' A patient file that no longer exists contributes nothing, including its
                    ' bitmaps.
                    If File.Exists(sFilename) Then
                        fiBMP = New FileInfo(sFilename)
                        iRequiredMemory = iRequiredMemory + fiBMP.Length

                        ' Bitmaps nur beachten, wenn die entsprechende Option gesetzt ist
                        If CheckBox_IncludeBitmaps.Checked Then
                            examStructure = TempPat.GetExaminationInfo(sFilename, boolOK)

                            If boolOK Then
                                ' Here exams are taken by position 1 to iExamCount, so ExamInfo is
                                ' treated as 1-based.
                                For iProgress = 1 To examStructure.iExamCount
                                    sFilename = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath & "\" & examStructure.ExamInfo(iProgress).sBMPFile
                                    If File.Exists(sFilename) Then
                                        fiBMP = New FileInfo(sFilename)
                                        iRequiredMemory = iRequiredMemory + fiBMP.Length
                                        GLB_iRequiredBMPMemory = GLB_iRequiredBMPMemory + fiBMP.Length
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            End If
        End If


        ToolStripStatusLabel_Export.Text = ""
        ToolStripProgressBar_Export.Value = 0
        Application.DoEvents()

        ' Units are powers of 1024. For example, 3584 bytes show as '3.5 KB (3,584 Bytes)' and
        ' 1,572,864 bytes as '1.5 MB (1,572,864 Bytes)'.
        If (iRequiredMemory >= 1073741824) Then
            CalculateRequiredMemory = Format(iRequiredMemory / 1073741824, "##.## GB") & " (" & Format(iRequiredMemory, "###,###,###,###,###") & " Bytes)"
        Else
            If (iRequiredMemory >= 1048576) Then
                CalculateRequiredMemory = Format(iRequiredMemory / 1048576, "##.## MB") & " (" & Format(iRequiredMemory, "###,###,###,###,###") & " Bytes)"
            Else
                If (iRequiredMemory >= 1024) Then
                    CalculateRequiredMemory = Format(iRequiredMemory / 1024, "##.## KB") & " (" & Format(iRequiredMemory, "###,###,###,###,###") & " Bytes)"
                Else
                    ' Below 1 KB the number is shown twice in the general format, for example
                    ' '500Byte (500 Bytes)'.
                    CalculateRequiredMemory = Format(iRequiredMemory, "") & "Byte (" & Format(iRequiredMemory, "") & " Bytes)"
                End If
            End If
        End If
    End Function

    Private Sub RadioButton_Folder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_Folder.Click
        Dim sTarget As String, sStrippedDirectory As String, sFolderPath As String

        ComboBox_AdditionalExport.Enabled = False
        Label_Path.Visible = True
        TextBox_Path.Visible = True
        Button_PathSelect.Visible = True

        OK_Button.Enabled = True
        sTarget = Path.GetDirectoryName(TextBox_Path.Text)
        ' A directory that exists is kept as typed. Otherwise the last path segment is cut from
        ' the full path, so 'X:\Out\a.U12' becomes 'X:\Out\' and switching from U12 to folder
        ' keeps the same folder.
        If (Directory.Exists(TextBox_Path.Text)) Then
            sTarget = TextBox_Path.Text
        Else
            sStrippedDirectory = Path.GetFileName(TextBox_Path.Text)
            ' GetFullPath resolves a relative entry against the process's current directory before
            ' the segment is removed.
            sFolderPath = Path.GetFullPath(TextBox_Path.Text)
            sTarget = sFolderPath
            If sStrippedDirectory.Length > 0 Then
                sTarget = sTarget.Remove(sTarget.Length - sStrippedDirectory.Length, sStrippedDirectory.Length)
            End If
        End If
        ' OK stays disabled until the derived folder exists, so a folder export cannot start into
        ' a missing path.
        If (Directory.Exists(sTarget)) Then
            TextBox_Path.Text = sTarget
            OK_Button.Enabled = True
        Else
            OK_Button.Enabled = False
        End If
    End Sub

    Private Sub RadioButton_U12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_U12.Click
        Dim strTmp As String

        ComboBox_AdditionalExport.Enabled = False
        Label_Path.Visible = True
        TextBox_Path.Visible = True
        Button_PathSelect.Visible = True

        ' GetDirectoryName returns Nothing for a bare root, which compares equal to an empty
        ' string here, so the text itself is taken as the folder. Otherwise the folder is rebuilt
        ' with exactly one trailing backslash.
        strTmp = Path.GetDirectoryName(TextBox_Path.Text)
        If strTmp = "" Then
            strTmp = TextBox_Path.Text
        Else ' strip off file from entire path
            strTmp = strTmp.TrimEnd("\"c) & "\"
        End If
        If Directory.Exists(strTmp) Then
            ' Every switch to U12 mode replaces the file part with a fresh timestamp name, so
            ' 'X:\Out\old.U12' becomes a new name inside 'X:\Out\'.
            TextBox_Path.Text = GetNewU12FileName(strTmp)
            OK_Button.Enabled = True
        Else
            OK_Button.Enabled = False
        End If
    End Sub

    Private Sub RadioButton_Unit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_Unit.Click
        ComboBox_AdditionalExport.Enabled = False
        ' Control-unit export takes no path: the USB device or serial port comes from settings.
        Label_Path.Visible = False
        TextBox_Path.Visible = False
        Button_PathSelect.Visible = False
        OK_Button.Enabled = True
    End Sub

    Private Sub RadioButton_Email_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_Email.Click
        ComboBox_AdditionalExport.Enabled = False
        ' Email export builds its archive in the temp path, so no path entry is needed.
        Label_Path.Visible = False
        TextBox_Path.Visible = False
        Button_PathSelect.Visible = False
        OK_Button.Enabled = True
    End Sub

    Private Sub RadioButton_Additional_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_Additional.Click
        ' Only this target uses the combo box, which chooses which device-program export OK runs.
        ComboBox_AdditionalExport.Enabled = True
        Label_Path.Visible = False
        TextBox_Path.Visible = False
        Button_PathSelect.Visible = False
        OK_Button.Enabled = True
    End Sub
    ''' <summary>
    ''' The estimate depends on the bitmap checkbox, so it is rerun on every toggle. This also
    ''' refreshes GLB_iRequiredBMPMemory for a later USB export.
    ''' </summary>
    Private Sub CheckBox_IncludeBitmaps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_IncludeBitmaps.Click
        ' Recalculate required memory
        Label_RequiredMemory.Text = Language.T(2307, "Size:") & "   " & CalculateRequiredMemory()
    End Sub

    ''' <summary>
    ''' Builds a U12 archive. ExportToPath first fills TOPO.DAT and TOPO.BMP under the temp path,
    ''' and then both folders are written into one file. When boolCreateU12 is True, sFile is a
    ''' folder and a new timestamp name is generated inside it. Otherwise sFile is the archive path
    ''' itself. Returns the archive path, or an empty string when the folder is missing or the user
    ''' declines to overwrite.
    ''' </summary>
    Private Function ExportToU12(ByVal sFile As String, _
                                 ByVal boolCreateU12 As Boolean, _
                                 Optional ByVal boolArnoNym As Boolean = False, _
                                 Optional ByVal boolYearDoubleDigits As Boolean = False) As String
        Dim sProgramPath As String, sExportFile As String
        Dim boolExportError As Boolean
        Dim fiFile As FileInfo,
            dir As DirectoryInfo

        ' Staging always happens in the shared temp path, which NoWin_ExportExamsToU12 also clears
        ' and fills. The two must not run at the same time.
        sProgramPath = PatientDataManagement.sTempPath
        sExportFile = ""
        boolExportError = False
        ' Check for existing target path
        If Directory.Exists(Path.GetDirectoryName(sFile)) = False Then
            ' For a folder argument that ends in a backslash, GetDirectoryName returns that folder
            ' itself, so this check covers both modes.
            Return ""
        End If

        ' Check for existing archive file
        If boolCreateU12 = False Then
            ' Only a user-chosen file name is confirmed here. Generated names are already made
            ' unique by GetNewU12FileName.
            If File.Exists(sFile) Then
                If MessageBox.Show(Language.T(1771, "File:") & " """ & Path.GetFileName(sFile) & """ " & _
                                   Language.T(1772, "already exist, overwrite?"), Language.T(1773, "overwrite?"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, _
                                   MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Return ""
                End If
            End If
        End If

        ' Create new u12 filename
        sExportFile = sFile

        ' Delete old files
        If Directory.Exists(sProgramPath & "\TOPO.DAT") Then
            ' Leftovers from an earlier export are removed first, because every file in these
            ' folders ends up in the archive. Attributes are reset to Normal because File.Delete
            ' refuses read-only files.
            dir = New DirectoryInfo(sProgramPath & "\TOPO.DAT")
            For Each ufile As FileInfo In dir.GetFiles
                File.SetAttributes(sProgramPath & "\TOPO.DAT\" & ufile.Name, FileAttributes.Normal)
                File.Delete(sProgramPath & "\TOPO.DAT\" & ufile.Name)
            Next
        Else
            ' Creating the folder here ensures the DirectoryInfo listings below always find it.
            Directory.CreateDirectory(sProgramPath & "\TOPO.DAT")
        End If


        If Directory.Exists(sProgramPath & "\TOPO.BMP") Then
            dir = New DirectoryInfo(sProgramPath & "\TOPO.BMP")
            For Each ufile As FileInfo In dir.GetFiles
                File.SetAttributes(sProgramPath & "\TOPO.BMP\" & ufile.Name, FileAttributes.Normal)
                File.Delete(sProgramPath & "\TOPO.BMP\" & ufile.Name)
            Next
        Else
            Directory.CreateDirectory(sProgramPath & "\TOPO.BMP")
        End If

        ' First export all to a local temp folder, not dependent on environment variable TEMP
        ExportToPath(sProgramPath, Language.T(3963, "Creating temporary files"), boolArnoNym)

        Me.ToolStripStatusLabel_Export.Text = Language.T(3961, "Generating U12-file")

        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If boolCreateU12 Then
            If Strings.Right(sFile, 1) <> "\" Then
                sFile = sFile & "\"
            End If
            ' The name is generated only after the temp export, so its timestamp reflects when
            ' packing starts. The year has four digits unless boolYearDoubleDigits is True,
            ' whereas the dialog's own suggestions use two.
            sExportFile = GetNewU12FileName(sFile, boolYearDoubleDigits)
        End If

        Dim iAnzahlDateien As Integer = 0

        ' The file count becomes the first header line. The header and the binary part both list
        ' TOPO.DAT before TOPO.BMP in the same enumeration order, so each listed length matches
        ' the bytes that follow it.
        dir = New DirectoryInfo(sProgramPath & "\TOPO.DAT")
        For Each fiFile In dir.GetFiles
            iAnzahlDateien += 1
        Next
        dir = New DirectoryInfo(sProgramPath & "\TOPO.BMP")
        For Each fiFile In dir.GetFiles
            iAnzahlDateien += 1
        Next
        ' Progress here counts files, one step per file copied into the archive.
        ToolStripProgressBar_Export.Maximum = iAnzahlDateien
        ToolStripProgressBar_Export.Value = 0

        ' Write list of files into U12 header
        Dim subStrm As New FileStream(sExportFile, FileMode.Create, FileAccess.Write)
        ' FileMode.Create truncates any existing archive, which is why the overwrite prompt comes
        ' first. StreamWriter writes UTF-8 without a byte-order mark; the header's lines end in CR LF
        ' on every system, as the reader (Import.DecompressU12) counts them.
        Dim writer As New StreamWriter(subStrm) With {.NewLine = vbCrLf}
        ' Example: for one patient file of 100 bytes and one bitmap of 50 bytes, the text lines
        ' are '2', 'TOPO.DAT\<name>', '100', 'TOPO.BMP\<name>', '50', an empty line, 'Following
        ' data is binary:' and one more empty line. Then 150 raw bytes follow.
        writer.Write(Format(iAnzahlDateien, ""))
        writer.WriteLine()

        dir = New DirectoryInfo(sProgramPath & "\TOPO.DAT")
        For Each fiFile In dir.GetFiles
            writer.Write("TOPO.DAT\" & fiFile.Name)
            writer.WriteLine()
            writer.Write(fiFile.Length)
            writer.WriteLine()
        Next

        dir = New DirectoryInfo(sProgramPath & "\TOPO.BMP")
        For Each fiFile In dir.GetFiles
            writer.Write("TOPO.BMP\" & fiFile.Name)
            writer.WriteLine()
            writer.Write(fiFile.Length)
            writer.WriteLine()
        Next
        writer.WriteLine()
        writer.Write("Following data is binary:")
        writer.WriteLine()
        writer.WriteLine()
        ' The text writer is closed before the file is reopened in append mode. This flushes its
        ' buffered header, so the header lands ahead of the binary data.
        writer.Close()
        subStrm.Close()

        ' Binary dump of files
        subStrm = New FileStream(sExportFile, FileMode.Append, FileAccess.Write)
        Dim binwriter As New BinaryWriter(subStrm)

        dir = New DirectoryInfo(sProgramPath & "\TOPO.DAT")

        Dim fsSource As FileStream
        Dim brSource As BinaryReader
        Dim bytebuffer() As Byte
        Dim iSizeLeft As Integer, iCurSize As Integer

        For Each fiFile In dir.GetFiles

            fsSource = New FileStream(sProgramPath & "\TOPO.DAT\" & fiFile.Name, _
                                      FileMode.Open, FileAccess.Read)
            brSource = New BinaryReader(fsSource)
            ' Patient files are read whole into memory, while bitmaps below are copied in
            ' 2048-byte chunks.
            bytebuffer = brSource.ReadBytes(fsSource.Length)
            Try
                binwriter.Write(bytebuffer)
            Catch ex As Exception
                ' A write failure is reported once. The loop then stops, and the bitmap loop is
                ' skipped entirely.
                PatientDataManagement.ExceptionMessage(ex, "ExportToU12: " & sExportFile & ". Write Error", True)
                boolExportError = True
            End Try
            brSource.Close()
            fsSource.Close()
            ToolStripProgressBar_Export.Value += 1
            ToolStripStatusLabel_ExportCount.Text = Str(ToolStripProgressBar_Export.Value) & "/" & Str(iAnzahlDateien)

            ' An dieser Stelle abbrechen ?
            If boolExportError Then
                Exit For
            End If

        Next

        If boolExportError = False Then
            dir = New DirectoryInfo(sProgramPath & "\TOPO.BMP")
            For Each fiFile In dir.GetFiles

                fsSource = New FileStream(sProgramPath & "\TOPO.BMP\" & fiFile.Name, _
                                          FileMode.Open, FileAccess.Read)
                brSource = New BinaryReader(fsSource)

                ' New version to prevent OutOfMemory-Error
                iCurSize = 2048
                ' Example: a 5000-byte bitmap is copied as 2048, 2048 and 904 bytes, because the
                ' chunk shrinks only for the last piece.
                iSizeLeft = fsSource.Length
                Try

                    Do While iSizeLeft > 0
                        If iSizeLeft < iCurSize Then iCurSize = iSizeLeft
                        bytebuffer = brSource.ReadBytes(iCurSize)
                        binwriter.Write(bytebuffer)
                        iSizeLeft = iSizeLeft - iCurSize
                        ' DoEvents between chunks keeps the dialog repainting during long bitmap
                        ' copies.
                        Application.DoEvents()
                    Loop

                Catch ex As Exception
                    PatientDataManagement.ExceptionMessage(ex, "ExportToU12: " & sExportFile & ". Write BMP Error", True)
                    boolExportError = True
                End Try
                brSource.Close()
                fsSource.Close()
                ToolStripProgressBar_Export.Value += 1
                ToolStripStatusLabel_ExportCount.Text = Str(ToolStripProgressBar_Export.Value) & "/" & Str(iAnzahlDateien)

            Next
        End If


        binwriter.Close()
        subStrm.Close()

        ToolStripStatusLabel_Export.Text = ""
        ToolStripStatusLabel_ExportCount.Text = ""
        ToolStripProgressBar_Export.Value = 0
        Me.Cursor = Cursors.Arrow

        ' Any write failure is shown as the out-of-memory message and the partial archive is
        ' deleted. The path is returned either way, so callers cannot tell the cases apart by the
        ' result alone.
        If boolExportError Then
            MessageBox.Show(Language.T(3933, "Out of memory"), Language.T(3421, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            If File.Exists(sExportFile) Then
                File.Delete(sExportFile)
            End If
        End If

        Return sExportFile

    End Function

    ''' <summary>
    ''' Builds a name of the form 'yyMMdd_HHmmss.U12', or 'yyyyMMdd_HHmmss.U12' when yearDoubleDigit
    ''' is False, inside sFolder. sFolder must already end with a backslash. If that file exists,
    ''' '_1', '_2' and so on are appended until a free name is found.
    ''' </summary>
    Private Function GetNewU12FileName(ByVal sFolder As String,
                                       Optional ByVal yearDoubleDigit As Boolean = True) As String
        Dim sCurrentFileName As String
        Dim iIndex As Integer = 0
        ' The right-hand two characters of the four-digit year are its last two digits.
        Dim byCnt As Integer = 4
        If yearDoubleDigit Then
            byCnt = 2
        End If

        sCurrentFileName = sFolder & Strings.Right(Format(Date.Now.Year, "0000"), byCnt) &
                           Format(Date.Now.Month, "00") &
                           Format(Date.Now.Day, "00") & "_" &
                           Format(Date.Now.Hour, "00") &
                           Format(Date.Now.Minute, "00") &
                           Format(Date.Now.Second, "00") & ".U12"

        ' Each retry reads the clock again. If the second changes between tries, the base part of
        ' the name changes too.
        While File.Exists(sCurrentFileName) And sCurrentFileName <> ""
            iIndex = iIndex + 1

            sCurrentFileName = sFolder & Strings.Right(Format(Date.Now.Year, "0000"), byCnt) &
                               Format(Date.Now.Month, "00") &
                               Format(Date.Now.Day, "00") & "_" &
                               Format(Date.Now.Hour, "00") &
                               Format(Date.Now.Minute, "00") &
                               Format(Date.Now.Second, "00") & "_" &
                               Format(iIndex, "") & ".U12"

        End While

        Return sCurrentFileName
    End Function

    ''' <summary>
    ''' Exports selected exams of one patient file to a U12 archive without touching the dialog's
    ''' controls. It clears the shared temp folders, copies the matching exams there and packs them.
    ''' Returns True only when at least one exam matched and the archive was written.
    ''' sExportedExamList then lists the exported exam times separated by spaces.
    ''' </summary>
    Public Function NoWin_ExportExamsToU12(sSourceFile As String, sTargetFile As String, aExamList() As TempPat.ExamInfo, ByRef sExportedExamList As String) As Boolean
        Dim bOK As Boolean = True

        Dim sProgramPath As String

        sProgramPath = PatientDataManagement.sTempPath

        ' First empty temp path
        If Directory.Exists(sProgramPath & "\TOPO.DAT") Then
            Dim dir As New DirectoryInfo(sProgramPath & "\TOPO.DAT")
            For Each ufile As FileInfo In dir.GetFiles
                File.SetAttributes(sProgramPath & "\TOPO.DAT\" & ufile.Name, FileAttributes.Normal)
                File.Delete(sProgramPath & "\TOPO.DAT\" & ufile.Name)
            Next
        Else
            Directory.CreateDirectory(sProgramPath & "\TOPO.DAT")
        End If

        If Directory.Exists(sProgramPath & "\TOPO.BMP") Then
            Dim dir As New DirectoryInfo(sProgramPath & "\TOPO.BMP")
            For Each ufile As FileInfo In dir.GetFiles
                File.SetAttributes(sProgramPath & "\TOPO.BMP\" & ufile.Name, FileAttributes.Normal)
                File.Delete(sProgramPath & "\TOPO.BMP\" & ufile.Name)
            Next
        Else
            Directory.CreateDirectory(sProgramPath & "\TOPO.BMP")
        End If

        ' Then generate export file
        sExportedExamList = ""
        ' The list is cleared first because NoWin_ExportExamsToPath only appends to it.
        bOK = NoWin_ExportExamsToPath(sSourceFile, sProgramPath, aExamList, sExportedExamList)

        ' Finally convert to U12 file
        If bOK Then
            ' NoWin_Path2U12 returns True on error, which is why its result is negated here.
            bOK = Not NoWin_Path2U12(sProgramPath, sTargetFile)
        End If

        Return bOK
    End Function

    ''' <summary>
    ''' Uses the same archive layout as ExportToU12, but without progress display and with bitmaps
    ''' read whole. Errors go to ExceptionMessage. Returns True when writing failed, after the
    ''' partial archive has been deleted.
    ''' </summary>
    Private Function NoWin_Path2U12(sSourcePath As String, sU12file As String) As Boolean

        Dim boolExportError As Boolean = False,
        subStrm As FileStream

        Dim writer As StreamWriter,
        binwriter As BinaryWriter

        Dim fiFile As FileInfo,
        dir As DirectoryInfo

        Dim fsSource As FileStream
        Dim brSource As BinaryReader
        Dim bytebuffer As Byte()


        Dim iAnzahlDateien As Integer = 0
        ' The header starts with the total number of files from both folders.
        dir = New DirectoryInfo(sSourcePath & "\TOPO.DAT")
        For Each fiFile In dir.GetFiles
            iAnzahlDateien = iAnzahlDateien + 1

        Next
        dir = New DirectoryInfo(sSourcePath & "\TOPO.BMP")
        For Each fiFile In dir.GetFiles
            iAnzahlDateien = iAnzahlDateien + 1
        Next

        ' Write list of files into U12 header
        subStrm = New FileStream(sU12file, FileMode.Create, FileAccess.Write)
        ' CR LF line ends are set explicitly so the header bytes are the same as those written by
        ' ExportToU12.
        writer = New StreamWriter(subStrm) With {.NewLine = vbCrLf}
        writer.Write(Format(iAnzahlDateien, ""))
        writer.WriteLine()

        dir = New DirectoryInfo(sSourcePath & "\TOPO.DAT")
        For Each fiFile In dir.GetFiles
            writer.Write("TOPO.DAT\" & fiFile.Name)
            writer.WriteLine()
            writer.Write(fiFile.Length)
            writer.WriteLine()

        Next

        dir = New DirectoryInfo(sSourcePath & "\TOPO.BMP")
        For Each fiFile In dir.GetFiles
            writer.Write("TOPO.BMP\" & fiFile.Name)
            writer.WriteLine()
            writer.Write(fiFile.Length)
            writer.WriteLine()

        Next

        writer.WriteLine()
        writer.Write("Following data is binary:")
        writer.WriteLine()
        writer.WriteLine()
        ' Both the writer and the stream are closed so the buffered header is on disk before the
        ' append below.
        writer.Close()
        subStrm.Close()


        ' Binary dump of files
        subStrm = New FileStream(sU12file, FileMode.Append, FileAccess.Write)
        binwriter = New BinaryWriter(subStrm)

        dir = New DirectoryInfo(sSourcePath & "\TOPO.DAT")
        For Each fiFile In dir.GetFiles

            fsSource = New FileStream(sSourcePath & "\TOPO.DAT\" & fiFile.Name, _
                                      FileMode.Open, FileAccess.Read)
            brSource = New BinaryReader(fsSource)
            ' Each file is loaded fully before it is written to the archive.
            bytebuffer = brSource.ReadBytes(fsSource.Length)
            Try
                binwriter.Write(bytebuffer)
            Catch ex As Exception
                PatientDataManagement.ExceptionMessage(ex, "NoWin ExportToU12: " & sU12file & ". Write Error", False)
                boolExportError = True
            End Try

            brSource.Close()
            fsSource.Close()
            ' An dieser Stelle abbrechen ?
            If boolExportError Then
                ' The first failed write ends the loop, and the bitmap loop below is then skipped.
                Exit For
            End If

        Next

        If boolExportError = False Then
            dir = New DirectoryInfo(sSourcePath & "\TOPO.BMP")
            For Each fiFile In dir.GetFiles

                fsSource = New FileStream(sSourcePath & "\TOPO.BMP\" & fiFile.Name, _
                                          FileMode.Open, FileAccess.Read)
                brSource = New BinaryReader(fsSource)
                bytebuffer = brSource.ReadBytes(fsSource.Length)
                Try
                    binwriter.Write(bytebuffer)
                Catch ex As Exception
                    PatientDataManagement.ExceptionMessage(ex, "NoWin ExportToU12: " & sU12file & ". Write BMP Error", False)
                    boolExportError = True
                End Try

                brSource.Close()
                fsSource.Close()

            Next
        End If


        binwriter.Close()
        subStrm.Close()

        ' A failed archive is removed so that no incomplete file is left at the target.
        If boolExportError Then
            ' Delete archive file in error case
            If File.Exists(sU12file) Then
                File.Delete(sU12file)
            End If
        End If

        Return boolExportError

    End Function

    ''' <summary>
    ''' Compares two times while ignoring their millisecond part. For example, 10:00:00.250 and
    ''' 10:00:00.900 both become 10:00:00.000 and compare equal. Ticks finer than a millisecond are
    ''' not removed and still take part.
    ''' </summary>
    Function CompareDatesEqual(date1 As DateTime, date2 As DateTime) As Boolean
        date1 = date1.AddMilliseconds(-1 * date1.Millisecond)
        date2 = date2.AddMilliseconds(-1 * date2.Millisecond)

        Return date1 = date2
    End Function

    ''' <summary>
    ''' Copies the exams of sSourceFile that match aExamList into TOPO.DAT and TOPO.BMP under
    ''' sTargetPath. The target patient file is named by TempPat.GetHashFileName from the patient's
    ''' identity. Matching compares device and exam time to the second. Returns True only when at
    ''' least one exam matched, and sExamExported collects the times of those matches.
    ''' </summary>
    Private Function NoWin_ExportExamsToPath(sSourceFile As String, sTargetPath As String, aExamList() As TempPat.ExamInfo, ByRef sExamExported As String) As Boolean
        Dim bOK As Boolean = False

        Dim sTargetFile As String = "",
            sBMPSourcePath As String,
            sBMPTargetPath As String

        Dim bCheckSum As Byte
        Dim sLastName As String,
            sFirstName As String,
            dtDateOfBirth As Date,
            sID As String,
            sComment1 As String,
            sComment2 As String,
            sComment3 As String,
            sComment4 As String,
            sComment5 As String
        Dim iCodePage As Int32,
            iTargetVersion As Integer,
            bLetterStatus As Boolean

        bOK = False

        ' The source is the patient data file in the current database's data folder.
        sBMPSourcePath = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sSourceFile
        If Directory.Exists(sTargetPath) Then
            ' A trailing backslash is ensured so the subfolder names can be appended directly.
            If Strings.Right(sTargetPath, 1) <> "\" Then
                sTargetPath = sTargetPath & "\"
            End If
            If Directory.Exists(sTargetPath & "TOPO.DAT") = False Then
                Directory.CreateDirectory(sTargetPath & "TOPO.DAT")
            End If
            If Directory.Exists(sTargetPath & "TOPO.BMP") = False Then
                Directory.CreateDirectory(sTargetPath & "TOPO.BMP")
            End If
            sBMPTargetPath = sTargetPath & "TOPO.BMP\"
            sTargetPath = sTargetPath & "TOPO.DAT\"

            '------------------------------------
            ' DAT file
            If File.Exists(sBMPSourcePath) Then
                sLastName = ""
                sFirstName = ""
                sID = ""
                sComment1 = ""
                sComment2 = ""
                sComment3 = ""
                sComment4 = ""
                sComment5 = ""
                ' Reads the identity fields that the target file name and the new patient file are
                ' built from.
                TempPat.GetPatientInfoFromFile(sBMPSourcePath, bCheckSum, sLastName, sFirstName, dtDateOfBirth, sID, _
                                        sComment1, sComment2, sComment3, sComment4, sComment5, _
                                        bLetterStatus, iCodePage, iTargetVersion)

                ' GetHashFileName returns only the file name in its first argument, and it is then
                ' joined with the DAT folder path.
                TempPat.GetHashFileName(sTargetFile, sTargetPath, sLastName, sFirstName, dtDateOfBirth, sID)
                sTargetFile = sTargetPath & sTargetFile
                ' An existing target only produces a message box. The merge below still writes
                ' into that file.
                If File.Exists(sTargetFile) Then
                    MessageBox.Show("File already exist:" & sTargetFile)
                Else
                    TempPat.GeneratePatientFile(sTargetFile, bCheckSum, sLastName, sFirstName, sID, _
                                                          sComment1, sComment2, sComment3, sComment4, sComment5, _
                                                          dtDateOfBirth, iCodePage, iTargetVersion)
                End If

                Dim newExamStructure As TempPat.Examination,
                    bBoolResult As Boolean = False
                newExamStructure = TempPat.GetExaminationInfo(sBMPSourcePath, bBoolResult)
                If bBoolResult = True Then
                    Dim iNewExamInfoArrayAnzahl As Integer,
                        iFor1 As Integer
                    Dim iFor2 As Integer,
                    sNewMessDate As String

                    iNewExamInfoArrayAnzahl = 0
                    Dim arIndizesZuExportierendeMessungen() As Integer = Nothing
                    ' aExamList is walked from index 1, so element 0 never takes part. ExamInfo is
                    ' likewise walked from 1 to iExamCount.
                    For iFor1 = 1 To aExamList.Length - 1

                        For iFor2 = 1 To newExamStructure.iExamCount
                            ' A match needs a valid device pairing and the same time to the
                            ' second. Every matching exam in the file is taken, so one list entry
                            ' can add several indices.
                            If (TempPat.DeviceNumberValid(newExamStructure.ExamInfo(iFor2).bDevice, aExamList(iFor1).bDevice, False, True) And CompareDatesEqual(aExamList(iFor1).dExamDate, newExamStructure.ExamInfo(iFor2).dExamDate)) Then
                                ' Hinzufügen des Messungsindexes in die ArrayListe
                                ReDim Preserve arIndizesZuExportierendeMessungen(iNewExamInfoArrayAnzahl)
                                arIndizesZuExportierendeMessungen(iNewExamInfoArrayAnzahl) = newExamStructure.ExamInfo(iFor2).iIndex
                                iNewExamInfoArrayAnzahl = iNewExamInfoArrayAnzahl + 1

                                ' Erzeuge die Liste der exportierten Messungen für die Nachricht
                                sNewMessDate = Format(aExamList(iFor1).dExamDate.Day, "00") & "."
                                sNewMessDate = sNewMessDate & Format(aExamList(iFor1).dExamDate.Month, "00") & "."
                                sNewMessDate = sNewMessDate & Format(aExamList(iFor1).dExamDate.Year, "0000") & "_"
                                sNewMessDate = sNewMessDate & Format(aExamList(iFor1).dExamDate.Hour, "00") & ":"
                                sNewMessDate = sNewMessDate & Format(aExamList(iFor1).dExamDate.Minute, "00") & ":"
                                sNewMessDate = sNewMessDate & Format(aExamList(iFor1).dExamDate.Second, "00")

                                ' Entries look like 'dd.MM.yyyy_HH:mm:ss' and are joined with
                                ' single spaces.
                                If sExamExported = "" Then
                                    sExamExported = sNewMessDate
                                Else
                                    sExamExported = sExamExported & " " & sNewMessDate
                                End If

                            End If
                        Next

                    Next

                    ' Without any match nothing is merged and False is returned, although the
                    ' target patient file may already have been created above.
                    If iNewExamInfoArrayAnzahl > 0 Then
                        ' Hier werden dann die ausgewählten Messungen nach Target kopiert
                        bOK = True
                        ' Bitmaps are always included here and no audit entry is written. The
                        ' dialog exports instead follow the checkbox and log in export mode.
                        TempPat.MergePatFile(sBMPSourcePath, sTargetFile, Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, sBMPTargetPath, arIndizesZuExportierendeMessungen, True, False, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)

                    End If
                End If

            End If
        End If
        Return bOK
    End Function


    ''' <summary>
    ''' Writes the selected patients into sPath\TOPO.DAT and their bitmaps into sPath\TOPO.BMP. It
    ''' works in one of three modes: per-patient index lists, one patient with iExaminationIndex, or
    ''' a batch of whole files. For each patient it reads the identity, optionally replaces the
    ''' name, creates or reuses the target file and lets TempPat.MergePatFile copy the exams. It
    ''' also records 'Last, First' in sPatientInfo for the email text.
    ''' </summary>
    Private Sub ExportToPath(ByVal sPath As String, ByVal sInfoText As String, Optional ByVal boolArnoNym As Boolean = False)

        Dim boolExportError As Boolean, boolHashResult As Boolean
        Dim sBMPSourceFilePath As String, sBMPTargetPath As String, sTargetFile As String

        Dim bCheckSum As Byte
        Dim sLastName As String,
            sFirstName As String,
            dtDateOfBirth As Date,
            sID As String,
            sComment1 As String,
            sComment2 As String,
            sComment3 As String,
            sComment4 As String,
            sComment5 As String
        Dim iCodePage As Int32,
            iTargetVersion As Integer,
            bLetterStatus As Boolean

        Dim iNewExamInfoArrayAnzahl As Integer                    ' hier wird die Anzahl der exportierbaren Messungen des Patientenvordrucks gespeichert
        Dim iFor1 As Integer, iFor2 As Integer, iFor3 As Integer   ' Laufvariable für die For Schleifen anlegen

        ' Val accepts any text, so an empty or non-numeric start field gives 0.
        Dim iPorgressAnonymStart As Integer = CInt(Val(TextBox_AnonymStart.Text))
        ' True when the setting equals 1. The value is passed unchanged to every merge call below.
        Dim boolKeepExistingFileVersion As Boolean = Main.GLB_Settings.bExportWithValidAttachmentOnly = 1

        boolExportError = False
        bCheckSum = 0
        sLastName = ""
        sFirstName = ""
        sID = ""
        sComment1 = ""
        sComment2 = ""
        sComment3 = ""
        sComment4 = ""
        sComment5 = ""

        ' These fixed words form the replacement names in anonymous export.
        Const sStrPatient As String = "Patient"
        Const sStrAnonymous As String = "Anonymous"

        ToolStripProgressBar_Export.Visible = True

        ' A missing folder skips the whole export without any message.
        If Directory.Exists(sPath) Then

            ToolStripStatusLabel_Export.Text = sInfoText

            Me.Cursor = Cursors.WaitCursor
            Application.DoEvents()

            If Strings.Right(sPath, 1) <> "\" Then
                sPath = sPath & "\"
            End If
            If Directory.Exists(sPath & "TOPO.DAT") = False Then
                Directory.CreateDirectory(sPath & "TOPO.DAT")
            End If
            If Directory.Exists(sPath & "TOPO.BMP") = False Then
                Directory.CreateDirectory(sPath & "TOPO.BMP")
            End If
            sBMPTargetPath = sPath & "TOPO.BMP\"
            sPath = sPath & "TOPO.DAT\"

            Dim iExportCount As Integer = sPatientfiles.Length
            ' ReDim with upper bound iExportCount gives one slot more than there are patients, and
            ' the extra last slot stays empty. Preserve keeps entries from an earlier run in the
            ' same form.
            ReDim Preserve sPatientInfo(iExportCount)

            ToolStripProgressBar_Export.Value = 0
            If boolExportExamIndexList Then
                ' In index-list mode the progress bar counts patients.
                For iFor1 = 0 To iExportCount - 1
                    ToolStripProgressBar_Export.Value = iFor1 + 1
                    ToolStripStatusLabel_ExportCount.Text = Str(iFor1 + 1) & "/" & Str(iExportCount)

                    sBMPSourceFilePath = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iFor1)
                    ' Unless the data is anonymized, the target keeps the database file name.
                    sTargetFile = sPath & sPatientfiles(iFor1)

                    If File.Exists(sBMPSourceFilePath) Then

                        TempPat.GetPatientInfoFromFile(sBMPSourceFilePath, bCheckSum, sLastName, sFirstName, dtDateOfBirth, sID, _
                                                       sComment1, sComment2, sComment3, sComment4, sComment5, _
                                                       bLetterStatus, iCodePage, iTargetVersion)

                        ' create arnonym file copy
                        If boolArnoNym Then
                            Dim iTmp As Integer
                            ' Anonymous names are numbered from the start field plus the patient's
                            ' position. For example, start 5 and the third file (index 2) give
                            ' last name '000007_Patient' and first name 'Anonymous'.
                            iTmp = iFor1 + iPorgressAnonymStart
                            sLastName = iTmp.ToString("D6") & "_" & sStrPatient
                            sFirstName = sStrAnonymous

                            ' The target file name is computed from the replaced names, not from
                            ' the original ones.
                            TempPat.GetHashFileName(sTargetFile, sPath, sLastName, sFirstName, dtDateOfBirth, sID)
                            sTargetFile = sPath & sTargetFile
                        End If

                        If File.Exists(sTargetFile) Then
                            ' aktuelle Vordruckversion auf dem Zielpfad richtig ?
                            If Not TempPat.CheckIdentical(sTargetFile, sLastName, sFirstName, dtDateOfBirth, sID) Then
                                boolHashResult = TempPat.GetHashFileName(sTargetFile, sPath, sLastName, sFirstName, dtDateOfBirth, sID)
                                sTargetFile = sPath & sTargetFile
                            End If
                        Else
                            ' create new destination file
                            TempPat.GeneratePatientFile(sTargetFile, bCheckSum, sLastName, sFirstName, sID, _
                                                  sComment1, sComment2, sComment3, sComment4, sComment5, _
                                                  dtDateOfBirth, iCodePage, iTargetVersion)
                        End If

                        Dim arindexExams() As Integer = Nothing ' Liste aller Untersuchungen (indizes)

                        iNewExamInfoArrayAnzahl = 0

                        ' fill array with indizes to transfer
                        For iFor3 = 0 To arExaminationIndex.GetUpperBound(1) - 1
                            ' A -1 ends the row early. The loop stops one column before the
                            ' array's upper bound.
                            Dim ExamIndex As Integer = arExaminationIndex(iFor1, iFor3)
                            If ExamIndex = -1 Then
                                Exit For
                            Else
                                ReDim Preserve arindexExams(iNewExamInfoArrayAnzahl)
                                arindexExams(iNewExamInfoArrayAnzahl) = ExamIndex
                                iNewExamInfoArrayAnzahl = iNewExamInfoArrayAnzahl + 1
                            End If
                        Next

                        Try
                            ' An exception for one patient is reported and flagged, and the loop
                            ' continues with the next patient. The summary message comes once at
                            ' the end.
                            TempPat.MergePatFile(sBMPSourceFilePath, sTargetFile, GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, sBMPTargetPath, arindexExams, CheckBox_IncludeBitmaps.Checked, False, False, False, "", boolArnoNym, boolKeepExistingFileVersion, TempPat.MergePatAuditLogMode.Export)

                        Catch ex As Exception
                            PatientDataManagement.ExceptionMessage(ex, "MergePatFile failed. Source: >" & sBMPSourceFilePath & ">, Target: >" & sTargetFile & "<. (1)", True)
                            boolExportError = True
                        End Try

                    End If
                    Application.DoEvents()

                Next
                ToolStripStatusLabel_ExportCount.Text = ""

            Else ' all exams of patient

                ' With a single patient, the exam list comes from iExaminationIndex and is copied
                ' into a fresh array for the merge.
                If iExportCount = 1 Then

                    sBMPSourceFilePath = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(0)
                    sTargetFile = sPath & sPatientfiles(0)

                    If File.Exists(sBMPSourceFilePath) Then
                        TempPat.GetPatientInfoFromFile(sBMPSourceFilePath, bCheckSum, sLastName, sFirstName, dtDateOfBirth, sID, _
                                                       sComment1, sComment2, sComment3, sComment4, sComment5, _
                                                       bLetterStatus, iCodePage, iTargetVersion)

                        ' create arnonym file copy
                        If boolArnoNym Then
                            ' A single export uses the start number itself, so start 5 gives
                            ' '000005_Patient'.
                            sLastName = iPorgressAnonymStart.ToString("D6") & "_" & sStrPatient
                            sFirstName = sStrAnonymous

                            TempPat.GetHashFileName(sTargetFile, sPath, sLastName, sFirstName, dtDateOfBirth, sID)
                            sTargetFile = sPath & sTargetFile
                        End If

                        ' save patient info for other functions
                        sPatientInfo(0) = sLastName & ", " & sFirstName

                        If File.Exists(sTargetFile) Then
                            ' aktuelle Vordruckversion auf dem Zielpfad richtig ?
                            If Not TempPat.CheckIdentical(sTargetFile, sLastName, sFirstName, dtDateOfBirth, sID) Then
                                boolHashResult = TempPat.GetHashFileName(sTargetFile, sPath, sLastName, sFirstName, dtDateOfBirth, sID)
                                sTargetFile = sPath & sTargetFile
                            End If
                        Else
                            ' create new destination file
                            TempPat.GeneratePatientFile(sTargetFile, bCheckSum, sLastName, sFirstName, sID, _
                                                  sComment1, sComment2, sComment3, sComment4, sComment5, _
                                                  dtDateOfBirth, iCodePage, iTargetVersion)
                        End If

                        ' The progress maximum switches to the number of selected exams for this
                        ' patient.
                        ToolStripProgressBar_Export.Maximum = iExaminationIndex.Length
                        iExportCount = 0
                        Dim arindexExams() As Integer = Nothing ' Liste aller Untersuchungen (indizes)

                        For iFor2 = 1 To iExaminationIndex.Length
                            Dim ExamIndex As Integer = iExaminationIndex(iFor2 - 1)
                            ReDim Preserve arindexExams(iNewExamInfoArrayAnzahl)
                            arindexExams(iNewExamInfoArrayAnzahl) = ExamIndex
                            iNewExamInfoArrayAnzahl = iNewExamInfoArrayAnzahl + 1
                        Next

                        Try
                            TempPat.MergePatFile(sBMPSourceFilePath, sTargetFile, GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, sBMPTargetPath, arindexExams, CheckBox_IncludeBitmaps.Checked, False, False, False, "", boolArnoNym, boolKeepExistingFileVersion, TempPat.MergePatAuditLogMode.Export)

                        Catch ex As Exception
                            PatientDataManagement.ExceptionMessage(ex, "MergePatFile failed. Source: >" & sBMPSourceFilePath & ">, Target: >" & sTargetFile & "<. (2)", True)
                            boolExportError = True
                        End Try

                    End If

                Else
                    ' Batch-Export
                    ToolStripProgressBar_Export.Maximum = iExportCount
                    ' Batch mode passes no index list to MergePatFile, which is the batch case of
                    ' this 'all exams' branch. Progress counts files.
                    For iFor1 = 0 To iExportCount - 1
                        sBMPSourceFilePath = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iFor1)
                        sTargetFile = sPath & sPatientfiles(iFor1)

                        If File.Exists(sBMPSourceFilePath) Then

                            TempPat.GetPatientInfoFromFile(sBMPSourceFilePath, bCheckSum, sLastName, sFirstName, dtDateOfBirth, sID, _
                                                           sComment1, sComment2, sComment3, sComment4, sComment5, _
                                                           bLetterStatus, iCodePage, iTargetVersion)

                            ' create arnonym file copy
                            If boolArnoNym Then
                                Dim iTmp As Integer
                                iTmp = iFor1 + iPorgressAnonymStart
                                sLastName = iTmp.ToString("D6") & "_" & sStrPatient
                                sFirstName = sStrAnonymous

                                TempPat.GetHashFileName(sTargetFile, sPath, sLastName, sFirstName, dtDateOfBirth, sID)
                                sTargetFile = sPath & sTargetFile
                            End If

                            ' save patient info for other functions
                            sPatientInfo(iFor1) = sLastName & ", " & sFirstName

                            If File.Exists(sTargetFile) Then
                                ' aktuelle Vordruckversion auf dem Zielpfad richtig ?
                                If Not TempPat.CheckIdentical(sTargetFile, sLastName, sFirstName, dtDateOfBirth, sID) Then
                                    boolHashResult = TempPat.GetHashFileName(sTargetFile, sPath, sLastName, sFirstName, dtDateOfBirth, sID)
                                    sTargetFile = sPath & sTargetFile
                                End If
                            Else
                                ' create new destination file
                                TempPat.GeneratePatientFile(sTargetFile, bCheckSum, sLastName, sFirstName, sID, _
                                                      sComment1, sComment2, sComment3, sComment4, sComment5, _
                                                      dtDateOfBirth, iCodePage, iTargetVersion)

                            End If
                            Try
                                TempPat.MergePatFile(sBMPSourceFilePath, sTargetFile, GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, sBMPTargetPath, Nothing, CheckBox_IncludeBitmaps.Checked, False, False, False, "", boolArnoNym, boolKeepExistingFileVersion, TempPat.MergePatAuditLogMode.Export)

                            Catch ex As Exception
                                PatientDataManagement.ExceptionMessage(ex, "MergePatFile failed. Source: >" & sBMPSourceFilePath & ">, Target: >" & sTargetFile & "<. (3)", True)
                                boolExportError = True
                            End Try

                        End If

                        ToolStripStatusLabel_ExportCount.Text = Str(iFor1 + 1) & "/" & Str(iExportCount)
                        ToolStripProgressBar_Export.Value = iFor1 + 1
                        Application.DoEvents()
                    Next
                    ToolStripStatusLabel_ExportCount.Text = ""


                End If
            End If

            ToolStripProgressBar_Export.Value = 0
            ToolStripStatusLabel_Export.Text = ""
            Me.Cursor = Cursors.Arrow
            Application.DoEvents()

            ' There is one message for any number of failed merges, and it uses the generic
            ' out-of-memory text whatever the exception was.
            If boolExportError Then
                MessageBox.Show(Language.T(3933, "Out of memory"), Language.T(3421, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

    End Sub

    ''' <summary>
    ''' For each patient file, copies the file into the first enabled device's data folder as
    ''' temp_pat.dat, runs that device's program with GDT arguments, waits for it to exit and
    ''' deletes the copy. If no listed device is enabled, the progress bar still runs but nothing is
    ''' exported.
    ''' </summary>
    Public Sub ExportGDT()
        Dim oHBM10 As Process
        ' Export patient data to the GDT system using the device program
        Dim iProgress As Integer
        Dim iDevice As Integer = 0
        Dim sGDTParam As String, strProgramFile As String, sGDTStorePath As String
        Dim iRet As Integer
        Dim strPath As String, strExePath As String

        oHBM10 = New Process()
        iProgress = sPatientfiles.Length ' Anzahl zu exportierender Patienten
        If iProgress > 0 Then
            ToolStripProgressBar_Export.Value = 0
            ToolStripProgressBar_Export.Maximum = iProgress

            For iProgress = 1 To sPatientfiles.Length
                ToolStripProgressBar_Export.Value = iProgress

                ' The first enabled device in the order 2, 3, 15, 7, 8, 20, 21, 24 is chosen. The
                ' settings do not change inside the loop, so every patient goes to the same
                ' device.
                If GLB_Settings.Devices.aDevices(2).bEnabled Then
                    iDevice = 2
                ElseIf GLB_Settings.Devices.aDevices(3).bEnabled Then
                    iDevice = 3
                ElseIf GLB_Settings.Devices.aDevices(15).bEnabled Then
                    iDevice = 15
                ElseIf GLB_Settings.Devices.aDevices(7).bEnabled Then
                    iDevice = 7
                ElseIf GLB_Settings.Devices.aDevices(8).bEnabled Then
                    iDevice = 8
                ElseIf GLB_Settings.Devices.aDevices(20).bEnabled Then
                    iDevice = 20
                ElseIf GLB_Settings.Devices.aDevices(21).bEnabled Then
                    iDevice = 21
                ElseIf GLB_Settings.Devices.aDevices(24).bEnabled Then
                    iDevice = 24
                End If

                If iDevice <> 0 Then
                    strPath = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iProgress - 1)
                    sGDTStorePath = GLB_Settings.Devices.aDevices(iDevice).sDataPath & "\temp_pat.dat"
                    ' Patientendaten kopieren
                    iRet = TempPat.CopyPatFile2TempPat(GLB_Settings.Devices.aDevices(iDevice).iNumber, strPath, sGDTStorePath, 0, True, True)

                    strProgramFile = GLB_Settings.Devices.aDevices(iDevice).sProgramFileShort
                    ' The program directory is the short program path up to its last backslash,
                    ' without the backslash, so 'X:\P\prog.exe' gives 'X:\P'.
                    strExePath = Strings.Left(strProgramFile, InStrRev(strProgramFile, "\") - 1)

                    ' The argument string is ': <dir> <data dir> <bitmap dir> <dir> <write flag> 0
                    ' 0 0 3'. The final number is the only difference from ExportPDIF, which ends
                    ' in 1.
                    sGDTParam = ": " & strExePath & " " & GLB_Settings.Devices.aDevices(iDevice).sDataPathShort & " " _
                                & GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPathShort & " " _
                                & strExePath & " "

                    If GLB_Settings.Devices.aDevices(iDevice).bWritePermission Then
                        sGDTParam = sGDTParam & "1"
                    Else
                        sGDTParam = sGDTParam & "0"
                    End If

                    sGDTParam = sGDTParam & " 0"
                    sGDTParam = sGDTParam & " 0"
                    sGDTParam = sGDTParam & " 0"
                    sGDTParam = sGDTParam & " 3"
                    oHBM10.StartInfo.FileName = GLB_Settings.Devices.aDevices(iDevice).sProgramFile
                    oHBM10.StartInfo.WorkingDirectory = GLB_Settings.Devices.aDevices(iDevice).sProgramPath
                    oHBM10.StartInfo.Arguments = sGDTParam
                    oHBM10.StartInfo.UseShellExecute = False
                    oHBM10.Start()

                    ' WaitForExit blocks the UI thread until the program closes, so the copy is
                    ' deleted only after it has exited.
                    oHBM10.WaitForExit()
                    PatientDataManagement.LogInfoMessage("ExportGDT Delete : >" & sGDTStorePath & "<")
                    If File.Exists(sGDTStorePath) Then
                        File.Delete(sGDTStorePath)
                    End If

                End If
            Next
            ToolStripProgressBar_Export.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as ExportGDT, but only when exactly one patient file is selected; any
    ''' other count does nothing. Device priority is 2, 3, 15, 21, 26, and the argument string ends
    ''' in 1 instead of 3.
    ''' </summary>
    Public Sub ExportPDIF()
        Dim oHBM10 As Process
        ' Export patient data to PeriData using the device program
        Dim iProgress As Integer
        Dim iDevice As Integer = 0
        Dim sPDIFParam As String, strProgramFile As String, sPDIFStorePath As String
        Dim strPath As String, strExePath As String

        oHBM10 = New Process()
        ' only supported for single export
        iProgress = sPatientfiles.Length     ' Anzahl zu exportierender Patienten
        If iProgress = 1 Then
            If GLB_Settings.Devices.aDevices(2).bEnabled Then
                iDevice = 2
            ElseIf GLB_Settings.Devices.aDevices(3).bEnabled Then
                iDevice = 3
            ElseIf GLB_Settings.Devices.aDevices(15).bEnabled Then
                iDevice = 15
            ElseIf GLB_Settings.Devices.aDevices(21).bEnabled Then
                iDevice = 21
            ElseIf GLB_Settings.Devices.aDevices(26).bEnabled Then
                iDevice = 26
            End If


            If iDevice <> 0 Then
                strPath = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(0)
                sPDIFStorePath = GLB_Settings.Devices.aDevices(iDevice).sDataPath & "\temp_pat.dat"
                ' Patientendaten kopieren
                TempPat.CopyPatFile2TempPat(GLB_Settings.Devices.aDevices(iDevice).iNumber, strPath, sPDIFStorePath, 0, True, True)

                strProgramFile = GLB_Settings.Devices.aDevices(iDevice).sProgramFileShort
                strExePath = Strings.Left(strProgramFile, InStrRev(strProgramFile, "\") - 1)

                sPDIFParam = ": " & strExePath & " " & GLB_Settings.Devices.aDevices(iDevice).sDataPathShort & " " _
                             & GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPathShort & " " _
                             & strExePath & " "

                If GLB_Settings.Devices.aDevices(iDevice).bWritePermission Then
                    sPDIFParam = sPDIFParam & "1"
                Else
                    sPDIFParam = sPDIFParam & "0"
                End If

                sPDIFParam = sPDIFParam & " 0"
                sPDIFParam = sPDIFParam & " 0"
                sPDIFParam = sPDIFParam & " 0"
                sPDIFParam = sPDIFParam & " 1" ' for PeriData
                oHBM10.StartInfo.FileName = GLB_Settings.Devices.aDevices(iDevice).sProgramFile
                oHBM10.StartInfo.WorkingDirectory = GLB_Settings.Devices.aDevices(iDevice).sProgramPath
                oHBM10.StartInfo.Arguments = sPDIFParam
                oHBM10.StartInfo.UseShellExecute = False
                oHBM10.Start()

                oHBM10.WaitForExit()
                PatientDataManagement.LogInfoMessage("ExportPDIF Delete : >" & sPDIFStorePath & "<")
                If File.Exists(sPDIFStorePath) Then
                    File.Delete(sPDIFStorePath)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends one plain-text mail with one attachment over SMTP on port 587 with SSL, using the
    ''' configured sender, server and optional credentials. Returns True when anything failed and
    ''' False on success, so callers negate the result.
    ''' </summary>
    Private Function SMTPSendEmail(sEmailRecipient As String,
                                   sEmailSubject As String,
                                   sEmailBody As String,
                                   sAttchment As String) As Boolean
        Dim bReturnTrue As Boolean = False

        Try
            Dim send_mail As New MailMessage()
            Dim SmtpServer As New SmtpClient

            ' This sets TLS 1.2 for the whole process, not only for this client.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

            Dim msgAttach As Net.Mail.Attachment
            msgAttach = New Net.Mail.Attachment(sAttchment)

            send_mail.From = New MailAddress(GLB_Settings.sEmailSMTPFrom)
            send_mail.Body = sEmailBody
            send_mail.Subject = sEmailSubject
            send_mail.To.Add(sEmailRecipient)
            send_mail.Attachments.Add(msgAttach)
            send_mail.IsBodyHtml = False

            SmtpServer.Host = GLB_Settings.sEmailSMTPServer
            ' The port is fixed, so a server that listens only on another port cannot be used
            ' through this path.
            SmtpServer.Port = 587

            If Main.GLB_Settings.boolEmailSMTPUseCredentials Then
                SmtpServer.Credentials = New System.Net.NetworkCredential(Main.GLB_Settings.sEmailSMTPUser, Main.GLB_Settings.sEmailSMTPPwd)
            End If

            SmtpServer.EnableSsl = True
            SmtpServer.Send(send_mail)

            ' Disposing the attachment releases the file, so OK_Button_Click can delete the zip
            ' after sending.
            msgAttach.Dispose()

        Catch eEx As Exception
            PatientDataManagement.ExceptionMessage(eEx, "SMTPSendEmail failed.", True)
            bReturnTrue = True
        End Try

        Return bReturnTrue
    End Function

    ''' <summary>
    ''' Hands the mail to the external ocu32ext.exe next to the program. The body goes into
    ''' ~tmpbody.txt, and the subject and the file paths go into the INI file ~tmpcfg.ini. The tool
    ''' is then started with -sendmail and waited for. Returns without doing anything when the tool
    ''' is missing.
    ''' </summary>
    Private Sub MAPISendEmail(sEmailSubject As String, sEmailBody As String, sFile As String)
        Dim subStrm As FileStream
        Dim writer As StreamWriter
        Dim sEmailBodyFile As String,
            sEmailCfg As String,
            sEmailExe As String

        Dim oMAPI As New Process()

        sEmailBodyFile = PatientDataManagement.sExePath & "\~tmpbody.txt"
        sEmailCfg = PatientDataManagement.sExePath & "\~tmpcfg.ini"
        sEmailExe = PatientDataManagement.sExePath & "\ocu32ext.exe"

        If File.Exists(sEmailExe) = False Then Exit Sub

        ' Email-Body in Datei speichern
        subStrm = New FileStream(sEmailBodyFile, FileMode.Create, FileAccess.Write)
        writer = New StreamWriter(subStrm)
        writer.Write(sEmailBody)
        writer.Close()
        subStrm.Close()

        ' INI-Datei für Email-Aufruf erstellen
        subStrm = New FileStream(sEmailCfg, FileMode.Create, FileAccess.Write)
        writer = New StreamWriter(subStrm)
        writer.Write("[Email]")
        writer.WriteLine()
        writer.Write("Subject=" & sEmailSubject)
        writer.WriteLine()
        writer.Write("BodyFile=" & sEmailBodyFile)
        writer.WriteLine()
        writer.Write("AttachmentFile=" & sFile)
        writer.WriteLine()
        writer.Close()
        subStrm.Close()

        ' Email-Tool starten
        oMAPI.StartInfo.FileName = sEmailExe
        ' The INI path is quoted so that a path with spaces reaches the tool as one argument.
        oMAPI.StartInfo.Arguments = "-sendmail -CfgFile=" & Chr(34) & sEmailCfg & Chr(34)
        oMAPI.StartInfo.UseShellExecute = False
        oMAPI.Start()
        oMAPI.WaitForExit()

    End Sub

    ''' <summary>
    ''' Builds a URL from the configured template, opens it through the shell, and optionally opens
    ''' Explorer at the export folder. The body text has its first %P replaced by one line per entry
    ''' of sPatientInfo. Then line breaks and spaces are escaped before the text replaces %BODY%.
    ''' Always returns False.
    ''' </summary>
    Public Function ExportToMinetiaWetransfer(sFile As String) As Boolean
        Dim iTextIndex As Integer,
            i As Integer,
            sNewEmailBody As String,
            sMinetiaURL As String,
            sSubstitute As String
        Dim p As Process, la As String

        ' Each local variable holds the other setting: sMinetiaURL carries the body text
        ' template, and sNewEmailBody the URL template.
        sMinetiaURL = Main.GLB_Settings.sEmailBody
        sNewEmailBody = Main.GLB_Settings.sMinetiaURL

        ' %P -> Patientenstr_Einträge
        iTextIndex = InStr(sMinetiaURL, "%P")
        ' Example: the body 'List:%P' with entries 'A, B' and 'C, D' becomes 'List:', CRLF, 'A,
        ' B', CRLF, 'C, D', plus one more CRLF for the empty last slot of sPatientInfo.
        If iTextIndex > 0 Then ' %P content
            sSubstitute = Strings.Left(sMinetiaURL, iTextIndex - 1)
            sSubstitute = sSubstitute
            For i = 0 To sPatientInfo.Length - 1
                sSubstitute = sSubstitute & vbCrLf & sPatientInfo(i)
            Next
            sSubstitute = sSubstitute & Mid(sMinetiaURL, iTextIndex + 2)
            sMinetiaURL = sSubstitute
        End If
        ' Only line breaks and spaces are escaped, as %0D%0A and %20. Other characters go into the
        ' URL unchanged.
        sMinetiaURL = sMinetiaURL.Replace(vbCrLf, "%0D%0A")
        sMinetiaURL = sMinetiaURL.Replace(" ", "%20")
        sNewEmailBody = sNewEmailBody.Replace("%BODY%", sMinetiaURL)
        ' The subject is the customer number, a space, and the configured email subject.
        sNewEmailBody = sNewEmailBody.Replace("%SUBJECT%", Main.GLB_Settings.sMinetiaKundenNummer & " " & Main.GLB_Settings.sEmailSubject)
        sNewEmailBody = sNewEmailBody.Replace("%FROM%", Main.GLB_Settings.sMinetiaEmailSender)

        p = New Process

        ' A plain URL string passed to Process.Start is opened by the shell's handler for that
        ' kind of address.
        Process.Start(sNewEmailBody)
        If Main.GLB_Settings.boolMinetiaOpenExportFolder = True Then
            p = New Process
            ' la is the folder part of sFile including its trailing backslash, and '/root,' makes
            ' Explorer show that folder as its root.
            la = Mid(sFile, 1, InStrRev(sFile, "\"))
            Process.Start("explorer.exe", "/root," & la)
        End If


        Return False

    End Function

    ''' <summary>
    ''' Sends sFile by the configured email method and returns True on success. The body is either a
    ''' fixed file list (boolFileMode) or the configured body with %P expanded. MAPI hands the mail
    ''' to the external tool, while SMTP first shows EmailDialog for recipient, subject and body.
    ''' With neither format set, nothing is sent and the result is False.
    ''' </summary>
    Public Function ExportToEmail(ByVal sFile As String,
                                  Optional boolFileMode As Boolean = False,
                                  Optional sFileNames() As String = Nothing) As Boolean
        Dim iTextIndex As Integer,
            i As Integer
        Dim sSubstitute As String
        Const cCRLF As String = vbCrLf
        Dim sEmailText As String,
            sEmailSubject As String,
            sEmailTo As String,
            sFileName As String

        sEmailSubject = Main.GLB_Settings.sEmailSubject


        sEmailTo = ""

        ' for security reasons check the filesize first
        If System.IO.File.Exists(sFile) Then
            Dim fI As FileInfo = New FileInfo(sFile)
            ' The limit is 15 × 1024 × 1024 = 15,728,640 bytes. A larger file only triggers a
            ' warning, and the mail is still sent.
            If fI.Length > (15 * 1024 * 1024) Then
                MessageBox.Show(Language.T(3936, "Attached file is possibly too big to be transferred by email."), Language.T(3935, "Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If


        ' File mode uses a fixed English text listing sFileNames. Otherwise the configured body is
        ' used with %P expanded as in ExportToMinetiaWetransfer.
        If boolFileMode Then
            sEmailText = "Dear sirs," & cCRLF & cCRLF
            sEmailText = sEmailText & "attached you get the following files:" & cCRLF & cCRLF
            ' sFileNames must be supplied in file mode, and each name goes on its own line.
            For Each sFileName In sFileNames
                sEmailText = sEmailText & sFileName & cCRLF
            Next
            sEmailText = sEmailText & cCRLF & "best regards" & cCRLF
        Else
            sEmailText = Main.GLB_Settings.sEmailBody
            ' %P -> Patientenstr_Einträge
            iTextIndex = InStr(sEmailText, "%P")
            If iTextIndex > 0 Then ' %P content
                sSubstitute = Strings.Left(sEmailText, iTextIndex - 1)
                sSubstitute = sSubstitute
                For i = 0 To sPatientInfo.Length - 1
                    sSubstitute = sSubstitute & vbCrLf & sPatientInfo(i)
                Next
                sSubstitute = sSubstitute & Mid(sEmailText, iTextIndex + 2)
                sEmailText = sSubstitute
            End If
        End If

        ' The MAPI branch reports success once the tool returns, because its outcome is not read
        ' back.
        If Main.GLB_Settings.bEmailFormat = Mail.Format.MAPI Then ' via MAPI (Outlook oder EMail-DLL) ?
            MAPISendEmail(sEmailSubject, sEmailText, sFile)
            ExportToEmail = True

        End If

        If Main.GLB_Settings.bEmailFormat = Mail.Format.SMTP Then
            With EmailDialog
                EmailDialog.Text = Language.T(3980, "New Email")
                .Label_Subject.Text = Language.T(3972, "Subject:")
                .Label_Subject.Visible = True
                .Label_To.Text = Language.T(3979, "To:")
                .Label_To.Visible = True
                .ComboBox_To.Visible = True
                .TextBox_Subject.Text = sEmailSubject
                .TextBox_Subject.Visible = True
                .TextBox_Body.Text = sEmailText
                .Cancel_Button.Text = Language.T(1761, "Cancel")

                ' Cancelling the dialog leaves the result False and sends nothing. On OK, the
                ' edited recipient, subject and body replace the defaults.
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    sEmailTo = .ComboBox_To.Text
                    sEmailSubject = .TextBox_Subject.Text
                    sEmailText = .TextBox_Body.Text
                    ExportToEmail = True
                End If
            End With

            ' DoEvents lets the closed dialog repaint before the blocking send.
            Application.DoEvents()

            If ExportToEmail Then
                ' send the email
                ExportToEmail = Not SMTPSendEmail(sEmailTo, sEmailSubject, sEmailText, sFile)
            End If

        End If

    End Function

    ''' <summary>
    ''' Exports the selection as a U12 archive into the configured folder and zips it under a name
    ''' prefixed with the customer number. It then deletes the U12 and opens the upload link through
    ''' ExportToMinetiaWetransfer. Anonymization follows its own setting, not the dialog checkbox.
    ''' </summary>
    Public Sub ExportMinetia()

        ' Customer numbers shorter than 7 characters are rejected before any file is written.
        If Main.GLB_Settings.sMinetiaKundenNummer.Length < 7 Then
            MessageBox.Show(Language.T(3992, "Customer number is invalid.") & vbCr & Language.T(3993, "Please check the settings in tab 'Minetia'"), Language.T(1614, "A T T E N T I O N  !"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If Not Directory.Exists(Main.GLB_Settings.sMinetiaExportFolder) Then
            MessageBox.Show(Language.T(1770, "Path does not exist or read only"), Language.T(1614, "A T T E N T I O N  !"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim boolCreateU12 As Boolean = True,
            sU12File As String
        Dim sU12Filename As String, sZipFile As String
        Dim boolAnonymize As Boolean = Main.GLB_Settings.boolMinetiaAnonymizeData
        Dim boolYearDoubleDigits As Boolean = False

        ' boolCreateU12 is True, so the folder gets a freshly generated name with a four-digit
        ' year.
        sU12File = ExportToU12(Main.GLB_Settings.sMinetiaExportFolder, boolCreateU12, boolAnonymize, boolYearDoubleDigits)
        sU12Filename = Path.GetFileName(sU12File)
        ' The zip name is '<customer>_' plus the U12 name without its 4-character extension, plus
        ' '.zip', in the same folder. For example, 'yyyyMMdd_HHmmss.U12' becomes
        ' '<customer>_yyyyMMdd_HHmmss.zip'.
        sZipFile = Path.GetDirectoryName(sU12File) & "\" & Main.GLB_Settings.sMinetiaKundenNummer & "_" & Mid(sU12Filename, 1, sU12Filename.Length - 4) & ".zip"

        Me.Cursor = Cursors.WaitCursor
        ToolStripStatusLabel_Export.Text = Language.T(3945, "Compressing files")
        Application.DoEvents()

        Licenser.LicenseKey = Main.GLB_Settings.sXCEED_LICENSEKEY

        ' zip-Archiv erzeugen und ablegen
        QuickZip.Zip(sZipFile, True, False, _
                     False, New String() {sU12File})


        ' delete original file
        If File.Exists(sU12File) Then
            ' Only the zip is kept, so the folder does not hold the uncompressed archive too.
            System.IO.File.Delete(sU12File)
        End If

        Me.Cursor = Cursors.Arrow
        ToolStripStatusLabel_Export.Text = ""
        Application.DoEvents()

        ' Mail-Sendung
        ExportToMinetiaWetransfer(sZipFile)

    End Sub
    ''' <summary>
    ''' Checks free space and write access for folder and U12 targets, runs the export for the
    ''' checked target, and closes the dialog with OK unless the path was missing.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim boolPathExists As Boolean = True
        ' kByteDriveFree holds bytes from TotalFreeSpace. A value of -1 means no drive matched the
        ' path's first two characters, which skips the size check.
        Dim RequiredMemory As Long, drvAll() As IO.DriveInfo, dc As IO.DriveInfo, kByteDriveFree As Long = -1
        Dim fs As FileStream
        Dim sPath As String

        drvAll = IO.DriveInfo.GetDrives

        ' First check if destination has enough memory
        If RadioButton_Folder.Checked = True Or RadioButton_U12.Checked = True Then
            ' Only the ByRef byte count is needed here; the returned text is ignored.
            CalculateRequiredMemory(RequiredMemory)
            For Each dc In drvAll
                ' Drives are matched by their first two characters, for example 'X:' of 'X:\Out'.
                ' A path starting with two backslashes matches no drive.
                If Strings.Left(dc.Name, 2) = Strings.Left(TextBox_Path.Text, 2) Then
                    kByteDriveFree = dc.TotalFreeSpace
                    Try

                        sPath = TextBox_Path.Text
                        If RadioButton_U12.Checked Then
                            sPath = Mid(sPath, 1, InStrRev(sPath, "\"))
                        End If
                        If RadioButton_Folder.Checked Then
                            If Strings.Right(sPath, 1) <> "\" Then
                                sPath = sPath & "\"
                            End If
                        End If
                        ' A probe file is created and deleted to test write access. Any failure
                        ' sets the free space to 0, so the check below reports not enough memory.
                        fs = File.Create(sPath & "wrt_chk.txt")
                        fs.Close()
                        File.Delete(sPath & "wrt_chk.txt")

                    Catch ex As Exception
                        PatientDataManagement.ExceptionMessage(ex, "Out of memory. >", False)
                        kByteDriveFree = 0
                    End Try
                End If
            Next

            If kByteDriveFree <> -1 Then
                ' There is 1024 bytes of margin: with 10,000 bytes required, at least 11,024 bytes
                ' must be free.
                If RequiredMemory + 1024 > kByteDriveFree Then
                    MessageBox.Show(Language.T(3934, "Not enough memory on destination drive"), Language.T(3421, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        End If
        '------------------------------
        ' export type
        If RadioButton_Folder.Checked Then
            ' A missing folder is only noted here. The export still runs, and the error appears
            ' after it instead of closing the dialog.
            If Directory.Exists(TextBox_Path.Text) = False Then
                boolPathExists = False
            End If
            ExportToPath(TextBox_Path.Text, Language.T(3962, "Exporting"), CheckBox_ArnoNym.Checked)
        End If
        If RadioButton_U12.Checked Then
            If Directory.Exists(Path.GetDirectoryName(TextBox_Path.Text)) = False Then
                boolPathExists = False
            End If
            ' False means the text is the archive file itself, which ExportToU12 confirms before
            ' overwriting.
            ExportToU12(TextBox_Path.Text, False, CheckBox_ArnoNym.Checked, False)
        End If
        If RadioButton_Unit.Checked Then
            ' The same case-sensitive marker as in Export_Load selects the USB protocol. Otherwise
            ' the setting is used as a serial port name.
            If InStr(Main.GLB_Settings.sSerialPort, "USB") Then
                ExportHandbedienteilUSB()
            Else
                ExportHandbedienteil()
            End If
        End If
        If RadioButton_Email.Checked Then
            Dim sEMailFile As String,
                sEMailFileZIP As String

            ' The email archive is built in the temp path under a generated name, and it is not
            ' anonymized whatever the checkbox says.
            sEMailFile = ExportToU12(PatientDataManagement.sTempPath, True, False, False)
            ' Replaces the last three characters with 'ZIP', so 'x.U12' becomes 'x.ZIP'.
            sEMailFileZIP = Strings.Left(sEMailFile, Len(sEMailFile) - 3) & "ZIP"

            Me.Cursor = Cursors.WaitCursor
            ToolStripStatusLabel_Export.Text = Language.T(3945, "Compressing files")
            Application.DoEvents()

            ' zip-Archiv erzeugen und ablegen
            QuickZip.Zip(sEMailFileZIP, True, False, _
                         False, New String() {sEMailFile})

            ' delete original file
            If File.Exists(sEMailFile) Then
                System.IO.File.Delete(sEMailFile)
            End If

            Me.Cursor = Cursors.Arrow
            ToolStripStatusLabel_Export.Text = ""
            Application.DoEvents()

            If ExportToEmail(sEMailFileZIP, False, Nothing) Then
                MessageBox.Show(Language.T(3956, "Email has been sent"))
            Else
                MessageBox.Show(Language.T(3957, "Sending email failed."))
            End If
            ' The zip is removed whether sending succeeded or not. A failure to delete it is
            ' reported but does not stop the dialog from closing.
            Try
                If File.Exists(sEMailFileZIP) Then
                    File.Delete(sEMailFileZIP)
                End If
            Catch ex As Exception
                PatientDataManagement.ExceptionMessage(ex, "Failed deleting file >" & sEMailFileZIP & "<", True)
            End Try


        End If
        If RadioButton_Additional.Checked Then
            Select Case (ComboBox_AdditionalExport.SelectedIndex)
                Case 0
                    ' peridata export
                    ExportPDIF()
                Case 1
                    'GDT export
                    ExportGDT()
                Case Else

            End Select
        End If

        ' Close with Ok if everything is fine
        If boolPathExists Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show(Language.T(1770, "Path does not exist or read only"), Language.T(1614, "A T T E N T I O N  !"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Asks the USB device for the exam list of one device patient and decodes it into a
    ''' TempPat.Examination with a 1-based ExamInfo. One request returns the count, and a second
    ''' request streams one 64-byte record per exam.
    ''' </summary>
    Private Function GetExaminationInfoUSB(ByVal iPatID As Integer) As TempPat.Examination
        Dim iAnzahlMessungen As Integer
        Dim ucMSB As Byte
        Dim ucBuffer As Byte(), iRet As Integer
        Dim structExam As New TempPat.Examination
        Dim dtConverted As DateTime, iTmp As Integer, iFor3 As Integer, iExamType As Integer, sExamType As String

        ' Sized 0 to 64, so each 64-byte record fits from index 0.
        ReDim ucBuffer(64)

        structExam.iExamCount = 0

        ' Anzahl der Messungen besorgen
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H2)
        ' The patient number is sent high byte first, so 300 gives 1 and 44.
        ucMSB = CInt(iPatID \ 256)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 3, ucMSB)

        ucMSB = CInt(iPatID And &HFF)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 4, ucMSB)


        ' The request is 5 bytes: the two leading bytes shared by all requests here, the request
        ' code, and the patient number.
        MyUSBIO.Write(5)

        ' Messungsnummer besorgen
        MyUSBIO.Read(64, iRet)

        ' Read examination length
        iAnzahlMessungen = Marshal.ReadByte(MyUSBIO.pReadBuffer, 0) * 256
        ' The count comes back high byte first in reply bytes 0 and 1.
        iAnzahlMessungen = iAnzahlMessungen Or Marshal.ReadByte(MyUSBIO.pReadBuffer, 1)

        structExam.iExamCount = iAnzahlMessungen

        ' Upper bound iExamCount leaves slot 0 unused, so records are stored at 1 to count.
        ReDim Preserve structExam.ExamInfo(structExam.iExamCount)

        ' Get info for all examination
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H3)
        ' Only byte 2 changes, and bytes 0 and 1 still hold their earlier values, so three bytes
        ' are enough.
        MyUSBIO.Write(3)

        ' Loop for all examinations (file information)
        For iFor3 = 1 To iAnzahlMessungen
            MyUSBIO.Read(64, iRet)
            ' get file name from URB buffer.
            Marshal.Copy(MyUSBIO.pReadBuffer, ucBuffer, 0, 64)

            ' decode examination information (write to structExam)

            ' set device number and index
            structExam.ExamInfo(iFor3).bDevice = 25
            ' Every record gets device number 25 and its position as index, which TransferExam_USB
            ' compares by time only.
            structExam.ExamInfo(iFor3).iIndex = iFor3
            ' evaluate left/right flag
            If ucBuffer(8) = 0 Then
                ' Byte 8 value 0 stores bEye 2, value 1 stores bEye 1, and any other value leaves
                ' bEye at its default.
                structExam.ExamInfo(iFor3).bEye = 2
            End If
            If ucBuffer(8) = 1 Then
                structExam.ExamInfo(iFor3).bEye = 1
            End If

            ' decode examination date
            dtConverted = Nothing

            ' The day is in byte 1, the month in byte 2, and the year high and low in bytes 3 and
            ' 4. Starting from January 1 of year 1, adding year-1, month-1 and day-1 lands on the
            ' stored date. A zero byte fails the > 0 test and leaves the first month or day.
            iTmp = ucBuffer(3) * 256 + ucBuffer(4) - 1
            If iTmp > 0 Then dtConverted = dtConverted.AddYears(iTmp)
            iTmp = ucBuffer(2) - 1
            If iTmp > 0 Then dtConverted = dtConverted.AddMonths(iTmp)
            iTmp = ucBuffer(1) - 1
            If iTmp > 0 Then dtConverted = dtConverted.AddDays(iTmp)

            ' and time
            iTmp = ucBuffer(5)
            ' Hours, minutes and seconds come from bytes 5 to 7 and are added the same way.
            If iTmp > 0 Then dtConverted = dtConverted.AddHours(iTmp)
            iTmp = ucBuffer(6)
            If iTmp > 0 Then dtConverted = dtConverted.AddMinutes(iTmp)
            iTmp = ucBuffer(7)
            If iTmp > 0 Then dtConverted = dtConverted.AddSeconds(iTmp)

            structExam.ExamInfo(iFor3).dExamDate = dtConverted

            sExamType = ""
            ' The low three bits of byte 9 are exam-type flags, and the leading '+' is dropped
            ' afterwards. So value 3 gives '+P+AR' and then 'P+AR', and 7 gives 'P+AR+K'.
            iExamType = ucBuffer(9) And 7
            If (iExamType And 2) <> 0 Then sExamType = sExamType & "+P"
            If (iExamType And 1) <> 0 Then sExamType = sExamType & "+AR"
            If (iExamType And 4) <> 0 Then sExamType = sExamType & "+K"
            structExam.ExamInfo(iFor3).sExamTyp = Mid(sExamType, 2)
            structExam.ExamInfo(iFor3).bExamTyp = iExamType

        Next

        Return structExam

    End Function

    ''' <summary>
    ''' Sends the three-byte request with '0' in byte 2 and always returns False. Callers store the
    ''' result in bOK, so a later 'Not bOK' test re-enables the timer.
    ''' </summary>
    Private Function USB_DisableTimerIrq() As Boolean
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, Asc("0"))
        MyUSBIO.Write(3)
        Return False
    End Function

    ''' <summary>
    ''' The counterpart request uses '1', and returning True marks the timer as enabled again.
    ''' </summary>
    Private Function USB_EnableTimerIrq() As Boolean
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, Asc("1"))
        MyUSBIO.Write(3)
        Return True
    End Function

    ''' <summary>
    ''' Streams one exam bitmap file to the USB device in 64-byte packets, grouped into blocks of
    ''' 2104 data bytes, each closed by a trailer with the patient number. Returns 1 when the file's
    ''' eye flag is 0, else 0. Nothing is sent unless boolTransferExam is True and the flag is 1.
    ''' The file is still opened and progress still advances either way.
    ''' </summary>
    Private Function TransferOneExam_USB(sBMPfile As String, uiPatID As Integer, boolTransferExam As Boolean) As Integer
        Dim ucChecksumme As Byte, ii As Integer, iWrite As Integer
        Dim bBuffer(63) As Byte, sFileName As String,
            ucHBTLeftEye As Byte, ucBitmapType As Byte
        Dim ucMSB As Byte
        Dim iSizeLeft As Integer
        Dim fsSource As FileStream,
            brSource As BinaryReader,
            bytebuffer As Byte()

        Dim iLines As Integer,
            iPixel As Integer,
            ucLineEnd As Byte,
            iDoubleByteSkip As Integer,
            iRest As Integer

        TransferOneExam_USB = 0

        sFileName = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath & "\" & sBMPfile
        fsSource = New FileStream(sFileName, FileMode.Open, FileAccess.Read)

        brSource = New BinaryReader(fsSource)
        iSizeLeft = fsSource.Length
        ' Lese Header aus File
        bytebuffer = brSource.ReadBytes(30) ' HBTFileHeader.OCU32Hex

        bytebuffer = brSource.ReadBytes(30) ' HBTFileHeader.OGX.CopyRights

        bytebuffer = brSource.ReadBytes(1) ' HBTFileHeader.OGX.Revision

        bytebuffer = brSource.ReadBytes(1)   ' HBTFileHeader.OGX.CopyRightsLen

        ' The first 64 bytes (30 + 30 + 1 + 1 + 2) are skipped, and the next 256 bytes are read as
        ' the print buffer.
        bytebuffer = brSource.ReadBytes(2) ' HBTFileHeader.OGX.ErrorCode

        ' Enter Print buffer here
        bytebuffer = brSource.ReadBytes(256)

        ' Print-buffer byte 7 is taken as the eye flag and byte 17 as the bitmap type.
        ucHBTLeftEye = bytebuffer(7)
        ucBitmapType = bytebuffer(17)

        ' Machine left ?
        If ucHBTLeftEye = 0 Then
            TransferOneExam_USB = 1
        End If

        If boolTransferExam And ucHBTLeftEye = 1 Then
            iWrite = 0
            ucChecksumme = 0
            bBuffer(0) = 30

            ii = 0
            iRest = 0
            Do
                ' A packet header is written every 64 bytes: &H1E, a length slot preset to &H3C
                ' (60), and the block's row counter high byte first. The counter is iWrite shifted
                ' right once, i.e. half the data bytes sent so far in this block. That leaves 60
                ' data bytes per packet.
                If (ii Mod 64) = 0 Then
                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, ii, &H1E)
                    ii += 1
                    ' Laenge eintragen
                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, ii, &H3C)
                    ' iLines remembers where the current packet's length slot is, so it can be
                    ' patched when the block ends.
                    iLines = ii
                    ii += 1

                    ' Zeile eintragen
                    ucMSB = ((iWrite >> 1) >> 8) And &HFF
                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, ii, ucMSB)
                    ii += 1

                    ucMSB = (iWrite >> 1) And &HFF
                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, ii, ucMSB)
                    ii += 1

                End If

                ' While iRest is positive, &HFF is sent instead of a file byte, and the file
                ' position does not advance.
                If iRest > 0 Then
                    ucMSB = &HFF
                    iRest -= 1
                Else
                    ucMSB = brSource.ReadByte
                End If


                iPixel += 1
                If ucHBTLeftEye = 0 Then
                    iDoubleByteSkip = iPixel

                    If iDoubleByteSkip = 256 Then
                        iRest = 256
                    ElseIf iDoubleByteSkip = 768 Then
                        iRest = 56
                    End If

                    ' print buffer gives adress if data is to be skipped
                    If (ucBitmapType And 1) = 1 Then
                        iDoubleByteSkip = iPixel
                        If iDoubleByteSkip = 77312 Then


                        End If
                    End If


                End If

                ' Zeile eintragen
                Marshal.WriteByte(MyUSBIO.pWriteBuffer, ii, ucMSB)
                ii += 1

                iWrite += 1
                ' After 2104 data bytes the block is written. ii is then 35 full packets plus 8
                ' bytes, i.e. 2248, and 2248 Mod 60 = 28 goes into the last length slot before the
                ' write.
                If iWrite = 2104 Then

                    ' checksum for error
                    ucMSB = ii Mod 60
                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, iLines, ucMSB)
                    MyUSBIO.Write(ii)

                    ' next data for device

                    ii = 0
                    ' The trailer is &H1F, the patient number high and low, then 0 for the file's
                    ' first block and 1 for later blocks. A 64-byte reply is read before the next
                    ' block starts.
                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H1F)

                    ucMSB = (uiPatID >> 8) And &HFF
                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, ucMSB)

                    ucMSB = (uiPatID >> 0) And &HFF
                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, ucMSB)

                    Marshal.WriteByte(MyUSBIO.pWriteBuffer, 3, ucChecksumme)

                    MyUSBIO.Write(4)

                    MyUSBIO.Read(64, ucLineEnd)

                    ucChecksumme = 1
                    ' ii was reset to 0 above, so the next data byte starts a new packet header.
                    iWrite = 0
                End If
            Loop While fsSource.Position <> fsSource.Length

            ' A final partial block is flushed with the same length patch and trailer.
            If iWrite > 0 Then
                ' checksum for error
                ucMSB = ii Mod 60
                Marshal.WriteByte(MyUSBIO.pWriteBuffer, iLines, ucMSB)

                MyUSBIO.Write(ii)

                ' next data for device

                Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H1F)

                ucMSB = (uiPatID >> 8) And &HFF
                Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, ucMSB)

                ucMSB = (uiPatID >> 0) And &HFF
                Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, ucMSB)

                Marshal.WriteByte(MyUSBIO.pWriteBuffer, 3, ucChecksumme)

                MyUSBIO.Write(4)

                MyUSBIO.Read(64, ucLineEnd)
            End If

        End If

        ' Progress counts bitmap bytes: the file length is added to the current value, matching
        ' the maximum set from GLB_iRequiredBMPMemory. A sum beyond that maximum is not applied.
        iSizeLeft = iSizeLeft + ToolStripProgressBar_Export.Value
        If ToolStripProgressBar_Export.Maximum >= iSizeLeft Then ToolStripProgressBar_Export.Value = iSizeLeft


        brSource.Close()
        fsSource.Close()

    End Function

    ''' <summary>
    ''' Sends either every exam of a patient file (uiExamIndex -1) or one exam by index. Exams whose
    ''' time already exists on the device are passed without payload. The results of
    ''' TransferOneExam_USB are ORed, so any nonzero return reaches the caller's error flag. Returns
    ''' 0 without sending when the file cannot be read or CheckPrintBufferPatient is True.
    ''' </summary>
    Private Function TransferExam_USB(sFile As String, uiPatID As Integer, AllExistingExams As TempPat.Examination, uiExamIndex As Integer) As Integer
        Dim StructExam As TempPat.Examination, bBoolResult As Boolean
        Dim i As Integer, iExamCounter As Integer, bFound As Boolean

        TransferExam_USB = 0

        StructExam = TempPat.GetExaminationInfo(sFile, bBoolResult)
        If bBoolResult = False Then
            Exit Function
        End If

        If TempPat.CheckPrintBufferPatient(sFile) Then
            Exit Function
        End If


        If uiExamIndex = -1 Then
            ' There is no order of exams as needed by the device: must use tool sort
            Dim iSorted(StructExam.iExamCount) As Integer
            Dim iTmp As Integer
            ' iSorted(1 to count) starts in identity order and is exchange-sorted by exam time,
            ' oldest first. For example, times t3, t1, t2 at positions 1 to 3 give the order 2, 3,
            ' 1.
            For i = 1 To StructExam.iExamCount
                iSorted(i) = i
            Next
            For i = 1 To StructExam.iExamCount
                For iExamCounter = i To StructExam.iExamCount
                    If StructExam.ExamInfo(iSorted(i)).dExamDate > StructExam.ExamInfo(iSorted(iExamCounter)).dExamDate Then
                        iTmp = iSorted(i)
                        iSorted(i) = iSorted(iExamCounter)
                        iSorted(iExamCounter) = iTmp
                    End If
                Next
            Next
            For i = 1 To StructExam.iExamCount
                bFound = False
                For iExamCounter = 1 To AllExistingExams.iExamCount
                    ' Duplicates are found by exact time equality with the device's list, down to
                    ' the tick.
                    If StructExam.ExamInfo(iSorted(i)).dExamDate = AllExistingExams.ExamInfo(iExamCounter).dExamDate Then
                        bFound = True
                        Exit For
                    End If
                Next
                ' Not bFound means exams already on the device are passed with boolTransferExam
                ' False, so only their return flag is collected.
                TransferExam_USB = TransferExam_USB Or TransferOneExam_USB(StructExam.ExamInfo(iSorted(i)).sBMPFile, uiPatID, Not bFound)
            Next
        Else
            ' Check if examination already exists
            bFound = False
            For iExamCounter = 1 To AllExistingExams.iExamCount
                ' The given index is used directly as a position in ExamInfo.
                If StructExam.ExamInfo(uiExamIndex).dExamDate = AllExistingExams.ExamInfo(iExamCounter).dExamDate Then
                    bFound = True
                    Exit For
                End If
            Next
            TransferExam_USB = TransferExam_USB Or TransferOneExam_USB(StructExam.ExamInfo(uiExamIndex).sBMPFile, uiPatID, Not bFound)
        End If

        Exit Function


    End Function

    ''' <summary>
    ''' Maps the device's codes for the German umlauts, micro and degree back to PC characters.
    ''' Every other character passes unchanged, so '{' becomes 'ä' while 'a' stays 'a'.
    ''' </summary>
    Private Function CharHBT2PC(cIn As Char) As Char

        CharHBT2PC = cIn
        Select Case cIn
            Case "{" : CharHBT2PC = "ä"
            Case "|" : CharHBT2PC = "ö"
            Case "}" : CharHBT2PC = "ü"
            Case "[" : CharHBT2PC = "Ä"
            Case "\" : CharHBT2PC = "Ö"
            Case "]" : CharHBT2PC = "Ü"
            Case "_" : CharHBT2PC = "µ"
            Case "`" : CharHBT2PC = "°"
        End Select

    End Function

    ''' <summary>
    ''' Maps PC characters to device bytes. ASCII letters, digits, space and the listed punctuation
    ''' keep their code, and the eight special characters get the bracket codes. Anything else
    ''' becomes &amp;H40, including the bracket characters themselves, so 'ä' and '{' do not map to
    ''' the same byte.
    ''' </summary>
    Private Function CharPC2HBT(cIn As Char) As Byte
        CharPC2HBT = &H40

        Select Case cIn
            Case "a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m",
                "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"
                CharPC2HBT = Asc(cIn)

            Case "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M",
                "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"
                CharPC2HBT = Asc(cIn)

            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                CharPC2HBT = Asc(cIn)

            Case "ä" : CharPC2HBT = &H7B
            Case "ö" : CharPC2HBT = &H7C
            Case "ü" : CharPC2HBT = &H7D
            Case "Ä" : CharPC2HBT = &H5B
            Case "Ö" : CharPC2HBT = &H5C
            Case "Ü" : CharPC2HBT = &H5D
            Case "µ" : CharPC2HBT = &H5F
            Case "°" : CharPC2HBT = &H60
            Case " " : CharPC2HBT = &H20
            Case "!" : CharPC2HBT = &H21
            Case Chr(34) : CharPC2HBT = &H22
            Case "#" : CharPC2HBT = &H23
            Case "$" : CharPC2HBT = &H24
            Case "%" : CharPC2HBT = &H25
            Case "&" : CharPC2HBT = &H26
            Case "'" : CharPC2HBT = &H27
            Case "(" : CharPC2HBT = &H28
            Case ")" : CharPC2HBT = &H29
            Case "*" : CharPC2HBT = &H2A
            Case "+" : CharPC2HBT = &H2B
            Case "," : CharPC2HBT = &H2C
            Case "-" : CharPC2HBT = &H2D
            Case "." : CharPC2HBT = &H2E
            Case "/" : CharPC2HBT = &H2F
            Case ":" : CharPC2HBT = &H3A
            Case ";" : CharPC2HBT = &H3B
            Case "<" : CharPC2HBT = &H3C
            Case "=" : CharPC2HBT = &H3D
            Case ">" : CharPC2HBT = &H3E
            Case "?" : CharPC2HBT = &H3F
        End Select
    End Function

    ''' <summary>
    ''' Applies CharPC2HBT to each character and rebuilds a string from the codes. This lets names
    ''' from the PC and from the device be compared in one encoding.
    ''' </summary>
    Private Function StringPC2HBT(sInputString As String) As String
        Dim cIn As Char,
            i As Integer

        StringPC2HBT = ""
        For i = 1 To sInputString.Length
            cIn = Mid(sInputString, i, 1)
            StringPC2HBT = StringPC2HBT & Chr(CharPC2HBT(cIn))
        Next
    End Function

    ''' <summary>
    ''' Exports to a USB control unit. It reads the device's patient list and maps each selected
    ''' patient to a device patient number, registering new patients by name and birth date. For
    ''' device 3 it then sends the exams through TransferExam_USB. The device timer is paused during
    ''' the transfer and a finish request ends it; any nonzero transfer result ends in one error
    ''' message.
    ''' </summary>
    Private Sub ExportHandbedienteilUSB()
        Dim rPat As TempPat.Proband() = Nothing, bBuffer As Byte(), bPipeIN As Byte, bPipeOUT As Byte, bOK As Boolean
        Dim bCorrectDevice As Boolean = False

        ReDim bBuffer(128)
        bOK = True
        Dim bCheckSumProband As Byte, boolLetterStatus As Boolean, dtDOB As DateTime
        Dim iFor1 As Integer, iFor2 As Integer, iFor3 As Integer, iTmp As Integer
        Dim iError As Integer = 0
        Dim iProbandCodePage As Integer, iProbandIndex As Integer, iLen As Integer, iExportCount As Integer,
            iPatCounter As Integer, iCodePage As Integer, iRet As Integer
        Dim sFile As String
        Dim sLastName As String = "",
            sFirstName As String = "",
            sID As String = "",
            sComment1 As String = "",
            sComment2 As String = "",
            sComment3 As String = "",
            sComment4 As String = "",
            sComment5 As String = ""
        Dim sProbandenName As String, sPatProbanLastName As String
        Dim ucCodingPatID As UShort
        Dim ch As Char
        Dim oRelPatExam As TempPat.Examination
        Dim oExam As TempPat.Examination, boolOK As Boolean
        Dim sTargetFile As String, sTargetFileName As String

        Me.Cursor = Cursors.WaitCursor

        MyUSBIO.iDeviceID = cUSBDeviceID

        ' A running watchdog means the connection is already set up. Otherwise a successful ping
        ' configures the endpoints and pipes and starts the watchdog. With neither, nothing is
        ' sent.
        If MyUSBIO.tmr_Watchdog.Enabled Then
            bCorrectDevice = True
        Else
            If MyUSBIO.PingOK = True Then
                MyUSBIO.GetEndpoints(MyUSBIO.hUSBIODeviceWRITE, bPipeIN, bPipeOUT)
                MyUSBIO.SetConfiguration()
                MyUSBIO.DeviceSetPipes(bPipeIN, bPipeOUT)
                MyUSBIO.tmr_Watchdog.Enabled = True
                bCorrectDevice = True
            End If
        End If

        If bCorrectDevice Then
            bOK = USB_DisableTimerIrq()

            ' Request 0 returns the number of device patients with exams in reply bytes 1 and 2.
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H0)
            MyUSBIO.Write(3)

            ' Get count of Probands with Examination
            MyUSBIO.Read(64, iRet)

            iPatCounter = Marshal.ReadByte(MyUSBIO.pReadBuffer, 1) * 256
            iPatCounter = iPatCounter + Marshal.ReadByte(MyUSBIO.pReadBuffer, 2)

            ' Get all PatientIndexes with exams
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H1)
            ' Request 1 then streams one 128-byte record per device patient, again changing only
            ' byte 2.
            MyUSBIO.Write(3)

            ToolStripStatusLabel_Export.Text = Language.T(3911, "Generating Patient List")

            ' Progress here counts bitmap bytes, the unit TransferOneExam_USB advances by.
            ToolStripProgressBar_Export.Maximum = GLB_iRequiredBMPMemory

            Application.DoEvents()

            ' rPat is 1-based, and slot 0 stays unused.
            ReDim Preserve rPat(iPatCounter)

            ' Get Pat info
            For iFor1 = 1 To iPatCounter
                MyUSBIO.Read(128, iRet)
                Marshal.Copy(MyUSBIO.pReadBuffer, bBuffer, 0, 128)

                dtDOB = Nothing

                Try
                    ' The birth day is in byte 50, the month in 51, and the year high and low in
                    ' 52 and 53, built from year 1 like the exam dates. An out-of-range value,
                    ' such as a zero year, makes the Add call throw. The error is reported, and
                    ' dtDOB keeps only the steps that succeeded.
                    iTmp = bBuffer(52) * 256 + bBuffer(53) - 1
                    dtDOB = dtDOB.AddYears(iTmp)
                    iTmp = bBuffer(51) - 1
                    dtDOB = dtDOB.AddMonths(iTmp)
                    iTmp = bBuffer(50) - 1
                    dtDOB = dtDOB.AddDays(iTmp)
                Catch ex As Exception
                    PatientDataManagement.ExceptionMessage(ex, "Failed converting date.", True)
                End Try

                ' Bytes 3 and 4 are stored in iCodePage, and the matching step below uses this
                ' value as the device's patient number.
                iCodePage = bBuffer(3) * 256 + bBuffer(4)
                ' Default eintragen
                rPat(iFor1).bSex = 0
                rPat(iFor1).DateOfBirth = dtDOB
                rPat(iFor1).FirstName = ""
                rPat(iFor1).LastName = ""

                ' Loop for Names
                For iFor3 = 5 To 35
                    ' The last name comes from bytes 5 to 35 and the first name from 69 to 99.
                    ' Zero bytes are dropped wherever they occur.
                    ch = CharHBT2PC(Chr(bBuffer(iFor3)))
                    If bBuffer(iFor3) <> 0 Then
                        rPat(iFor1).LastName = rPat(iFor1).LastName & ch
                    End If
                Next

                For iFor3 = 69 To 99
                    ch = CharHBT2PC(Chr(bBuffer(iFor3)))
                    If bBuffer(iFor3) <> 0 Then
                        rPat(iFor1).FirstName = rPat(iFor1).FirstName & ch
                    End If
                Next

                ' Decoded names are encoded again with StringPC2HBT so they compare equal to the
                ' PC names, which get the same treatment below.
                rPat(iFor1).LastName = StringPC2HBT(rPat(iFor1).LastName)
                rPat(iFor1).FirstName = StringPC2HBT(rPat(iFor1).FirstName)
                rPat(iFor1).FileName = ""
                rPat(iFor1).Id = ""
                rPat(iFor1).sComment1 = ""
                rPat(iFor1).sComment2 = ""
                rPat(iFor1).sComment3 = ""
                rPat(iFor1).sComment4 = ""
                rPat(iFor1).sComment5 = ""
                rPat(iFor1).iCodePage = iCodePage

            Next

            ToolStripStatusLabel_Export.Text = ""

            ToolStripProgressBar_Export.Value = 0

            Application.DoEvents()

            iExportCount = sPatientfiles.Length

            ToolStripProgressBar_Export.Value = 0
            iError = 0

            If boolExportExamIndexList Then
                ' we have a list of indizes assigned in arExaminationIndex

                For iFor1 = 0 To sPatientfiles.Length - 1

                    sFile = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iFor1)
                    If File.Exists(sFile) Then
                        TempPat.GetPatientInfoFromFile(sFile, bCheckSumProband, sLastName, sFirstName, dtDOB, sID, _
                                       sComment1, sComment2, sComment3, sComment4, sComment5, _
                                       boolLetterStatus, iProbandCodePage, iProbandIndex)

                        ' Placeholder names are treated as empty so that they match empty names on
                        ' the device.
                        If sFirstName = "noFirstName" Then sFirstName = ""
                        If sLastName = "noLastName" Then sLastName = ""

                        ' Patients whose ID equals this fixed string are not exported to the
                        ' device.
                        If sID <> "1.3.6.1.4.1.34714.65000" Then

                            sProbandenName = StringPC2HBT(sFirstName)
                            sPatProbanLastName = StringPC2HBT(sLastName)

                            ' &HFFFF marks 'not found'. If several records match birth date, first
                            ' and last name, the last one wins.
                            ucCodingPatID = &HFFFF
                            ' Search for existing patname in BufferProband
                            For iFor3 = 1 To iPatCounter
                                ' check if Probandname exists in buffer
                                If DateTime.Compare(rPat(iFor3).DateOfBirth, dtDOB) = 0 Then
                                    If rPat(iFor3).FirstName = sProbandenName Then
                                        If rPat(iFor3).LastName = sPatProbanLastName Then
                                            ucCodingPatID = rPat(iFor3).iCodePage
                                        End If
                                    End If
                                End If
                            Next

                            If ucCodingPatID = &HFFFF Then
                                ' Neuer Eintrag folgt => Nachname
                                bBuffer(0) = &H10
                                bBuffer(1) = &H50
                                bBuffer(2) = &H5

                                ' Request 5 carries up to 30 last-name characters from byte 3,
                                ' then a zero terminator. Bytes 34 to 37 hold the birth day,
                                ' month, and year high and low.
                                iLen = Math.Min(30, Len(sLastName))
                                For iFor3 = 1 To iLen
                                    bBuffer(2 + iFor3) = CharPC2HBT(Mid(sLastName, iFor3, 1))
                                Next
                                bBuffer(3 + iLen) = 0

                                ' Vorsicht! Es handelt sich jetzt hier um den Monat/Jahr-Eintrag
                                bBuffer(34) = CByte(dtDOB.Day)
                                bBuffer(35) = CByte(dtDOB.Month)
                                bBuffer(36) = CByte(dtDOB.Year >> 8)
                                bBuffer(37) = CByte(dtDOB.Year And &HFF)


                                ' write record to device
                                Marshal.Copy(bBuffer, 0, MyUSBIO.pWriteBuffer, 64)
                                MyUSBIO.Write(64)

                                ' Request 6 reuses the same buffer for the first name. The device
                                ' answers with the new patient number in reply bytes 0 and 1.
                                bBuffer(2) = &H6

                                ' Der neue Eintrag folgt nun = Vorname
                                iLen = Math.Min(30, Len(sFirstName))
                                For iFor3 = 1 To iLen
                                    bBuffer(2 + iFor3) = CharPC2HBT(Mid(sFirstName, iFor3, 1))
                                Next
                                bBuffer(3 + iLen) = 0

                                Marshal.Copy(bBuffer, 0, MyUSBIO.pWriteBuffer, 64)
                                iLen = CInt(MyUSBIO.Write(64))

                                MyUSBIO.Read(64, iRet)
                                ucCodingPatID = (Marshal.ReadByte(MyUSBIO.pReadBuffer, 0) * 256) + (Marshal.ReadByte(MyUSBIO.pReadBuffer, 1))
                            End If


                            ' Only device 3 receives exams; other devices just get the patient
                            ' registered.
                            If MyUSBIO.iDeviceID = 3 Then
                                oRelPatExam = GetExaminationInfoUSB(ucCodingPatID)

                                ' Each row of arExaminationIndex is walked until -1, and each
                                ' index is sent separately.
                                For iFor2 = 0 To arExaminationIndex.GetUpperBound(1) - 1
                                    iFor3 = arExaminationIndex(iFor1, iFor2)
                                    If iFor3 = -1 Then
                                        Exit For
                                    End If
                                    iError = iError Or TransferExam_USB(sFile, ucCodingPatID, oRelPatExam, iFor3)
                                Next
                            End If

                        End If
                    End If
                Next

                ' The timer is re-enabled right after a device-3 transfer, so the final check
                ' below does not repeat the request.
                If MyUSBIO.iDeviceID = 3 AndAlso Not bOK Then
                    bOK = USB_EnableTimerIrq()
                End If

                ' Request 7 ends the transfer, and its reply is read and discarded.
                bBuffer(0) = &H10
                bBuffer(1) = &H50
                ' Untersuchungsübertragung beendet
                bBuffer(2) = &H7

                Marshal.Copy(bBuffer, 0, MyUSBIO.pWriteBuffer, 3)
                MyUSBIO.Write(64)
                MyUSBIO.Read(64, iRet)

            Else

                iError = 0

                If iExportCount > 0 Then
                    ToolStripProgressBar_Export.Maximum = iExportCount
                    ToolStripProgressBar_Export.Value = 0
                    ToolStripStatusLabel_Export.Text = Language.T(3932, "Exporting")
                    For iFor1 = 0 To iExportCount - 1
                        ' Struktur der Messungen holen
                        sFile = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iFor1)
                        'Lesen des Patienten und der Untersuchungen
                        TempPat.GetPatientInfoFromFile(sFile, bCheckSumProband, sLastName, sFirstName, dtDOB, sID, _
                                       sComment1, sComment2, sComment3, sComment4, sComment5, _
                                       boolLetterStatus, iProbandCodePage, iProbandIndex)

                        If sFirstName = "noFirstName" Then sFirstName = ""
                        If sLastName = "noLastName" Then sLastName = ""

                        If sID <> "1.3.6.1.4.1.34714.65000" Then

                            sProbandenName = StringPC2HBT(sFirstName)
                            sPatProbanLastName = StringPC2HBT(sLastName)

                            ucCodingPatID = &HFFFF
                            ' Search for existing patname in BufferProband
                            For iFor3 = 1 To iPatCounter
                                ' check if Probandname exists in buffer
                                If DateTime.Compare(rPat(iFor3).DateOfBirth, dtDOB) = 0 Then
                                    If rPat(iFor3).FirstName = sProbandenName Then
                                        If rPat(iFor3).LastName = sPatProbanLastName Then
                                            ucCodingPatID = rPat(iFor3).iCodePage
                                        End If
                                    End If
                                End If
                            Next

                            If ucCodingPatID = &HFFFF Then
                                ' Neuer Eintrag folgt => Nachname
                                bBuffer(0) = &H10
                                bBuffer(1) = &H50
                                bBuffer(2) = &H5

                                iLen = Math.Min(30, Len(sLastName))
                                For iFor3 = 1 To iLen
                                    bBuffer(2 + iFor3) = CharPC2HBT(Mid(sLastName, iFor3, 1))
                                Next
                                bBuffer(3 + iLen) = 0

                                ' Vorsicht! Es handelt sich jetzt hier um den Monat/Jahr-Eintrag
                                bBuffer(34) = CByte(dtDOB.Day)
                                bBuffer(35) = CByte(dtDOB.Month)
                                bBuffer(36) = CByte(dtDOB.Year >> 8)
                                bBuffer(37) = CByte(dtDOB.Year And &HFF)


                                ' write record to device
                                Marshal.Copy(bBuffer, 0, MyUSBIO.pWriteBuffer, 64)
                                MyUSBIO.Write(64)

                                bBuffer(2) = &H6

                                ' Der neue Eintrag folgt nun = Vorname
                                iLen = Math.Min(30, Len(sFirstName))
                                For iFor3 = 1 To iLen
                                    bBuffer(2 + iFor3) = CharPC2HBT(Mid(sFirstName, iFor3, 1))
                                Next
                                bBuffer(3 + iLen) = 0

                                Marshal.Copy(bBuffer, 0, MyUSBIO.pWriteBuffer, 64)
                                iLen = CInt(MyUSBIO.Write(64))

                                MyUSBIO.Read(64, iRet)
                                ucCodingPatID = (Marshal.ReadByte(MyUSBIO.pReadBuffer, 0) * 256) + (Marshal.ReadByte(MyUSBIO.pReadBuffer, 1))
                            End If

                            If MyUSBIO.iDeviceID = 3 Then
                                oRelPatExam = GetExaminationInfoUSB(ucCodingPatID)

                                ' A single file whose selection covers as many exams as the file
                                ' holds is sent as a whole, sorted by time. Otherwise each
                                ' selected index is sent on its own.
                                If iExportCount = 1 Then
                                    ' Only one file to export ?
                                    sTargetFile = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iFor1)
                                    oExam = TempPat.GetExaminationInfo(sFile, boolOK)
                                    If boolOK Then
                                        If iExaminationIndex.Length = oExam.iExamCount Then
                                            iError = iError Or TransferExam_USB(sTargetFile, ucCodingPatID, oRelPatExam, -1)
                                        Else
                                            ' Einzeluntersuchungenfile
                                            For iFor3 = 1 To iExaminationIndex.Length
                                                iError = iError Or TransferExam_USB(sTargetFile, ucCodingPatID, oRelPatExam, iExaminationIndex(iFor3 - 1))
                                            Next
                                        End If
                                    End If
                                Else
                                    ' In a batch, every file is sent whole, sorted by time.
                                    sTargetFileName = GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iFor1)
                                    iError = iError Or TransferExam_USB(sTargetFileName, ucCodingPatID, oRelPatExam, -1)
                                End If

                            End If
                        End If

                        If MyUSBIO.iDeviceID = cUSBDeviceID Then
                            ToolStripProgressBar_Export.Value = iFor1 + 1
                            ToolStripStatusLabel_ExportCount.Text = Str(iFor1 + 1) & "/" & Str(iExportCount)
                        End If
                        Application.DoEvents()
                    Next

                    If MyUSBIO.iDeviceID = 3 AndAlso Not bOK Then
                        bOK = USB_EnableTimerIrq()
                    End If

                    bBuffer(0) = &H10
                    bBuffer(1) = &H50
                    ' Untersuchungsübertragung beendet
                    bBuffer(2) = &H7

                    Marshal.Copy(bBuffer, 0, MyUSBIO.pWriteBuffer, 3)
                    MyUSBIO.Write(64)
                    MyUSBIO.Read(64, iRet)
                End If
            End If

            ' Re-enables the timer if no branch above did, for example for devices other than 3.
            If Not bOK Then
                bOK = USB_EnableTimerIrq()
            End If

            ' The connection is closed and the watchdog stopped, so the next export connects again
            ' through the ping.
            MyUSBIO.CloseUSB()
            MyUSBIO.tmr_Watchdog.Enabled = False

            If MyUSBIO.iDeviceID = cUSBDeviceID Then
                ToolStripProgressBar_Export.Value = 0
                ToolStripStatusLabel_ExportCount.Text = ""
                ToolStripStatusLabel_Export.Text = ""

            End If
        End If

        Me.Cursor = Cursors.Arrow


        ' A single message covers every exam that returned a nonzero flag.
        If iError <> 0 Then
            MessageBox.Show(Language.T(3937, "Some examinations could not be transferred."), Language.T(3421, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Serial control-unit export. It opens the port named in settings at 115200 baud, 8 data bits,
    ''' one stop bit and no handshake, then waits for the device's sync byte. It reads the device's
    ''' command and, for command 3, transfers patient data. Exceptions after the port opens are
    ''' reported, and the port is then closed and OK re-enabled.
    ''' </summary>
    Private Sub ExportHandbedienteil()
        Dim ucDeviceName As Byte,
            ucLastObj As Byte,
            ucValue As Byte,
            iProgress As Integer

        ' Aktiontyp bearbeiten
        '-------------------------------------------------------------

        Me.Cursor = Cursors.WaitCursor
        OK_Button.Enabled = False

        SerialPort_Export.BaudRate = 115200
        SerialPort_Export.DataBits = 8
        SerialPort_Export.Handshake = Handshake.None
        SerialPort_Export.StopBits = StopBits.One
        SerialPort_Export.PortName = Main.GLB_Settings.sSerialPort

        ' The 10-second timeout gives the user time to start the transfer on the device. Later
        ' helpers shorten it.
        SerialPort_Export.ReadTimeout = 10000
        ToolStripStatusLabel_Export.Text = Language.T(3930, "Waiting for connection")

        Application.DoEvents()
        SerialPort_Export.Open()                             ' Connect to device

        ' A read that times out after the sync ends the export here, and the port is closed below.
        Try
            ' Evaluate which selection is done
            If Not HHU_SyncPCTrans(ucDeviceName, ucLastObj) Then

                ' HHU_SyncPCTrans returns success only after setting ucLastObj to &HA5, so on that
                ' path the command is always read.
                Select Case ucLastObj
                    Case 0, &HA5, &HA6
                        HHU_ReadCommand(ucValue, iProgress)                 ' read command from device
                End Select

                ' Command 3 transfers patient data, &H81 is accepted without action, and any other
                ' value shows a message.
                Select Case ucValue
                    Case &H3
                        ' transfer patientdata
                        HHU_TransPatientData(ucDeviceName)

                    Case &H81
                        ' real time data

                    Case Else

                        MessageBox.Show(Language.T(3904, "Wrong selection"))

                End Select
            End If
        Catch ex As Exception
            PatientDataManagement.ExceptionMessage(ex, "Export to control unit failed", True)
        End Try

        SerialPort_Export.Close()
        OK_Button.Enabled = True
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Sends the selected patients over the serial link: first the patient count, then for each
    ''' file the number of its 256-byte parts for this device. Next come a 128-byte patient record
    ''' built from the file header and then those parts. Each file is read twice, once to count and
    ''' once to send. The transfer stops after the first patient with an unechoed byte.
    ''' </summary>
    Private Sub HHU_TransPatientData(ByVal bDeviceID As Byte)
        Dim bOK As Integer
        Dim bBuffer80(1) As Byte, bBuf As Byte
        Dim bBufferPat() As Byte, bBufferHeader() As Byte

        Dim binreader As BinaryReader, length As Integer

        Dim subStrm As FileStream

        Dim sFilePath As String
        Dim iMaxProgress As Integer, iProgress As Integer
        Dim iPatDataFileLen As Integer
        Dim iDeviceDataLen As Integer
        Dim boolTransferOK As Boolean = True

        ' Aktiontyp TransPatientData bearbeiten
        '-------------------------------------------------------------
        bOK = SerialPort_Export.Read(bBuffer80, 0, 1)     ' Anwortet mit 80
        ' Anzahl der zu Übertragenden Patientensaetze aus Verzeichnis auslesen:

        iMaxProgress = sPatientfiles.Length    ' Anzahl zu exportierender Patienten
        ' Counts are sent high byte first, so 300 patients go out as 1 and 44.
        boolTransferOK = HHU_TransByte(CByte(iMaxProgress \ 256 And &HFF)) And boolTransferOK     ' Übertrage HighByte
        boolTransferOK = HHU_TransByte(CByte(iMaxProgress Mod 256)) And boolTransferOK           ' Übertrage LowByte

        ToolStripStatusLabel_Export.Text = Language.T(3932, "Exporting")

        ToolStripProgressBar_Export.Value = 0
        ToolStripProgressBar_Export.Maximum = iMaxProgress

        For iProgress = 1 To iMaxProgress
            sFilePath = Main.GLB_Settings.OcuDB(Main.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(iProgress - 1)

            If File.Exists(sFilePath) Then
                subStrm = New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
                binreader = New BinaryReader(subStrm)

                ' A file starts with a 1024-byte header followed by blocks. A block's first 256
                ' bytes hold its size in 256-byte units at byte 6 and its device at byte 9.
                iPatDataFileLen = binreader.BaseStream.Length

                'Lese Header aus File
                bBufferHeader = binreader.ReadBytes(1024)
                iPatDataFileLen = iPatDataFileLen - 1024
                iDeviceDataLen = 0

                ' lese spezifische Länge aus prüfen auf U 87 / U17
                Do While iPatDataFileLen > 0
                    ' first part of file block
                    bBufferPat = binreader.ReadBytes(256)
                    iPatDataFileLen = iPatDataFileLen - 256

                    ' evaluate size of file block
                    bBuf = bBufferPat(6)
                    ' Example: size 3 means 512 more bytes follow the first part, and if byte 9
                    ' matches the device, 3 is added to the count.
                    length = (bBuf - 1) * 256
                    If bBufferPat(9) = bDeviceID Then
                        iDeviceDataLen = iDeviceDataLen + bBuf
                    End If
                    bBufferPat = binreader.ReadBytes(length)
                    iPatDataFileLen = iPatDataFileLen - length
                Loop
                binreader.Close()
                subStrm.Close()

                ' Übertrage Anzahl der Vorsätze für ein Device
                boolTransferOK = HHU_TransByte(CByte(iDeviceDataLen \ 256 And &HFF)) And boolTransferOK    ' Übertrage HighByte
                boolTransferOK = HHU_TransByte(CByte(iDeviceDataLen Mod 256)) And boolTransferOK           ' Übertrage LowByte
                ' The patient record is built from the header read in the first pass.
                boolTransferOK = HHU_TransPatSet(bBufferHeader) And boolTransferOK

                subStrm = New FileStream(sFilePath, FileMode.Open, FileAccess.Read)
                binreader = New BinaryReader(subStrm)

                iPatDataFileLen = binreader.BaseStream.Length
                'Lese Header aus File
                bBufferPat = binreader.ReadBytes(1024)
                iPatDataFileLen = iPatDataFileLen - 1024
                Do While iPatDataFileLen > 0
                    ' first part of file block
                    bBufferPat = binreader.ReadBytes(256)
                    iPatDataFileLen = iPatDataFileLen - 256

                    ' evaluate size of file block
                    bBuf = bBufferPat(6)
                    length = (bBuf - 1) * 256
                    ' Matching blocks are sent part by part, each 256-byte part through
                    ' HHU_TransSet. Other blocks are skipped by reading past them.
                    If bBufferPat(9) = bDeviceID Then
                        boolTransferOK = HHU_TransSet(bBufferPat) And boolTransferOK
                        bBuf = bBuf - 1
                        Do While bBuf > 0
                            bBufferPat = binreader.ReadBytes(256)
                            iPatDataFileLen = iPatDataFileLen - 256
                            bBuf = bBuf - 1
                            boolTransferOK = HHU_TransSet(bBufferPat) And boolTransferOK
                        Loop

                    Else
                        bBufferPat = binreader.ReadBytes(length)
                        iPatDataFileLen = iPatDataFileLen - length

                    End If

                Loop
                binreader.Close()
                subStrm.Close()

            End If

            ' Progress counts patients, including files that no longer exist.
            ToolStripProgressBar_Export.Value = iProgress
            Application.DoEvents()
            ' A byte the device did not echo ends the transfer after this patient.
            If Not boolTransferOK Then Exit For
        Next

        ToolStripStatusLabel_Export.Text = ""
        ToolStripProgressBar_Export.Value = 0
        If Not boolTransferOK Then
            MessageBox.Show(Language.T(3937, "Some examinations could not be transferred."), Language.T(3421, "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' Filters a header byte for the control unit. Letters and digits stay. Umlauts, in either the
    ''' bracket codes or the listed DOS code page values, become the bracket codes. '.', space, 0,
    ''' &amp;HFF and 166 to 223 stay, and every other byte becomes '-'.
    ''' </summary>
    Private Function HHU_CheckLetter(ByVal c As Byte) As Byte
        Select Case c
            Case Asc("0") To Asc("9"), Asc("A") To Asc("Z"), Asc("a") To Asc("z")
                HHU_CheckLetter = c
            Case Asc("["), 142          ' Ä (DOS code page)
                HHU_CheckLetter = Asc("[")
            Case Asc("\"), 153          ' Ö (DOS code page)
                HHU_CheckLetter = Asc("\")
            Case Asc("]"), 154          ' Ü (DOS code page)
                HHU_CheckLetter = Asc("]")
            Case Asc("{"), 132          ' ä (DOS code page)
                HHU_CheckLetter = Asc("{")
            Case Asc("|"), 148          ' ö (DOS code page)
                HHU_CheckLetter = Asc("|")
            Case Asc("}"), 129          ' ü (DOS code page)
                HHU_CheckLetter = Asc("}")
            Case Asc("."), &HFF, 0, Asc(" ")
                HHU_CheckLetter = c
            Case 166 To 223
                HHU_CheckLetter = c
            Case Else
                HHU_CheckLetter = Asc("-")
        End Select

    End Function

    ''' <summary>
    ''' Title-cases text: the first character and each one after a space become upper case, and the
    ''' others become lower case. Characters with codes 166 and above are left as they are. For
    ''' example, 'ABC DEF' becomes 'Abc Def'.
    ''' </summary>
    Private Function HHU_GrKlein(sTxt As String) As String
        Dim wort As Boolean
        Dim zeiger As Integer
        Dim char1 As Char

        HHU_GrKlein = ""
        wort = False

        For zeiger = 1 To sTxt.Length
            char1 = Mid(sTxt, zeiger, 1)
            If char1 = " " Then
                wort = True
                GoTo Weiter
            End If

            If zeiger = 1 Then wort = True

            ' A character at 166 or above neither changes case nor uses up the word start, so the
            ' next character is still capitalised.
            If Asc(char1) < 166 Then
                If wort = True Then
                    char1 = UCase(char1)
                    wort = False
                Else
                    char1 = LCase(char1)
                End If
            End If
Weiter:
            HHU_GrKlein = HHU_GrKlein & char1
        Next

    End Function

    ''' <summary>
    ''' Builds and sends the 128-byte patient record. Unused bytes are &amp;HFF, bytes 0 and 1 come
    ''' from header offsets 100 and 101, and the title-cased last and first names go to 10 to 39 and
    ''' 40 to 69. The birth date goes to 70 to 73. Returns False when any byte was not echoed.
    ''' </summary>
    Private Function HHU_TransPatSet(ByVal bPatHeader() As Byte) As Boolean
        Dim bBuffer(128) As Byte, bBuf As Byte
        Dim i As Integer
        Dim HHUPatBuf As String = "" ' Zusammenstellung des Patientennamens
        Dim sBuffer As String = ""
        Dim bOK As Boolean

        ' buffer
        bOK = True  ' Annahme kein Fehler
        'Initialisiere Datenstruktur (Hier Wird angenommen kein Untersuchungsfehler)
        For i = 0 To 127
            bBuffer(i) = &HFF
        Next ' FOR
        bBuffer(0) = bPatHeader(100)     ' Patient_OK
        bBuffer(1) = bPatHeader(101)     ' Language-Code

        ' Lese Namen aus File

        For i = 0 To 29
            ' The names are fixed 30-byte fields at header offsets 4 and 34. Every filtered byte
            ' yields one character and HHU_GrKlein keeps the length, so the Mid calls below always
            ' find 30 characters.
            HHUPatBuf = HHUPatBuf & Chr(HHU_CheckLetter(bPatHeader(4 + i)))
        Next ' FOR

        ' Lese Vornamen aus File
        sBuffer = ""

        For i = 0 To 29
            sBuffer = sBuffer & Chr(HHU_CheckLetter(bPatHeader(34 + i)))
        Next ' FOR

        ' Übertrage Patientendaten
        HHUPatBuf = HHU_GrKlein(HHUPatBuf) ' Nachnamen in Gross/Kleinschreibweise umwandeln
        sBuffer = HHU_GrKlein(sBuffer) ' Vornamen in Gross/Kleinschreibweise umwandeln

        For i = 0 To 29
            bBuffer(10 + i) = CByte(Asc(Mid(HHUPatBuf, i + 1, 1)))
            bBuffer(40 + i) = CByte(Asc(Mid(sBuffer, i + 1, 1)))
        Next ' FOR

        ' Lese Datum aus File
        HHUPatBuf = ""

        ' The date text comes from header offsets 64 to 74, and only digits are kept, so
        ' separators drop out.
        For i = 1 To 11
            bBuf = bPatHeader(63 + i)
            If bBuf > Asc("/") And bBuf < Asc(":") Then
                HHUPatBuf = HHUPatBuf & Chr(bBuf)
            End If
        Next ' FOR

        ' Übertrage Datum in Buffer

        sBuffer = Mid(HHUPatBuf, 1, 2)
        ' Digits 1-2 give the day and digits 3-4 the month. For the year, digits 5-6 are added to
        ' 100 times digits 7-8, with 19 used when digits 7-8 are 0 or missing. Val of an empty Mid
        ' gives 0, so a short date does not throw here.
        bBuffer(70) = CByte(Val(sBuffer))
        sBuffer = Mid(HHUPatBuf, 3, 2)
        bBuffer(71) = CByte(Val(sBuffer))
        sBuffer = Mid(HHUPatBuf, 5, 2)
        Dim iJahr As Integer = CInt(Val(sBuffer))
        sBuffer = Mid(HHUPatBuf, 7, 2)
        Dim iJahrhundert As Integer = CInt(Val(sBuffer))
        If iJahrhundert = 0 Then
            iJahrhundert = 19
        End If

        iJahr = iJahr + iJahrhundert * 100

        ' The year is stored high byte first in bytes 72 and 73.
        bBuffer(72) = CByte((iJahr >> 8) And &HFF)
        bBuffer(73) = CByte(iJahr And &HFF)

        ' Übertraege Buffer
        For i = 0 To 127
            ' All 128 bytes are sent, even when a byte's echo does not match; a mismatch makes
            ' the result False.
            If Not HHU_TransByte(bBuffer(i)) Then bOK = False ' ACK
        Next ' FOR

        Return bOK

    End Function

    ''' <summary>
    ''' Sends one byte and reads one byte back, making a second attempt when the read times out
    ''' after 400 ms. Returns True when the byte read equals the byte sent.
    ''' </summary>
    Private Function HHU_TransByte(ByVal b As Byte) As Boolean
        Dim iret As Boolean
        Dim bOK As Boolean
        Dim i As Integer
        Dim retbuff(1) As Byte, sendbuff(1) As Byte
        '-------------------------------------------------------
        ' Hinweis HHU-Checksumme wird nicht uebertragen
        ' Hinweis HHU:ACK kommt innerhalb 300 ms sonst repeat
        bOK = True
        iret = True

        sendbuff(0) = b
        SerialPort_Export.ReadTimeout = 400

        For i = 0 To 1
            Try
                SerialPort_Export.Write(sendbuff, 0, 1)
                SerialPort_Export.Read(retbuff, 0, 1)
                iret = False
            Catch ex As Exception
                PatientDataManagement.ExceptionMessage(ex, "HHU_Transbyte Readerror", False)
                iret = True
            End Try


            If iret = False Then
                Exit For
            End If
        Next

        If retbuff(0) <> b Then
            ' Corrupt data
            bOK = False
        End If

        Return bOK

    End Function

    ''' <summary>
    ''' Sends only the second half of a 256-byte part, bytes 128 to 255. It stops at the first byte
    ''' that is not echoed, and the rest of that part is then skipped.
    ''' </summary>
    Private Function HHU_TransSet(ByVal bBuffer256() As Byte) As Boolean
        Dim i As Integer
        Dim bOK As Boolean

        bOK = True

        For i = 0 To 127
            If bOK = True Then
                bOK = HHU_TransByte(bBuffer256(i + 128))
            End If

        Next
        Return bOK
    End Function

    ''' <summary>
    ''' Reads four bytes and echoes each one: the command, one byte that is not kept, and the count
    ''' high and low. With the 40 ms timeout, a silent device makes Read throw, and
    ''' ExportHandbedienteil catches that.
    ''' </summary>
    Private Sub HHU_ReadCommand(ByRef bCommand As Byte, ByRef iCount As Integer)
        Dim bBuffer As Byte() = New Byte(1) {}

        SerialPort_Export.ReadTimeout = 40
        SerialPort_Export.Read(bBuffer, 0, 1)
        bCommand = bBuffer(0)

        SerialPort_Export.Write(bBuffer, 0, 1)
        SerialPort_Export.Read(bBuffer, 0, 1)
        SerialPort_Export.Write(bBuffer, 0, 1)
        SerialPort_Export.Read(bBuffer, 0, 1)
        iCount = bBuffer(0) * 256
        SerialPort_Export.Write(bBuffer, 0, 1)
        SerialPort_Export.Read(bBuffer, 0, 1)
        iCount = iCount + bBuffer(0)
        SerialPort_Export.Write(bBuffer, 0, 1)

    End Sub

    ''' <summary>
    ''' Reads bytes until the device sends one of the sync codes &amp;HA5, &amp;HA6 or &amp;HA7. It
    ''' answers &amp;H5A and returns the matching device ID, and other bytes are ignored. Returns
    ''' True on error, i.e. when a read times out, and False once synced.
    ''' </summary>
    Private Function HHU_SyncPCTrans(ByRef bDeviceID As Byte,
                                     ByRef bLastByte As Byte) As Boolean
        Dim bOK As Integer,
            bRXBuffer As Byte() = New Byte(1) {},
            bTXBuffer As Byte() = New Byte(1) {}
        Dim bError As Boolean

        bError = False
        Try
            Do
                bOK = SerialPort_Export.Read(bRXBuffer, 0, 1)
                bLastByte = bRXBuffer(0)

                If bRXBuffer(0) = &HA5 Then
                    bDeviceID = &H13 ' 19
                    bTXBuffer(0) = &H5A
                    SerialPort_Export.Write(bTXBuffer, 0, 1)
                    bLastByte = &HA5
                End If

                If bRXBuffer(0) = &HA6 Then
                    bDeviceID = &H10 ' 16
                    bTXBuffer(0) = &H5A
                    SerialPort_Export.Write(bTXBuffer, 0, 1)
                    bLastByte = &HA5
                End If

                If bRXBuffer(0) = &HA7 Then
                    bDeviceID = &H19 ' 25
                    bTXBuffer(0) = &H5A
                    SerialPort_Export.Write(bTXBuffer, 0, 1)
                    bLastByte = &HA5
                End If

            Loop While bLastByte <> &HA5

        Catch ex As Exception
            PatientDataManagement.ExceptionMessage(ex, "HHU_SyncPCTrans failed", False)
            bError = True
        End Try

        Return bError

    End Function

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Folder mode browses for a folder, and U12 mode asks for a file name prefilled from the
    ''' current text. The dialog result is not checked: any non-empty path the dialog holds
    ''' afterwards is taken, and OK is enabled without validating it again.
    ''' </summary>
    Private Sub Button_PathSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_PathSelect.Click
        Dim sPath As String

        If RadioButton_Folder.Checked Then ' Ordnerwahl
            FolderBrowserDialog.SelectedPath = Main.GLB_Settings.sImportExportPath
            FolderBrowserDialog.ShowDialog()

            sPath = FolderBrowserDialog.SelectedPath
            Application.DoEvents()

            If Not sPath = "" Then
                TextBox_Path.Text = sPath
                OK_Button.Enabled = True
            End If
        End If
        If RadioButton_U12.Checked Then ' U12-Datei wählen
            SaveFileDialog.InitialDirectory = Main.GLB_Settings.sImportExportPath
            SaveFileDialog.FileName = Path.GetFileName(TextBox_Path.Text)
            SaveFileDialog.ShowDialog()
            sPath = SaveFileDialog.FileName
            Application.DoEvents()

            If Not sPath = "" Then
                TextBox_Path.Text = sPath
                OK_Button.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' The start number applies only to anonymous export, so its label and field follow the
    ''' checkbox.
    ''' </summary>
    Private Sub AnonymEnableLogic()
        Label_AnonymStart.Enabled = CheckBox_ArnoNym.Checked
        TextBox_AnonymStart.Enabled = CheckBox_ArnoNym.Checked
    End Sub

    Private Sub CheckBox_ArnoNym_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_ArnoNym.CheckedChanged
        AnonymEnableLogic()
    End Sub
End Class
