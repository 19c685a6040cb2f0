Partial Class Settings
    Inherits System.Windows.Forms.Form

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.fr_Sprache = New System.Windows.Forms.GroupBox()
        Me.CheckBox_AutoCase = New System.Windows.Forms.CheckBox()
        Me.cb_Sprache = New System.Windows.Forms.ComboBox()
        Me.btn_Settings_Save = New System.Windows.Forms.Button()
        Me.btn_Settings_Cancel = New System.Windows.Forms.Button()
        Me.btn_MaindataPath = New System.Windows.Forms.Button()
        Me.ed_MaindataPath = New System.Windows.Forms.TextBox()
        Me.lbl_MaindataPath = New System.Windows.Forms.Label()
        Me.fr_Database = New System.Windows.Forms.GroupBox()
        Me.RadioButton_DatabaseStartup = New System.Windows.Forms.RadioButton()
        Me.ComboBox_Database = New System.Windows.Forms.ComboBox()
        Me.CheckBox_DatabaseEnabled = New System.Windows.Forms.CheckBox()
        Me.btn_TempPath = New System.Windows.Forms.Button()
        Me.btn_MainPicturePath = New System.Windows.Forms.Button()
        Me.ed_TempPath = New System.Windows.Forms.TextBox()
        Me.ed_MainPicturePath = New System.Windows.Forms.TextBox()
        Me.lbl_TempPath = New System.Windows.Forms.Label()
        Me.lbl_MainPicturePath = New System.Windows.Forms.Label()
        Me.btn_DatabasePath = New System.Windows.Forms.Button()
        Me.ed_DatabasePath = New System.Windows.Forms.TextBox()
        Me.lbl_DatabasePath = New System.Windows.Forms.Label()
        Me.fr_Devices = New System.Windows.Forms.GroupBox()
        Me.Label_DeviceVersion = New System.Windows.Forms.Label()
        Me.chk_WritePermission = New System.Windows.Forms.CheckBox()
        Me.btn_DataPath = New System.Windows.Forms.Button()
        Me.ed_DataPath = New System.Windows.Forms.TextBox()
        Me.lbl_DataPath = New System.Windows.Forms.Label()
        Me.btn_DeviceFilename = New System.Windows.Forms.Button()
        Me.ed_DeviceFilename = New System.Windows.Forms.TextBox()
        Me.lbl_DeviceFilename = New System.Windows.Forms.Label()
        Me.cb_Devices = New System.Windows.Forms.ComboBox()
        Me.chk_DeviceActive = New System.Windows.Forms.CheckBox()
        Me.ProgressBar_Import = New System.Windows.Forms.ProgressBar()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TabControl_Settings = New System.Windows.Forms.TabControl()
        Me.TabPage_Main = New System.Windows.Forms.TabPage()
        Me.GroupBox_Comment = New System.Windows.Forms.GroupBox()
        Me.CheckBox_MandatoryComment5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox_MandatoryComment4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox_MandatoryComment3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox_MandatoryComment2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox_MandatoryComment1 = New System.Windows.Forms.CheckBox()
        Me.Label_Comment2 = New System.Windows.Forms.Label()
        Me.TextBox_Comment2 = New System.Windows.Forms.TextBox()
        Me.Label_Comment5 = New System.Windows.Forms.Label()
        Me.TextBox_Comment5 = New System.Windows.Forms.TextBox()
        Me.Label_Comment4 = New System.Windows.Forms.Label()
        Me.TextBox_Comment4 = New System.Windows.Forms.TextBox()
        Me.Label_Comment3 = New System.Windows.Forms.Label()
        Me.TextBox_Comment3 = New System.Windows.Forms.TextBox()
        Me.Label_Comment1 = New System.Windows.Forms.Label()
        Me.TextBox_Comment1 = New System.Windows.Forms.TextBox()
        Me.TabPage_Devices = New System.Windows.Forms.TabPage()
        Me.TabPage_Backup = New System.Windows.Forms.TabPage()
        Me.GroupBox_AutoExport = New System.Windows.Forms.GroupBox()
        Me.Button_AutoExportPath = New System.Windows.Forms.Button()
        Me.TextBox_AutoExportPath = New System.Windows.Forms.TextBox()
        Me.Label_AutoExport = New System.Windows.Forms.Label()
        Me.CheckBox_AutoExportEnable = New System.Windows.Forms.CheckBox()
        Me.GroupBox_ImportExport = New System.Windows.Forms.GroupBox()
        Me.CheckBox_ImportIgnoreID = New System.Windows.Forms.CheckBox()
        Me.CheckBox_ImportRemoveSource = New System.Windows.Forms.CheckBox()
        Me.ComboBox_ImportExportInterface = New System.Windows.Forms.ComboBox()
        Me.Label_ImportExportInterface = New System.Windows.Forms.Label()
        Me.ComboBox_ImportExportFormat = New System.Windows.Forms.ComboBox()
        Me.Label_ImportExportFormat = New System.Windows.Forms.Label()
        Me.Button_ImportExportPath = New System.Windows.Forms.Button()
        Me.TextBox_ImportExportPath = New System.Windows.Forms.TextBox()
        Me.Label_ImportExportPath = New System.Windows.Forms.Label()
        Me.GroupBox_Backup = New System.Windows.Forms.GroupBox()
        Me.CheckBox_BackupIncludesBitmaps = New System.Windows.Forms.CheckBox()
        Me.CheckBox_BackupActive = New System.Windows.Forms.CheckBox()
        Me.Button_BackupPath = New System.Windows.Forms.Button()
        Me.TextBox_BackupPath = New System.Windows.Forms.TextBox()
        Me.Label_BackupPath = New System.Windows.Forms.Label()
        Me.TabPage_Email = New System.Windows.Forms.TabPage()
        Me.GroupBox_EmailSMTP = New System.Windows.Forms.GroupBox()
        Me.TextBox_EmailFrom = New System.Windows.Forms.TextBox()
        Me.Label_EmailFrom = New System.Windows.Forms.Label()
        Me.MaskedTextBox_EMailSMTPPwd = New System.Windows.Forms.MaskedTextBox()
        Me.Label_EMailSMTPPwd = New System.Windows.Forms.Label()
        Me.TextBox_EMailSMTPUser = New System.Windows.Forms.TextBox()
        Me.Label_EMailSMTPUser = New System.Windows.Forms.Label()
        Me.CheckBox_EMailSMTPUseCredentials = New System.Windows.Forms.CheckBox()
        Me.TextBox_EmailSMTPServer = New System.Windows.Forms.TextBox()
        Me.Label_EMailSMTPServer = New System.Windows.Forms.Label()
        Me.GroupBox_EMailDefaultText = New System.Windows.Forms.GroupBox()
        Me.TextBox_EmailBody = New System.Windows.Forms.TextBox()
        Me.Label_EMailBody = New System.Windows.Forms.Label()
        Me.TextBox_EmailSubject = New System.Windows.Forms.TextBox()
        Me.Label_EmailSubject = New System.Windows.Forms.Label()
        Me.RadioButton_EmailSMTP = New System.Windows.Forms.RadioButton()
        Me.RadioButton_EmailMAPI = New System.Windows.Forms.RadioButton()
        Me.RadioButton_EmailDisable = New System.Windows.Forms.RadioButton()
        Me.TabPage_Interface = New System.Windows.Forms.TabPage()
        Me.GroupBox_CorvisAutoImport = New System.Windows.Forms.GroupBox()
        Me.Label_CorvisAutoImport = New System.Windows.Forms.Label()
        Me.TextBox_CorvisAutoImport = New System.Windows.Forms.TextBox()
        Me.Button_CorvisAutoImport = New System.Windows.Forms.Button()
        Me.CheckBox_CorvisAutoimportEnable = New System.Windows.Forms.CheckBox()
        Me.GroupBox_DefaultPat = New System.Windows.Forms.GroupBox()
        Me.Label_DefaultPat_Encoding = New System.Windows.Forms.Label()
        Me.ComboBox_DefaultPat_Encoding = New System.Windows.Forms.ComboBox()
        Me.CheckBox_DefaultPat_SelectPatientByID = New System.Windows.Forms.CheckBox()
        Me.CheckBox_DefaultPat_ReplacePatID = New System.Windows.Forms.CheckBox()
        Me.CheckBox_DefaultPat_IgnorePatID = New System.Windows.Forms.CheckBox()
        Me.GroupBox_GDT = New System.Windows.Forms.GroupBox()
        Me.CheckBox_GDTenable = New System.Windows.Forms.CheckBox()
        Me.Button_GDTinput = New System.Windows.Forms.Button()
        Me.TextBox_GDTinput = New System.Windows.Forms.TextBox()
        Me.Label_GDTinput = New System.Windows.Forms.Label()
        Me.GroupBox_HL7 = New System.Windows.Forms.GroupBox()
        Me.Button_HL7output = New System.Windows.Forms.Button()
        Me.TextBox_HL7output = New System.Windows.Forms.TextBox()
        Me.Label_HL7output = New System.Windows.Forms.Label()
        Me.CheckBox_HL7enable = New System.Windows.Forms.CheckBox()
        Me.Button_HL7input = New System.Windows.Forms.Button()
        Me.TextBox_HL7input = New System.Windows.Forms.TextBox()
        Me.Label_HL7input = New System.Windows.Forms.Label()
        Me.TabPage_Misc = New System.Windows.Forms.TabPage()
        Me.GroupBox_Misc = New System.Windows.Forms.GroupBox()
        Me.CheckBox_Misc_AllowStartWithoutPatient = New System.Windows.Forms.CheckBox()
        Me.GroupBox_Compatibility_OldGO = New System.Windows.Forms.GroupBox()
        Me.CheckBox_CheckStart_OldGO = New System.Windows.Forms.CheckBox()
        Me.CheckBox_MasterMode = New System.Windows.Forms.CheckBox()
        Me.TabPage_Minetia = New System.Windows.Forms.TabPage()
        Me.TextBox_Minetia_URL = New System.Windows.Forms.TextBox()
        Me.Label_Minetia_URL = New System.Windows.Forms.Label()
        Me.Button_Minetia_ExportFolder = New System.Windows.Forms.Button()
        Me.CheckBox_Minetia_AnonymizeZIP = New System.Windows.Forms.CheckBox()
        Me.TextBox_Minetia_ExportFolder = New System.Windows.Forms.TextBox()
        Me.Label_Minetia_ExportFolder = New System.Windows.Forms.Label()
        Me.CheckBox_Minetia_OpenExportFolder = New System.Windows.Forms.CheckBox()
        Me.TextBox_Minetia_KundenNummer = New System.Windows.Forms.TextBox()
        Me.Label_Minetia_KundenNummer = New System.Windows.Forms.Label()
        Me.CheckBox_Activate_Minetia = New System.Windows.Forms.CheckBox()
        Me.TextBox_MinetiaEmailSender = New System.Windows.Forms.TextBox()
        Me.Label_Minetia_EmailSender = New System.Windows.Forms.Label()
        Me.TabPage_DICOM = New System.Windows.Forms.TabPage()
        Me.GroupBox_DICOM_Export = New System.Windows.Forms.GroupBox()
        Me.CheckBox_DICOMenable = New System.Windows.Forms.CheckBox()
        Me.Label_DICOMoutput = New System.Windows.Forms.Label()
        Me.Button_DICOMoutput = New System.Windows.Forms.Button()
        Me.TextBox_DICOMoutput = New System.Windows.Forms.TextBox()
        Me.GroupBox_DICOM_MWL = New System.Windows.Forms.GroupBox()
        Me.CheckBox_DICOM_MWL_ScheduledStationAETitle = New System.Windows.Forms.CheckBox()
        Me.CheckBox_DICOM_MWL_NameOnly = New System.Windows.Forms.CheckBox()
        Me.Label_DICOM_MWL_Parameter = New System.Windows.Forms.Label()
        Me.TextBox_DICOM_MWL_Parameter = New System.Windows.Forms.TextBox()
        Me.CheckBox_DICOM_MWL = New System.Windows.Forms.CheckBox()
        Me.Process_ConfigSmartCard = New System.Diagnostics.Process()
        Me.Label_VersionNumber = New System.Windows.Forms.Label()
        Me.ToolTip_DeviceFilename = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip_DataPath = New System.Windows.Forms.ToolTip(Me.components)
        Me.fr_Sprache.SuspendLayout()
        Me.fr_Database.SuspendLayout()
        Me.fr_Devices.SuspendLayout()
        Me.TabControl_Settings.SuspendLayout()
        Me.TabPage_Main.SuspendLayout()
        Me.GroupBox_Comment.SuspendLayout()
        Me.TabPage_Devices.SuspendLayout()
        Me.TabPage_Backup.SuspendLayout()
        Me.GroupBox_AutoExport.SuspendLayout()
        Me.GroupBox_ImportExport.SuspendLayout()
        Me.GroupBox_Backup.SuspendLayout()
        Me.TabPage_Email.SuspendLayout()
        Me.GroupBox_EmailSMTP.SuspendLayout()
        Me.GroupBox_EMailDefaultText.SuspendLayout()
        Me.TabPage_Interface.SuspendLayout()
        Me.GroupBox_CorvisAutoImport.SuspendLayout()
        Me.GroupBox_DefaultPat.SuspendLayout()
        Me.GroupBox_GDT.SuspendLayout()
        Me.GroupBox_HL7.SuspendLayout()
        Me.TabPage_Misc.SuspendLayout()
        Me.GroupBox_Misc.SuspendLayout()
        Me.GroupBox_Compatibility_OldGO.SuspendLayout()
        Me.TabPage_Minetia.SuspendLayout()
        Me.TabPage_DICOM.SuspendLayout()
        Me.GroupBox_DICOM_Export.SuspendLayout()
        Me.GroupBox_DICOM_MWL.SuspendLayout()
        Me.SuspendLayout()
        '
        'fr_Sprache
        '
        Me.fr_Sprache.Controls.Add(Me.CheckBox_AutoCase)
        Me.fr_Sprache.Controls.Add(Me.cb_Sprache)
        Me.fr_Sprache.Location = New System.Drawing.Point(13, 6)
        Me.fr_Sprache.Name = "fr_Sprache"
        Me.fr_Sprache.Size = New System.Drawing.Size(230, 91)
        Me.fr_Sprache.TabIndex = 0
        Me.fr_Sprache.TabStop = False
        Me.fr_Sprache.Text = "GroupBox1"
        '
        'CheckBox_AutoCase
        '
        Me.CheckBox_AutoCase.AutoSize = True
        Me.CheckBox_AutoCase.Location = New System.Drawing.Point(16, 61)
        Me.CheckBox_AutoCase.Name = "CheckBox_AutoCase"
        Me.CheckBox_AutoCase.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_AutoCase.TabIndex = 1
        Me.CheckBox_AutoCase.Text = "CheckBox1"
        Me.CheckBox_AutoCase.UseVisualStyleBackColor = True
        '
        'cb_Sprache
        '
        Me.cb_Sprache.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Sprache.Location = New System.Drawing.Point(16, 24)
        Me.cb_Sprache.Name = "cb_Sprache"
        Me.cb_Sprache.Size = New System.Drawing.Size(142, 21)
        Me.cb_Sprache.TabIndex = 0
        '
        'btn_Settings_Save
        '
        Me.btn_Settings_Save.Location = New System.Drawing.Point(7, 388)
        Me.btn_Settings_Save.Name = "btn_Settings_Save"
        Me.btn_Settings_Save.Size = New System.Drawing.Size(88, 24)
        Me.btn_Settings_Save.TabIndex = 2
        Me.btn_Settings_Save.Text = "Button1"
        '
        'btn_Settings_Cancel
        '
        Me.btn_Settings_Cancel.Location = New System.Drawing.Point(102, 388)
        Me.btn_Settings_Cancel.Name = "btn_Settings_Cancel"
        Me.btn_Settings_Cancel.Size = New System.Drawing.Size(96, 24)
        Me.btn_Settings_Cancel.TabIndex = 3
        Me.btn_Settings_Cancel.Text = "Button2"
        '
        'btn_MaindataPath
        '
        Me.btn_MaindataPath.Location = New System.Drawing.Point(514, 75)
        Me.btn_MaindataPath.Name = "btn_MaindataPath"
        Me.btn_MaindataPath.Size = New System.Drawing.Size(24, 20)
        Me.btn_MaindataPath.TabIndex = 2
        Me.btn_MaindataPath.Text = "..."
        '
        'ed_MaindataPath
        '
        Me.ed_MaindataPath.Location = New System.Drawing.Point(120, 75)
        Me.ed_MaindataPath.Name = "ed_MaindataPath"
        Me.ed_MaindataPath.ReadOnly = True
        Me.ed_MaindataPath.Size = New System.Drawing.Size(377, 20)
        Me.ed_MaindataPath.TabIndex = 1
        '
        'lbl_MaindataPath
        '
        Me.lbl_MaindataPath.Location = New System.Drawing.Point(16, 75)
        Me.lbl_MaindataPath.Name = "lbl_MaindataPath"
        Me.lbl_MaindataPath.Size = New System.Drawing.Size(96, 20)
        Me.lbl_MaindataPath.TabIndex = 0
        Me.lbl_MaindataPath.Text = "Label1"
        Me.lbl_MaindataPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fr_Database
        '
        Me.fr_Database.Controls.Add(Me.RadioButton_DatabaseStartup)
        Me.fr_Database.Controls.Add(Me.ComboBox_Database)
        Me.fr_Database.Controls.Add(Me.CheckBox_DatabaseEnabled)
        Me.fr_Database.Controls.Add(Me.btn_TempPath)
        Me.fr_Database.Controls.Add(Me.btn_MainPicturePath)
        Me.fr_Database.Controls.Add(Me.ed_TempPath)
        Me.fr_Database.Controls.Add(Me.ed_MainPicturePath)
        Me.fr_Database.Controls.Add(Me.lbl_TempPath)
        Me.fr_Database.Controls.Add(Me.lbl_MainPicturePath)
        Me.fr_Database.Controls.Add(Me.btn_DatabasePath)
        Me.fr_Database.Controls.Add(Me.ed_DatabasePath)
        Me.fr_Database.Controls.Add(Me.lbl_DatabasePath)
        Me.fr_Database.Controls.Add(Me.btn_MaindataPath)
        Me.fr_Database.Controls.Add(Me.ed_MaindataPath)
        Me.fr_Database.Controls.Add(Me.lbl_MaindataPath)
        Me.fr_Database.Location = New System.Drawing.Point(6, 17)
        Me.fr_Database.Name = "fr_Database"
        Me.fr_Database.Size = New System.Drawing.Size(554, 163)
        Me.fr_Database.TabIndex = 1
        Me.fr_Database.TabStop = False
        Me.fr_Database.Text = "GroupBox2"
        '
        'RadioButton_DatabaseStartup
        '
        Me.RadioButton_DatabaseStartup.AutoSize = True
        Me.RadioButton_DatabaseStartup.Location = New System.Drawing.Point(262, 23)
        Me.RadioButton_DatabaseStartup.Name = "RadioButton_DatabaseStartup"
        Me.RadioButton_DatabaseStartup.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_DatabaseStartup.TabIndex = 14
        Me.RadioButton_DatabaseStartup.TabStop = True
        Me.RadioButton_DatabaseStartup.Text = "RadioButton1"
        Me.RadioButton_DatabaseStartup.UseVisualStyleBackColor = True
        '
        'ComboBox_Database
        '
        Me.ComboBox_Database.Location = New System.Drawing.Point(120, 22)
        Me.ComboBox_Database.Name = "ComboBox_Database"
        Me.ComboBox_Database.Size = New System.Drawing.Size(136, 21)
        Me.ComboBox_Database.TabIndex = 13
        '
        'CheckBox_DatabaseEnabled
        '
        Me.CheckBox_DatabaseEnabled.Location = New System.Drawing.Point(16, 22)
        Me.CheckBox_DatabaseEnabled.Name = "CheckBox_DatabaseEnabled"
        Me.CheckBox_DatabaseEnabled.Size = New System.Drawing.Size(96, 21)
        Me.CheckBox_DatabaseEnabled.TabIndex = 12
        Me.CheckBox_DatabaseEnabled.Text = "CheckBox1"
        '
        'btn_TempPath
        '
        Me.btn_TempPath.Location = New System.Drawing.Point(514, 127)
        Me.btn_TempPath.Name = "btn_TempPath"
        Me.btn_TempPath.Size = New System.Drawing.Size(24, 20)
        Me.btn_TempPath.TabIndex = 8
        Me.btn_TempPath.Text = "..."
        '
        'btn_MainPicturePath
        '
        Me.btn_MainPicturePath.Location = New System.Drawing.Point(514, 101)
        Me.btn_MainPicturePath.Name = "btn_MainPicturePath"
        Me.btn_MainPicturePath.Size = New System.Drawing.Size(24, 20)
        Me.btn_MainPicturePath.TabIndex = 8
        Me.btn_MainPicturePath.Text = "..."
        '
        'ed_TempPath
        '
        Me.ed_TempPath.Location = New System.Drawing.Point(120, 127)
        Me.ed_TempPath.Name = "ed_TempPath"
        Me.ed_TempPath.ReadOnly = True
        Me.ed_TempPath.Size = New System.Drawing.Size(377, 20)
        Me.ed_TempPath.TabIndex = 7
        '
        'ed_MainPicturePath
        '
        Me.ed_MainPicturePath.Location = New System.Drawing.Point(120, 101)
        Me.ed_MainPicturePath.Name = "ed_MainPicturePath"
        Me.ed_MainPicturePath.ReadOnly = True
        Me.ed_MainPicturePath.Size = New System.Drawing.Size(377, 20)
        Me.ed_MainPicturePath.TabIndex = 7
        '
        'lbl_TempPath
        '
        Me.lbl_TempPath.Location = New System.Drawing.Point(16, 127)
        Me.lbl_TempPath.Name = "lbl_TempPath"
        Me.lbl_TempPath.Size = New System.Drawing.Size(96, 20)
        Me.lbl_TempPath.TabIndex = 6
        Me.lbl_TempPath.Text = "Label1"
        Me.lbl_TempPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_MainPicturePath
        '
        Me.lbl_MainPicturePath.Location = New System.Drawing.Point(16, 101)
        Me.lbl_MainPicturePath.Name = "lbl_MainPicturePath"
        Me.lbl_MainPicturePath.Size = New System.Drawing.Size(96, 20)
        Me.lbl_MainPicturePath.TabIndex = 6
        Me.lbl_MainPicturePath.Text = "Label1"
        Me.lbl_MainPicturePath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_DatabasePath
        '
        Me.btn_DatabasePath.Location = New System.Drawing.Point(514, 49)
        Me.btn_DatabasePath.Name = "btn_DatabasePath"
        Me.btn_DatabasePath.Size = New System.Drawing.Size(24, 20)
        Me.btn_DatabasePath.TabIndex = 5
        Me.btn_DatabasePath.Text = "..."
        '
        'ed_DatabasePath
        '
        Me.ed_DatabasePath.Location = New System.Drawing.Point(120, 49)
        Me.ed_DatabasePath.Name = "ed_DatabasePath"
        Me.ed_DatabasePath.ReadOnly = True
        Me.ed_DatabasePath.Size = New System.Drawing.Size(377, 20)
        Me.ed_DatabasePath.TabIndex = 4
        '
        'lbl_DatabasePath
        '
        Me.lbl_DatabasePath.Location = New System.Drawing.Point(16, 49)
        Me.lbl_DatabasePath.Name = "lbl_DatabasePath"
        Me.lbl_DatabasePath.Size = New System.Drawing.Size(96, 20)
        Me.lbl_DatabasePath.TabIndex = 3
        Me.lbl_DatabasePath.Text = "Label1"
        Me.lbl_DatabasePath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fr_Devices
        '
        Me.fr_Devices.Controls.Add(Me.Label_DeviceVersion)
        Me.fr_Devices.Controls.Add(Me.chk_WritePermission)
        Me.fr_Devices.Controls.Add(Me.btn_DataPath)
        Me.fr_Devices.Controls.Add(Me.ed_DataPath)
        Me.fr_Devices.Controls.Add(Me.lbl_DataPath)
        Me.fr_Devices.Controls.Add(Me.btn_DeviceFilename)
        Me.fr_Devices.Controls.Add(Me.ed_DeviceFilename)
        Me.fr_Devices.Controls.Add(Me.lbl_DeviceFilename)
        Me.fr_Devices.Controls.Add(Me.cb_Devices)
        Me.fr_Devices.Controls.Add(Me.chk_DeviceActive)
        Me.fr_Devices.Location = New System.Drawing.Point(6, 186)
        Me.fr_Devices.Name = "fr_Devices"
        Me.fr_Devices.Size = New System.Drawing.Size(554, 129)
        Me.fr_Devices.TabIndex = 4
        Me.fr_Devices.TabStop = False
        Me.fr_Devices.Text = "GroupBox1"
        '
        'Label_DeviceVersion
        '
        Me.Label_DeviceVersion.AutoSize = True
        Me.Label_DeviceVersion.Location = New System.Drawing.Point(262, 22)
        Me.Label_DeviceVersion.Name = "Label_DeviceVersion"
        Me.Label_DeviceVersion.Size = New System.Drawing.Size(39, 13)
        Me.Label_DeviceVersion.TabIndex = 12
        Me.Label_DeviceVersion.Text = "Label1"
        '
        'chk_WritePermission
        '
        Me.chk_WritePermission.Location = New System.Drawing.Point(19, 96)
        Me.chk_WritePermission.Name = "chk_WritePermission"
        Me.chk_WritePermission.Size = New System.Drawing.Size(152, 24)
        Me.chk_WritePermission.TabIndex = 11
        Me.chk_WritePermission.Text = "CheckBox1"
        Me.chk_WritePermission.Visible = False
        '
        'btn_DataPath
        '
        Me.btn_DataPath.Location = New System.Drawing.Point(514, 70)
        Me.btn_DataPath.Name = "btn_DataPath"
        Me.btn_DataPath.Size = New System.Drawing.Size(24, 20)
        Me.btn_DataPath.TabIndex = 10
        Me.btn_DataPath.Text = "..."
        '
        'ed_DataPath
        '
        Me.ed_DataPath.Location = New System.Drawing.Point(120, 70)
        Me.ed_DataPath.Name = "ed_DataPath"
        Me.ed_DataPath.ReadOnly = True
        Me.ed_DataPath.Size = New System.Drawing.Size(377, 20)
        Me.ed_DataPath.TabIndex = 9
        '
        'lbl_DataPath
        '
        Me.lbl_DataPath.Location = New System.Drawing.Point(16, 70)
        Me.lbl_DataPath.Name = "lbl_DataPath"
        Me.lbl_DataPath.Size = New System.Drawing.Size(96, 20)
        Me.lbl_DataPath.TabIndex = 8
        Me.lbl_DataPath.Text = "Label3"
        Me.lbl_DataPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_DeviceFilename
        '
        Me.btn_DeviceFilename.Location = New System.Drawing.Point(514, 46)
        Me.btn_DeviceFilename.Name = "btn_DeviceFilename"
        Me.btn_DeviceFilename.Size = New System.Drawing.Size(24, 20)
        Me.btn_DeviceFilename.TabIndex = 4
        Me.btn_DeviceFilename.Text = "..."
        '
        'ed_DeviceFilename
        '
        Me.ed_DeviceFilename.Location = New System.Drawing.Point(120, 47)
        Me.ed_DeviceFilename.Name = "ed_DeviceFilename"
        Me.ed_DeviceFilename.ReadOnly = True
        Me.ed_DeviceFilename.Size = New System.Drawing.Size(377, 20)
        Me.ed_DeviceFilename.TabIndex = 3
        Me.ToolTip_DeviceFilename.SetToolTip(Me.ed_DeviceFilename, "Doofer Dummytext")
        '
        'lbl_DeviceFilename
        '
        Me.lbl_DeviceFilename.Location = New System.Drawing.Point(16, 46)
        Me.lbl_DeviceFilename.Name = "lbl_DeviceFilename"
        Me.lbl_DeviceFilename.Size = New System.Drawing.Size(96, 20)
        Me.lbl_DeviceFilename.TabIndex = 2
        Me.lbl_DeviceFilename.Text = "Label1"
        Me.lbl_DeviceFilename.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cb_Devices
        '
        Me.cb_Devices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Devices.Location = New System.Drawing.Point(120, 19)
        Me.cb_Devices.Name = "cb_Devices"
        Me.cb_Devices.Size = New System.Drawing.Size(136, 21)
        Me.cb_Devices.TabIndex = 1
        '
        'chk_DeviceActive
        '
        Me.chk_DeviceActive.Location = New System.Drawing.Point(16, 19)
        Me.chk_DeviceActive.Name = "chk_DeviceActive"
        Me.chk_DeviceActive.Size = New System.Drawing.Size(96, 21)
        Me.chk_DeviceActive.TabIndex = 0
        Me.chk_DeviceActive.Text = "CheckBox1"
        '
        'ProgressBar_Import
        '
        Me.ProgressBar_Import.Location = New System.Drawing.Point(204, 388)
        Me.ProgressBar_Import.Name = "ProgressBar_Import"
        Me.ProgressBar_Import.Size = New System.Drawing.Size(388, 24)
        Me.ProgressBar_Import.Step = 1
        Me.ProgressBar_Import.TabIndex = 5
        '
        'TabControl_Settings
        '
        Me.TabControl_Settings.Controls.Add(Me.TabPage_Main)
        Me.TabControl_Settings.Controls.Add(Me.TabPage_Devices)
        Me.TabControl_Settings.Controls.Add(Me.TabPage_Backup)
        Me.TabControl_Settings.Controls.Add(Me.TabPage_Email)
        Me.TabControl_Settings.Controls.Add(Me.TabPage_Interface)
        Me.TabControl_Settings.Controls.Add(Me.TabPage_Misc)
        Me.TabControl_Settings.Controls.Add(Me.TabPage_Minetia)
        Me.TabControl_Settings.Controls.Add(Me.TabPage_DICOM)
        Me.TabControl_Settings.Location = New System.Drawing.Point(7, 12)
        Me.TabControl_Settings.Name = "TabControl_Settings"
        Me.TabControl_Settings.SelectedIndex = 0
        Me.TabControl_Settings.Size = New System.Drawing.Size(585, 357)
        Me.TabControl_Settings.TabIndex = 6
        '
        'TabPage_Main
        '
        Me.TabPage_Main.Controls.Add(Me.GroupBox_Comment)
        Me.TabPage_Main.Controls.Add(Me.fr_Sprache)
        Me.TabPage_Main.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Main.Name = "TabPage_Main"
        Me.TabPage_Main.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Main.Size = New System.Drawing.Size(577, 331)
        Me.TabPage_Main.TabIndex = 0
        Me.TabPage_Main.Text = "TabPage1"
        Me.TabPage_Main.UseVisualStyleBackColor = True
        '
        'GroupBox_Comment
        '
        Me.GroupBox_Comment.Controls.Add(Me.CheckBox_MandatoryComment5)
        Me.GroupBox_Comment.Controls.Add(Me.CheckBox_MandatoryComment4)
        Me.GroupBox_Comment.Controls.Add(Me.CheckBox_MandatoryComment3)
        Me.GroupBox_Comment.Controls.Add(Me.CheckBox_MandatoryComment2)
        Me.GroupBox_Comment.Controls.Add(Me.CheckBox_MandatoryComment1)
        Me.GroupBox_Comment.Controls.Add(Me.Label_Comment2)
        Me.GroupBox_Comment.Controls.Add(Me.TextBox_Comment2)
        Me.GroupBox_Comment.Controls.Add(Me.Label_Comment5)
        Me.GroupBox_Comment.Controls.Add(Me.TextBox_Comment5)
        Me.GroupBox_Comment.Controls.Add(Me.Label_Comment4)
        Me.GroupBox_Comment.Controls.Add(Me.TextBox_Comment4)
        Me.GroupBox_Comment.Controls.Add(Me.Label_Comment3)
        Me.GroupBox_Comment.Controls.Add(Me.TextBox_Comment3)
        Me.GroupBox_Comment.Controls.Add(Me.Label_Comment1)
        Me.GroupBox_Comment.Controls.Add(Me.TextBox_Comment1)
        Me.GroupBox_Comment.Location = New System.Drawing.Point(13, 119)
        Me.GroupBox_Comment.Name = "GroupBox_Comment"
        Me.GroupBox_Comment.Size = New System.Drawing.Size(547, 164)
        Me.GroupBox_Comment.TabIndex = 1
        Me.GroupBox_Comment.TabStop = False
        Me.GroupBox_Comment.Text = "GroupBox1"
        '
        'CheckBox_MandatoryComment5
        '
        Me.CheckBox_MandatoryComment5.AutoSize = True
        Me.CheckBox_MandatoryComment5.Location = New System.Drawing.Point(428, 130)
        Me.CheckBox_MandatoryComment5.Name = "CheckBox_MandatoryComment5"
        Me.CheckBox_MandatoryComment5.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_MandatoryComment5.TabIndex = 14
        Me.CheckBox_MandatoryComment5.Text = "CheckBox5"
        Me.CheckBox_MandatoryComment5.UseVisualStyleBackColor = True
        '
        'CheckBox_MandatoryComment4
        '
        Me.CheckBox_MandatoryComment4.AutoSize = True
        Me.CheckBox_MandatoryComment4.Location = New System.Drawing.Point(428, 104)
        Me.CheckBox_MandatoryComment4.Name = "CheckBox_MandatoryComment4"
        Me.CheckBox_MandatoryComment4.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_MandatoryComment4.TabIndex = 13
        Me.CheckBox_MandatoryComment4.Text = "CheckBox4"
        Me.CheckBox_MandatoryComment4.UseVisualStyleBackColor = True
        '
        'CheckBox_MandatoryComment3
        '
        Me.CheckBox_MandatoryComment3.AutoSize = True
        Me.CheckBox_MandatoryComment3.Location = New System.Drawing.Point(428, 78)
        Me.CheckBox_MandatoryComment3.Name = "CheckBox_MandatoryComment3"
        Me.CheckBox_MandatoryComment3.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_MandatoryComment3.TabIndex = 12
        Me.CheckBox_MandatoryComment3.Text = "CheckBox3"
        Me.CheckBox_MandatoryComment3.UseVisualStyleBackColor = True
        '
        'CheckBox_MandatoryComment2
        '
        Me.CheckBox_MandatoryComment2.AutoSize = True
        Me.CheckBox_MandatoryComment2.Location = New System.Drawing.Point(428, 52)
        Me.CheckBox_MandatoryComment2.Name = "CheckBox_MandatoryComment2"
        Me.CheckBox_MandatoryComment2.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_MandatoryComment2.TabIndex = 11
        Me.CheckBox_MandatoryComment2.Text = "CheckBox2"
        Me.CheckBox_MandatoryComment2.UseVisualStyleBackColor = True
        '
        'CheckBox_MandatoryComment1
        '
        Me.CheckBox_MandatoryComment1.AutoSize = True
        Me.CheckBox_MandatoryComment1.Location = New System.Drawing.Point(428, 26)
        Me.CheckBox_MandatoryComment1.Name = "CheckBox_MandatoryComment1"
        Me.CheckBox_MandatoryComment1.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_MandatoryComment1.TabIndex = 10
        Me.CheckBox_MandatoryComment1.Text = "CheckBox1"
        Me.CheckBox_MandatoryComment1.UseVisualStyleBackColor = True
        '
        'Label_Comment2
        '
        Me.Label_Comment2.AutoSize = True
        Me.Label_Comment2.Location = New System.Drawing.Point(13, 53)
        Me.Label_Comment2.Name = "Label_Comment2"
        Me.Label_Comment2.Size = New System.Drawing.Size(39, 13)
        Me.Label_Comment2.TabIndex = 9
        Me.Label_Comment2.Text = "Label1"
        '
        'TextBox_Comment2
        '
        Me.TextBox_Comment2.Location = New System.Drawing.Point(78, 50)
        Me.TextBox_Comment2.Name = "TextBox_Comment2"
        Me.TextBox_Comment2.Size = New System.Drawing.Size(329, 20)
        Me.TextBox_Comment2.TabIndex = 2
        '
        'Label_Comment5
        '
        Me.Label_Comment5.AutoSize = True
        Me.Label_Comment5.Location = New System.Drawing.Point(13, 131)
        Me.Label_Comment5.Name = "Label_Comment5"
        Me.Label_Comment5.Size = New System.Drawing.Size(39, 13)
        Me.Label_Comment5.TabIndex = 7
        Me.Label_Comment5.Text = "Label1"
        '
        'TextBox_Comment5
        '
        Me.TextBox_Comment5.Location = New System.Drawing.Point(78, 128)
        Me.TextBox_Comment5.Name = "TextBox_Comment5"
        Me.TextBox_Comment5.Size = New System.Drawing.Size(329, 20)
        Me.TextBox_Comment5.TabIndex = 5
        '
        'Label_Comment4
        '
        Me.Label_Comment4.AutoSize = True
        Me.Label_Comment4.Location = New System.Drawing.Point(13, 105)
        Me.Label_Comment4.Name = "Label_Comment4"
        Me.Label_Comment4.Size = New System.Drawing.Size(39, 13)
        Me.Label_Comment4.TabIndex = 5
        Me.Label_Comment4.Text = "Label1"
        '
        'TextBox_Comment4
        '
        Me.TextBox_Comment4.Location = New System.Drawing.Point(78, 102)
        Me.TextBox_Comment4.Name = "TextBox_Comment4"
        Me.TextBox_Comment4.Size = New System.Drawing.Size(329, 20)
        Me.TextBox_Comment4.TabIndex = 4
        '
        'Label_Comment3
        '
        Me.Label_Comment3.AutoSize = True
        Me.Label_Comment3.Location = New System.Drawing.Point(13, 79)
        Me.Label_Comment3.Name = "Label_Comment3"
        Me.Label_Comment3.Size = New System.Drawing.Size(39, 13)
        Me.Label_Comment3.TabIndex = 3
        Me.Label_Comment3.Text = "Label1"
        '
        'TextBox_Comment3
        '
        Me.TextBox_Comment3.Location = New System.Drawing.Point(78, 76)
        Me.TextBox_Comment3.Name = "TextBox_Comment3"
        Me.TextBox_Comment3.Size = New System.Drawing.Size(329, 20)
        Me.TextBox_Comment3.TabIndex = 3
        '
        'Label_Comment1
        '
        Me.Label_Comment1.AutoSize = True
        Me.Label_Comment1.Location = New System.Drawing.Point(13, 27)
        Me.Label_Comment1.Name = "Label_Comment1"
        Me.Label_Comment1.Size = New System.Drawing.Size(39, 13)
        Me.Label_Comment1.TabIndex = 1
        Me.Label_Comment1.Text = "Label1"
        '
        'TextBox_Comment1
        '
        Me.TextBox_Comment1.Location = New System.Drawing.Point(78, 24)
        Me.TextBox_Comment1.Name = "TextBox_Comment1"
        Me.TextBox_Comment1.Size = New System.Drawing.Size(329, 20)
        Me.TextBox_Comment1.TabIndex = 0
        '
        'TabPage_Devices
        '
        Me.TabPage_Devices.Controls.Add(Me.fr_Database)
        Me.TabPage_Devices.Controls.Add(Me.fr_Devices)
        Me.TabPage_Devices.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Devices.Name = "TabPage_Devices"
        Me.TabPage_Devices.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Devices.Size = New System.Drawing.Size(577, 331)
        Me.TabPage_Devices.TabIndex = 1
        Me.TabPage_Devices.Text = "TabPage2"
        Me.TabPage_Devices.UseVisualStyleBackColor = True
        '
        'TabPage_Backup
        '
        Me.TabPage_Backup.Controls.Add(Me.GroupBox_AutoExport)
        Me.TabPage_Backup.Controls.Add(Me.GroupBox_ImportExport)
        Me.TabPage_Backup.Controls.Add(Me.GroupBox_Backup)
        Me.TabPage_Backup.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Backup.Name = "TabPage_Backup"
        Me.TabPage_Backup.Size = New System.Drawing.Size(577, 331)
        Me.TabPage_Backup.TabIndex = 2
        Me.TabPage_Backup.Text = "TabPage1"
        Me.TabPage_Backup.UseVisualStyleBackColor = True
        '
        'GroupBox_AutoExport
        '
        Me.GroupBox_AutoExport.Controls.Add(Me.Button_AutoExportPath)
        Me.GroupBox_AutoExport.Controls.Add(Me.TextBox_AutoExportPath)
        Me.GroupBox_AutoExport.Controls.Add(Me.Label_AutoExport)
        Me.GroupBox_AutoExport.Controls.Add(Me.CheckBox_AutoExportEnable)
        Me.GroupBox_AutoExport.Location = New System.Drawing.Point(7, 123)
        Me.GroupBox_AutoExport.Name = "GroupBox_AutoExport"
        Me.GroupBox_AutoExport.Size = New System.Drawing.Size(550, 83)
        Me.GroupBox_AutoExport.TabIndex = 2
        Me.GroupBox_AutoExport.TabStop = False
        Me.GroupBox_AutoExport.Text = "GroupBox1"
        '
        'Button_AutoExportPath
        '
        Me.Button_AutoExportPath.Location = New System.Drawing.Point(505, 24)
        Me.Button_AutoExportPath.Name = "Button_AutoExportPath"
        Me.Button_AutoExportPath.Size = New System.Drawing.Size(24, 20)
        Me.Button_AutoExportPath.TabIndex = 11
        Me.Button_AutoExportPath.Text = "..."
        '
        'TextBox_AutoExportPath
        '
        Me.TextBox_AutoExportPath.Location = New System.Drawing.Point(121, 24)
        Me.TextBox_AutoExportPath.Name = "TextBox_AutoExportPath"
        Me.TextBox_AutoExportPath.ReadOnly = True
        Me.TextBox_AutoExportPath.Size = New System.Drawing.Size(378, 20)
        Me.TextBox_AutoExportPath.TabIndex = 10
        '
        'Label_AutoExport
        '
        Me.Label_AutoExport.Location = New System.Drawing.Point(17, 24)
        Me.Label_AutoExport.Name = "Label_AutoExport"
        Me.Label_AutoExport.Size = New System.Drawing.Size(96, 20)
        Me.Label_AutoExport.TabIndex = 9
        Me.Label_AutoExport.Text = "Label1"
        Me.Label_AutoExport.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBox_AutoExportEnable
        '
        Me.CheckBox_AutoExportEnable.AutoSize = True
        Me.CheckBox_AutoExportEnable.Location = New System.Drawing.Point(20, 53)
        Me.CheckBox_AutoExportEnable.Name = "CheckBox_AutoExportEnable"
        Me.CheckBox_AutoExportEnable.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_AutoExportEnable.TabIndex = 0
        Me.CheckBox_AutoExportEnable.Text = "CheckBox1"
        Me.CheckBox_AutoExportEnable.UseVisualStyleBackColor = True
        '
        'GroupBox_ImportExport
        '
        Me.GroupBox_ImportExport.Controls.Add(Me.CheckBox_ImportIgnoreID)
        Me.GroupBox_ImportExport.Controls.Add(Me.CheckBox_ImportRemoveSource)
        Me.GroupBox_ImportExport.Controls.Add(Me.ComboBox_ImportExportInterface)
        Me.GroupBox_ImportExport.Controls.Add(Me.Label_ImportExportInterface)
        Me.GroupBox_ImportExport.Controls.Add(Me.ComboBox_ImportExportFormat)
        Me.GroupBox_ImportExport.Controls.Add(Me.Label_ImportExportFormat)
        Me.GroupBox_ImportExport.Controls.Add(Me.Button_ImportExportPath)
        Me.GroupBox_ImportExport.Controls.Add(Me.TextBox_ImportExportPath)
        Me.GroupBox_ImportExport.Controls.Add(Me.Label_ImportExportPath)
        Me.GroupBox_ImportExport.Location = New System.Drawing.Point(7, 212)
        Me.GroupBox_ImportExport.Name = "GroupBox_ImportExport"
        Me.GroupBox_ImportExport.Size = New System.Drawing.Size(550, 116)
        Me.GroupBox_ImportExport.TabIndex = 1
        Me.GroupBox_ImportExport.TabStop = False
        Me.GroupBox_ImportExport.Text = "GroupBox2"
        '
        'CheckBox_ImportIgnoreID
        '
        Me.CheckBox_ImportIgnoreID.AutoSize = True
        Me.CheckBox_ImportIgnoreID.Location = New System.Drawing.Point(250, 86)
        Me.CheckBox_ImportIgnoreID.Name = "CheckBox_ImportIgnoreID"
        Me.CheckBox_ImportIgnoreID.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_ImportIgnoreID.TabIndex = 18
        Me.CheckBox_ImportIgnoreID.Text = "CheckBox1"
        Me.CheckBox_ImportIgnoreID.UseVisualStyleBackColor = True
        '
        'CheckBox_ImportRemoveSource
        '
        Me.CheckBox_ImportRemoveSource.AutoSize = True
        Me.CheckBox_ImportRemoveSource.Location = New System.Drawing.Point(250, 59)
        Me.CheckBox_ImportRemoveSource.Name = "CheckBox_ImportRemoveSource"
        Me.CheckBox_ImportRemoveSource.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_ImportRemoveSource.TabIndex = 17
        Me.CheckBox_ImportRemoveSource.Text = "CheckBox1"
        Me.CheckBox_ImportRemoveSource.UseVisualStyleBackColor = True
        '
        'ComboBox_ImportExportInterface
        '
        Me.ComboBox_ImportExportInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_ImportExportInterface.FormattingEnabled = True
        Me.ComboBox_ImportExportInterface.Location = New System.Drawing.Point(121, 82)
        Me.ComboBox_ImportExportInterface.Name = "ComboBox_ImportExportInterface"
        Me.ComboBox_ImportExportInterface.Size = New System.Drawing.Size(75, 21)
        Me.ComboBox_ImportExportInterface.TabIndex = 16
        '
        'Label_ImportExportInterface
        '
        Me.Label_ImportExportInterface.AutoSize = True
        Me.Label_ImportExportInterface.Location = New System.Drawing.Point(17, 85)
        Me.Label_ImportExportInterface.Name = "Label_ImportExportInterface"
        Me.Label_ImportExportInterface.Size = New System.Drawing.Size(39, 13)
        Me.Label_ImportExportInterface.TabIndex = 15
        Me.Label_ImportExportInterface.Text = "Label3"
        '
        'ComboBox_ImportExportFormat
        '
        Me.ComboBox_ImportExportFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_ImportExportFormat.FormattingEnabled = True
        Me.ComboBox_ImportExportFormat.Location = New System.Drawing.Point(121, 55)
        Me.ComboBox_ImportExportFormat.Name = "ComboBox_ImportExportFormat"
        Me.ComboBox_ImportExportFormat.Size = New System.Drawing.Size(75, 21)
        Me.ComboBox_ImportExportFormat.TabIndex = 14
        '
        'Label_ImportExportFormat
        '
        Me.Label_ImportExportFormat.AutoSize = True
        Me.Label_ImportExportFormat.Location = New System.Drawing.Point(17, 58)
        Me.Label_ImportExportFormat.Name = "Label_ImportExportFormat"
        Me.Label_ImportExportFormat.Size = New System.Drawing.Size(39, 13)
        Me.Label_ImportExportFormat.TabIndex = 13
        Me.Label_ImportExportFormat.Text = "Label2"
        '
        'Button_ImportExportPath
        '
        Me.Button_ImportExportPath.Location = New System.Drawing.Point(505, 29)
        Me.Button_ImportExportPath.Name = "Button_ImportExportPath"
        Me.Button_ImportExportPath.Size = New System.Drawing.Size(24, 20)
        Me.Button_ImportExportPath.TabIndex = 11
        Me.Button_ImportExportPath.Text = "..."
        '
        'TextBox_ImportExportPath
        '
        Me.TextBox_ImportExportPath.Location = New System.Drawing.Point(121, 29)
        Me.TextBox_ImportExportPath.Name = "TextBox_ImportExportPath"
        Me.TextBox_ImportExportPath.ReadOnly = True
        Me.TextBox_ImportExportPath.Size = New System.Drawing.Size(378, 20)
        Me.TextBox_ImportExportPath.TabIndex = 10
        '
        'Label_ImportExportPath
        '
        Me.Label_ImportExportPath.Location = New System.Drawing.Point(17, 29)
        Me.Label_ImportExportPath.Name = "Label_ImportExportPath"
        Me.Label_ImportExportPath.Size = New System.Drawing.Size(96, 20)
        Me.Label_ImportExportPath.TabIndex = 9
        Me.Label_ImportExportPath.Text = "Label1"
        Me.Label_ImportExportPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox_Backup
        '
        Me.GroupBox_Backup.Controls.Add(Me.CheckBox_BackupIncludesBitmaps)
        Me.GroupBox_Backup.Controls.Add(Me.CheckBox_BackupActive)
        Me.GroupBox_Backup.Controls.Add(Me.Button_BackupPath)
        Me.GroupBox_Backup.Controls.Add(Me.TextBox_BackupPath)
        Me.GroupBox_Backup.Controls.Add(Me.Label_BackupPath)
        Me.GroupBox_Backup.Location = New System.Drawing.Point(7, 12)
        Me.GroupBox_Backup.Name = "GroupBox_Backup"
        Me.GroupBox_Backup.Size = New System.Drawing.Size(550, 105)
        Me.GroupBox_Backup.TabIndex = 0
        Me.GroupBox_Backup.TabStop = False
        Me.GroupBox_Backup.Text = "GroupBox1"
        '
        'CheckBox_BackupIncludesBitmaps
        '
        Me.CheckBox_BackupIncludesBitmaps.AutoSize = True
        Me.CheckBox_BackupIncludesBitmaps.Location = New System.Drawing.Point(20, 50)
        Me.CheckBox_BackupIncludesBitmaps.Name = "CheckBox_BackupIncludesBitmaps"
        Me.CheckBox_BackupIncludesBitmaps.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_BackupIncludesBitmaps.TabIndex = 10
        Me.CheckBox_BackupIncludesBitmaps.Text = "CheckBox1"
        Me.CheckBox_BackupIncludesBitmaps.UseVisualStyleBackColor = True
        '
        'CheckBox_BackupActive
        '
        Me.CheckBox_BackupActive.AutoSize = True
        Me.CheckBox_BackupActive.Location = New System.Drawing.Point(20, 73)
        Me.CheckBox_BackupActive.Name = "CheckBox_BackupActive"
        Me.CheckBox_BackupActive.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_BackupActive.TabIndex = 9
        Me.CheckBox_BackupActive.Text = "CheckBox1"
        Me.CheckBox_BackupActive.UseVisualStyleBackColor = True
        '
        'Button_BackupPath
        '
        Me.Button_BackupPath.Location = New System.Drawing.Point(505, 19)
        Me.Button_BackupPath.Name = "Button_BackupPath"
        Me.Button_BackupPath.Size = New System.Drawing.Size(24, 20)
        Me.Button_BackupPath.TabIndex = 8
        Me.Button_BackupPath.Text = "..."
        '
        'TextBox_BackupPath
        '
        Me.TextBox_BackupPath.Location = New System.Drawing.Point(121, 19)
        Me.TextBox_BackupPath.Name = "TextBox_BackupPath"
        Me.TextBox_BackupPath.ReadOnly = True
        Me.TextBox_BackupPath.Size = New System.Drawing.Size(378, 20)
        Me.TextBox_BackupPath.TabIndex = 7
        '
        'Label_BackupPath
        '
        Me.Label_BackupPath.Location = New System.Drawing.Point(17, 19)
        Me.Label_BackupPath.Name = "Label_BackupPath"
        Me.Label_BackupPath.Size = New System.Drawing.Size(96, 20)
        Me.Label_BackupPath.TabIndex = 6
        Me.Label_BackupPath.Text = "Label1"
        Me.Label_BackupPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage_Email
        '
        Me.TabPage_Email.Controls.Add(Me.GroupBox_EmailSMTP)
        Me.TabPage_Email.Controls.Add(Me.GroupBox_EMailDefaultText)
        Me.TabPage_Email.Controls.Add(Me.RadioButton_EmailSMTP)
        Me.TabPage_Email.Controls.Add(Me.RadioButton_EmailMAPI)
        Me.TabPage_Email.Controls.Add(Me.RadioButton_EmailDisable)
        Me.TabPage_Email.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Email.Name = "TabPage_Email"
        Me.TabPage_Email.Size = New System.Drawing.Size(577, 331)
        Me.TabPage_Email.TabIndex = 3
        Me.TabPage_Email.Text = "TabPage1"
        Me.TabPage_Email.UseVisualStyleBackColor = True
        '
        'GroupBox_EmailSMTP
        '
        Me.GroupBox_EmailSMTP.Controls.Add(Me.TextBox_EmailFrom)
        Me.GroupBox_EmailSMTP.Controls.Add(Me.Label_EmailFrom)
        Me.GroupBox_EmailSMTP.Controls.Add(Me.MaskedTextBox_EMailSMTPPwd)
        Me.GroupBox_EmailSMTP.Controls.Add(Me.Label_EMailSMTPPwd)
        Me.GroupBox_EmailSMTP.Controls.Add(Me.TextBox_EMailSMTPUser)
        Me.GroupBox_EmailSMTP.Controls.Add(Me.Label_EMailSMTPUser)
        Me.GroupBox_EmailSMTP.Controls.Add(Me.CheckBox_EMailSMTPUseCredentials)
        Me.GroupBox_EmailSMTP.Controls.Add(Me.TextBox_EmailSMTPServer)
        Me.GroupBox_EmailSMTP.Controls.Add(Me.Label_EMailSMTPServer)
        Me.GroupBox_EmailSMTP.Location = New System.Drawing.Point(15, 190)
        Me.GroupBox_EmailSMTP.Name = "GroupBox_EmailSMTP"
        Me.GroupBox_EmailSMTP.Size = New System.Drawing.Size(549, 111)
        Me.GroupBox_EmailSMTP.TabIndex = 4
        Me.GroupBox_EmailSMTP.TabStop = False
        Me.GroupBox_EmailSMTP.Text = "GroupBox2"
        '
        'TextBox_EmailFrom
        '
        Me.TextBox_EmailFrom.Location = New System.Drawing.Point(97, 50)
        Me.TextBox_EmailFrom.Name = "TextBox_EmailFrom"
        Me.TextBox_EmailFrom.Size = New System.Drawing.Size(435, 20)
        Me.TextBox_EmailFrom.TabIndex = 9
        '
        'Label_EmailFrom
        '
        Me.Label_EmailFrom.AutoSize = True
        Me.Label_EmailFrom.Location = New System.Drawing.Point(17, 53)
        Me.Label_EmailFrom.Name = "Label_EmailFrom"
        Me.Label_EmailFrom.Size = New System.Drawing.Size(39, 13)
        Me.Label_EmailFrom.TabIndex = 8
        Me.Label_EmailFrom.Text = "Label1"
        '
        'MaskedTextBox_EMailSMTPPwd
        '
        Me.MaskedTextBox_EMailSMTPPwd.Location = New System.Drawing.Point(381, 78)
        Me.MaskedTextBox_EMailSMTPPwd.Name = "MaskedTextBox_EMailSMTPPwd"
        Me.MaskedTextBox_EMailSMTPPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.MaskedTextBox_EMailSMTPPwd.Size = New System.Drawing.Size(151, 20)
        Me.MaskedTextBox_EMailSMTPPwd.TabIndex = 7
        '
        'Label_EMailSMTPPwd
        '
        Me.Label_EMailSMTPPwd.AutoSize = True
        Me.Label_EMailSMTPPwd.Location = New System.Drawing.Point(314, 81)
        Me.Label_EMailSMTPPwd.Name = "Label_EMailSMTPPwd"
        Me.Label_EMailSMTPPwd.Size = New System.Drawing.Size(39, 13)
        Me.Label_EMailSMTPPwd.TabIndex = 5
        Me.Label_EMailSMTPPwd.Text = "Label3"
        '
        'TextBox_EMailSMTPUser
        '
        Me.TextBox_EMailSMTPUser.Location = New System.Drawing.Point(97, 78)
        Me.TextBox_EMailSMTPUser.Name = "TextBox_EMailSMTPUser"
        Me.TextBox_EMailSMTPUser.Size = New System.Drawing.Size(182, 20)
        Me.TextBox_EMailSMTPUser.TabIndex = 4
        '
        'Label_EMailSMTPUser
        '
        Me.Label_EMailSMTPUser.AutoSize = True
        Me.Label_EMailSMTPUser.Location = New System.Drawing.Point(17, 81)
        Me.Label_EMailSMTPUser.Name = "Label_EMailSMTPUser"
        Me.Label_EMailSMTPUser.Size = New System.Drawing.Size(39, 13)
        Me.Label_EMailSMTPUser.TabIndex = 3
        Me.Label_EMailSMTPUser.Text = "Label2"
        '
        'CheckBox_EMailSMTPUseCredentials
        '
        Me.CheckBox_EMailSMTPUseCredentials.AutoSize = True
        Me.CheckBox_EMailSMTPUseCredentials.Location = New System.Drawing.Point(317, 26)
        Me.CheckBox_EMailSMTPUseCredentials.Name = "CheckBox_EMailSMTPUseCredentials"
        Me.CheckBox_EMailSMTPUseCredentials.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_EMailSMTPUseCredentials.TabIndex = 2
        Me.CheckBox_EMailSMTPUseCredentials.Text = "CheckBox1"
        Me.CheckBox_EMailSMTPUseCredentials.UseVisualStyleBackColor = True
        '
        'TextBox_EmailSMTPServer
        '
        Me.TextBox_EmailSMTPServer.Location = New System.Drawing.Point(97, 23)
        Me.TextBox_EmailSMTPServer.Name = "TextBox_EmailSMTPServer"
        Me.TextBox_EmailSMTPServer.Size = New System.Drawing.Size(214, 20)
        Me.TextBox_EmailSMTPServer.TabIndex = 1
        '
        'Label_EMailSMTPServer
        '
        Me.Label_EMailSMTPServer.AutoSize = True
        Me.Label_EMailSMTPServer.Location = New System.Drawing.Point(17, 26)
        Me.Label_EMailSMTPServer.Name = "Label_EMailSMTPServer"
        Me.Label_EMailSMTPServer.Size = New System.Drawing.Size(39, 13)
        Me.Label_EMailSMTPServer.TabIndex = 0
        Me.Label_EMailSMTPServer.Text = "Label1"
        '
        'GroupBox_EMailDefaultText
        '
        Me.GroupBox_EMailDefaultText.Controls.Add(Me.TextBox_EmailBody)
        Me.GroupBox_EMailDefaultText.Controls.Add(Me.Label_EMailBody)
        Me.GroupBox_EMailDefaultText.Controls.Add(Me.TextBox_EmailSubject)
        Me.GroupBox_EMailDefaultText.Controls.Add(Me.Label_EmailSubject)
        Me.GroupBox_EMailDefaultText.Location = New System.Drawing.Point(15, 36)
        Me.GroupBox_EMailDefaultText.Name = "GroupBox_EMailDefaultText"
        Me.GroupBox_EMailDefaultText.Size = New System.Drawing.Size(549, 143)
        Me.GroupBox_EMailDefaultText.TabIndex = 3
        Me.GroupBox_EMailDefaultText.TabStop = False
        Me.GroupBox_EMailDefaultText.Text = "GroupBox1"
        '
        'TextBox_EmailBody
        '
        Me.TextBox_EmailBody.Location = New System.Drawing.Point(76, 59)
        Me.TextBox_EmailBody.Multiline = True
        Me.TextBox_EmailBody.Name = "TextBox_EmailBody"
        Me.TextBox_EmailBody.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_EmailBody.Size = New System.Drawing.Size(456, 70)
        Me.TextBox_EmailBody.TabIndex = 3
        '
        'Label_EMailBody
        '
        Me.Label_EMailBody.AutoSize = True
        Me.Label_EMailBody.Location = New System.Drawing.Point(17, 62)
        Me.Label_EMailBody.Name = "Label_EMailBody"
        Me.Label_EMailBody.Size = New System.Drawing.Size(39, 13)
        Me.Label_EMailBody.TabIndex = 2
        Me.Label_EMailBody.Text = "Label5"
        '
        'TextBox_EmailSubject
        '
        Me.TextBox_EmailSubject.Location = New System.Drawing.Point(76, 23)
        Me.TextBox_EmailSubject.Name = "TextBox_EmailSubject"
        Me.TextBox_EmailSubject.Size = New System.Drawing.Size(456, 20)
        Me.TextBox_EmailSubject.TabIndex = 1
        '
        'Label_EmailSubject
        '
        Me.Label_EmailSubject.AutoSize = True
        Me.Label_EmailSubject.Location = New System.Drawing.Point(17, 26)
        Me.Label_EmailSubject.Name = "Label_EmailSubject"
        Me.Label_EmailSubject.Size = New System.Drawing.Size(39, 13)
        Me.Label_EmailSubject.TabIndex = 0
        Me.Label_EmailSubject.Text = "Label4"
        '
        'RadioButton_EmailSMTP
        '
        Me.RadioButton_EmailSMTP.AutoSize = True
        Me.RadioButton_EmailSMTP.Location = New System.Drawing.Point(249, 13)
        Me.RadioButton_EmailSMTP.Name = "RadioButton_EmailSMTP"
        Me.RadioButton_EmailSMTP.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_EmailSMTP.TabIndex = 2
        Me.RadioButton_EmailSMTP.Text = "RadioButton3"
        Me.RadioButton_EmailSMTP.UseVisualStyleBackColor = True
        '
        'RadioButton_EmailMAPI
        '
        Me.RadioButton_EmailMAPI.AutoSize = True
        Me.RadioButton_EmailMAPI.Location = New System.Drawing.Point(131, 13)
        Me.RadioButton_EmailMAPI.Name = "RadioButton_EmailMAPI"
        Me.RadioButton_EmailMAPI.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_EmailMAPI.TabIndex = 1
        Me.RadioButton_EmailMAPI.Text = "RadioButton2"
        Me.RadioButton_EmailMAPI.UseVisualStyleBackColor = True
        '
        'RadioButton_EmailDisable
        '
        Me.RadioButton_EmailDisable.AutoSize = True
        Me.RadioButton_EmailDisable.Checked = True
        Me.RadioButton_EmailDisable.Location = New System.Drawing.Point(22, 13)
        Me.RadioButton_EmailDisable.Name = "RadioButton_EmailDisable"
        Me.RadioButton_EmailDisable.Size = New System.Drawing.Size(90, 17)
        Me.RadioButton_EmailDisable.TabIndex = 0
        Me.RadioButton_EmailDisable.TabStop = True
        Me.RadioButton_EmailDisable.Text = "RadioButton1"
        Me.RadioButton_EmailDisable.UseVisualStyleBackColor = True
        '
        'TabPage_Interface
        '
        Me.TabPage_Interface.Controls.Add(Me.GroupBox_CorvisAutoImport)
        Me.TabPage_Interface.Controls.Add(Me.GroupBox_DefaultPat)
        Me.TabPage_Interface.Controls.Add(Me.GroupBox_GDT)
        Me.TabPage_Interface.Controls.Add(Me.GroupBox_HL7)
        Me.TabPage_Interface.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Interface.Name = "TabPage_Interface"
        Me.TabPage_Interface.Size = New System.Drawing.Size(577, 331)
        Me.TabPage_Interface.TabIndex = 4
        Me.TabPage_Interface.Text = "TabPage1"
        Me.TabPage_Interface.UseVisualStyleBackColor = True
        '
        'GroupBox_CorvisAutoImport
        '
        Me.GroupBox_CorvisAutoImport.Controls.Add(Me.Label_CorvisAutoImport)
        Me.GroupBox_CorvisAutoImport.Controls.Add(Me.TextBox_CorvisAutoImport)
        Me.GroupBox_CorvisAutoImport.Controls.Add(Me.Button_CorvisAutoImport)
        Me.GroupBox_CorvisAutoImport.Controls.Add(Me.CheckBox_CorvisAutoimportEnable)
        Me.GroupBox_CorvisAutoImport.Location = New System.Drawing.Point(16, 240)
        Me.GroupBox_CorvisAutoImport.Name = "GroupBox_CorvisAutoImport"
        Me.GroupBox_CorvisAutoImport.Size = New System.Drawing.Size(546, 58)
        Me.GroupBox_CorvisAutoImport.TabIndex = 9
        Me.GroupBox_CorvisAutoImport.TabStop = False
        Me.GroupBox_CorvisAutoImport.Text = "GroupBox1"
        '
        'Label_CorvisAutoImport
        '
        Me.Label_CorvisAutoImport.AutoSize = True
        Me.Label_CorvisAutoImport.Location = New System.Drawing.Point(88, 21)
        Me.Label_CorvisAutoImport.Name = "Label_CorvisAutoImport"
        Me.Label_CorvisAutoImport.Size = New System.Drawing.Size(39, 13)
        Me.Label_CorvisAutoImport.TabIndex = 11
        Me.Label_CorvisAutoImport.Text = "Label1"
        '
        'TextBox_CorvisAutoImport
        '
        Me.TextBox_CorvisAutoImport.Enabled = False
        Me.TextBox_CorvisAutoImport.Location = New System.Drawing.Point(225, 18)
        Me.TextBox_CorvisAutoImport.Name = "TextBox_CorvisAutoImport"
        Me.TextBox_CorvisAutoImport.ReadOnly = True
        Me.TextBox_CorvisAutoImport.Size = New System.Drawing.Size(265, 20)
        Me.TextBox_CorvisAutoImport.TabIndex = 10
        '
        'Button_CorvisAutoImport
        '
        Me.Button_CorvisAutoImport.Location = New System.Drawing.Point(495, 18)
        Me.Button_CorvisAutoImport.Name = "Button_CorvisAutoImport"
        Me.Button_CorvisAutoImport.Size = New System.Drawing.Size(28, 20)
        Me.Button_CorvisAutoImport.TabIndex = 10
        Me.Button_CorvisAutoImport.Text = "..."
        Me.Button_CorvisAutoImport.UseVisualStyleBackColor = True
        '
        'CheckBox_CorvisAutoimportEnable
        '
        Me.CheckBox_CorvisAutoimportEnable.AutoSize = True
        Me.CheckBox_CorvisAutoimportEnable.Location = New System.Drawing.Point(18, 20)
        Me.CheckBox_CorvisAutoimportEnable.Name = "CheckBox_CorvisAutoimportEnable"
        Me.CheckBox_CorvisAutoimportEnable.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_CorvisAutoimportEnable.TabIndex = 0
        Me.CheckBox_CorvisAutoimportEnable.Text = "CheckBox1"
        Me.CheckBox_CorvisAutoimportEnable.UseVisualStyleBackColor = True
        '
        'GroupBox_DefaultPat
        '
        Me.GroupBox_DefaultPat.Controls.Add(Me.Label_DefaultPat_Encoding)
        Me.GroupBox_DefaultPat.Controls.Add(Me.ComboBox_DefaultPat_Encoding)
        Me.GroupBox_DefaultPat.Controls.Add(Me.CheckBox_DefaultPat_SelectPatientByID)
        Me.GroupBox_DefaultPat.Controls.Add(Me.CheckBox_DefaultPat_ReplacePatID)
        Me.GroupBox_DefaultPat.Controls.Add(Me.CheckBox_DefaultPat_IgnorePatID)
        Me.GroupBox_DefaultPat.Location = New System.Drawing.Point(16, 162)
        Me.GroupBox_DefaultPat.Name = "GroupBox_DefaultPat"
        Me.GroupBox_DefaultPat.Size = New System.Drawing.Size(546, 72)
        Me.GroupBox_DefaultPat.TabIndex = 8
        Me.GroupBox_DefaultPat.TabStop = False
        Me.GroupBox_DefaultPat.Text = "Default.pat"
        '
        'Label_DefaultPat_Encoding
        '
        Me.Label_DefaultPat_Encoding.AutoSize = True
        Me.Label_DefaultPat_Encoding.Location = New System.Drawing.Point(16, 23)
        Me.Label_DefaultPat_Encoding.Name = "Label_DefaultPat_Encoding"
        Me.Label_DefaultPat_Encoding.Size = New System.Drawing.Size(60, 13)
        Me.Label_DefaultPat_Encoding.TabIndex = 12
        Me.Label_DefaultPat_Encoding.Text = "EnCOdinG:"
        '
        'ComboBox_DefaultPat_Encoding
        '
        Me.ComboBox_DefaultPat_Encoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_DefaultPat_Encoding.FormattingEnabled = True
        Me.ComboBox_DefaultPat_Encoding.Location = New System.Drawing.Point(18, 42)
        Me.ComboBox_DefaultPat_Encoding.Name = "ComboBox_DefaultPat_Encoding"
        Me.ComboBox_DefaultPat_Encoding.Size = New System.Drawing.Size(190, 21)
        Me.ComboBox_DefaultPat_Encoding.TabIndex = 11
        '
        'CheckBox_DefaultPat_SelectPatientByID
        '
        Me.CheckBox_DefaultPat_SelectPatientByID.AutoSize = True
        Me.CheckBox_DefaultPat_SelectPatientByID.Location = New System.Drawing.Point(231, 44)
        Me.CheckBox_DefaultPat_SelectPatientByID.Name = "CheckBox_DefaultPat_SelectPatientByID"
        Me.CheckBox_DefaultPat_SelectPatientByID.Size = New System.Drawing.Size(112, 17)
        Me.CheckBox_DefaultPat_SelectPatientByID.TabIndex = 10
        Me.CheckBox_DefaultPat_SelectPatientByID.Text = "SelectPatientByID"
        Me.CheckBox_DefaultPat_SelectPatientByID.UseVisualStyleBackColor = True
        '
        'CheckBox_DefaultPat_ReplacePatID
        '
        Me.CheckBox_DefaultPat_ReplacePatID.AutoSize = True
        Me.CheckBox_DefaultPat_ReplacePatID.Location = New System.Drawing.Point(231, 18)
        Me.CheckBox_DefaultPat_ReplacePatID.Name = "CheckBox_DefaultPat_ReplacePatID"
        Me.CheckBox_DefaultPat_ReplacePatID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBox_DefaultPat_ReplacePatID.Size = New System.Drawing.Size(98, 17)
        Me.CheckBox_DefaultPat_ReplacePatID.TabIndex = 9
        Me.CheckBox_DefaultPat_ReplacePatID.Text = "REplAce PatID"
        Me.CheckBox_DefaultPat_ReplacePatID.UseVisualStyleBackColor = True
        '
        'CheckBox_DefaultPat_IgnorePatID
        '
        Me.CheckBox_DefaultPat_IgnorePatID.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_DefaultPat_IgnorePatID.AutoSize = True
        Me.CheckBox_DefaultPat_IgnorePatID.Location = New System.Drawing.Point(474, 19)
        Me.CheckBox_DefaultPat_IgnorePatID.Name = "CheckBox_DefaultPat_IgnorePatID"
        Me.CheckBox_DefaultPat_IgnorePatID.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.CheckBox_DefaultPat_IgnorePatID.Size = New System.Drawing.Size(50, 17)
        Me.CheckBox_DefaultPat_IgnorePatID.TabIndex = 8
        Me.CheckBox_DefaultPat_IgnorePatID.Text = "chk1"
        Me.CheckBox_DefaultPat_IgnorePatID.UseVisualStyleBackColor = True
        '
        'GroupBox_GDT
        '
        Me.GroupBox_GDT.Controls.Add(Me.CheckBox_GDTenable)
        Me.GroupBox_GDT.Controls.Add(Me.Button_GDTinput)
        Me.GroupBox_GDT.Controls.Add(Me.TextBox_GDTinput)
        Me.GroupBox_GDT.Controls.Add(Me.Label_GDTinput)
        Me.GroupBox_GDT.Location = New System.Drawing.Point(16, 102)
        Me.GroupBox_GDT.Name = "GroupBox_GDT"
        Me.GroupBox_GDT.Size = New System.Drawing.Size(546, 54)
        Me.GroupBox_GDT.TabIndex = 1
        Me.GroupBox_GDT.TabStop = False
        Me.GroupBox_GDT.Text = "GroupBox1"
        '
        'CheckBox_GDTenable
        '
        Me.CheckBox_GDTenable.AutoSize = True
        Me.CheckBox_GDTenable.Location = New System.Drawing.Point(18, 18)
        Me.CheckBox_GDTenable.Name = "CheckBox_GDTenable"
        Me.CheckBox_GDTenable.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_GDTenable.TabIndex = 7
        Me.CheckBox_GDTenable.Text = "CheckBox1"
        Me.CheckBox_GDTenable.UseVisualStyleBackColor = True
        '
        'Button_GDTinput
        '
        Me.Button_GDTinput.Location = New System.Drawing.Point(496, 19)
        Me.Button_GDTinput.Name = "Button_GDTinput"
        Me.Button_GDTinput.Size = New System.Drawing.Size(28, 20)
        Me.Button_GDTinput.TabIndex = 6
        Me.Button_GDTinput.Text = "..."
        Me.Button_GDTinput.UseVisualStyleBackColor = True
        '
        'TextBox_GDTinput
        '
        Me.TextBox_GDTinput.Location = New System.Drawing.Point(225, 19)
        Me.TextBox_GDTinput.Name = "TextBox_GDTinput"
        Me.TextBox_GDTinput.ReadOnly = True
        Me.TextBox_GDTinput.Size = New System.Drawing.Size(265, 20)
        Me.TextBox_GDTinput.TabIndex = 5
        '
        'Label_GDTinput
        '
        Me.Label_GDTinput.AutoSize = True
        Me.Label_GDTinput.Location = New System.Drawing.Point(88, 19)
        Me.Label_GDTinput.Name = "Label_GDTinput"
        Me.Label_GDTinput.Size = New System.Drawing.Size(39, 13)
        Me.Label_GDTinput.TabIndex = 4
        Me.Label_GDTinput.Text = "Label3"
        '
        'GroupBox_HL7
        '
        Me.GroupBox_HL7.Controls.Add(Me.Button_HL7output)
        Me.GroupBox_HL7.Controls.Add(Me.TextBox_HL7output)
        Me.GroupBox_HL7.Controls.Add(Me.Label_HL7output)
        Me.GroupBox_HL7.Controls.Add(Me.CheckBox_HL7enable)
        Me.GroupBox_HL7.Controls.Add(Me.Button_HL7input)
        Me.GroupBox_HL7.Controls.Add(Me.TextBox_HL7input)
        Me.GroupBox_HL7.Controls.Add(Me.Label_HL7input)
        Me.GroupBox_HL7.Location = New System.Drawing.Point(16, 19)
        Me.GroupBox_HL7.Name = "GroupBox_HL7"
        Me.GroupBox_HL7.Size = New System.Drawing.Size(546, 77)
        Me.GroupBox_HL7.TabIndex = 0
        Me.GroupBox_HL7.TabStop = False
        Me.GroupBox_HL7.Text = "GroupBox1"
        '
        'Button_HL7output
        '
        Me.Button_HL7output.Location = New System.Drawing.Point(496, 45)
        Me.Button_HL7output.Name = "Button_HL7output"
        Me.Button_HL7output.Size = New System.Drawing.Size(28, 20)
        Me.Button_HL7output.TabIndex = 7
        Me.Button_HL7output.Text = "..."
        Me.Button_HL7output.UseVisualStyleBackColor = True
        '
        'TextBox_HL7output
        '
        Me.TextBox_HL7output.Location = New System.Drawing.Point(225, 45)
        Me.TextBox_HL7output.Name = "TextBox_HL7output"
        Me.TextBox_HL7output.ReadOnly = True
        Me.TextBox_HL7output.Size = New System.Drawing.Size(265, 20)
        Me.TextBox_HL7output.TabIndex = 6
        '
        'Label_HL7output
        '
        Me.Label_HL7output.AutoSize = True
        Me.Label_HL7output.Location = New System.Drawing.Point(88, 48)
        Me.Label_HL7output.Name = "Label_HL7output"
        Me.Label_HL7output.Size = New System.Drawing.Size(39, 13)
        Me.Label_HL7output.TabIndex = 5
        Me.Label_HL7output.Text = "Label2"
        '
        'CheckBox_HL7enable
        '
        Me.CheckBox_HL7enable.AutoSize = True
        Me.CheckBox_HL7enable.Location = New System.Drawing.Point(18, 22)
        Me.CheckBox_HL7enable.Name = "CheckBox_HL7enable"
        Me.CheckBox_HL7enable.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_HL7enable.TabIndex = 4
        Me.CheckBox_HL7enable.Text = "CheckBox1"
        Me.CheckBox_HL7enable.UseVisualStyleBackColor = True
        '
        'Button_HL7input
        '
        Me.Button_HL7input.Location = New System.Drawing.Point(496, 19)
        Me.Button_HL7input.Name = "Button_HL7input"
        Me.Button_HL7input.Size = New System.Drawing.Size(28, 20)
        Me.Button_HL7input.TabIndex = 3
        Me.Button_HL7input.Text = "..."
        Me.Button_HL7input.UseVisualStyleBackColor = True
        '
        'TextBox_HL7input
        '
        Me.TextBox_HL7input.Location = New System.Drawing.Point(225, 19)
        Me.TextBox_HL7input.Name = "TextBox_HL7input"
        Me.TextBox_HL7input.ReadOnly = True
        Me.TextBox_HL7input.Size = New System.Drawing.Size(265, 20)
        Me.TextBox_HL7input.TabIndex = 2
        '
        'Label_HL7input
        '
        Me.Label_HL7input.AutoSize = True
        Me.Label_HL7input.Location = New System.Drawing.Point(88, 22)
        Me.Label_HL7input.Name = "Label_HL7input"
        Me.Label_HL7input.Size = New System.Drawing.Size(39, 13)
        Me.Label_HL7input.TabIndex = 0
        Me.Label_HL7input.Text = "Label1"
        '
        'TabPage_Misc
        '
        Me.TabPage_Misc.Controls.Add(Me.GroupBox_Misc)
        Me.TabPage_Misc.Controls.Add(Me.GroupBox_Compatibility_OldGO)
        Me.TabPage_Misc.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Misc.Name = "TabPage_Misc"
        Me.TabPage_Misc.Size = New System.Drawing.Size(577, 331)
        Me.TabPage_Misc.TabIndex = 6
        Me.TabPage_Misc.Text = "TabPage1"
        Me.TabPage_Misc.UseVisualStyleBackColor = True
        '
        'GroupBox_Misc
        '
        Me.GroupBox_Misc.Controls.Add(Me.CheckBox_Misc_AllowStartWithoutPatient)
        Me.GroupBox_Misc.Location = New System.Drawing.Point(12, 115)
        Me.GroupBox_Misc.Name = "GroupBox_Misc"
        Me.GroupBox_Misc.Size = New System.Drawing.Size(544, 85)
        Me.GroupBox_Misc.TabIndex = 5
        Me.GroupBox_Misc.TabStop = False
        Me.GroupBox_Misc.Text = "GroupBox1"
        '
        'CheckBox_Misc_AllowStartWithoutPatient
        '
        Me.CheckBox_Misc_AllowStartWithoutPatient.AutoSize = True
        Me.CheckBox_Misc_AllowStartWithoutPatient.Location = New System.Drawing.Point(12, 20)
        Me.CheckBox_Misc_AllowStartWithoutPatient.Name = "CheckBox_Misc_AllowStartWithoutPatient"
        Me.CheckBox_Misc_AllowStartWithoutPatient.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_Misc_AllowStartWithoutPatient.TabIndex = 0
        Me.CheckBox_Misc_AllowStartWithoutPatient.Text = "CheckBox1"
        Me.CheckBox_Misc_AllowStartWithoutPatient.UseVisualStyleBackColor = True
        '
        'GroupBox_Compatibility_OldGO
        '
        Me.GroupBox_Compatibility_OldGO.Controls.Add(Me.CheckBox_CheckStart_OldGO)
        Me.GroupBox_Compatibility_OldGO.Controls.Add(Me.CheckBox_MasterMode)
        Me.GroupBox_Compatibility_OldGO.Location = New System.Drawing.Point(12, 10)
        Me.GroupBox_Compatibility_OldGO.Name = "GroupBox_Compatibility_OldGO"
        Me.GroupBox_Compatibility_OldGO.Size = New System.Drawing.Size(544, 99)
        Me.GroupBox_Compatibility_OldGO.TabIndex = 4
        Me.GroupBox_Compatibility_OldGO.TabStop = False
        Me.GroupBox_Compatibility_OldGO.Text = "GroupBox1"
        '
        'CheckBox_CheckStart_OldGO
        '
        Me.CheckBox_CheckStart_OldGO.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBox_CheckStart_OldGO.Location = New System.Drawing.Point(12, 66)
        Me.CheckBox_CheckStart_OldGO.Name = "CheckBox_CheckStart_OldGO"
        Me.CheckBox_CheckStart_OldGO.Size = New System.Drawing.Size(526, 24)
        Me.CheckBox_CheckStart_OldGO.TabIndex = 2
        Me.CheckBox_CheckStart_OldGO.Text = "CheckBox1"
        Me.CheckBox_CheckStart_OldGO.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBox_CheckStart_OldGO.UseVisualStyleBackColor = True
        '
        'CheckBox_MasterMode
        '
        Me.CheckBox_MasterMode.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBox_MasterMode.Location = New System.Drawing.Point(12, 19)
        Me.CheckBox_MasterMode.Name = "CheckBox_MasterMode"
        Me.CheckBox_MasterMode.Size = New System.Drawing.Size(526, 48)
        Me.CheckBox_MasterMode.TabIndex = 0
        Me.CheckBox_MasterMode.Text = "CheckBox1"
        Me.CheckBox_MasterMode.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.CheckBox_MasterMode.UseVisualStyleBackColor = True
        '
        'TabPage_Minetia
        '
        Me.TabPage_Minetia.Controls.Add(Me.TextBox_Minetia_URL)
        Me.TabPage_Minetia.Controls.Add(Me.Label_Minetia_URL)
        Me.TabPage_Minetia.Controls.Add(Me.Button_Minetia_ExportFolder)
        Me.TabPage_Minetia.Controls.Add(Me.CheckBox_Minetia_AnonymizeZIP)
        Me.TabPage_Minetia.Controls.Add(Me.TextBox_Minetia_ExportFolder)
        Me.TabPage_Minetia.Controls.Add(Me.Label_Minetia_ExportFolder)
        Me.TabPage_Minetia.Controls.Add(Me.CheckBox_Minetia_OpenExportFolder)
        Me.TabPage_Minetia.Controls.Add(Me.TextBox_Minetia_KundenNummer)
        Me.TabPage_Minetia.Controls.Add(Me.Label_Minetia_KundenNummer)
        Me.TabPage_Minetia.Controls.Add(Me.CheckBox_Activate_Minetia)
        Me.TabPage_Minetia.Controls.Add(Me.TextBox_MinetiaEmailSender)
        Me.TabPage_Minetia.Controls.Add(Me.Label_Minetia_EmailSender)
        Me.TabPage_Minetia.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Minetia.Name = "TabPage_Minetia"
        Me.TabPage_Minetia.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Minetia.Size = New System.Drawing.Size(577, 331)
        Me.TabPage_Minetia.TabIndex = 7
        Me.TabPage_Minetia.Text = "TabPage1"
        Me.TabPage_Minetia.UseVisualStyleBackColor = True
        '
        'TextBox_Minetia_URL
        '
        Me.TextBox_Minetia_URL.Location = New System.Drawing.Point(121, 49)
        Me.TextBox_Minetia_URL.Name = "TextBox_Minetia_URL"
        Me.TextBox_Minetia_URL.ReadOnly = True
        Me.TextBox_Minetia_URL.Size = New System.Drawing.Size(420, 20)
        Me.TextBox_Minetia_URL.TabIndex = 11
        '
        'Label_Minetia_URL
        '
        Me.Label_Minetia_URL.AutoSize = True
        Me.Label_Minetia_URL.Location = New System.Drawing.Point(15, 52)
        Me.Label_Minetia_URL.Name = "Label_Minetia_URL"
        Me.Label_Minetia_URL.Size = New System.Drawing.Size(39, 13)
        Me.Label_Minetia_URL.TabIndex = 10
        Me.Label_Minetia_URL.Text = "Label1"
        '
        'Button_Minetia_ExportFolder
        '
        Me.Button_Minetia_ExportFolder.Location = New System.Drawing.Point(331, 114)
        Me.Button_Minetia_ExportFolder.Name = "Button_Minetia_ExportFolder"
        Me.Button_Minetia_ExportFolder.Size = New System.Drawing.Size(32, 20)
        Me.Button_Minetia_ExportFolder.TabIndex = 9
        Me.Button_Minetia_ExportFolder.Text = "..."
        Me.Button_Minetia_ExportFolder.UseVisualStyleBackColor = True
        '
        'CheckBox_Minetia_AnonymizeZIP
        '
        Me.CheckBox_Minetia_AnonymizeZIP.AutoSize = True
        Me.CheckBox_Minetia_AnonymizeZIP.Location = New System.Drawing.Point(18, 181)
        Me.CheckBox_Minetia_AnonymizeZIP.Name = "CheckBox_Minetia_AnonymizeZIP"
        Me.CheckBox_Minetia_AnonymizeZIP.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_Minetia_AnonymizeZIP.TabIndex = 8
        Me.CheckBox_Minetia_AnonymizeZIP.Text = "CheckBox1"
        Me.CheckBox_Minetia_AnonymizeZIP.UseVisualStyleBackColor = True
        '
        'TextBox_Minetia_ExportFolder
        '
        Me.TextBox_Minetia_ExportFolder.Location = New System.Drawing.Point(121, 114)
        Me.TextBox_Minetia_ExportFolder.Name = "TextBox_Minetia_ExportFolder"
        Me.TextBox_Minetia_ExportFolder.ReadOnly = True
        Me.TextBox_Minetia_ExportFolder.Size = New System.Drawing.Size(204, 20)
        Me.TextBox_Minetia_ExportFolder.TabIndex = 7
        '
        'Label_Minetia_ExportFolder
        '
        Me.Label_Minetia_ExportFolder.AutoSize = True
        Me.Label_Minetia_ExportFolder.Location = New System.Drawing.Point(15, 117)
        Me.Label_Minetia_ExportFolder.Name = "Label_Minetia_ExportFolder"
        Me.Label_Minetia_ExportFolder.Size = New System.Drawing.Size(39, 13)
        Me.Label_Minetia_ExportFolder.TabIndex = 6
        Me.Label_Minetia_ExportFolder.Text = "Label1"
        '
        'CheckBox_Minetia_OpenExportFolder
        '
        Me.CheckBox_Minetia_OpenExportFolder.AutoSize = True
        Me.CheckBox_Minetia_OpenExportFolder.Location = New System.Drawing.Point(18, 148)
        Me.CheckBox_Minetia_OpenExportFolder.Name = "CheckBox_Minetia_OpenExportFolder"
        Me.CheckBox_Minetia_OpenExportFolder.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_Minetia_OpenExportFolder.TabIndex = 5
        Me.CheckBox_Minetia_OpenExportFolder.Text = "CheckBox1"
        Me.CheckBox_Minetia_OpenExportFolder.UseVisualStyleBackColor = True
        '
        'TextBox_Minetia_KundenNummer
        '
        Me.TextBox_Minetia_KundenNummer.Location = New System.Drawing.Point(452, 82)
        Me.TextBox_Minetia_KundenNummer.Name = "TextBox_Minetia_KundenNummer"
        Me.TextBox_Minetia_KundenNummer.Size = New System.Drawing.Size(89, 20)
        Me.TextBox_Minetia_KundenNummer.TabIndex = 4
        '
        'Label_Minetia_KundenNummer
        '
        Me.Label_Minetia_KundenNummer.AutoSize = True
        Me.Label_Minetia_KundenNummer.Location = New System.Drawing.Point(351, 85)
        Me.Label_Minetia_KundenNummer.Name = "Label_Minetia_KundenNummer"
        Me.Label_Minetia_KundenNummer.Size = New System.Drawing.Size(39, 13)
        Me.Label_Minetia_KundenNummer.TabIndex = 3
        Me.Label_Minetia_KundenNummer.Text = "Label1"
        '
        'CheckBox_Activate_Minetia
        '
        Me.CheckBox_Activate_Minetia.AutoSize = True
        Me.CheckBox_Activate_Minetia.Location = New System.Drawing.Point(18, 21)
        Me.CheckBox_Activate_Minetia.Name = "CheckBox_Activate_Minetia"
        Me.CheckBox_Activate_Minetia.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_Activate_Minetia.TabIndex = 2
        Me.CheckBox_Activate_Minetia.Text = "CheckBox1"
        Me.CheckBox_Activate_Minetia.UseVisualStyleBackColor = True
        '
        'TextBox_MinetiaEmailSender
        '
        Me.TextBox_MinetiaEmailSender.Location = New System.Drawing.Point(121, 82)
        Me.TextBox_MinetiaEmailSender.Name = "TextBox_MinetiaEmailSender"
        Me.TextBox_MinetiaEmailSender.Size = New System.Drawing.Size(204, 20)
        Me.TextBox_MinetiaEmailSender.TabIndex = 1
        '
        'Label_Minetia_EmailSender
        '
        Me.Label_Minetia_EmailSender.AutoSize = True
        Me.Label_Minetia_EmailSender.Location = New System.Drawing.Point(15, 85)
        Me.Label_Minetia_EmailSender.Name = "Label_Minetia_EmailSender"
        Me.Label_Minetia_EmailSender.Size = New System.Drawing.Size(39, 13)
        Me.Label_Minetia_EmailSender.TabIndex = 0
        Me.Label_Minetia_EmailSender.Text = "Label1"
        '
        'TabPage_DICOM
        '
        Me.TabPage_DICOM.Controls.Add(Me.GroupBox_DICOM_Export)
        Me.TabPage_DICOM.Controls.Add(Me.GroupBox_DICOM_MWL)
        Me.TabPage_DICOM.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_DICOM.Name = "TabPage_DICOM"
        Me.TabPage_DICOM.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_DICOM.Size = New System.Drawing.Size(577, 331)
        Me.TabPage_DICOM.TabIndex = 8
        Me.TabPage_DICOM.Text = "TabPage1"
        Me.TabPage_DICOM.UseVisualStyleBackColor = True
        '
        'GroupBox_DICOM_Export
        '
        Me.GroupBox_DICOM_Export.Controls.Add(Me.CheckBox_DICOMenable)
        Me.GroupBox_DICOM_Export.Controls.Add(Me.Label_DICOMoutput)
        Me.GroupBox_DICOM_Export.Controls.Add(Me.Button_DICOMoutput)
        Me.GroupBox_DICOM_Export.Controls.Add(Me.TextBox_DICOMoutput)
        Me.GroupBox_DICOM_Export.Location = New System.Drawing.Point(17, 19)
        Me.GroupBox_DICOM_Export.Name = "GroupBox_DICOM_Export"
        Me.GroupBox_DICOM_Export.Size = New System.Drawing.Size(546, 57)
        Me.GroupBox_DICOM_Export.TabIndex = 9
        Me.GroupBox_DICOM_Export.TabStop = False
        Me.GroupBox_DICOM_Export.Text = "GroupBox1"
        '
        'CheckBox_DICOMenable
        '
        Me.CheckBox_DICOMenable.AutoSize = True
        Me.CheckBox_DICOMenable.Location = New System.Drawing.Point(15, 20)
        Me.CheckBox_DICOMenable.Name = "CheckBox_DICOMenable"
        Me.CheckBox_DICOMenable.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox_DICOMenable.TabIndex = 4
        Me.CheckBox_DICOMenable.Text = "CheckBox1"
        Me.CheckBox_DICOMenable.UseVisualStyleBackColor = True
        '
        'Label_DICOMoutput
        '
        Me.Label_DICOMoutput.AutoSize = True
        Me.Label_DICOMoutput.Location = New System.Drawing.Point(102, 23)
        Me.Label_DICOMoutput.Name = "Label_DICOMoutput"
        Me.Label_DICOMoutput.Size = New System.Drawing.Size(39, 13)
        Me.Label_DICOMoutput.TabIndex = 5
        Me.Label_DICOMoutput.Text = "Label2"
        '
        'Button_DICOMoutput
        '
        Me.Button_DICOMoutput.Location = New System.Drawing.Point(512, 20)
        Me.Button_DICOMoutput.Name = "Button_DICOMoutput"
        Me.Button_DICOMoutput.Size = New System.Drawing.Size(28, 20)
        Me.Button_DICOMoutput.TabIndex = 7
        Me.Button_DICOMoutput.Text = "..."
        Me.Button_DICOMoutput.UseVisualStyleBackColor = True
        '
        'TextBox_DICOMoutput
        '
        Me.TextBox_DICOMoutput.Location = New System.Drawing.Point(193, 20)
        Me.TextBox_DICOMoutput.Name = "TextBox_DICOMoutput"
        Me.TextBox_DICOMoutput.ReadOnly = True
        Me.TextBox_DICOMoutput.Size = New System.Drawing.Size(313, 20)
        Me.TextBox_DICOMoutput.TabIndex = 6
        '
        'GroupBox_DICOM_MWL
        '
        Me.GroupBox_DICOM_MWL.Controls.Add(Me.CheckBox_DICOM_MWL_ScheduledStationAETitle)
        Me.GroupBox_DICOM_MWL.Controls.Add(Me.CheckBox_DICOM_MWL_NameOnly)
        Me.GroupBox_DICOM_MWL.Controls.Add(Me.Label_DICOM_MWL_Parameter)
        Me.GroupBox_DICOM_MWL.Controls.Add(Me.TextBox_DICOM_MWL_Parameter)
        Me.GroupBox_DICOM_MWL.Controls.Add(Me.CheckBox_DICOM_MWL)
        Me.GroupBox_DICOM_MWL.Location = New System.Drawing.Point(17, 94)
        Me.GroupBox_DICOM_MWL.Name = "GroupBox_DICOM_MWL"
        Me.GroupBox_DICOM_MWL.Size = New System.Drawing.Size(546, 152)
        Me.GroupBox_DICOM_MWL.TabIndex = 8
        Me.GroupBox_DICOM_MWL.TabStop = False
        Me.GroupBox_DICOM_MWL.Text = "MWL"
        '
        'CheckBox_DICOM_MWL_ScheduledStationAETitle
        '
        Me.CheckBox_DICOM_MWL_ScheduledStationAETitle.AutoSize = True
        Me.CheckBox_DICOM_MWL_ScheduledStationAETitle.Location = New System.Drawing.Point(15, 67)
        Me.CheckBox_DICOM_MWL_ScheduledStationAETitle.Name = "CheckBox_DICOM_MWL_ScheduledStationAETitle"
        Me.CheckBox_DICOM_MWL_ScheduledStationAETitle.Size = New System.Drawing.Size(176, 17)
        Me.CheckBox_DICOM_MWL_ScheduledStationAETitle.TabIndex = 4
        Me.CheckBox_DICOM_MWL_ScheduledStationAETitle.Text = "MWL_ScheduledStationAETitle"
        Me.CheckBox_DICOM_MWL_ScheduledStationAETitle.UseVisualStyleBackColor = True
        '
        'CheckBox_DICOM_MWL_NameOnly
        '
        Me.CheckBox_DICOM_MWL_NameOnly.AutoSize = True
        Me.CheckBox_DICOM_MWL_NameOnly.Location = New System.Drawing.Point(15, 43)
        Me.CheckBox_DICOM_MWL_NameOnly.Name = "CheckBox_DICOM_MWL_NameOnly"
        Me.CheckBox_DICOM_MWL_NameOnly.Size = New System.Drawing.Size(107, 17)
        Me.CheckBox_DICOM_MWL_NameOnly.TabIndex = 3
        Me.CheckBox_DICOM_MWL_NameOnly.Text = "MWL_NameOnly"
        Me.CheckBox_DICOM_MWL_NameOnly.UseVisualStyleBackColor = True
        '
        'Label_DICOM_MWL_Parameter
        '
        Me.Label_DICOM_MWL_Parameter.AutoSize = True
        Me.Label_DICOM_MWL_Parameter.Location = New System.Drawing.Point(16, 97)
        Me.Label_DICOM_MWL_Parameter.Name = "Label_DICOM_MWL_Parameter"
        Me.Label_DICOM_MWL_Parameter.Size = New System.Drawing.Size(39, 13)
        Me.Label_DICOM_MWL_Parameter.TabIndex = 2
        Me.Label_DICOM_MWL_Parameter.Text = "Label1"
        '
        'TextBox_DICOM_MWL_Parameter
        '
        Me.TextBox_DICOM_MWL_Parameter.Location = New System.Drawing.Point(15, 115)
        Me.TextBox_DICOM_MWL_Parameter.Name = "TextBox_DICOM_MWL_Parameter"
        Me.TextBox_DICOM_MWL_Parameter.Size = New System.Drawing.Size(512, 20)
        Me.TextBox_DICOM_MWL_Parameter.TabIndex = 1
        '
        'CheckBox_DICOM_MWL
        '
        Me.CheckBox_DICOM_MWL.AutoSize = True
        Me.CheckBox_DICOM_MWL.Location = New System.Drawing.Point(15, 19)
        Me.CheckBox_DICOM_MWL.Name = "CheckBox_DICOM_MWL"
        Me.CheckBox_DICOM_MWL.Size = New System.Drawing.Size(59, 17)
        Me.CheckBox_DICOM_MWL.TabIndex = 0
        Me.CheckBox_DICOM_MWL.Text = "Enable"
        Me.CheckBox_DICOM_MWL.UseVisualStyleBackColor = True
        '
        'Process_ConfigSmartCard
        '
        Me.Process_ConfigSmartCard.StartInfo.Domain = ""
        Me.Process_ConfigSmartCard.StartInfo.LoadUserProfile = False
        Me.Process_ConfigSmartCard.StartInfo.Password = Nothing
        Me.Process_ConfigSmartCard.StartInfo.StandardErrorEncoding = Nothing
        Me.Process_ConfigSmartCard.StartInfo.StandardOutputEncoding = Nothing
        Me.Process_ConfigSmartCard.StartInfo.UserName = ""
        Me.Process_ConfigSmartCard.SynchronizingObject = Me
        '
        'Label_VersionNumber
        '
        Me.Label_VersionNumber.Location = New System.Drawing.Point(449, 372)
        Me.Label_VersionNumber.Name = "Label_VersionNumber"
        Me.Label_VersionNumber.Size = New System.Drawing.Size(143, 13)
        Me.Label_VersionNumber.TabIndex = 7
        Me.Label_VersionNumber.Text = "Version"
        Me.Label_VersionNumber.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ToolTip_DeviceFilename
        '
        Me.ToolTip_DeviceFilename.AutomaticDelay = 200
        Me.ToolTip_DeviceFilename.AutoPopDelay = 3000
        Me.ToolTip_DeviceFilename.InitialDelay = 200
        Me.ToolTip_DeviceFilename.IsBalloon = True
        Me.ToolTip_DeviceFilename.ReshowDelay = 40
        Me.ToolTip_DeviceFilename.ToolTipTitle = "Honk"
        '
        'ToolTip_DataPath
        '
        Me.ToolTip_DataPath.AutomaticDelay = 200
        Me.ToolTip_DataPath.AutoPopDelay = 3000
        Me.ToolTip_DataPath.InitialDelay = 200
        Me.ToolTip_DataPath.IsBalloon = True
        Me.ToolTip_DataPath.ReshowDelay = 40
        '
        'Settings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(747, 493)
        Me.Controls.Add(Me.Label_VersionNumber)
        Me.Controls.Add(Me.TabControl_Settings)
        Me.Controls.Add(Me.ProgressBar_Import)
        Me.Controls.Add(Me.btn_Settings_Cancel)
        Me.Controls.Add(Me.btn_Settings_Save)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Settings"
        Me.Text = "Settings"
        Me.fr_Sprache.ResumeLayout(False)
        Me.fr_Sprache.PerformLayout()
        Me.fr_Database.ResumeLayout(False)
        Me.fr_Database.PerformLayout()
        Me.fr_Devices.ResumeLayout(False)
        Me.fr_Devices.PerformLayout()
        Me.TabControl_Settings.ResumeLayout(False)
        Me.TabPage_Main.ResumeLayout(False)
        Me.GroupBox_Comment.ResumeLayout(False)
        Me.GroupBox_Comment.PerformLayout()
        Me.TabPage_Devices.ResumeLayout(False)
        Me.TabPage_Backup.ResumeLayout(False)
        Me.GroupBox_AutoExport.ResumeLayout(False)
        Me.GroupBox_AutoExport.PerformLayout()
        Me.GroupBox_ImportExport.ResumeLayout(False)
        Me.GroupBox_ImportExport.PerformLayout()
        Me.GroupBox_Backup.ResumeLayout(False)
        Me.GroupBox_Backup.PerformLayout()
        Me.TabPage_Email.ResumeLayout(False)
        Me.TabPage_Email.PerformLayout()
        Me.GroupBox_EmailSMTP.ResumeLayout(False)
        Me.GroupBox_EmailSMTP.PerformLayout()
        Me.GroupBox_EMailDefaultText.ResumeLayout(False)
        Me.GroupBox_EMailDefaultText.PerformLayout()
        Me.TabPage_Interface.ResumeLayout(False)
        Me.GroupBox_CorvisAutoImport.ResumeLayout(False)
        Me.GroupBox_CorvisAutoImport.PerformLayout()
        Me.GroupBox_DefaultPat.ResumeLayout(False)
        Me.GroupBox_DefaultPat.PerformLayout()
        Me.GroupBox_GDT.ResumeLayout(False)
        Me.GroupBox_GDT.PerformLayout()
        Me.GroupBox_HL7.ResumeLayout(False)
        Me.GroupBox_HL7.PerformLayout()
        Me.TabPage_Misc.ResumeLayout(False)
        Me.GroupBox_Misc.ResumeLayout(False)
        Me.GroupBox_Misc.PerformLayout()
        Me.GroupBox_Compatibility_OldGO.ResumeLayout(False)
        Me.TabPage_Minetia.ResumeLayout(False)
        Me.TabPage_Minetia.PerformLayout()
        Me.TabPage_DICOM.ResumeLayout(False)
        Me.GroupBox_DICOM_Export.ResumeLayout(False)
        Me.GroupBox_DICOM_Export.PerformLayout()
        Me.GroupBox_DICOM_MWL.ResumeLayout(False)
        Me.GroupBox_DICOM_MWL.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
