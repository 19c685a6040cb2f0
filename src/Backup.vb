' Builds a Windows Forms dialog that backs up patient files from the active database's data folder
' into a TOPO.DAT / TOPO.BMP folder pair, and restores such a folder pair back into the database.
' Backup walks the shared sPatientfiles list and merges each file into the target folder through
' TempPat. It then clears the source file's Archive attribute so a later "changed only" run can
' skip it. Restore runs in two passes. ImportPatientPath first fills aPatientList, sImportPath and
' sImportBMPPath, which ImportFromPath then uses to merge or create patient files and tblPatient
' rows, before rebuilding tblExamination from each file's examination list. BackupState links the
' running export loop to the Cancel button.
Imports System.IO
Imports System.Data.OleDb

Public Class Backup

    ''' <summary>
    ''' Folder shown in the path box when the form loads; the caller sets it before showing the
    ''' form.
    ''' </summary>
    Public sBackupFolder As String
    ''' <summary>
    ''' Patient file names relative to the active database's main data path, read by
    ''' ExportToPathBackup through a 0-based index; the caller must fill it before a backup runs.
    ''' </summary>
    Public Shared sPatientfiles() As String
    ''' <summary>
    ''' When set, Load locks the form into a full backup with bitmaps, and Shown starts that backup
    ''' without user input.
    ''' </summary>
    Public boolAutoBackup As Boolean = False
    ''' <summary>
    ''' Patient headers read from the backup folder, used 1-based: index 0 is never filled, and
    ''' ImportPatientPath grows the array one slot per accepted file.
    ''' </summary>
    Private aPatientList(1) As TempPat.Proband
    Private iPatientCount As Integer
    ''' <summary>
    ''' Full path of the TOPO.DAT folder being restored; ImportPatientPath sets it and
    ''' ImportFromPath joins it with each patient file name as the merge source.
    ''' </summary>
    Private sImportPath As String = ""
    ''' <summary>
    ''' Sibling TOPO.BMP folder of sImportPath, passed to MergePatFile as the bitmap source during
    ''' restore.
    ''' </summary>
    Private sImportBMPPath As String = ""

    ''' <summary>
    ''' Button_Backup_Click sets WORKING, and the export loop stops once it sees anything else;
    ''' Button_Cancel_Click sets PENDING, which closes the form when idle or ends a running export
    ''' after the current file.
    ''' </summary>
    Private BackupState As BackupStateEnum = BackupStateEnum.STATE_PENDING
    Enum BackupStateEnum
        STATE_PENDING
        STATE_WORKING
    End Enum

    ''' <summary>
    ''' Localizes the captions and fills the path and free-space labels; CalculateFreeSpace also
    ''' enables or disables the Save and Restore buttons, depending on whether the folder exists.
    ''' </summary>
    Private Sub Backup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Language.T(3201, "Backup")
        Me.GroupBox_Backup.Text = Language.T(3201, "Backup")
        Me.RadioButton_AllData.Text = Language.T(3203, "Save all data")
        Me.RadioButton_ChangedData.Text = Language.T(3204, "Changed and new data only")
        Me.CheckBox_IncludeCCD.Text = Language.T(3205, "Including Bitmaps")
        Me.Button_Backup.Text = Language.T(3206, "Save")

        Me.GroupBox_Restore.Text = Language.T(3210, "Restore")
        Me.Button_Restore.Text = Language.T(3210, "Restore")

        Me.Label_BackupPath.Text = Language.T(3211, "Backup directory") & ":"
        Me.Button_Cancel.Text = Language.T(1761, "Cancel")
        Me.TextBox_BackupPath.Text = sBackupFolder
        Me.Label_FreeSpace.Text = Language.T(3212, "Free") & ":   " & CalculateFreeSpace(Me.TextBox_BackupPath.Text)
        Me.ToolStripStatusLabel_Backup.Text = ""
        ' Automatic mode hides restore and forces a full backup that includes bitmaps, and locks
        ' both the changed-only option and the folder choice, so the run started from Backup_Shown
        ' cannot be narrowed.
        If boolAutoBackup Then
            Me.GroupBox_Restore.Visible = False
            Me.RadioButton_AllData.Checked = True
            Me.RadioButton_ChangedData.Checked = False
            Me.CheckBox_IncludeCCD.Checked = True
            Me.RadioButton_ChangedData.Enabled = False
            Me.Button_BackupPath.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns a display string for the free space on the drive that holds sPath, or "n/a" when the
    ''' path is empty, the folder is missing, no drive root matches, or the free space is zero.
    ''' Setting the button states here is a side effect that callers rely on.
    ''' </summary>
    Private Function CalculateFreeSpace(ByVal sPath As String) As String
        Dim iFreeSpace As Long
        Dim sUnit As String = "n/a"
        iFreeSpace = -1

        ' With an empty path the buttons are left in whatever state they already had.
        If sPath <> "" Then
            Dim DI As DirectoryInfo = New DirectoryInfo(sPath)
            Dim dList() As System.IO.DriveInfo = System.IO.DriveInfo.GetDrives
            Dim d As System.IO.DriveInfo

            If DI.Exists Then
                Me.Button_Backup.Enabled = True
                Me.Button_Restore.Enabled = True
                For Each d In dList
                    ' The drive is found by comparing root strings, for example "C:\" against the
                    ' folder's root "C:\"; if nothing matches, iFreeSpace stays -1 and the result
                    ' is "n/a".
                    If d.RootDirectory.ToString = DI.Root.ToString Then
                        iFreeSpace = d.AvailableFreeSpace
                    End If
                Next

                ' The largest unit reached is used, with the exact byte count in brackets; for
                ' example 1,610,612,736 bytes is at least 1073741824 (1024^3), giving "1.5 GB
                ' (1,610,612,736 Bytes)".
                If iFreeSpace > 0 Then
                    If iFreeSpace >= 1073741824 Then
                        sUnit = Format(iFreeSpace / 1073741824, "##.## GB") & " (" & Format(iFreeSpace, "###,###,###,###,###") & " Bytes)"
                    ElseIf iFreeSpace >= 1048576 Then
                        sUnit = Format(iFreeSpace / 1048576, "##.## MB") & " (" & Format(iFreeSpace, "###,###,###,###,###") & " Bytes)"
                    ElseIf iFreeSpace >= 1024 Then
                        sUnit = Format(iFreeSpace / 1024, "##.## KB") & " (" & Format(iFreeSpace, "###,###,###,###,###") & " Bytes)"
                    Else
                        sUnit = Format(iFreeSpace, "") & "Byte (" & Format(iFreeSpace, "") & " Bytes)"
                    End If
                End If
            Else
                Me.Button_Backup.Enabled = False
                Me.Button_Restore.Enabled = False
            End If
        End If
        CalculateFreeSpace = sUnit
    End Function

    ''' <summary>
    ''' When idle the dialog closes. During an export, the DoEvents call in the export loop lets
    ''' this click run; it only resets the state, and the loop ends after the current file. The form
    ''' is then closed by Button_Backup_Click.
    ''' </summary>
    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        If BackupState = BackupStateEnum.STATE_PENDING Then
            Me.Close()
        End If
        BackupState = BackupStateEnum.STATE_PENDING

    End Sub

    Private Sub Button_BackupPath_Click(sender As Object, e As EventArgs) Handles Button_BackupPath.Click
        Dim s As String

        ' The dialog opens at the shared import/export path, not at the folder currently in the
        ' text box.
        FolderBrowserDialog.SelectedPath = GLB_Settings.sImportExportPath
        FolderBrowserDialog.ShowDialog()
        s = FolderBrowserDialog.SelectedPath
        Windows.Forms.Application.DoEvents()

        ' An empty selection keeps the previous path, but free space and button states are
        ' recomputed either way.
        If s <> "" Then
            Me.TextBox_BackupPath.Text = s
        End If
        Me.Label_FreeSpace.Text = Language.T(3212, "Free") & ":   " & CalculateFreeSpace(Me.TextBox_BackupPath.Text)
    End Sub

    ''' <summary>
    ''' Clicking the path box opens the same folder dialog, so the path is chosen through the dialog
    ''' rather than typed.
    ''' </summary>
    Private Sub TextBox_BackupPath_Click(sender As Object, e As EventArgs) Handles TextBox_BackupPath.Click
        Button_BackupPath_Click(sender, e)
    End Sub

    ''' <summary>
    ''' The state must be WORKING before the export starts, or the loop's cancel check would stop it
    ''' after the first file.
    ''' </summary>
    Private Sub Button_Backup_Click(sender As Object, e As EventArgs) Handles Button_Backup.Click
        BackupState = BackupStateEnum.STATE_WORKING
        ExportToPathBackup(Me.TextBox_BackupPath.Text, Language.T(3962, "Exporting"))
        Me.Close()
    End Sub

    Private Sub Button_Restore_Click(sender As Object, e As EventArgs) Handles Button_Restore.Click
        ' Restore never checks BackupState, so Cancel is disabled rather than left with no effect
        ' during the import.
        Me.Button_Cancel.Enabled = False
        ImportFromPath(Me.TextBox_BackupPath.Text)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Restores a backup into the active database. Pass one matches each backup patient against
    ''' tblPatient and either merges into the existing file or adds a new row and file. Pass two
    ''' reloads tblPatient and, for each row whose FileName equals a backup file name, rebuilds its
    ''' tblExamination rows from the patient file.
    ''' </summary>
    Private Sub ImportFromPath(ByVal sPath As String)
        Dim boolFlagFirst As Boolean
        Dim DataSet As New DataSet()

        Dim DataTable As DataTable
        Dim DataRow As DataRow
        Dim Command As OleDbCommand
        Dim i As Integer
        Dim iExamID As Integer = -1
        Dim iP As Integer
        Dim dt As Integer

        ' Fills aPatientList and iPatientCount and sets sImportPath and sImportBMPPath; if the
        ' TOPO.DAT folder does not exist, the count keeps its previous value.
        ImportPatientPath(sPath, aPatientList, iPatientCount)
        ToolStripProgressBar_Backup.Maximum = iPatientCount
        ToolStripProgressBar_Backup.Value = 0
        ToolStripStatusLabel_Backup.Text = Language.T(3912, "Copy Patient data")
        Windows.Forms.Application.DoEvents()

        Dim sFileName As String = ""
        Dim n1 As Integer = 0

        ' With no patients found, the database is not opened and only the progress display is
        ' reset.
        If iPatientCount > 0 Then
            Dim sConnString As String = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
            Dim Connection As OleDbConnection = New OleDbConnection(sConnString)
            Dim dataAdapter As OleDbDataAdapter = New OleDbDataAdapter("SELECT * FROM tblPatient", Connection)
            Dim cmdBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(dataAdapter)

            Dim bolFoundPatient As Boolean

            Dim sBDTyp As Byte
            Dim sExternalID As String
            Dim sLastName As String
            Dim sFirstName As String
            Dim dDateBirth As Date
            Dim oSex As Object
            Dim bSex As Byte
            Dim sComment1 As String
            Dim sComment2 As String
            Dim sComment3 As String
            Dim sComment4 As String
            Dim sComment5 As String
            Dim iFlags As Integer
            Dim iCodePage As Integer
            Dim bCreateNewFile As Boolean

            ' dataSet and DataSet are the same variable, since Visual Basic names are not
            ' case-sensitive; the same holds for datarow and DataRow below.
            dataAdapter.Fill(dataSet, "tblPatient")
            DataTable = dataSet.Tables("tblPatient")

            For i = 1 To iPatientCount
                ' Entries with both names empty are skipped entirely, but the progress bar still
                ' advances.
                If aPatientList(i).LastName <> "" Or aPatientList(i).FirstName <> "" Then
                    bolFoundPatient = False
                    For Each datarow In DataTable.Rows()
                        oSex = datarow.Item("Sex")
                        sBDTyp = Val(oSex.ToString)
                        oSex = datarow.Item("LastName")
                        sLastName = oSex.ToString
                        oSex = datarow.Item("FirstName")
                        sFirstName = oSex.ToString

                        dDateBirth = datarow.Item("DateOfBirth")
                        oSex = datarow.Item("ExternalID")
                        sExternalID = oSex.ToString
                        ' A patient counts as already present only if last name, first name,
                        ' ExternalID and date of birth all match exactly; any difference leads to
                        ' a new row and a new file.
                        If sLastName = aPatientList(i).LastName And sFirstName = aPatientList(i).FirstName And sExternalID = aPatientList(i).Id And dDateBirth = aPatientList(i).DateOfBirth Then
                            bolFoundPatient = True
                            oSex = datarow.Item("FileName")
                            sFileName = oSex.ToString
                        End If
                        If bolFoundPatient Then
                            Exit For
                        End If
                    Next

                    If bolFoundPatient Then
                        ' A matching row whose file is missing from the data folder gets no merge
                        ' and no new row, so that patient's data is not restored.
                        If File.Exists(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName) Then
                            ' Sind vorhanden, deshalb 

                            ' name.mdb name.mdb path bmp (zip) www

                            TempPat.MergePatFile(sImportPath & "\" & aPatientList(i).FileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sImportBMPPath,
                                                 GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath,
                                                 Nothing, True, False, False, False,
                                                 "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                            n1 = n1 + 1
                        End If
                    Else
                        ' neu ins Verzeichnis kopieren und DB einfügen

                        bSex = aPatientList(i).bSex
                        iCodePage = aPatientList(i).iCodePage
                        iFlags = aPatientList(i).iFlags
                        sLastName = aPatientList(i).LastName
                        sFirstName = aPatientList(i).FirstName
                        sExternalID = aPatientList(i).Id
                        sComment1 = aPatientList(i).sComment1
                        sComment2 = aPatientList(i).sComment2
                        sComment3 = aPatientList(i).sComment3
                        sComment4 = aPatientList(i).sComment4
                        sComment5 = aPatientList(i).sComment5
                        dDateBirth = aPatientList(i).DateOfBirth

                        ' GetHashFileName sets sFileName; when it returns True, no new file is
                        ' generated here. The merge below then only runs if a file of that name
                        ' already exists.
                        bCreateNewFile = TempPat.GetHashFileName(sFileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\",
                                                                 sLastName, sFirstName, dDateBirth, sExternalID)
                        datarow = DataTable.NewRow
                        datarow.Item("Sex") = bSex
                        ' Empty strings are skipped, so the columns keep the values the new row
                        ' had by default.
                        If Len(sLastName) <> 0 Then datarow.Item("LastName") = sLastName
                        If Len(sFirstName) <> 0 Then datarow.Item("FirstName") = sFirstName
                        datarow.Item("DateOfBirth") = dDateBirth
                        If Len(sExternalID) <> 0 Then datarow.Item("ExternalID") = sExternalID
                        If Len(sComment1) <> 0 Then datarow.Item("Comment1") = sComment1
                        If Len(sComment2) <> 0 Then datarow.Item("Comment2") = sComment2
                        If Len(sComment3) <> 0 Then datarow.Item("Comment3") = sComment3
                        If Len(sComment4) <> 0 Then datarow.Item("Comment4") = sComment4
                        If Len(sComment5) <> 0 Then datarow.Item("Comment5") = sComment5
                        datarow.Item("FileName") = sFileName
                        DataTable.Rows.Add(datarow)

                        If Not bCreateNewFile Then
                            TempPat.GeneratePatientFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, bSex, sLastName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, dDateBirth, iFlags, iCodePage)
                        End If
                        If File.Exists(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName) Then
                            ' Sind vorhanden, deshalb 

                            ' name.mdb name.mdb path bmp (zip) www
                            TempPat.MergePatFile(sImportPath & "\" & aPatientList(i).FileName, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, sImportBMPPath,
                                                 GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath,
                                                 Nothing, True, False, False, False,
                                                 "", False, False, TempPat.MergePatAuditLogMode.NoLog)
                            n1 = n1 + 1

                        End If

                    End If
                End If
                ToolStripProgressBar_Backup.Value = i
            Next i
            ' Writes the added rows to the database through the insert command that
            ' OleDbCommandBuilder builds from the SELECT * query.
            dataAdapter.Update(DataSet, "tblPatient")

            ' Untersuchungsdaten nacheintragen
            ToolStripStatusLabel_Backup.Text = Language.T(3913, "Import examination data to database")
            Windows.Forms.Application.DoEvents()
            ' The table is cleared and filled again so that the rows just added are read back with
            ' their InternalID for the examination pass.
            DataSet.Clear()
            dataAdapter.Fill(DataSet, "tblPatient")
            DataTable = DataSet.Tables("tblPatient")
            ToolStripProgressBar_Backup.Maximum = DataTable.Rows.Count
            ToolStripProgressBar_Backup.Value = 0
            '=============================================
            'Untersuchungsdaten
            Dim exam As TempPat.Examination
            Dim sSQL As String

            sFileName = ""

            Dim _ConnectionString As String = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
            Dim DB_isMDBVariant As Boolean = GLB_Settings.isMDBVariant(GLB_Settings.iUsedDatabaseIndex)

            Dim objDBD As OleDbConnection
            objDBD = New OleDbConnection(_ConnectionString)
            objDBD.Open()
            i = 0
            ' i is reused here as a row counter for the progress bar, which now runs over all
            ' tblPatient rows, not just the imported ones.
            For Each datarow In DataTable.Rows()
                sFileName = datarow.Item("FileName")
                bolFoundPatient = False
                dt = 1
                Do While dt <= (iPatientCount)
                    ' Rows are matched by file name only; a patient merged into an existing file
                    ' under a different name has its examinations left untouched in this pass.
                    If aPatientList(dt).FileName = sFileName Then
                        bolFoundPatient = True
                        iExamID = datarow.Item("InternalID")
                        ' Existing examination rows for the patient are deleted first, so each
                        ' restore replaces them instead of adding duplicates.
                        Command = New OleDb.OleDbCommand("DELETE FROM tblExamination WHERE InternalID=" & Format$(iExamID, ""), objDBD)
                        Command.ExecuteNonQuery()
                        ' GetExaminationInfo sets boolFlagFirst; when it comes back False, the old
                        ' rows stay deleted and nothing is inserted.
                        exam = TempPat.GetExaminationInfo(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sFileName, boolFlagFirst)
                        If boolFlagFirst Then
                            For iP = 1 To exam.iExamCount
                                If Not exam.ExamInfo(iP).boolIsDeleted Then
                                    ' Numeric values and the date are written into the SQL text,
                                    ' while the four text fields use positional "?" parameters.
                                    ' The AddWithValue calls must stay in the same order as the
                                    ' placeholders: type, comment, result, bitmap.
                                    sSQL = "INSERT INTO tblExamination (InternalID, Eye, DeviceNumber, DateOfExam, ExamTyp, Comment, Result, BitmapFile, ExamIndex) VALUES ("
                                    sSQL = sSQL & Format$(iExamID, "") & ", "
                                    sSQL = sSQL & Format$(exam.ExamInfo(iP).bEye, "") & ", "
                                    sSQL = sSQL & Format$(exam.ExamInfo(iP).bDevice, "") & ", "
                                    ' Date2SQL receives the MDB flag, so the date literal matches
                                    ' the database engine in use.
                                    sSQL = sSQL & DBSQL.Date2SQL(exam.ExamInfo(iP).dExamDate, DB_isMDBVariant) & ", "
                                    sSQL = sSQL & "?, "
                                    sSQL = sSQL & "?, "
                                    sSQL = sSQL & "?, "
                                    sSQL = sSQL & "?, "
                                    ' ExamIndex is the entry's position in the file, so skipping
                                    ' deleted entries leaves gaps; for example, if entry 2 of 3 is
                                    ' deleted, indexes 1 and 3 are stored.
                                    sSQL = sSQL & Format$(iP, "")
                                    sSQL = sSQL & ")"
                                    Command = New OleDb.OleDbCommand(sSQL, objDBD)
                                    ' Appending "" turns Nothing into an empty string, so
                                    ' AddWithValue is never given a null value.
                                    Command.Parameters.AddWithValue("?", exam.ExamInfo(iP).sExamTyp & "")
                                    Command.Parameters.AddWithValue("?", exam.ExamInfo(iP).sInfoText & "")
                                    Command.Parameters.AddWithValue("?", exam.ExamInfo(iP).sResult & "")
                                    Command.Parameters.AddWithValue("?", exam.ExamInfo(iP).sBMPFile & "")
                                    Command.ExecuteNonQuery()
                                End If
                            Next
                        End If
                    End If
                    ' Stops at the first list entry with this file name; later duplicates in
                    ' aPatientList are ignored.
                    If bolFoundPatient Then Exit Do
                    dt = dt + 1
                Loop
                i = i + 1
                ToolStripProgressBar_Backup.Value = i
                Windows.Forms.Application.DoEvents()
            Next
            objDBD.Close()

            Connection.Close()


        End If


        ToolStripProgressBar_Backup.Value = 0
        ToolStripStatusLabel_Backup.Text = ""

    End Sub

    ''' <summary>
    ''' Works out the backup's TOPO.DAT folder from sPath, writes it back through the ByRef
    ''' parameter, and reads the header of each patient file there into aPatientList. It returns the
    ''' number of entries in iPatientCount.
    ''' </summary>
    Public Sub ImportPatientPath(ByRef sPath As String, ByRef aPatientList() As TempPat.Proband, ByRef iPatientCount As Integer)
        Dim sExternalID As String = ""
        Dim dCreationDate As Date
        Dim bSex As Byte
        Dim boolD_CCY_OK As Boolean
        Dim sLastName As String = ""
        Dim sFirstName As String = ""
        Dim sComment1 As String = ""
        Dim sComment2 As String = ""
        Dim sComment3 As String = ""
        Dim sComment4 As String = ""
        Dim sComment5 As String = ""
        Dim iFlags As Integer
        Dim iCodePage As Integer

        ' The check ignores case, so either the backup root or the TOPO.DAT folder itself can be
        ' given; "D:\Bak" becomes "D:\Bak\TOPO.DAT".
        If Microsoft.VisualBasic.Right(sPath.ToUpper, 8) = "TOPO.DAT" Then
            sImportPath = sPath
        Else
            sImportPath = sPath & "\TOPO.DAT"
        End If
        ' The last three characters are replaced, so "D:\Bak\TOPO.DAT" gives "D:\Bak\TOPO.BMP".
        sImportBMPPath = Strings.Left(sImportPath, Len(sImportPath) - 3) & "BMP"
        sPath = sImportPath

        Dim DI As New DirectoryInfo(sImportPath)
        ' If the folder is missing, the list and count are left unchanged and the status bar is
        ' not touched.
        If Not DI.Exists Then
            Exit Sub
        End If

        iPatientCount = 0

        ToolStripStatusLabel_Backup.Text = Language.T(3910, "Analysing Patient files")
        ' The progress maximum counts every file, but the bar only advances for accepted ones, so
        ' it can stop short of full.
        ToolStripProgressBar_Backup.Maximum = DI.GetFiles.Length
        Windows.Forms.Application.DoEvents()
        For Each fi As FileInfo In DI.GetFiles
            ' Only names of 11 or 12 characters that TempPat.FileOK accepts are treated as patient
            ' files; every other file in the folder is ignored.
            If (Len(fi.Name) = 12 Or Len(fi.Name) = 11) And TempPat.FileOK(fi.Name) Then
                iPatientCount = iPatientCount + 1
                TempPat.GetPatientInfoFromFile(sImportPath & "\" & fi.Name, bSex, sLastName, sFirstName, dCreationDate, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, boolD_CCY_OK, iFlags, iCodePage)
                ' ReDim Preserve keeps the earlier entries while growing the array by one slot,
                ' which keeps the 1-based numbering in step with iPatientCount.
                ReDim Preserve aPatientList(iPatientCount)
                aPatientList(iPatientCount).FileName = fi.Name
                aPatientList(iPatientCount).bSex = bSex
                aPatientList(iPatientCount).LastName = sLastName
                aPatientList(iPatientCount).FirstName = sFirstName
                aPatientList(iPatientCount).DateOfBirth = dCreationDate
                aPatientList(iPatientCount).bY2K_OK = boolD_CCY_OK
                aPatientList(iPatientCount).Id = sExternalID
                aPatientList(iPatientCount).sComment1 = sComment1
                aPatientList(iPatientCount).sComment2 = sComment2
                aPatientList(iPatientCount).sComment3 = sComment3
                aPatientList(iPatientCount).sComment4 = sComment4
                aPatientList(iPatientCount).sComment5 = sComment5
                aPatientList(iPatientCount).iFlags = iFlags
                aPatientList(iPatientCount).iCodePage = iCodePage
                ToolStripProgressBar_Backup.Value = iPatientCount
            End If
        Next
        ToolStripStatusLabel_Backup.Text = ""
        ToolStripProgressBar_Backup.Value = 0
        Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Copies each file in sPatientfiles into sPath\TOPO.DAT, with bitmaps going to sPath\TOPO.BMP.
    ''' A target file is generated first when none is usable, and the source is then merged into it.
    ''' Afterwards the source's Archive attribute is cleared, and the loop stops early when
    ''' BackupState leaves WORKING.
    ''' </summary>
    Private Sub ExportToPathBackup(ByVal sPath As String, ByVal sInfoText As String)
        'Backup speichern
        Dim B As FileAttributes
        Dim iExamFlags As Integer
        Dim boolExam_Success As Boolean
        Dim bSex As Byte = 0
        Dim boolD_CCY_OK_Ignored As Boolean
        Dim exam As New TempPat.Examination
        Dim bCreateNewFile As Boolean

        Dim i As Integer
        Dim iPatientfiles As Integer

        Dim FI As FileInfo
        Dim sFilePathTempBMP As String
        Dim sSenderPatientFile As String
        Dim sTargetPatientFile As String
        Dim sExternalSenderID As String = ""
        Dim sSenderLastName As String = ""
        Dim sSenderFirstName As String = ""

        Dim sComment1 As String = ""
        Dim sComment2 As String = ""
        Dim sComment3 As String = ""
        Dim sComment4 As String = ""
        Dim sComment5 As String = ""
        Dim dSenderDateOfBirth As Date

        Dim FileFlagTarget As Integer

        ' A missing destination folder ends the export silently, and the caller still closes the
        ' form.
        If Not Directory.Exists(sPath) Then
            Exit Sub
        End If
        ToolStripStatusLabel_Backup.Text = sInfoText
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Windows.Forms.Application.DoEvents()

        ' A trailing backslash is ensured so that the subfolder names and file names can be joined
        ' by plain concatenation.
        If Microsoft.VisualBasic.Right(sPath, 1) <> "\" Then
            sPath = sPath & "\"
        End If

        If Not Directory.Exists(sPath & "TOPO.DAT") Then
            Directory.CreateDirectory(sPath & "TOPO.DAT")
        End If
        If Not Directory.Exists(sPath & "TOPO.BMP") Then
            Directory.CreateDirectory(sPath & "TOPO.BMP")
        End If

        sFilePathTempBMP = sPath & "TOPO.BMP\"

        sPath = sPath & "TOPO.DAT\"

        iPatientfiles = sPatientfiles.Length
        ToolStripProgressBar_Backup.Value = 0
        ToolStripProgressBar_Backup.Maximum = iPatientfiles


        ' The loop runs from 1 for the progress bar, so the 0-based array is read at i - 1.
        For i = 1 To iPatientfiles
            ToolStripProgressBar_Backup.Value = i

            sSenderPatientFile = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & sPatientfiles(i - 1)
            sTargetPatientFile = sPath & sPatientfiles(i - 1)
            If File.Exists(sSenderPatientFile) Then
                boolExam_Success = True
                ' In changed-only mode, files without the Archive attribute are skipped; the
                ' attribute is cleared after each backup below, so only files written since then
                ' are copied.
                If RadioButton_ChangedData.Checked Then
                    FI = New System.IO.FileInfo(sSenderPatientFile)
                    B = FI.Attributes
                    If (B And FileAttributes.Archive) <> FileAttributes.Archive Then
                        boolExam_Success = False
                    End If
                End If
                If boolExam_Success Then
                    ' Reads the source header. FileFlagTarget and iExamFlags receive the last two
                    ' values and are passed back to GeneratePatientFile in the same order.
                    TempPat.GetPatientInfoFromFile(sSenderPatientFile,
                                                   bSex,
                                                   sSenderLastName,
                                                   sSenderFirstName,
                                                   dSenderDateOfBirth,
                                                   sExternalSenderID,
                                                   sComment1,
                                                   sComment2,
                                                   sComment3,
                                                   sComment4,
                                                   sComment5,
                                                   boolD_CCY_OK_Ignored,
                                                   FileFlagTarget,
                                                   iExamFlags)
                    ' Test ob Ziel vorhanden ist
                    boolExam_Success = False
                    ' An existing target that holds the same person is merged into directly. A
                    ' different person gets a hash-based name, and a new file is generated only
                    ' when GetHashFileName returns False.
                    If File.Exists(sTargetPatientFile) Then
                        If Not TempPat.CheckIdentical(sTargetPatientFile, sSenderLastName, sSenderFirstName, dSenderDateOfBirth, sExternalSenderID) Then
                            bCreateNewFile = TempPat.GetHashFileName(sTargetPatientFile, sPath, sSenderLastName, sSenderFirstName, dSenderDateOfBirth, sExternalSenderID)
                            ' The name that GetHashFileName left in sTargetPatientFile is joined
                            ' to the TOPO.DAT folder to form the new target path.
                            sTargetPatientFile = sPath & sTargetPatientFile
                            If Not bCreateNewFile Then
                                boolExam_Success = True
                            End If
                        End If
                    Else
                        boolExam_Success = True
                    End If

                    If boolExam_Success Then
                        ' Errors while generating or merging are reported through ExceptionMessage
                        ' and do not stop the loop over the remaining files.
                        Try
                            TempPat.GeneratePatientFile(sTargetPatientFile, bSex, sSenderLastName, sSenderFirstName, sExternalSenderID, sComment1, sComment2, sComment3, sComment4, sComment5, dSenderDateOfBirth, FileFlagTarget, iExamFlags)
                        Catch ex As Exception
                            PatientDataManagement.ExceptionMessage(ex, "ExportToPathBackup. GeneratePatientFile failed. >" & sSenderLastName & ", " & sSenderFirstName, True)
                        End Try
                    End If
                    Try
                        ' The merge runs even when no file was generated, so an identical existing
                        ' target receives the source's new data; bitmaps are copied only when the
                        ' checkbox is ticked.
                        TempPat.MergePatFile(sSenderPatientFile, sTargetPatientFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath,
                                             sFilePathTempBMP, Nothing, CheckBox_IncludeCCD.Checked, False, False, False,
                                             "", False, False, TempPat.MergePatAuditLogMode.Backup)
                    Catch ex As Exception
                        PatientDataManagement.ExceptionMessage(ex, "ExportToPathBackup. MergePatFile failed. >" & sSenderPatientFile & "<, >" & sTargetPatientFile & "<", True)
                    End Try

                    ' Archive Attribute löschen
                    B = File.GetAttributes(sSenderPatientFile)
                    ' Clearing Archive marks the file as backed up; if setting the attribute
                    ' fails, the file is simply picked up again by the next changed-only backup.
                    B = B And (Not FileAttributes.Archive)
                    Try
                        File.SetAttributes(sSenderPatientFile, B)
                    Catch
                    End Try
                End If
            End If
            ToolStripProgressBar_Backup.Value = i
            ' DoEvents lets a Cancel click run before the state check below.
            Windows.Forms.Application.DoEvents()
            If BackupState <> BackupStateEnum.STATE_WORKING Then
                Exit For
            End If
        Next

        ToolStripProgressBar_Backup.Value = 0
        ToolStripStatusLabel_Backup.Text = ""

        Me.Cursor = Cursors.Arrow
        Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Starts the automatic backup from Shown rather than Load, so the form and its progress bar
    ''' are visible while it runs; Button_Backup_Click then closes the form.
    ''' </summary>
    Private Sub Backup_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If boolAutoBackup Then
            Button_Backup_Click(sender, e)
        End If
    End Sub
End Class
