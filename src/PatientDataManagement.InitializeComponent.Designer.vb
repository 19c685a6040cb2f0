Imports System.ComponentModel

Partial Class PatientDataManagement

    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As New ComponentResourceManager(GetType(PatientDataManagement))
        Me.lbl_Patientlist = New System.Windows.Forms.Label()
        Me.fr_Patient = New System.Windows.Forms.GroupBox()
        Me.btn_SearchCSV = New System.Windows.Forms.Button()
        Me.Button_CheckMWL = New System.Windows.Forms.Button()
        Me.TextBox_FileName = New System.Windows.Forms.TextBox()
        Me.Panel_StartDevice = New System.Windows.Forms.Panel()
        Me.Button_CancelCallAll = New System.Windows.Forms.Button()
        Me.Label_StartDeviceInfo = New System.Windows.Forms.Label()
        Me.TextBox_DOB = New System.Windows.Forms.TextBox()
        Me.ComboBox_Sex = New System.Windows.Forms.ComboBox()
        Me.Label_Sex = New System.Windows.Forms.Label()
        Me.CheckBox_InvertResult = New System.Windows.Forms.CheckBox()
        Me.ComboBox_Eye = New System.Windows.Forms.ComboBox()
        Me.ComboBox_Device = New System.Windows.Forms.ComboBox()
        Me.CheckBox_ExtendedSearch = New System.Windows.Forms.CheckBox()
        Me.DateTimePicker_ExamDate2 = New System.Windows.Forms.DateTimePicker()
        Me.DateTimePicker_DOB2 = New System.Windows.Forms.DateTimePicker()
        Me.TextBox_Result = New System.Windows.Forms.TextBox()
        Me.Label_Result = New System.Windows.Forms.Label()
        Me.TextBox_InfoText = New System.Windows.Forms.TextBox()
        Me.Label_InfoText = New System.Windows.Forms.Label()
        Me.TextBox_UntTyp = New System.Windows.Forms.TextBox()
        Me.Label_UntTyp = New System.Windows.Forms.Label()
        Me.TextBox_Option5 = New System.Windows.Forms.TextBox()
        Me.Label_Option5 = New System.Windows.Forms.Label()
        Me.TextBox_Option4 = New System.Windows.Forms.TextBox()
        Me.Label_Option4 = New System.Windows.Forms.Label()
        Me.TextBox_Option3 = New System.Windows.Forms.TextBox()
        Me.Label_Option3 = New System.Windows.Forms.Label()
        Me.TextBox_Option2 = New System.Windows.Forms.TextBox()
        Me.Label_Option2 = New System.Windows.Forms.Label()
        Me.TextBox_Option1 = New System.Windows.Forms.TextBox()
        Me.Label_Option1 = New System.Windows.Forms.Label()
        Me.btn_Search = New System.Windows.Forms.Button()
        Me.btn_Cancel = New System.Windows.Forms.Button()
        Me.btn_SavePatient = New System.Windows.Forms.Button()
        Me.btn_RenamePatient = New System.Windows.Forms.Button()
        Me.btn_NewPatient = New System.Windows.Forms.Button()
        Me.ed_ID = New System.Windows.Forms.TextBox()
        Me.Label_Eye = New System.Windows.Forms.Label()
        Me.lbl_ID = New System.Windows.Forms.Label()
        Me.Label_Device = New System.Windows.Forms.Label()
        Me.Label_ExamDate = New System.Windows.Forms.Label()
        Me.lbl_DOB = New System.Windows.Forms.Label()
        Me.ed_FirstName = New System.Windows.Forms.TextBox()
        Me.lbl_FirstName = New System.Windows.Forms.Label()
        Me.ed_LastName = New System.Windows.Forms.TextBox()
        Me.lbl_LastName = New System.Windows.Forms.Label()
        Me.DateTimePicker_ExamDate = New System.Windows.Forms.DateTimePicker()
        Me.DateTimePicker_DOB = New System.Windows.Forms.DateTimePicker()
        Me.Button_ExamActive = New System.Windows.Forms.Button()
        Me.fr_Functions = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btn_Device9 = New System.Windows.Forms.Button()
        Me.btn_Device8 = New System.Windows.Forms.Button()
        Me.btn_Device7 = New System.Windows.Forms.Button()
        Me.btn_Device6 = New System.Windows.Forms.Button()
        Me.btn_Device5 = New System.Windows.Forms.Button()
        Me.btn_Device4 = New System.Windows.Forms.Button()
        Me.btn_Device3 = New System.Windows.Forms.Button()
        Me.btn_Device2 = New System.Windows.Forms.Button()
        Me.btn_Device1 = New System.Windows.Forms.Button()
        Me.Button_Backup = New System.Windows.Forms.Button()
        Me.btn_Ende = New System.Windows.Forms.Button()
        Me.btn_Settings = New System.Windows.Forms.Button()
        Me.DataGridView_SearchList = New System.Windows.Forms.DataGridView()
        Me.btn_Import = New System.Windows.Forms.Button()
        Me.btn_Export = New System.Windows.Forms.Button()
        Me.btn_DeletePatient = New System.Windows.Forms.Button()
        Me.DataGridView_Patients = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStrip_PatientView = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Label_Examinations = New System.Windows.Forms.Label()
        Me.DataGridView_ExaminationList = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStrip_Examinationview = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btn_DeleteExamination = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Process_StartDevice = New System.Diagnostics.Process()
        Me.FileSystemWatcher_GDT = New System.IO.FileSystemWatcher()
        Me.FileSystemWatcher_HL7 = New System.IO.FileSystemWatcher()
        Me.Timer_Search = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_UpdateExaminationView = New System.Windows.Forms.Timer(Me.components)
        Me.FileSystemWatcher_DatabaseChanged = New System.IO.FileSystemWatcher()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel_Info = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripProgressBar_Main = New System.Windows.Forms.ToolStripProgressBar()
        Me.ComboBox_DataBase = New System.Windows.Forms.ComboBox()
        Me.Timer_UpdatePatientList = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_UpdateExaminationViewFast = New System.Windows.Forms.Timer(Me.components)
        Me.Label_Pi = New System.Windows.Forms.Label()
        Me.Process_StartDeviceBDT2MDW = New System.Diagnostics.Process()
        Me.OpenFileDialog_SendFile = New System.Windows.Forms.OpenFileDialog()
        Me.SplitContainer_Main = New System.Windows.Forms.SplitContainer()
        Me.GroupBox_PatientFilter = New System.Windows.Forms.GroupBox()
        Me.RadioButton_ExamFilterAll = New System.Windows.Forms.RadioButton()
        Me.RadioButton_ExamFilterMonth = New System.Windows.Forms.RadioButton()
        Me.RadioButton_ExamFilterDay = New System.Windows.Forms.RadioButton()
        Me.RadioButton_ExamFilterWeek = New System.Windows.Forms.RadioButton()
        Me.btn_MinetiaWipeDB = New System.Windows.Forms.Button()
        Me.btn_ExportMinetia = New System.Windows.Forms.Button()
        Me.Process_IPadReport = New System.Diagnostics.Process()
        Me.Timer_CorvisAutoImport = New System.Windows.Forms.Timer(Me.components)
        Me.btn_ClearPatient = New System.Windows.Forms.Button()
        Me.fr_Patient.SuspendLayout()
        Me.Panel_StartDevice.SuspendLayout()
        Me.fr_Functions.SuspendLayout()
        CType(Me.DataGridView_SearchList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_Patients, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView_ExaminationList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileSystemWatcher_GDT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileSystemWatcher_HL7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileSystemWatcher_DatabaseChanged, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.SplitContainer_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer_Main.Panel1.SuspendLayout()
        Me.SplitContainer_Main.Panel2.SuspendLayout()
        Me.SplitContainer_Main.SuspendLayout()
        Me.GroupBox_PatientFilter.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbl_Patientlist
        '
        Me.lbl_Patientlist.AutoSize = True
        Me.lbl_Patientlist.Location = New System.Drawing.Point(7, 470)
        Me.lbl_Patientlist.Name = "lbl_Patientlist"
        Me.lbl_Patientlist.Size = New System.Drawing.Size(94, 13)
        Me.lbl_Patientlist.TabIndex = 1
        Me.lbl_Patientlist.Text = "                             "
        Me.lbl_Patientlist.Visible = False
        '
        'fr_Patient
        '
        Me.fr_Patient.Controls.Add(Me.btn_ClearPatient)
        Me.fr_Patient.Controls.Add(Me.btn_SearchCSV)
        Me.fr_Patient.Controls.Add(Me.Button_CheckMWL)
        Me.fr_Patient.Controls.Add(Me.TextBox_FileName)
        Me.fr_Patient.Controls.Add(Me.Panel_StartDevice)
        Me.fr_Patient.Controls.Add(Me.TextBox_DOB)
        Me.fr_Patient.Controls.Add(Me.ComboBox_Sex)
        Me.fr_Patient.Controls.Add(Me.Label_Sex)
        Me.fr_Patient.Controls.Add(Me.CheckBox_InvertResult)
        Me.fr_Patient.Controls.Add(Me.ComboBox_Eye)
        Me.fr_Patient.Controls.Add(Me.ComboBox_Device)
        Me.fr_Patient.Controls.Add(Me.CheckBox_ExtendedSearch)
        Me.fr_Patient.Controls.Add(Me.DateTimePicker_ExamDate2)
        Me.fr_Patient.Controls.Add(Me.DateTimePicker_DOB2)
        Me.fr_Patient.Controls.Add(Me.TextBox_Result)
        Me.fr_Patient.Controls.Add(Me.Label_Result)
        Me.fr_Patient.Controls.Add(Me.TextBox_InfoText)
        Me.fr_Patient.Controls.Add(Me.Label_InfoText)
        Me.fr_Patient.Controls.Add(Me.TextBox_UntTyp)
        Me.fr_Patient.Controls.Add(Me.Label_UntTyp)
        Me.fr_Patient.Controls.Add(Me.TextBox_Option5)
        Me.fr_Patient.Controls.Add(Me.Label_Option5)
        Me.fr_Patient.Controls.Add(Me.TextBox_Option4)
        Me.fr_Patient.Controls.Add(Me.Label_Option4)
        Me.fr_Patient.Controls.Add(Me.TextBox_Option3)
        Me.fr_Patient.Controls.Add(Me.Label_Option3)
        Me.fr_Patient.Controls.Add(Me.TextBox_Option2)
        Me.fr_Patient.Controls.Add(Me.Label_Option2)
        Me.fr_Patient.Controls.Add(Me.TextBox_Option1)
        Me.fr_Patient.Controls.Add(Me.Label_Option1)
        Me.fr_Patient.Controls.Add(Me.btn_Search)
        Me.fr_Patient.Controls.Add(Me.btn_Cancel)
        Me.fr_Patient.Controls.Add(Me.btn_SavePatient)
        Me.fr_Patient.Controls.Add(Me.btn_RenamePatient)
        Me.fr_Patient.Controls.Add(Me.btn_NewPatient)
        Me.fr_Patient.Controls.Add(Me.ed_ID)
        Me.fr_Patient.Controls.Add(Me.Label_Eye)
        Me.fr_Patient.Controls.Add(Me.lbl_ID)
        Me.fr_Patient.Controls.Add(Me.Label_Device)
        Me.fr_Patient.Controls.Add(Me.Label_ExamDate)
        Me.fr_Patient.Controls.Add(Me.lbl_DOB)
        Me.fr_Patient.Controls.Add(Me.ed_FirstName)
        Me.fr_Patient.Controls.Add(Me.lbl_FirstName)
        Me.fr_Patient.Controls.Add(Me.ed_LastName)
        Me.fr_Patient.Controls.Add(Me.lbl_LastName)
        Me.fr_Patient.Controls.Add(Me.DateTimePicker_ExamDate)
        Me.fr_Patient.Controls.Add(Me.DateTimePicker_DOB)
        Me.fr_Patient.Location = New System.Drawing.Point(3, 28)
        Me.fr_Patient.Name = "fr_Patient"
        Me.fr_Patient.Size = New System.Drawing.Size(296, 433)
        Me.fr_Patient.TabIndex = 2
        Me.fr_Patient.TabStop = False
        Me.fr_Patient.Text = "GroupBox1"
        Me.fr_Patient.Visible = False
        '
        'btn_SearchCSV
        '
        Me.btn_SearchCSV.Location = New System.Drawing.Point(218, 166)
        Me.btn_SearchCSV.Name = "btn_SearchCSV"
        Me.btn_SearchCSV.Size = New System.Drawing.Size(75, 23)
        Me.btn_SearchCSV.TabIndex = 32
        Me.btn_SearchCSV.Text = "CSV search"
        Me.btn_SearchCSV.UseVisualStyleBackColor = True
        Me.btn_SearchCSV.Visible = False
        '
        'Button_CheckMWL
        '
        Me.Button_CheckMWL.Cursor = System.Windows.Forms.Cursors.Default
        Me.Button_CheckMWL.Location = New System.Drawing.Point(198, 9)
        Me.Button_CheckMWL.Name = "Button_CheckMWL"
        Me.Button_CheckMWL.Size = New System.Drawing.Size(74, 28)
        Me.Button_CheckMWL.TabIndex = 31
        Me.Button_CheckMWL.Text = "MWL"
        Me.Button_CheckMWL.UseVisualStyleBackColor = True
        Me.Button_CheckMWL.Visible = False
        '
        'TextBox_FileName
        '
        Me.TextBox_FileName.Location = New System.Drawing.Point(211, 411)
        Me.TextBox_FileName.Name = "TextBox_FileName"
        Me.TextBox_FileName.Size = New System.Drawing.Size(76, 20)
        Me.TextBox_FileName.TabIndex = 30
        Me.TextBox_FileName.Visible = False
        '
        'Panel_StartDevice
        '
        Me.Panel_StartDevice.Controls.Add(Me.Button_CancelCallAll)
        Me.Panel_StartDevice.Controls.Add(Me.Label_StartDeviceInfo)
        Me.Panel_StartDevice.Location = New System.Drawing.Point(269, 281)
        Me.Panel_StartDevice.Name = "Panel_StartDevice"
        Me.Panel_StartDevice.Size = New System.Drawing.Size(102, 91)
        Me.Panel_StartDevice.TabIndex = 21
        Me.Panel_StartDevice.Visible = False
        '
        'Button_CancelCallAll
        '
        Me.Button_CancelCallAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_CancelCallAll.Location = New System.Drawing.Point(13, 59)
        Me.Button_CancelCallAll.Name = "Button_CancelCallAll"
        Me.Button_CancelCallAll.Size = New System.Drawing.Size(57, 20)
        Me.Button_CancelCallAll.TabIndex = 0
        Me.Button_CancelCallAll.Text = "Button2"
        Me.Button_CancelCallAll.UseVisualStyleBackColor = True
        '
        'Label_StartDeviceInfo
        '
        Me.Label_StartDeviceInfo.AutoSize = True
        Me.Label_StartDeviceInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_StartDeviceInfo.Location = New System.Drawing.Point(20, 22)
        Me.Label_StartDeviceInfo.Name = "Label_StartDeviceInfo"
        Me.Label_StartDeviceInfo.Size = New System.Drawing.Size(65, 20)
        Me.Label_StartDeviceInfo.TabIndex = 1
        Me.Label_StartDeviceInfo.Text = "Label1"
        Me.Label_StartDeviceInfo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TextBox_DOB
        '
        Me.TextBox_DOB.Location = New System.Drawing.Point(52, 70)
        Me.TextBox_DOB.Name = "TextBox_DOB"
        Me.TextBox_DOB.Size = New System.Drawing.Size(100, 20)
        Me.TextBox_DOB.TabIndex = 5
        '
        'ComboBox_Sex
        '
        Me.ComboBox_Sex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Sex.FormattingEnabled = True
        Me.ComboBox_Sex.Location = New System.Drawing.Point(98, 19)
        Me.ComboBox_Sex.Name = "ComboBox_Sex"
        Me.ComboBox_Sex.Size = New System.Drawing.Size(94, 21)
        Me.ComboBox_Sex.TabIndex = 29
        '
        'Label_Sex
        '
        Me.Label_Sex.Location = New System.Drawing.Point(22, 17)
        Me.Label_Sex.Name = "Label_Sex"
        Me.Label_Sex.Size = New System.Drawing.Size(39, 13)
        Me.Label_Sex.TabIndex = 28
        Me.Label_Sex.Text = "Label1"
        Me.Label_Sex.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBox_InvertResult
        '
        Me.CheckBox_InvertResult.AutoSize = True
        Me.CheckBox_InvertResult.Location = New System.Drawing.Point(84, 440)
        Me.CheckBox_InvertResult.Name = "CheckBox_InvertResult"
        Me.CheckBox_InvertResult.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_InvertResult.TabIndex = 27
        Me.CheckBox_InvertResult.Text = "CheckBox1"
        Me.CheckBox_InvertResult.UseVisualStyleBackColor = True
        '
        'ComboBox_Eye
        '
        Me.ComboBox_Eye.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Eye.FormattingEnabled = True
        Me.ComboBox_Eye.Location = New System.Drawing.Point(80, 329)
        Me.ComboBox_Eye.Name = "ComboBox_Eye"
        Me.ComboBox_Eye.Size = New System.Drawing.Size(113, 21)
        Me.ComboBox_Eye.TabIndex = 26
        '
        'ComboBox_Device
        '
        Me.ComboBox_Device.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Device.FormattingEnabled = True
        Me.ComboBox_Device.Location = New System.Drawing.Point(80, 302)
        Me.ComboBox_Device.Name = "ComboBox_Device"
        Me.ComboBox_Device.Size = New System.Drawing.Size(113, 21)
        Me.ComboBox_Device.TabIndex = 26
        '
        'CheckBox_ExtendedSearch
        '
        Me.CheckBox_ExtendedSearch.AutoSize = True
        Me.CheckBox_ExtendedSearch.Location = New System.Drawing.Point(209, 185)
        Me.CheckBox_ExtendedSearch.Name = "CheckBox_ExtendedSearch"
        Me.CheckBox_ExtendedSearch.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_ExtendedSearch.TabIndex = 25
        Me.CheckBox_ExtendedSearch.Text = "CheckBox1"
        Me.CheckBox_ExtendedSearch.UseVisualStyleBackColor = True
        Me.CheckBox_ExtendedSearch.Visible = False
        '
        'DateTimePicker_ExamDate2
        '
        Me.DateTimePicker_ExamDate2.CausesValidation = False
        Me.DateTimePicker_ExamDate2.Checked = False
        Me.DateTimePicker_ExamDate2.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker_ExamDate2.Location = New System.Drawing.Point(142, 276)
        Me.DateTimePicker_ExamDate2.Name = "DateTimePicker_ExamDate2"
        Me.DateTimePicker_ExamDate2.ShowCheckBox = True
        Me.DateTimePicker_ExamDate2.Size = New System.Drawing.Size(50, 20)
        Me.DateTimePicker_ExamDate2.TabIndex = 6
        Me.DateTimePicker_ExamDate2.Visible = False
        '
        'DateTimePicker_DOB2
        '
        Me.DateTimePicker_DOB2.CausesValidation = False
        Me.DateTimePicker_DOB2.Checked = False
        Me.DateTimePicker_DOB2.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker_DOB2.Location = New System.Drawing.Point(158, 93)
        Me.DateTimePicker_DOB2.Name = "DateTimePicker_DOB2"
        Me.DateTimePicker_DOB2.ShowCheckBox = True
        Me.DateTimePicker_DOB2.Size = New System.Drawing.Size(34, 20)
        Me.DateTimePicker_DOB2.TabIndex = 6
        Me.DateTimePicker_DOB2.Visible = False
        '
        'TextBox_Result
        '
        Me.TextBox_Result.Location = New System.Drawing.Point(79, 408)
        Me.TextBox_Result.Name = "TextBox_Result"
        Me.TextBox_Result.Size = New System.Drawing.Size(113, 20)
        Me.TextBox_Result.TabIndex = 12
        '
        'Label_Result
        '
        Me.Label_Result.Location = New System.Drawing.Point(17, 411)
        Me.Label_Result.Name = "Label_Result"
        Me.Label_Result.Size = New System.Drawing.Size(39, 13)
        Me.Label_Result.TabIndex = 23
        Me.Label_Result.Text = "Label5"
        Me.Label_Result.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox_InfoText
        '
        Me.TextBox_InfoText.Location = New System.Drawing.Point(80, 382)
        Me.TextBox_InfoText.Name = "TextBox_InfoText"
        Me.TextBox_InfoText.Size = New System.Drawing.Size(113, 20)
        Me.TextBox_InfoText.TabIndex = 12
        '
        'Label_InfoText
        '
        Me.Label_InfoText.Location = New System.Drawing.Point(18, 385)
        Me.Label_InfoText.Name = "Label_InfoText"
        Me.Label_InfoText.Size = New System.Drawing.Size(39, 13)
        Me.Label_InfoText.TabIndex = 23
        Me.Label_InfoText.Text = "Label5"
        Me.Label_InfoText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox_UntTyp
        '
        Me.TextBox_UntTyp.Location = New System.Drawing.Point(80, 356)
        Me.TextBox_UntTyp.Name = "TextBox_UntTyp"
        Me.TextBox_UntTyp.Size = New System.Drawing.Size(113, 20)
        Me.TextBox_UntTyp.TabIndex = 12
        '
        'Label_UntTyp
        '
        Me.Label_UntTyp.Location = New System.Drawing.Point(18, 359)
        Me.Label_UntTyp.Name = "Label_UntTyp"
        Me.Label_UntTyp.Size = New System.Drawing.Size(39, 13)
        Me.Label_UntTyp.TabIndex = 23
        Me.Label_UntTyp.Text = "Label5"
        Me.Label_UntTyp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox_Option5
        '
        Me.TextBox_Option5.Location = New System.Drawing.Point(80, 250)
        Me.TextBox_Option5.Name = "TextBox_Option5"
        Me.TextBox_Option5.Size = New System.Drawing.Size(113, 20)
        Me.TextBox_Option5.TabIndex = 12
        '
        'Label_Option5
        '
        Me.Label_Option5.Location = New System.Drawing.Point(18, 253)
        Me.Label_Option5.Name = "Label_Option5"
        Me.Label_Option5.Size = New System.Drawing.Size(39, 13)
        Me.Label_Option5.TabIndex = 23
        Me.Label_Option5.Text = "Label5"
        Me.Label_Option5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox_Option4
        '
        Me.TextBox_Option4.Location = New System.Drawing.Point(80, 224)
        Me.TextBox_Option4.Name = "TextBox_Option4"
        Me.TextBox_Option4.Size = New System.Drawing.Size(113, 20)
        Me.TextBox_Option4.TabIndex = 11
        '
        'Label_Option4
        '
        Me.Label_Option4.Location = New System.Drawing.Point(18, 230)
        Me.Label_Option4.Name = "Label_Option4"
        Me.Label_Option4.Size = New System.Drawing.Size(39, 13)
        Me.Label_Option4.TabIndex = 21
        Me.Label_Option4.Text = "Label4"
        Me.Label_Option4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox_Option3
        '
        Me.TextBox_Option3.Location = New System.Drawing.Point(80, 198)
        Me.TextBox_Option3.Name = "TextBox_Option3"
        Me.TextBox_Option3.Size = New System.Drawing.Size(113, 20)
        Me.TextBox_Option3.TabIndex = 10
        '
        'Label_Option3
        '
        Me.Label_Option3.Location = New System.Drawing.Point(18, 204)
        Me.Label_Option3.Name = "Label_Option3"
        Me.Label_Option3.Size = New System.Drawing.Size(39, 13)
        Me.Label_Option3.TabIndex = 19
        Me.Label_Option3.Text = "Label3"
        Me.Label_Option3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox_Option2
        '
        Me.TextBox_Option2.Location = New System.Drawing.Point(80, 170)
        Me.TextBox_Option2.Name = "TextBox_Option2"
        Me.TextBox_Option2.Size = New System.Drawing.Size(113, 20)
        Me.TextBox_Option2.TabIndex = 9
        '
        'Label_Option2
        '
        Me.Label_Option2.Location = New System.Drawing.Point(18, 176)
        Me.Label_Option2.Name = "Label_Option2"
        Me.Label_Option2.Size = New System.Drawing.Size(39, 13)
        Me.Label_Option2.TabIndex = 17
        Me.Label_Option2.Text = "Label2"
        Me.Label_Option2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBox_Option1
        '
        Me.TextBox_Option1.Location = New System.Drawing.Point(80, 142)
        Me.TextBox_Option1.Name = "TextBox_Option1"
        Me.TextBox_Option1.Size = New System.Drawing.Size(113, 20)
        Me.TextBox_Option1.TabIndex = 8
        '
        'Label_Option1
        '
        Me.Label_Option1.Location = New System.Drawing.Point(21, 149)
        Me.Label_Option1.Name = "Label_Option1"
        Me.Label_Option1.Size = New System.Drawing.Size(39, 13)
        Me.Label_Option1.TabIndex = 15
        Me.Label_Option1.Text = "Label1"
        Me.Label_Option1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_Search
        '
        Me.btn_Search.Location = New System.Drawing.Point(208, 88)
        Me.btn_Search.Name = "btn_Search"
        Me.btn_Search.Size = New System.Drawing.Size(80, 24)
        Me.btn_Search.TabIndex = 15
        Me.btn_Search.Text = "Search"
        '
        'btn_Cancel
        '
        Me.btn_Cancel.Location = New System.Drawing.Point(208, 114)
        Me.btn_Cancel.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(80, 24)
        Me.btn_Cancel.TabIndex = 17
        Me.btn_Cancel.Text = "Cancel"
        Me.btn_Cancel.Visible = False
        '
        'btn_SavePatient
        '
        Me.btn_SavePatient.Location = New System.Drawing.Point(208, 144)
        Me.btn_SavePatient.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_SavePatient.Name = "btn_SavePatient"
        Me.btn_SavePatient.Size = New System.Drawing.Size(80, 24)
        Me.btn_SavePatient.TabIndex = 16
        Me.btn_SavePatient.Text = "Save"
        Me.btn_SavePatient.Visible = False
        '
        'btn_RenamePatient
        '
        Me.btn_RenamePatient.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_RenamePatient.Location = New System.Drawing.Point(218, 64)
        Me.btn_RenamePatient.Margin = New System.Windows.Forms.Padding(0)
        Me.btn_RenamePatient.Name = "btn_RenamePatient"
        Me.btn_RenamePatient.Size = New System.Drawing.Size(72, 24)
        Me.btn_RenamePatient.TabIndex = 14
        Me.btn_RenamePatient.Text = "Button3"
        Me.btn_RenamePatient.UseVisualStyleBackColor = True
        '
        'btn_NewPatient
        '
        Me.btn_NewPatient.Location = New System.Drawing.Point(198, 30)
        Me.btn_NewPatient.Name = "btn_NewPatient"
        Me.btn_NewPatient.Size = New System.Drawing.Size(39, 24)
        Me.btn_NewPatient.TabIndex = 13
        Me.btn_NewPatient.Text = "New"
        '
        'ed_ID
        '
        Me.ed_ID.Location = New System.Drawing.Point(96, 118)
        Me.ed_ID.Name = "ed_ID"
        Me.ed_ID.Size = New System.Drawing.Size(96, 20)
        Me.ed_ID.TabIndex = 7
        '
        'Label_Eye
        '
        Me.Label_Eye.Location = New System.Drawing.Point(18, 327)
        Me.Label_Eye.Name = "Label_Eye"
        Me.Label_Eye.Size = New System.Drawing.Size(42, 22)
        Me.Label_Eye.TabIndex = 4
        Me.Label_Eye.Text = "Label3"
        Me.Label_Eye.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label_Eye.Visible = False
        '
        'lbl_ID
        '
        Me.lbl_ID.Location = New System.Drawing.Point(24, 118)
        Me.lbl_ID.Name = "lbl_ID"
        Me.lbl_ID.Size = New System.Drawing.Size(82, 16)
        Me.lbl_ID.TabIndex = 24
        Me.lbl_ID.Text = "Label4"
        Me.lbl_ID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_Device
        '
        Me.Label_Device.Location = New System.Drawing.Point(18, 300)
        Me.Label_Device.Name = "Label_Device"
        Me.Label_Device.Size = New System.Drawing.Size(42, 22)
        Me.Label_Device.TabIndex = 4
        Me.Label_Device.Text = "Label3"
        Me.Label_Device.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label_Device.Visible = False
        '
        'Label_ExamDate
        '
        Me.Label_ExamDate.AutoEllipsis = True
        Me.Label_ExamDate.Location = New System.Drawing.Point(18, 274)
        Me.Label_ExamDate.Name = "Label_ExamDate"
        Me.Label_ExamDate.Size = New System.Drawing.Size(39, 13)
        Me.Label_ExamDate.TabIndex = 4
        Me.Label_ExamDate.Text = "Label3"
        Me.Label_ExamDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label_ExamDate.Visible = False
        '
        'lbl_DOB
        '
        Me.lbl_DOB.Location = New System.Drawing.Point(18, 86)
        Me.lbl_DOB.Name = "lbl_DOB"
        Me.lbl_DOB.Size = New System.Drawing.Size(64, 24)
        Me.lbl_DOB.TabIndex = 4
        Me.lbl_DOB.Text = "Label3"
        Me.lbl_DOB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ed_FirstName
        '
        Me.ed_FirstName.Location = New System.Drawing.Point(96, 64)
        Me.ed_FirstName.Name = "ed_FirstName"
        Me.ed_FirstName.Size = New System.Drawing.Size(96, 20)
        Me.ed_FirstName.TabIndex = 3
        '
        'lbl_FirstName
        '
        Me.lbl_FirstName.Location = New System.Drawing.Point(18, 60)
        Me.lbl_FirstName.Name = "lbl_FirstName"
        Me.lbl_FirstName.Size = New System.Drawing.Size(72, 24)
        Me.lbl_FirstName.TabIndex = 2
        Me.lbl_FirstName.Text = "Label2"
        Me.lbl_FirstName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ed_LastName
        '
        Me.ed_LastName.Location = New System.Drawing.Point(96, 39)
        Me.ed_LastName.Name = "ed_LastName"
        Me.ed_LastName.Size = New System.Drawing.Size(96, 20)
        Me.ed_LastName.TabIndex = 1
        '
        'lbl_LastName
        '
        Me.lbl_LastName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lbl_LastName.Location = New System.Drawing.Point(21, 37)
        Me.lbl_LastName.Name = "lbl_LastName"
        Me.lbl_LastName.Size = New System.Drawing.Size(72, 0)
        Me.lbl_LastName.TabIndex = 0
        Me.lbl_LastName.Text = "Label1"
        Me.lbl_LastName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DateTimePicker_ExamDate
        '
        Me.DateTimePicker_ExamDate.CausesValidation = False
        Me.DateTimePicker_ExamDate.Checked = False
        Me.DateTimePicker_ExamDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker_ExamDate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.DateTimePicker_ExamDate.Location = New System.Drawing.Point(80, 276)
        Me.DateTimePicker_ExamDate.Name = "DateTimePicker_ExamDate"
        Me.DateTimePicker_ExamDate.ShowCheckBox = True
        Me.DateTimePicker_ExamDate.Size = New System.Drawing.Size(53, 20)
        Me.DateTimePicker_ExamDate.TabIndex = 5
        Me.DateTimePicker_ExamDate.Visible = False
        '
        'DateTimePicker_DOB
        '
        Me.DateTimePicker_DOB.CalendarTrailingForeColor = System.Drawing.SystemColors.ControlText
        Me.DateTimePicker_DOB.CausesValidation = False
        Me.DateTimePicker_DOB.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker_DOB.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.DateTimePicker_DOB.Location = New System.Drawing.Point(99, 90)
        Me.DateTimePicker_DOB.Name = "DateTimePicker_DOB"
        Me.DateTimePicker_DOB.Size = New System.Drawing.Size(53, 20)
        Me.DateTimePicker_DOB.TabIndex = 5
        '
        'Button_ExamActive
        '
        Me.Button_ExamActive.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_ExamActive.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_ExamActive.Location = New System.Drawing.Point(536, 245)
        Me.Button_ExamActive.Name = "Button_ExamActive"
        Me.Button_ExamActive.Size = New System.Drawing.Size(423, 269)
        Me.Button_ExamActive.TabIndex = 17
        Me.Button_ExamActive.Text = "Beenden Sie zunächst das Programm: ""OCULUS - Pentacam"""
        Me.Button_ExamActive.UseCompatibleTextRendering = True
        Me.Button_ExamActive.UseVisualStyleBackColor = True
        Me.Button_ExamActive.Visible = False
        '
        'fr_Functions
        '
        Me.fr_Functions.Controls.Add(Me.Button1)
        Me.fr_Functions.Controls.Add(Me.btn_Device9)
        Me.fr_Functions.Controls.Add(Me.btn_Device8)
        Me.fr_Functions.Controls.Add(Me.btn_Device7)
        Me.fr_Functions.Controls.Add(Me.btn_Device6)
        Me.fr_Functions.Controls.Add(Me.btn_Device5)
        Me.fr_Functions.Controls.Add(Me.btn_Device4)
        Me.fr_Functions.Controls.Add(Me.btn_Device3)
        Me.fr_Functions.Controls.Add(Me.btn_Device2)
        Me.fr_Functions.Controls.Add(Me.btn_Device1)
        Me.fr_Functions.Controls.Add(Me.Button_Backup)
        Me.fr_Functions.Controls.Add(Me.btn_Ende)
        Me.fr_Functions.Controls.Add(Me.btn_Settings)
        Me.fr_Functions.Location = New System.Drawing.Point(10, 4)
        Me.fr_Functions.Name = "fr_Functions"
        Me.fr_Functions.Size = New System.Drawing.Size(288, 299)
        Me.fr_Functions.TabIndex = 5
        Me.fr_Functions.TabStop = False
        Me.fr_Functions.Text = "GroupBox1"
        Me.fr_Functions.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(184, 204)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(71, 32)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'btn_Device9
        '
        Me.btn_Device9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device9.Location = New System.Drawing.Point(16, 258)
        Me.btn_Device9.Name = "btn_Device9"
        Me.btn_Device9.Size = New System.Drawing.Size(128, 22)
        Me.btn_Device9.TabIndex = 10
        Me.btn_Device9.Text = "Button3"
        Me.btn_Device9.Visible = False
        '
        'btn_Device8
        '
        Me.btn_Device8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device8.Location = New System.Drawing.Point(16, 230)
        Me.btn_Device8.Name = "btn_Device8"
        Me.btn_Device8.Size = New System.Drawing.Size(128, 22)
        Me.btn_Device8.TabIndex = 9
        Me.btn_Device8.Text = "Button3"
        Me.btn_Device8.Visible = False
        '
        'btn_Device7
        '
        Me.btn_Device7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device7.Location = New System.Drawing.Point(16, 202)
        Me.btn_Device7.Name = "btn_Device7"
        Me.btn_Device7.Size = New System.Drawing.Size(128, 22)
        Me.btn_Device7.TabIndex = 8
        Me.btn_Device7.Text = "Button3"
        Me.btn_Device7.Visible = False
        '
        'btn_Device6
        '
        Me.btn_Device6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device6.Location = New System.Drawing.Point(16, 174)
        Me.btn_Device6.Name = "btn_Device6"
        Me.btn_Device6.Size = New System.Drawing.Size(128, 22)
        Me.btn_Device6.TabIndex = 7
        Me.btn_Device6.Text = "Button3"
        Me.btn_Device6.Visible = False
        '
        'btn_Device5
        '
        Me.btn_Device5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device5.Location = New System.Drawing.Point(16, 146)
        Me.btn_Device5.Name = "btn_Device5"
        Me.btn_Device5.Size = New System.Drawing.Size(128, 22)
        Me.btn_Device5.TabIndex = 6
        Me.btn_Device5.Text = "Button3"
        Me.btn_Device5.Visible = False
        '
        'btn_Device4
        '
        Me.btn_Device4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device4.Location = New System.Drawing.Point(16, 118)
        Me.btn_Device4.Name = "btn_Device4"
        Me.btn_Device4.Size = New System.Drawing.Size(128, 22)
        Me.btn_Device4.TabIndex = 5
        Me.btn_Device4.Text = "Button3"
        Me.btn_Device4.Visible = False
        '
        'btn_Device3
        '
        Me.btn_Device3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device3.Location = New System.Drawing.Point(16, 91)
        Me.btn_Device3.Name = "btn_Device3"
        Me.btn_Device3.Size = New System.Drawing.Size(128, 21)
        Me.btn_Device3.TabIndex = 4
        Me.btn_Device3.Text = "Button3"
        Me.btn_Device3.Visible = False
        '
        'btn_Device2
        '
        Me.btn_Device2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device2.Location = New System.Drawing.Point(16, 54)
        Me.btn_Device2.Name = "btn_Device2"
        Me.btn_Device2.Size = New System.Drawing.Size(128, 28)
        Me.btn_Device2.TabIndex = 3
        Me.btn_Device2.Text = "Button3"
        Me.btn_Device2.Visible = False
        '
        'btn_Device1
        '
        Me.btn_Device1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Device1.Location = New System.Drawing.Point(16, 24)
        Me.btn_Device1.Name = "btn_Device1"
        Me.btn_Device1.Size = New System.Drawing.Size(128, 24)
        Me.btn_Device1.TabIndex = 2
        Me.btn_Device1.Text = "Button3"
        Me.btn_Device1.Visible = False
        '
        'Button_Backup
        '
        Me.Button_Backup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button_Backup.Location = New System.Drawing.Point(168, 85)
        Me.Button_Backup.Name = "Button_Backup"
        Me.Button_Backup.Size = New System.Drawing.Size(112, 32)
        Me.Button_Backup.TabIndex = 1
        Me.Button_Backup.Text = "Backup"
        '
        'btn_Ende
        '
        Me.btn_Ende.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Ende.Location = New System.Drawing.Point(168, 141)
        Me.btn_Ende.Name = "btn_Ende"
        Me.btn_Ende.Size = New System.Drawing.Size(112, 32)
        Me.btn_Ende.TabIndex = 1
        Me.btn_Ende.Text = "Button3"
        '
        'btn_Settings
        '
        Me.btn_Settings.Enabled = False
        Me.btn_Settings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Settings.Location = New System.Drawing.Point(168, 24)
        Me.btn_Settings.Name = "btn_Settings"
        Me.btn_Settings.Size = New System.Drawing.Size(112, 32)
        Me.btn_Settings.TabIndex = 0
        Me.btn_Settings.Text = "Button3"
        Me.btn_Settings.Visible = False
        '
        'DataGridView_SearchList
        '
        Me.DataGridView_SearchList.AllowUserToAddRows = False
        Me.DataGridView_SearchList.AllowUserToDeleteRows = False
        Me.DataGridView_SearchList.AllowUserToResizeRows = False
        Me.DataGridView_SearchList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_SearchList.Location = New System.Drawing.Point(736, 520)
        Me.DataGridView_SearchList.Name = "DataGridView_SearchList"
        Me.DataGridView_SearchList.ReadOnly = True
        Me.DataGridView_SearchList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_SearchList.Size = New System.Drawing.Size(145, 139)
        Me.DataGridView_SearchList.TabIndex = 21
        Me.DataGridView_SearchList.Visible = False
        '
        'btn_Import
        '
        Me.btn_Import.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Import.Location = New System.Drawing.Point(10, 621)
        Me.btn_Import.Name = "btn_Import"
        Me.btn_Import.Size = New System.Drawing.Size(88, 38)
        Me.btn_Import.TabIndex = 6
        Me.btn_Import.UseVisualStyleBackColor = True
        Me.btn_Import.Visible = False
        '
        'btn_Export
        '
        Me.btn_Export.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_Export.Location = New System.Drawing.Point(101, 623)
        Me.btn_Export.Name = "btn_Export"
        Me.btn_Export.Size = New System.Drawing.Size(73, 35)
        Me.btn_Export.TabIndex = 8
        Me.btn_Export.UseVisualStyleBackColor = True
        Me.btn_Export.Visible = False
        '
        'btn_DeletePatient
        '
        Me.btn_DeletePatient.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_DeletePatient.Location = New System.Drawing.Point(211, 623)
        Me.btn_DeletePatient.Name = "btn_DeletePatient"
        Me.btn_DeletePatient.Size = New System.Drawing.Size(88, 37)
        Me.btn_DeletePatient.TabIndex = 9
        Me.btn_DeletePatient.UseVisualStyleBackColor = True
        Me.btn_DeletePatient.Visible = False
        '
        'DataGridView_Patients
        '
        Me.DataGridView_Patients.AllowDrop = True
        Me.DataGridView_Patients.AllowUserToAddRows = False
        Me.DataGridView_Patients.AllowUserToDeleteRows = False
        Me.DataGridView_Patients.AllowUserToResizeRows = False
        Me.DataGridView_Patients.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_Patients.ContextMenuStrip = Me.ContextMenuStrip_PatientView
        Me.DataGridView_Patients.Location = New System.Drawing.Point(7, 494)
        Me.DataGridView_Patients.Name = "DataGridView_Patients"
        Me.DataGridView_Patients.ReadOnly = True
        Me.DataGridView_Patients.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_Patients.Size = New System.Drawing.Size(306, 63)
        Me.DataGridView_Patients.TabIndex = 11
        Me.DataGridView_Patients.Visible = False
        '
        'ContextMenuStrip_PatientView
        '
        Me.ContextMenuStrip_PatientView.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuStrip_PatientView.Name = "ContextMenuStrip_PatientView"
        Me.ContextMenuStrip_PatientView.Size = New System.Drawing.Size(61, 4)
        '
        'Label_Examinations
        '
        Me.Label_Examinations.Location = New System.Drawing.Point(23, 359)
        Me.Label_Examinations.Name = "Label_Examinations"
        Me.Label_Examinations.Size = New System.Drawing.Size(300, 13)
        Me.Label_Examinations.TabIndex = 13
        Me.Label_Examinations.Text = "                          "
        Me.Label_Examinations.Visible = False
        '
        'DataGridView_ExaminationList
        '
        Me.DataGridView_ExaminationList.AllowUserToAddRows = False
        Me.DataGridView_ExaminationList.AllowUserToDeleteRows = False
        Me.DataGridView_ExaminationList.AllowUserToResizeRows = False
        Me.DataGridView_ExaminationList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_ExaminationList.ContextMenuStrip = Me.ContextMenuStrip_Examinationview
        Me.DataGridView_ExaminationList.Location = New System.Drawing.Point(26, 381)
        Me.DataGridView_ExaminationList.Name = "DataGridView_ExaminationList"
        Me.DataGridView_ExaminationList.ReadOnly = True
        Me.DataGridView_ExaminationList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_ExaminationList.Size = New System.Drawing.Size(283, 96)
        Me.DataGridView_ExaminationList.TabIndex = 14
        Me.DataGridView_ExaminationList.Visible = False
        '
        'ContextMenuStrip_Examinationview
        '
        Me.ContextMenuStrip_Examinationview.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuStrip_Examinationview.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Table
        Me.ContextMenuStrip_Examinationview.Name = "ContextMenuStrip_Examinationview"
        Me.ContextMenuStrip_Examinationview.Size = New System.Drawing.Size(61, 4)
        '
        'btn_DeleteExamination
        '
        Me.btn_DeleteExamination.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_DeleteExamination.Location = New System.Drawing.Point(218, 639)
        Me.btn_DeleteExamination.Name = "btn_DeleteExamination"
        Me.btn_DeleteExamination.Size = New System.Drawing.Size(104, 26)
        Me.btn_DeleteExamination.TabIndex = 15
        Me.btn_DeleteExamination.UseVisualStyleBackColor = True
        Me.btn_DeleteExamination.Visible = False
        '
        'Process_StartDevice
        '
        Me.Process_StartDevice.StartInfo.Domain = ""
        Me.Process_StartDevice.StartInfo.LoadUserProfile = False
        Me.Process_StartDevice.StartInfo.Password = Nothing
        Me.Process_StartDevice.StartInfo.StandardErrorEncoding = Nothing
        Me.Process_StartDevice.StartInfo.StandardOutputEncoding = Nothing
        Me.Process_StartDevice.StartInfo.UserName = ""
        Me.Process_StartDevice.SynchronizingObject = Me
        '
        'FileSystemWatcher_GDT
        '
        Me.FileSystemWatcher_GDT.EnableRaisingEvents = True
        Me.FileSystemWatcher_GDT.Filter = "*.GDT"
        Me.FileSystemWatcher_GDT.SynchronizingObject = Me
        '
        'FileSystemWatcher_HL7
        '
        Me.FileSystemWatcher_HL7.EnableRaisingEvents = True
        Me.FileSystemWatcher_HL7.SynchronizingObject = Me
        '
        'Timer_Search
        '
        Me.Timer_Search.Interval = 1000
        '
        'Timer_UpdateExaminationView
        '
        Me.Timer_UpdateExaminationView.Interval = 1000
        '
        'FileSystemWatcher_DatabaseChanged
        '
        Me.FileSystemWatcher_DatabaseChanged.EnableRaisingEvents = True
        Me.FileSystemWatcher_DatabaseChanged.NotifyFilter = CType((System.IO.NotifyFilters.FileName Or System.IO.NotifyFilters.Size), System.IO.NotifyFilters)
        Me.FileSystemWatcher_DatabaseChanged.SynchronizingObject = Me
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel_Info, Me.ToolStripProgressBar_Main})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 675)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(930, 23)
        Me.StatusStrip1.TabIndex = 18
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel_Info
        '
        Me.ToolStripStatusLabel_Info.AutoSize = False
        Me.ToolStripStatusLabel_Info.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel_Info.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel_Info.Name = "ToolStripStatusLabel_Info"
        Me.ToolStripStatusLabel_Info.Size = New System.Drawing.Size(300, 18)
        Me.ToolStripStatusLabel_Info.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripProgressBar_Main
        '
        Me.ToolStripProgressBar_Main.Name = "ToolStripProgressBar_Main"
        Me.ToolStripProgressBar_Main.Size = New System.Drawing.Size(300, 17)
        '
        'ComboBox_DataBase
        '
        Me.ComboBox_DataBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_DataBase.FormattingEnabled = True
        Me.ComboBox_DataBase.Location = New System.Drawing.Point(170, 467)
        Me.ComboBox_DataBase.Name = "ComboBox_DataBase"
        Me.ComboBox_DataBase.Size = New System.Drawing.Size(129, 21)
        Me.ComboBox_DataBase.TabIndex = 19
        '
        'Timer_UpdatePatientList
        '
        Me.Timer_UpdatePatientList.Interval = 5000
        '
        'Label_Pi
        '
        Me.Label_Pi.AutoSize = True
        Me.Label_Pi.Location = New System.Drawing.Point(328, 646)
        Me.Label_Pi.Name = "Label_Pi"
        Me.Label_Pi.Size = New System.Drawing.Size(13, 13)
        Me.Label_Pi.TabIndex = 20
        Me.Label_Pi.Text = "n"
        Me.Label_Pi.Visible = False
        '
        'Process_StartDeviceBDT2MDW
        '
        Me.Process_StartDeviceBDT2MDW.StartInfo.Domain = ""
        Me.Process_StartDeviceBDT2MDW.StartInfo.LoadUserProfile = False
        Me.Process_StartDeviceBDT2MDW.StartInfo.Password = Nothing
        Me.Process_StartDeviceBDT2MDW.StartInfo.StandardErrorEncoding = Nothing
        Me.Process_StartDeviceBDT2MDW.StartInfo.StandardOutputEncoding = Nothing
        Me.Process_StartDeviceBDT2MDW.StartInfo.UserName = ""
        Me.Process_StartDeviceBDT2MDW.SynchronizingObject = Me
        '
        'OpenFileDialog_SendFile
        '
        Me.OpenFileDialog_SendFile.FileName = "OpenFileDialog1"
        '
        'SplitContainer_Main
        '
        Me.SplitContainer_Main.Location = New System.Drawing.Point(12, 12)
        Me.SplitContainer_Main.Name = "SplitContainer_Main"
        '
        'SplitContainer_Main.Panel1
        '
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.GroupBox_PatientFilter)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.btn_MinetiaWipeDB)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.btn_ExportMinetia)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.fr_Patient)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.ComboBox_DataBase)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.lbl_Patientlist)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.DataGridView_Patients)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.btn_Import)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.btn_DeletePatient)
        Me.SplitContainer_Main.Panel1.Controls.Add(Me.btn_Export)
        '
        'SplitContainer_Main.Panel2
        '
        Me.SplitContainer_Main.Panel2.Controls.Add(Me.fr_Functions)
        Me.SplitContainer_Main.Panel2.Controls.Add(Me.DataGridView_ExaminationList)
        Me.SplitContainer_Main.Panel2.Controls.Add(Me.Label_Pi)
        Me.SplitContainer_Main.Panel2.Controls.Add(Me.btn_DeleteExamination)
        Me.SplitContainer_Main.Panel2.Controls.Add(Me.Label_Examinations)
        Me.SplitContainer_Main.Size = New System.Drawing.Size(684, 679)
        Me.SplitContainer_Main.SplitterDistance = 313
        Me.SplitContainer_Main.TabIndex = 21
        Me.SplitContainer_Main.TabStop = False
        '
        'GroupBox_PatientFilter
        '
        Me.GroupBox_PatientFilter.Controls.Add(Me.RadioButton_ExamFilterAll)
        Me.GroupBox_PatientFilter.Controls.Add(Me.RadioButton_ExamFilterMonth)
        Me.GroupBox_PatientFilter.Controls.Add(Me.RadioButton_ExamFilterDay)
        Me.GroupBox_PatientFilter.Controls.Add(Me.RadioButton_ExamFilterWeek)
        Me.GroupBox_PatientFilter.Location = New System.Drawing.Point(45, 470)
        Me.GroupBox_PatientFilter.Name = "GroupBox_PatientFilter"
        Me.GroupBox_PatientFilter.Size = New System.Drawing.Size(167, 116)
        Me.GroupBox_PatientFilter.TabIndex = 26
        Me.GroupBox_PatientFilter.TabStop = False
        Me.GroupBox_PatientFilter.Text = "GroupBox1"
        '
        'RadioButton_ExamFilterAll
        '
        Me.RadioButton_ExamFilterAll.AutoSize = True
        Me.RadioButton_ExamFilterAll.Location = New System.Drawing.Point(14, 69)
        Me.RadioButton_ExamFilterAll.Name = "RadioButton_ExamFilterAll"
        Me.RadioButton_ExamFilterAll.Size = New System.Drawing.Size(36, 17)
        Me.RadioButton_ExamFilterAll.TabIndex = 22
        Me.RadioButton_ExamFilterAll.TabStop = True
        Me.RadioButton_ExamFilterAll.Text = "All"
        Me.RadioButton_ExamFilterAll.UseVisualStyleBackColor = True
        '
        'RadioButton_ExamFilterMonth
        '
        Me.RadioButton_ExamFilterMonth.AutoSize = True
        Me.RadioButton_ExamFilterMonth.Location = New System.Drawing.Point(32, 22)
        Me.RadioButton_ExamFilterMonth.Name = "RadioButton_ExamFilterMonth"
        Me.RadioButton_ExamFilterMonth.Size = New System.Drawing.Size(55, 17)
        Me.RadioButton_ExamFilterMonth.TabIndex = 25
        Me.RadioButton_ExamFilterMonth.TabStop = True
        Me.RadioButton_ExamFilterMonth.Text = "Month"
        Me.RadioButton_ExamFilterMonth.UseVisualStyleBackColor = True
        '
        'RadioButton_ExamFilterDay
        '
        Me.RadioButton_ExamFilterDay.AutoSize = True
        Me.RadioButton_ExamFilterDay.Location = New System.Drawing.Point(19, 46)
        Me.RadioButton_ExamFilterDay.Name = "RadioButton_ExamFilterDay"
        Me.RadioButton_ExamFilterDay.Size = New System.Drawing.Size(44, 17)
        Me.RadioButton_ExamFilterDay.TabIndex = 23
        Me.RadioButton_ExamFilterDay.TabStop = True
        Me.RadioButton_ExamFilterDay.Text = "Day"
        Me.RadioButton_ExamFilterDay.UseVisualStyleBackColor = True
        '
        'RadioButton_ExamFilterWeek
        '
        Me.RadioButton_ExamFilterWeek.AutoSize = True
        Me.RadioButton_ExamFilterWeek.Location = New System.Drawing.Point(35, 38)
        Me.RadioButton_ExamFilterWeek.Name = "RadioButton_ExamFilterWeek"
        Me.RadioButton_ExamFilterWeek.Size = New System.Drawing.Size(54, 17)
        Me.RadioButton_ExamFilterWeek.TabIndex = 24
        Me.RadioButton_ExamFilterWeek.TabStop = True
        Me.RadioButton_ExamFilterWeek.Text = "Week"
        Me.RadioButton_ExamFilterWeek.UseVisualStyleBackColor = True
        '
        'btn_MinetiaWipeDB
        '
        Me.btn_MinetiaWipeDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_MinetiaWipeDB.Location = New System.Drawing.Point(221, 586)
        Me.btn_MinetiaWipeDB.Name = "btn_MinetiaWipeDB"
        Me.btn_MinetiaWipeDB.Size = New System.Drawing.Size(75, 23)
        Me.btn_MinetiaWipeDB.TabIndex = 21
        Me.btn_MinetiaWipeDB.UseVisualStyleBackColor = True
        Me.btn_MinetiaWipeDB.Visible = False
        '
        'btn_ExportMinetia
        '
        Me.btn_ExportMinetia.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_ExportMinetia.Location = New System.Drawing.Point(180, 621)
        Me.btn_ExportMinetia.Name = "btn_ExportMinetia"
        Me.btn_ExportMinetia.Size = New System.Drawing.Size(35, 35)
        Me.btn_ExportMinetia.TabIndex = 20
        Me.btn_ExportMinetia.UseVisualStyleBackColor = True
        Me.btn_ExportMinetia.Visible = False
        '
        'Process_IPadReport
        '
        Me.Process_IPadReport.StartInfo.Domain = ""
        Me.Process_IPadReport.StartInfo.LoadUserProfile = False
        Me.Process_IPadReport.StartInfo.Password = Nothing
        Me.Process_IPadReport.StartInfo.StandardErrorEncoding = Nothing
        Me.Process_IPadReport.StartInfo.StandardOutputEncoding = Nothing
        Me.Process_IPadReport.StartInfo.UserName = ""
        Me.Process_IPadReport.SynchronizingObject = Me
        '
        'btn_ClearPatient
        '
        Me.btn_ClearPatient.Location = New System.Drawing.Point(255, 39)
        Me.btn_ClearPatient.Name = "btn_ClearPatient"
        Me.btn_ClearPatient.Size = New System.Drawing.Size(55, 23)
        Me.btn_ClearPatient.TabIndex = 33
        Me.btn_ClearPatient.Text = "Clear"
        Me.btn_ClearPatient.UseVisualStyleBackColor = True
        Me.btn_ClearPatient.Visible = False
        '
        'PatientDataManagement
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(930, 698)
        Me.Controls.Add(Me.DataGridView_SearchList)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.SplitContainer_Main)
        Me.Controls.Add(Me.Button_ExamActive)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "PatientDataManagement"
        Me.fr_Patient.ResumeLayout(False)
        Me.fr_Patient.PerformLayout()
        Me.Panel_StartDevice.ResumeLayout(False)
        Me.Panel_StartDevice.PerformLayout()
        Me.fr_Functions.ResumeLayout(False)
        CType(Me.DataGridView_SearchList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_Patients, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView_ExaminationList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileSystemWatcher_GDT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileSystemWatcher_HL7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileSystemWatcher_DatabaseChanged, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SplitContainer_Main.Panel1.ResumeLayout(False)
        Me.SplitContainer_Main.Panel1.PerformLayout()
        Me.SplitContainer_Main.Panel2.ResumeLayout(False)
        Me.SplitContainer_Main.Panel2.PerformLayout()
        CType(Me.SplitContainer_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer_Main.ResumeLayout(False)
        Me.GroupBox_PatientFilter.ResumeLayout(False)
        Me.GroupBox_PatientFilter.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
