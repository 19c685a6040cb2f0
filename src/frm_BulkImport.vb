' Imports patient exam data from a chosen folder into one patient database and its patient files.
' Each subfolder is scanned for a TOPO.DAT or pentacam.dat directory, and ImportPatientPath reads
' that directory's patient files into a one-based array. DoImport then matches each entry against
' the tblPatient rows, either by external ID or by last name, first name and date of birth. A
' match is merged into its existing patient file; otherwise a new row is added, a patient file is
' generated and the data is merged into it. Callers must set the database index and patient folder
' before Import is clicked, and changes are written back once per subfolder.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.IO
Imports System.Threading.Thread
Public Class frm_BulkImport
    ''' <summary>
    ''' Selects both the connection string and the main bitmap path from GLB_Settings; it stays 0
    ''' unless setDataBaseIndex is called first.
    ''' </summary>
    Private m_iDatabaseIndex As Integer = 0
    ''' <summary>
    ''' Paths are built as this folder &amp; "\" &amp; file name, so the value is joined without
    ''' checking for a trailing separator.
    ''' </summary>
    Private m_sPatientFolder As String
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Public Sub setDataBaseIndex(ByVal iIndex As Integer)
        m_iDatabaseIndex = iIndex
    End Sub
    Public Sub SetPatientFolder(ByVal sValue As String)
        m_sPatientFolder = sValue
    End Sub
    ''' <summary>
    ''' Runs on Load; each caption passes a numeric text id and an English default to Language.T.
    ''' </summary>
    Private Sub RefreshTexte()

        Me.Text = Language.T(3360, "Bulk Import")
        Me.GroupBox_Source.Text = Language.T(1754, "Source")
        Me.Label_SourceFolder.Text = Language.T(3953, "Folder:")
        Me.GroupBox_Options.Text = Language.T(3361, "Options")
        Me.CheckBox_IdentifyPatientWithID.Text = Language.T(3362, "Identify Patient with ID only")
        Me.Button_Import.Text = Language.T(3309, "Import")
        Me.Button_Cancel.Text = Language.T(1761, "Cancel")

    End Sub
    ''' <summary>
    ''' Returns everything before the last underscore, e.g. "12345_ABC" gives InStrRev = 6 and
    ''' Mid(1, 5) = "12345"; "A_B_C" gives "A_B"; a name without "_" gives "".
    ''' </summary>
    Private Function getIDfromPath(ByVal sValue As String) As String
        Dim p As Integer
        Dim sID As String = ""
        p = InStrRev(sValue, "_")
        If (p > 0) Then
            sID = Mid(sValue, 1, p - 1)
        End If
        Return sID
    End Function
    Private Sub DoImport()
        Dim objDS As New DataSet

        ' Indices 0 and 1 exist, but ImportPatientPath fills entries from index 1 up to the
        ' patient count, so index 0 is never read.
        Dim importPatientList(1) As TempPat.Proband
        Dim patf As Byte
        Dim OleDbCB As OleDbCommandBuilder
        Dim adapter As OleDbDataAdapter
        Dim sLastName, sFirstname, sID, sPathID As String
        Dim dDOB As Date
        Dim dir As DirectoryInfo
        Dim sSourcePath As String
        Dim row As DataRow

        Dim sPath As String
        Dim iImportFiles As Integer
        Dim iPatIndex As Integer
        Dim sPatFileName As String
        Dim sBmpFile As String
        Dim iPatientCount As Integer
        Dim bMultipleEntry As Boolean
        Dim bFound As Boolean
        Dim bIDExists As Boolean
        Dim importFileCodePage As Integer
        Dim importFileFlags As Integer
        Dim iIndex As Integer
        Dim s1, s2, s3, s4, s5 As String

        Dim tblPatientDefault As DataTable


        Dim objDB As OleDbConnection

        Dim sConnection As String
        Dim idx As Object

        ' The whole tblPatient table is loaded once; the command builder supplies the insert
        ' commands that adapter.Update uses below. Errors from Fill are outside the Try and reach
        ' Button_Import_Click, whose Finally still re-enables the button.
        sConnection = GLB_Settings.getConnectionString(m_iDatabaseIndex)
        objDB = New OleDbConnection(sConnection)
        adapter = New OleDbDataAdapter("SELECT * FROM tblPatient", objDB)
        OleDbCB = New OleDbCommandBuilder(adapter)
        adapter.Fill(objDS, "tblPatient")
        tblPatientDefault = objDS.Tables("tblPatient")


        sPath = TextBox_Source.Text

        ' If the folder does not exist, the import ends silently with no message.
        dir = New DirectoryInfo(sPath)
        Try
            If (dir.Exists) Then
                ' The progress bar runs from 1 to the number of direct subfolders; nested folders
                ' are not visited.
                Dim nImportDirs As Integer = dir.GetDirectories().Length
                ProgressBar_BulkImport.Maximum = nImportDirs
                '-----------------------------------------------------------
                ' suche alle topo.dat/pentacam.dat dateien
                '-----------------------------------------------------------
                iImportFiles = 0
                For Each sourceDir As DirectoryInfo In dir.GetDirectories()
                    iImportFiles = iImportFiles + 1
                    ProgressBar_BulkImport.Value = iImportFiles
                    ToolStripStatusLabel_Info.Text = "Import " & iImportFiles & "/" & nImportDirs
                    ' Lets the form repaint the progress bar and status text, since the whole
                    ' import runs synchronously on the UI thread.
                    System.Windows.Forms.Application.DoEvents()
                    ' Used only when CheckBox_IDfromPath is checked.
                    sPathID = getIDfromPath(sourceDir.Name)

                    sSourcePath = sourceDir.FullName

                    ' Resets the list so entries from the previous subfolder cannot be read again.
                    ReDim importPatientList(1)
                    ' sSourcePath is passed ByRef and is replaced with the TOPO.DAT or
                    ' pentacam.dat directory path, so the later source file paths point inside
                    ' that directory. If neither exists, the count is 0 and the subfolder is
                    ' skipped.
                    sBmpFile = ImportPatientPath(sSourcePath, importPatientList, iPatientCount)

                    If (iPatientCount > 0) Then

                        For iPatIndex = 1 To iPatientCount
                            bMultipleEntry = False
                            bIDExists = False
                            sPatFileName = ""

                            ' Overrides the ID read from the file with the folder-name ID, which
                            ' is "" when the folder name has no underscore.
                            If CheckBox_IDfromPath.Checked Then
                                ' exakte Zuordnung über ID aus Argus-Topo-Dateinamen
                                importPatientList(iPatIndex).Id = sPathID
                            End If

                            bFound = False


                            ' Scans every row, including rows added earlier in this run, so a
                            ' patient already imported from an earlier subfolder is merged instead
                            ' of added twice.
                            For Each row In tblPatientDefault.Rows
                                idx = row("Sex")
                                patf = Val(idx.ToString)
                                idx = row("LastName")
                                sLastName = Trim(ztrim(idx.ToString))
                                idx = row("FirstName")
                                sFirstname = Trim(ztrim(idx.ToString))
                                ' The row must hold a DateOfBirth; a DBNull cannot convert to
                                ' Date, and the exception ends the whole import through the outer
                                ' Catch.
                                dDOB = row("DateOfBirth")
                                idx = row("ExternalID")
                                sID = Trim(ztrim(idx.ToString))


                                ' In ID mode, an empty imported ID matches the first row whose
                                ' trimmed ExternalID is also empty. In name mode, all three values
                                ' must be equal.
                                If (Me.CheckBox_IdentifyPatientWithID.Checked) Then
                                    If (sID = importPatientList(iPatIndex).Id) Then bIDExists = True
                                Else
                                    ' nach NAME, GARSAVIK verbietet die Anonomisierung durch ID
                                    If (sLastName = importPatientList(iPatIndex).LastName And sFirstname = importPatientList(iPatIndex).FirstName And dDOB = importPatientList(iPatIndex).DateOfBirth) Then
                                        bIDExists = True
                                    End If
                                End If

                                ' bIDExists is reset only per imported patient, so the first
                                ' matching row supplies the file name and the loop stops there.
                                If (bIDExists = True) Then
                                    bFound = True
                                    idx = row("FileName")
                                    sPatFileName = idx.ToString
                                End If

                                If (bFound) Then Exit For
                            Next

                            If (bFound) Then
                                ' A matched patient is merged only if its file exists on disk;
                                ' otherwise nothing is imported for that entry and no row is
                                ' added.
                                If (System.IO.File.Exists(m_sPatientFolder & "\" & sPatFileName)) Then
                                    MergePatFile(sSourcePath + "\" + importPatientList(iPatIndex).FileName, m_sPatientFolder & "\" & sPatFileName, sBmpFile, GLB_Settings.OcuDB(m_iDatabaseIndex).sMainBitmapPath, Nothing, True, False, False, False, "", False, False, MergePatAuditLogMode.NoLog)
                                End If
                            Else

                                ' The imported values are copied into locals so the new row and
                                ' GeneratePatientFile receive the same data.
                                patf = importPatientList(iPatIndex).bSex
                                importFileCodePage = importPatientList(iPatIndex).iCodePage
                                importFileFlags = importPatientList(iPatIndex).iFlags
                                sLastName = importPatientList(iPatIndex).LastName
                                sFirstname = importPatientList(iPatIndex).FirstName
                                sID = importPatientList(iPatIndex).Id
                                s1 = importPatientList(iPatIndex).sComment1
                                s2 = importPatientList(iPatIndex).sComment2
                                s3 = importPatientList(iPatIndex).sComment3
                                s4 = importPatientList(iPatIndex).sComment4
                                s5 = importPatientList(iPatIndex).sComment5
                                dDOB = importPatientList(iPatIndex).DateOfBirth

                                ' The returned flag decides below whether a new patient file is
                                ' generated; sPatFileName is then used for both the row and the
                                ' file path.
                                bMultipleEntry = GetHashFileName(sPatFileName, m_sPatientFolder + "\", sLastName, sFirstname, dDOB, sID)

                                row = tblPatientDefault.NewRow
                                row("Sex") = patf
                                ' Empty strings leave the column unset instead of writing "" into
                                ' it.
                                If (Len(sLastName) <> 0) Then
                                    row("LastName") = sLastName
                                End If
                                If (Len(sFirstname) <> 0) Then
                                    row("FirstName") = sFirstname
                                End If
                                row("DateOfBirth") = dDOB
                                If (Len(sID) <> 0) Then
                                    row("ExternalID") = sID
                                End If
                                ' Only the first comment slot configured as "ImportDate" is
                                ' overwritten. For example, if slot 3 is configured, s3 becomes
                                ' today's date as yyyy-MM-dd, replacing the imported comment in
                                ' both the row and the generated file.
                                For iIndex = 1 To 5
                                    If (GLB_Settings.sPatientComment(iIndex) = "ImportDate") Then
                                        If (iIndex = 1) Then
                                            s1 = DateTime.Now.ToString("yyyy-MM-dd")
                                        End If
                                        If (iIndex = 2) Then
                                            s2 = DateTime.Now.ToString("yyyy-MM-dd")
                                        End If
                                        If (iIndex = 3) Then
                                            s3 = DateTime.Now.ToString("yyyy-MM-dd")
                                        End If
                                        If (iIndex = 4) Then
                                            s4 = DateTime.Now.ToString("yyyy-MM-dd")
                                        End If
                                        If (iIndex = 5) Then
                                            s5 = DateTime.Now.ToString("yyyy-MM-dd")
                                        End If
                                        Exit For
                                    End If
                                Next iIndex
                                If (Len(s1) <> 0) Then
                                    row("Comment1") = s1
                                End If
                                If (Len(s2) <> 0) Then
                                    row("Comment2") = s2
                                End If
                                If (Len(s3) <> 0) Then
                                    row("Comment3") = s3
                                End If
                                If (Len(s4) <> 0) Then
                                    row("Comment4") = s4
                                End If
                                If (Len(s5) <> 0) Then
                                    row("Comment5") = s5
                                End If


                                row("FileName") = sPatFileName

                                ' The added row is immediately visible to the matching scan for
                                ' the following patients.
                                tblPatientDefault.Rows.Add(row)

                                ' neuen Patienten anlegen und initialisieren
                                If (bMultipleEntry = False) Then
                                    ' When the flag is True no file is generated, but the merge
                                    ' below still runs if a file of that name already exists.
                                    GeneratePatientFile(m_sPatientFolder + "\" + sPatFileName, patf, sLastName, sFirstname, sID, s1, s2, s3, s4, s5, dDOB, importFileFlags, importFileCodePage)
                                End If

                                If (System.IO.File.Exists(m_sPatientFolder & "\" & sPatFileName)) Then
                                    MergePatFile(sSourcePath + "\" + importPatientList(iPatIndex).FileName, m_sPatientFolder & "\" & sPatFileName, sBmpFile, GLB_Settings.OcuDB(m_iDatabaseIndex).sMainBitmapPath, Nothing, True, False, False, False, "", False, False, MergePatAuditLogMode.NoLog)
                                End If

                            End If


                        Next iPatIndex

                        ' All rows added for this subfolder are written in one call. If this
                        ' throws, the Catch ends the import, while rows written for earlier
                        ' subfolders stay in the database.
                        adapter.Update(objDS, "tblPatient")


                    End If

                Next
            End If
        Catch ex As Exception
            ' Any failure inside the loop stops processing of all remaining subfolders.
            MessageBox.Show("Exception: " & ex.Message)
        End Try

    End Sub
    Private Sub Button_SelectFolder_Click(sender As Object, e As EventArgs) Handles Button_SelectFolder.Click
        Dim folderDialogResult As System.Windows.Forms.DialogResult
        Dim path As String

        ' The dialog opens at the current path, and only an OK result writes the choice back.
        FolderBrowserDialog_Source.SelectedPath = TextBox_Source.Text

        folderDialogResult = FolderBrowserDialog_Source.ShowDialog()
        path = FolderBrowserDialog_Source.SelectedPath

        Application.DoEvents()

        If (folderDialogResult = Windows.Forms.DialogResult.OK) Then
            TextBox_Source.Text = path
        End If
    End Sub
    ''' <summary>
    ''' Disabling the button blocks a second click that DoEvents inside DoImport could otherwise
    ''' dispatch while the import is running.
    ''' </summary>
    Private Sub Button_Import_Click(sender As Object, e As EventArgs) Handles Button_Import.Click
        Button_Import.Enabled = False
        Try
            DoImport()
        Finally
            Button_Import.Enabled = True
        End Try
        ' Not reached if DoImport throws. When the form is shown modally, setting DialogResult
        ' closes it.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub frm_BulkImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RefreshTexte()
    End Sub
    ''' <summary>
    ''' Runs after Load and replaces any earlier text with the configured import/export path.
    ''' </summary>
    Private Sub frm_BulkImport_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        TextBox_Source.Text = GLB_Settings.sImportExportPath
    End Sub
    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    ''' <summary>
    ''' Returns the bitmap path next to the data directory, or "" when neither directory exists. In
    ''' that case the count stays 0 and aPatientList is left as passed.
    ''' </summary>
    Public Function ImportPatientPath(ByRef sPath As String, ByRef aPatientList() As TempPat.Proband, ByRef iPatientCount As Integer) As String
        Dim pentacamFile As String
        Dim pentacamBmp As String
        Dim pentacamSubFileName As String
        Dim dir As DirectoryInfo
        Dim file As FileInfo
        Dim lastName As String
        Dim firstName As String
        Dim DOB As Date
        Dim patGender As Byte
        Dim externalID As String
        Dim comment1 As String
        Dim comment2 As String
        Dim comment3 As String
        Dim comment4 As String
        Dim comment5 As String
        Dim bY2K_OK As Boolean
        Dim pentacamFlags As Integer
        Dim pentacamCodePage As Integer

        lastName = ""
        firstName = ""
        externalID = ""
        pentacamSubFileName = ""
        pentacamBmp = ""
        comment1 = ""
        comment2 = ""
        comment3 = ""
        comment4 = ""
        comment5 = ""
        iPatientCount = 0


        ' For example, "C:\imp\123_X" becomes "C:\imp\123_X\TOPO.DAT", while a path already ending
        ' in TOPO.DAT (in any case) is used as is. Both names are checked as directories.
        If Strings.Right(sPath.ToUpper, 8) = "TOPO.DAT" Then
            pentacamSubFileName = sPath
        Else
            pentacamSubFileName = sPath & "\TOPO.DAT"
        End If
        dir = New DirectoryInfo(pentacamSubFileName)
        If Not dir.Exists Then

            If Strings.Right(sPath.ToUpper, 12) = "PENTACAM.DAT" Then
                pentacamSubFileName = sPath
            Else
                pentacamSubFileName = sPath & "\pentacam.dat"
            End If
            dir = New DirectoryInfo(pentacamSubFileName)
            If Not dir.Exists Then
                ImportPatientPath = ""
                Exit Function
            End If

        End If
        ' The caller's path now points to the data directory; for pentacam the bitmap name becomes
        ' "...\pentacam.BMP" by the same swap.
        sPath = pentacamSubFileName
        ' Swaps the last three characters, so "...\TOPO.DAT" becomes "...\TOPO.BMP".
        pentacamBmp = Strings.Left(pentacamSubFileName, Len(pentacamSubFileName) - 3) & "BMP"

        ' Only files in this directory whose names are 11 or 12 characters long are read as
        ' patients, e.g. "ABCDEFGH.PAT"; all others are skipped.
        For Each file In dir.GetFiles()
            If (Len(file.Name) = 12) Or (Len(file.Name) = 11) Then
                iPatientCount = iPatientCount + 1
                Call GetPatientInfoFromFile(pentacamSubFileName & "\" & file.Name, patGender, lastName, firstName, DOB, externalID, comment1, comment2, comment3, comment4, comment5, bY2K_OK, pentacamFlags, pentacamCodePage)

                ' Growing the array to the current count keeps each patient at index 1 to
                ' iPatientCount, matching the caller's one-based loop.
                ReDim Preserve aPatientList(iPatientCount)
                aPatientList(iPatientCount).FileName = file.Name
                aPatientList(iPatientCount).bSex = patGender
                aPatientList(iPatientCount).LastName = Trim(lastName)
                aPatientList(iPatientCount).FirstName = Trim(firstName)
                aPatientList(iPatientCount).DateOfBirth = DOB
                aPatientList(iPatientCount).bY2K_OK = bY2K_OK
                aPatientList(iPatientCount).Id = Trim(externalID)
                aPatientList(iPatientCount).sComment1 = Trim(comment1)
                aPatientList(iPatientCount).sComment2 = Trim(comment2)
                aPatientList(iPatientCount).sComment3 = Trim(comment3)
                aPatientList(iPatientCount).sComment4 = Trim(comment4)
                aPatientList(iPatientCount).sComment5 = Trim(comment5)
                aPatientList(iPatientCount).iFlags = pentacamFlags
                aPatientList(iPatientCount).iCodePage = pentacamCodePage

            End If
        Next

        Return pentacamBmp
    End Function

End Class
