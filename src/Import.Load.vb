' Sets up and drives the import dialog. On load it translates the texts and enables the
' control-unit source only when the configured port is present or is a USB name. It builds the
' examination and patient DataTables behind two grids and restores their sort order, column
' layout, the window geometry and the splitter ratio from GLB_Settings. It then chooses the import
' source from bytModus and the export format. The USB routines send short command packets through
' MyUSBIO's write buffer, and the USB connection is closed whenever the form closes.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Xceed.Zip

Partial Public Class Import
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only stores the index in m_iDatabaseIndex; Import_Load does not read it, so calling this
    ''' before or after the form loads changes nothing in the setup below.
    ''' </summary>
    Public Sub setDatabaseIndex(iIndex As Integer)
        m_iDatabaseIndex = iIndex
    End Sub
    ''' <summary>
    ''' boolCancel is set before closing so that code polling that shared flag can stop.
    ''' DialogResult is assigned first so a caller of ShowDialog receives Cancel.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        boolCancel = True
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every close path, whether Cancel, OK or the window button, so the USB connection is
    ''' released no matter how the dialog ends.
    ''' </summary>
    Private Sub Import_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        MyUSBIO.CloseUSB()
    End Sub

    ''' <summary>
    ''' Order matters here: the tables must exist before their grids are sorted and laid out. The
    ''' source selection comes last because it may fill the grids or open a path dialog.
    ''' </summary>
    Private Sub Import_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim intCounter As Integer
        Dim intImportPosX As Integer
        Dim intImportPosY As Integer, intImportSizeX As Integer
        Dim intImportSizeY As Integer, dImportSplitRatio As Double
        Dim strDummy As String
        ' Used only as the line separator when the control-unit instructions are assembled.
        Dim sComments As String = vbNewLine

        Licenser.LicenseKey = "<XCEED_LICENSE_KEY>"

        ' Falls die Import Routine im "Free" Modus ausgeführt wird, geht das Programm direkt zur Importroutine ohne die Menüauswahl der Importgeräte anzuzeigen
        Select Case bytModus
            ' Free Import
            Case 1
                ' In mode 1 the title itself asks the question, because the source-selection
                ' controls are hidden further down.
                Me.Text = Language.T(3320, "Do you want to import the demo examinations?")
                ' Normal: Regular Import
            Case Else
                Me.Text = Language.T(3309, "Import")
        End Select

        ' The saved geometry is read into locals here and applied only after both grids are built.
        intImportPosX = GLB_Settings.iImportPosX
        intImportPosY = GLB_Settings.iImportPosY
        intImportSizeX = GLB_Settings.iImportSizeX
        intImportSizeY = GLB_Settings.iImportSizeY
        dImportSplitRatio = GLB_Settings.dImportSplitRatio
        ' The two checkboxes start from the shared flags rather than from designer defaults.
        CheckBox_RemoveSource.Checked = boolRemoveSourceFiles
        CheckBox_IgnoreID.Checked = boolIgnoreID

        ' Importroutine (Menüauswahl) übersetzen
        ' GroupBox Source
        GroupBox_Source.Text = Language.T(1754, "Source")
        ' Radiobutton Folder
        RadioButton_Folder.Text = Language.T(1755, "Folder")
        ' Label U12
        RadioButton_U12.Text = "U12"
        ' Radiobutton Unit
        RadioButton_Unit.Text = Language.T(3908, "Control unit")
        CheckBox_IgnoreID.Text = Language.T(3903, "Ignore ID")
        CheckBox_RemoveSource.Text = Language.T(3928, "Remove source files")

        ' Prüfe welche Ports benutzt werden

        Dim aryPortNames() As String
        Dim intIndex As Integer
        ' GetPortNames lists only ports present right now. The Unit option is enabled only when
        ' the configured port is among them; otherwise it keeps whatever state it already had.
        aryPortNames = IO.Ports.SerialPort.GetPortNames

        For intCounter = 0 To aryPortNames.Length - 1
            If aryPortNames(intCounter) = GLB_Settings.sSerialPort Then RadioButton_Unit.Enabled = True
        Next

        ' A USB connection is not a serial port, so it is recognised by name. "USB" must appear
        ' exactly as written, while PARK and CORVIS are matched on the upper-cased name. For
        ' example "USB Corvis" gives cUSBDeviceID 24. If both words match, the later check wins
        ' and gives 24. A USB name with neither word keeps the previous cUSBDeviceID but still
        ' enables the Unit option.
        If InStr(GLB_Settings.sSerialPort, "USB") <> 0 Then
            If InStr(GLB_Settings.sSerialPort.ToUpper, "PARK") <> 0 Then cUSBDeviceID = 3
            If InStr(GLB_Settings.sSerialPort.ToUpper, "CORVIS") <> 0 Then cUSBDeviceID = 24
            RadioButton_Unit.Enabled = True
        End If

        Label_PatientList.Text = Language.T(2005, "Patient list:")
        Label_ExaminationList.Text = Language.T(2709, "Previous examinations:")
        OK_Button.Text = Language.T(3309, "Import")
        Cancel_Button.Text = Language.T(1761, "Cancel")
        ToolStripStatusLabel_Import.Text = ""

        ' Builds the instruction text from three translated lines, with an empty line after the
        ' heading.
        strDummy = Language.T(3920, "Start the datatransfer:") & sComments & sComments

        strDummy = strDummy & Language.T(3921, "On the control unit please activate in 'Other Function'") & sComments
        strDummy = strDummy & Language.T(3922, "the point 'Transfer Pat.Data to PC' or 'Transfer All Data to PC'.")

        TextBox_HHU.Text = strDummy

        ' Uses the form width at this moment, before the saved size is applied further down. The
        ' progress bar gets the same width as the label.
        ToolStripStatusLabel_Import.Width = Me.Width * 0.5
        ToolStripProgressBar_Import.Width = ToolStripStatusLabel_Import.Width

        Call SetRadioButtons()

        ' Datagrid Classen
        'Liste mit vorangegangenen Untersuchungen    
        'Struktur der Data Table definieren
        Dim objColumn_ExamIndex As New DataColumn
        Dim objColumn_ExamDate As New DataColumn
        Dim objColumn_ExamTime As New DataColumn
        Dim objColumn_Device As New DataColumn
        Dim objColumn_Eye As New DataColumn
        Dim objColumn_ExamTyp As New DataColumn
        Dim objColumn_InfoTxt As New DataColumn
        Dim objColumn_Result As New DataColumn
        Dim objColumn_Correction As New DataColumn
        Dim objColumn_DeviceID As New DataColumn

        ' The order in which these columns are added fixes their positions. The layout loop below
        ' addresses positions 0 to 8, which are Index through Correction, so DeviceID at position
        ' 9 is hidden separately.
        objColumn_ExamIndex.DataType = System.Type.GetType("System.Int32")
        objColumn_ExamIndex.ColumnName = "Index"

        objColumn_ExamDate.DataType = System.Type.GetType("System.DateTime")
        objColumn_ExamDate.ColumnName = "ExamDate"

        objColumn_ExamTime.DataType = System.Type.GetType("System.DateTime")
        objColumn_ExamTime.ColumnName = "ExamTime"

        objColumn_Device.DataType = System.Type.GetType("System.String")
        objColumn_Device.ColumnName = "Device"

        objColumn_Eye.DataType = System.Type.GetType("System.String")
        objColumn_Eye.ColumnName = "Eye"

        objColumn_ExamTyp.DataType = System.Type.GetType("System.String")
        objColumn_ExamTyp.ColumnName = "ExamTyp"

        objColumn_InfoTxt.DataType = System.Type.GetType("System.String")
        objColumn_InfoTxt.ColumnName = "InfoTxt"


        objColumn_Result.DataType = System.Type.GetType("System.String")
        objColumn_Result.ColumnName = "Result"
        objColumn_Correction.DataType = System.Type.GetType("System.String")
        objColumn_Correction.ColumnName = "Correction"

        objColumn_DeviceID.DataType = System.Type.GetType("System.Int32")
        objColumn_DeviceID.ColumnName = "DeviceID"

        'Spalten an die Tabelle anhängen
        objExaminations.Columns.Add(objColumn_ExamIndex)
        objExaminations.Columns.Add(objColumn_ExamDate)
        objExaminations.Columns.Add(objColumn_ExamTime)
        objExaminations.Columns.Add(objColumn_Device)
        objExaminations.Columns.Add(objColumn_Eye)
        objExaminations.Columns.Add(objColumn_ExamTyp)
        objExaminations.Columns.Add(objColumn_InfoTxt)
        objExaminations.Columns.Add(objColumn_Result)
        objExaminations.Columns.Add(objColumn_Correction)
        objExaminations.Columns.Add(objColumn_DeviceID)

        ' Datenquelle festlegen und Tabelle mit Stadard DataView anzeigen
        DataGridView_Examinations.DataSource = objExaminations

        ' Any value other than "Ascending" sorts descending. A missing or unknown column name
        ' raises an exception, which is reported without stopping the load.
        Try
            If GLB_Settings.sExamSortOrder = "Ascending" Then
                DataGridView_Examinations.Sort(DataGridView_Examinations.Columns.Item(GLB_Settings.sExamSortColumn), System.ComponentModel.ListSortDirection.Ascending)
            Else
                DataGridView_Examinations.Sort(DataGridView_Examinations.Columns.Item(GLB_Settings.sExamSortColumn), System.ComponentModel.ListSortDirection.Descending)
            End If
        Catch ex As Exception
            PatientDataManagement.ExceptionMessage(ex, "Import order date failed.", False)
        End Try

        ' Nine entries are read from myImportExaminationViewItems, so that array must hold at
        ' least indexes 0 to 8.
        For intCounter = 0 To 8
            DataGridView_Examinations.Columns.Item(intCounter).Visible = GLB_Settings.myImportExaminationViewItems(intCounter).boolVisible
            DataGridView_Examinations.Columns.Item(intCounter).Width = GLB_Settings.myImportExaminationViewItems(intCounter).iWidth
        Next

        ' DeviceID nicht anzeigen
        DataGridView_Examinations.Columns.Item("DeviceID").Visible = False

        ' Display Headers according to the language
        ' Date
        DataGridView_Examinations.Columns.Item("ExamDate").HeaderText = Language.T(1850, "Date")
        ' Time
        DataGridView_Examinations.Columns.Item("ExamTime").HeaderText = Language.T(1858, "Time")
        ' Device
        DataGridView_Examinations.Columns.Item("Device").HeaderText = Language.T(1851, "Device")
        ' Eye
        DataGridView_Examinations.Columns.Item("Eye").HeaderText = Language.T(1852, "Eye")
        ' Exam Type
        DataGridView_Examinations.Columns.Item("ExamTyp").HeaderText = Language.T(1854, "Type of exam.")
        ' Info
        DataGridView_Examinations.Columns.Item("InfoTxt").HeaderText = Language.T(1853, "Infotext")
        ' Result
        DataGridView_Examinations.Columns.Item("Result").HeaderText = Language.T(1855, "Result")
        ' Correction 
        DataGridView_Examinations.Columns.Item("Correction").HeaderText = Language.T(1856, "Correction")
        ' Index
        DataGridView_Examinations.Columns.Item("Index").HeaderText = Language.T(1857, "#")

        ' DeviceID 
        DataGridView_Examinations.Columns.Item("DeviceID").HeaderText = "DeviceID"

        'Liste mit Patienten      
        'Struktur der Data Table definieren      


        Dim objColumn_InternalID As New DataColumn
        ' Patient column positions are 0 InternalID, 1 LastName, 2 FirstName, 3 DateOfBirth, 4
        ' ExternalID, 5 Sex, 6 to 10 Comment1 to Comment5, 11 FileName and 12 Index. The loops
        ' below depend on these positions.
        objColumn_InternalID.DataType = System.Type.GetType("System.Int32")
        objColumn_InternalID.ColumnName = "InternalID"

        Dim objColumn_LastName As New DataColumn
        objColumn_LastName.DataType = System.Type.GetType("System.String")
        objColumn_LastName.ColumnName = "LastName"


        Dim objColumn_FirstName As New DataColumn
        objColumn_FirstName.DataType = System.Type.GetType("System.String")
        objColumn_FirstName.ColumnName = "FirstName"

        Dim objColumn_DOB As New DataColumn
        objColumn_DOB.DataType = System.Type.GetType("System.DateTime")
        objColumn_DOB.ColumnName = "DateOfBirth"


        Dim objColumn_EDTROID As New DataColumn
        objColumn_EDTROID.DataType = System.Type.GetType("System.String")
        objColumn_EDTROID.ColumnName = "ExternalID"

        Dim objColumn_Sex As New DataColumn
        objColumn_Sex.DataType = System.Type.GetType("System.String")
        objColumn_Sex.ColumnName = "Sex"

        Dim objColumn_Comment1 As New DataColumn
        objColumn_Comment1.DataType = System.Type.GetType("System.String")
        objColumn_Comment1.ColumnName = "Comment1"

        Dim objColumn_Comment2 As New DataColumn
        objColumn_Comment2.DataType = System.Type.GetType("System.String")
        objColumn_Comment2.ColumnName = "Comment2"

        Dim objColumn_Comment3 As New DataColumn
        objColumn_Comment3.DataType = System.Type.GetType("System.String")
        objColumn_Comment3.ColumnName = "Comment3"

        Dim objColumn_Comment4 As New DataColumn
        objColumn_Comment4.DataType = System.Type.GetType("System.String")
        objColumn_Comment4.ColumnName = "Comment4"

        Dim objColumn_Comment5 As New DataColumn
        objColumn_Comment5.DataType = System.Type.GetType("System.String")
        objColumn_Comment5.ColumnName = "Comment5"

        Dim objColumn_Filename As New DataColumn
        objColumn_Filename.DataType = System.Type.GetType("System.String")
        objColumn_Filename.ColumnName = "FileName"

        Dim objColumn_PatIndex As New DataColumn
        objColumn_PatIndex.DataType = System.Type.GetType("System.Int32")
        ' Shares the name "Index" with the examination column, which is fine because the two
        ' tables are separate.
        objColumn_PatIndex.ColumnName = "Index"

        'Spalten an die Tabelle anhängen
        objPatients.Columns.Add(objColumn_InternalID)
        objPatients.Columns.Add(objColumn_LastName)
        objPatients.Columns.Add(objColumn_FirstName)
        objPatients.Columns.Add(objColumn_DOB)
        objPatients.Columns.Add(objColumn_EDTROID)
        objPatients.Columns.Add(objColumn_Sex)
        objPatients.Columns.Add(objColumn_Comment1)
        objPatients.Columns.Add(objColumn_Comment2)
        objPatients.Columns.Add(objColumn_Comment3)
        objPatients.Columns.Add(objColumn_Comment4)
        objPatients.Columns.Add(objColumn_Comment5)
        objPatients.Columns.Add(objColumn_Filename)
        objPatients.Columns.Add(objColumn_PatIndex)

        ' Datenquelle festlegen und Tabelle mit Stadard DataView anzeigen
        DataGridView_PatientList.DataSource = objPatients

        ' nicht anzeigen
        DataGridView_PatientList.Columns.Item("Index").Visible = False
        ' These three columns are hidden before the layout loop, and the loop covers only
        ' positions 1 to 10, so the saved settings can never make them visible.
        DataGridView_PatientList.Columns.Item("InternalID").Visible = False
        DataGridView_PatientList.Columns.Item("FileName").Visible = False

        Try


            ' Follows the same rule as the examination sort: any value other than "Ascending"
            ' means descending, and a bad column name is only reported.
            If GLB_Settings.sPatientSortOrder = "Ascending" Then
                DataGridView_PatientList.Sort(DataGridView_PatientList.Columns.Item(GLB_Settings.sPatientSortColumn), System.ComponentModel.ListSortDirection.Ascending)
            Else
                DataGridView_PatientList.Sort(DataGridView_PatientList.Columns.Item(GLB_Settings.sPatientSortColumn), System.ComponentModel.ListSortDirection.Descending)
            End If
        Catch ex As Exception
            PatientDataManagement.ExceptionMessage(ex, "Import order lastname failed.", False)
        End Try

        ' Positions 1 to 10 run from LastName to Comment5, so myImportPatientViewItems needs
        ' entries 1 through 10 and its entry 0 is not used here.
        For intCounter = 1 To 10
            DataGridView_PatientList.Columns.Item(intCounter).Visible = GLB_Settings.myImportPatientViewItems(intCounter).boolVisible
            DataGridView_PatientList.Columns.Item(intCounter).Width = GLB_Settings.myImportPatientViewItems(intCounter).iWidth
        Next

        ' Display Column Headers according to selected Language
        DataGridView_PatientList.Columns.Item("Sex").DefaultCellStyle.NullValue = Language.T(4010, "unknown")
        DataGridView_PatientList.Columns.Item("Sex").HeaderText = Language.T(4007, "Sex")
        DataGridView_PatientList.Columns.Item("LastName").HeaderText = Language.T(4003, "Lastname")
        DataGridView_PatientList.Columns.Item("FirstName").HeaderText = Language.T(4004, "Firstname")
        DataGridView_PatientList.Columns.Item("DateOfBirth").HeaderText = Language.T(4005, "Date of birth")
        DataGridView_PatientList.Columns.Item("ExternalID").HeaderText = Language.T(4006, "ID")

        For intCounter = 1 To 5
            ' Maps comment number to column position by adding 5. For example intCounter 1 gives
            ' column 6, which is Comment1, and it takes its header from sPatientComment(1).
            DataGridView_PatientList.Columns.Item(intCounter + 5).HeaderText = GLB_Settings.sPatientComment(intCounter)
        Next


        ' Modes 1 and 2 force folder format in the global settings, so mode 1 takes the folder
        ' branch in the source selection below. This change persists beyond the dialog.
        If bytModus = 1 Or bytModus = 2 Then GLB_Settings.bExportFormat = 0

        ' Fensterposition an letzte Position anpassen
        Me.Left = intImportPosX
        Me.Top = intImportPosY
        Me.Width = intImportSizeX
        Me.Height = intImportSizeY

        ' The splitter distance is the container width times the saved ratio; for example a width
        ' of 1000 and a ratio of 0.4 give 400. Each grid is then kept 5 pixels narrower than its
        ' panel.
        SplitContainer_PatExam.SplitterDistance = SplitContainer_PatExam.Width * dImportSplitRatio
        DataGridView_PatientList.Width = SplitContainer_PatExam.Panel1.Width - 5
        DataGridView_Examinations.Width = SplitContainer_PatExam.Panel2.Width - 5

        Label_Search.Text = Language.T(3324, "Search") & ":"
        CheckBox_GrossKlein.Text = Language.T(4050, "Match case")
        ' Only formats 0 and 1 set a label here; any other value leaves Label_Path unchanged until
        ' the mode selection below.
        Select Case GLB_Settings.bExportFormat
            Case 0
                Label_Path.Text = Language.T(1751, "Folder:")
            Case 1
                Label_Path.Text = Language.T(2907, "File:")
        End Select

        'Prüfen, ob der Free_HHU-Import via Startparameter aufgerufen wurde, und entsprechend dem Modus eine Aktion durchführen
        Select Case bytModus
            ' Tägliche Sicherung
            ' auto daily backup
            Case 2
                ' The automatic daily import lists sAutoImportFolder directly, without the
                ' Directory.Exists check used for the saved path.
                Label_Path.Text = Language.T(1751, "Folder:")
                RadioButton_Folder.Checked = True
                TextBox_Path.Text = sAutoImportFolder
                ShowPathContent(sAutoImportFolder)
                ' Sicherung in personalisierte Datenbank
                ' Import during database creation
            Case 3
                ' Unpacks the U12 file into the temporary folder, and the path box then shows that
                ' temporary folder.
                DecompressU12(PatientDataManagement.sTempPath, sAutoImportU12file, intIndex, True)
                Label_Path.Text = Language.T(1751, "Folder:")
                RadioButton_Folder.Checked = True
                TextBox_Path.Text = PatientDataManagement.sTempPath
                ShowPathContent(sAutoImportFolder)


            Case Else
                Select Case GLB_Settings.bExportFormat

                    Case 0
                        Label_Path.Text = Language.T(1751, "Folder:")
                        RadioButton_Folder.Checked = True
                        ' If the saved folder no longer exists, the path box stays empty and no
                        ' patients are listed.
                        If Directory.Exists(GLB_Settings.sImportExportPath) Then
                            TextBox_Path.Text = GLB_Settings.sImportExportPath
                            ShowPathContent(GLB_Settings.sImportExportPath)
                        End If

                    Case 1
                        Label_Path.Text = Language.T(2907, "File:")
                        RadioButton_U12.Checked = True
                        ' Load runs before the form is first shown. The form is therefore shown
                        ' and pending messages are processed so that the file dialog opens over a
                        ' visible window.
                        Me.Show()
                        System.Windows.Forms.Application.DoEvents()
                        Button_PathSelect_Click(sender, e)

                End Select

        End Select

        ' In the demo and daily-backup modes every listed patient is preselected. The alternative
        ' sources and the path controls are removed, so only the preset folder can be imported.
        If bytModus = 1 Or bytModus = 2 Then
            DataGridView_PatientList.SelectAll()
            RadioButton_U12.Visible = False
            RadioButton_Unit.Visible = False
            TextBox_Path.Enabled = False
            Button_PathSelect.Visible = False
        End If

        ' Removing source files applies only to folder imports, so the option is shown only when
        ' Folder is the selected source.
        CheckBox_RemoveSource.Visible = RadioButton_Folder.Checked

        ' Folmatting Event since this event is called only when visible
        m_boolFormLoaded = True
        ' The flag is set first, and Import_Resize is then called directly, so the layout is
        ' applied once both grids and the saved size are in place.
        Call Import_Resize(sender, e)

    End Sub


    ''' <summary>
    ''' Does nothing unless a USB device was recognised at load, that is cUSBDeviceID set to 3 or
    ''' 24. Each packet is 10 50 08, followed by the high and low byte of the patient's file number.
    ''' After the loop the patient list is read again from the device.
    ''' </summary>
    Private Sub DeleteMarkedPatientsUSB()
        Dim intFilenr As UShort
        Dim bytData As Byte
        Dim objPatRow As DataGridViewRow
        Dim objPatSelRows As DataGridViewSelectedRowCollection

        ' Zero or a negative value means no USB device was identified, so no packet is sent.
        If cUSBDeviceID <= 0 Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        objPatSelRows = DataGridView_PatientList.SelectedRows()

        ' Bytes 0 and 1 are written once and reused by every packet sent below, including the
        ' final 3-byte packet.
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)    ' Antwort vorbereiten
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H8) 'sende "Lösche Patienten"

        ToolStripStatusLabel_Import.Text = Language.T(3916, "Deleting patient data (USB)")
        ' With no rows selected the loop is skipped, but the closing packet is still sent and the
        ' list is still reloaded.
        ToolStripProgressBar_Import.Maximum = objPatSelRows.Count
        ToolStripProgressBar_Import.Value = 0

        System.Windows.Forms.Application.DoEvents()

        For Each objPatRow In objPatSelRows
            ' lösche Patient
            intFilenr = Convert.ToUInt32(Mid$(objPatRow.Cells("Filename").Value.ToString, 4), 16)

            ' Splits the file number into bytes 3 and 4 of the packet, high byte first. For 419
            ' that gives 419 \ 256 = 1 and 419 And 255 = 163.
            bytData = intFilenr \ 256
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 3, bytData)
            bytData = intFilenr And 255
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 4, bytData)
            ' Filenr

            MyUSBIO.Write(5)

            ' Advances once per selected row, matching the Maximum set before the loop.
            ToolStripProgressBar_Import.Value += 1
        Next

        'USB-Interrupt für Timer abschalten
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H7)
        MyUSBIO.Write(3)

        ToolStripStatusLabel_Import.Text = ""
        ToolStripProgressBar_Import.Value = 0
        Me.Cursor = Cursors.Arrow
        ' The device list is read again so the grid no longer shows the deleted patients.
        ReadPatientListUSB()
    End Sub

    ''' <summary>
    ''' Writes the complete 3-byte packet 10 50 30 itself, so it does not rely on earlier buffer
    ''' contents. Unlike the delete routine, it does not check cUSBDeviceID.
    ''' </summary>
    Private Sub USB_DisableTimerIrq()

        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)    ' Antwort vorbereiten
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
        Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H30)

        MyUSBIO.Write(3)
    End Sub


End Class
