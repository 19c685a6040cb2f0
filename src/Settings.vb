' Declares the state of the settings window: designer-created controls arranged in tab pages for
' main paths, devices, backup, e-mail and Hecht, plus public fields that carry the configuration
' values. The controls are WithEvents fields, so handlers elsewhere in the class can bind to them
' through Handles clauses. The value fields are plain public fields without properties, so any
' holder of a Settings instance can read or overwrite them directly and no validation runs. A few
' values are paired with private "_Load" fields of the same type, which only code inside this
' class can reach.
Option Strict On
Imports System.IO
Imports System.Net.Mail
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports Xceed.Zip
Imports PatientDataManagement.Language
Imports System.ComponentModel

Partial Public Class Settings
    Inherits Form

#Region "Designer Variables"

    ''' <summary>
    ''' Designer container for non-visual components; it is typed as the IContainer interface rather
    ''' than a concrete class.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets a method in this partial class subscribe with "Handles
    ''' btn_Settings_Save.Click" instead of wiring the event up by hand.
    ''' </summary>
    Friend WithEvents btn_Settings_Save As System.Windows.Forms.Button
    Friend WithEvents btn_Settings_Cancel As System.Windows.Forms.Button
    Friend WithEvents cb_Sprache As System.Windows.Forms.ComboBox
    Friend WithEvents fr_Sprache As System.Windows.Forms.GroupBox
    Friend WithEvents btn_MaindataPath As System.Windows.Forms.Button
    Friend WithEvents ed_MaindataPath As System.Windows.Forms.TextBox
    Friend WithEvents lbl_MaindataPath As System.Windows.Forms.Label
    Friend WithEvents fr_Database As System.Windows.Forms.GroupBox
    Friend WithEvents fr_Devices As System.Windows.Forms.GroupBox
    Friend WithEvents chk_DeviceActive As System.Windows.Forms.CheckBox
    Friend WithEvents lbl_DeviceFilename As System.Windows.Forms.Label
    Friend WithEvents ed_DeviceFilename As System.Windows.Forms.TextBox
    Friend WithEvents btn_DataPath As System.Windows.Forms.Button
    Friend WithEvents ed_DataPath As System.Windows.Forms.TextBox
    Friend WithEvents lbl_DataPath As System.Windows.Forms.Label
    Friend WithEvents btn_DeviceFilename As System.Windows.Forms.Button
    ''' <summary>
    ''' One shared folder dialog instance is declared for all the path fields on the form, not one
    ''' dialog per field.
    ''' </summary>
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    ''' <summary>
    ''' Declared with the short type names that the file's imports resolve, unlike the fully
    ''' qualified System.Windows.Forms names above.
    ''' </summary>
    Friend WithEvents ProgressBar_Import As ProgressBar
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents TabControl_Settings As TabControl
    Friend WithEvents TabPage_Main As TabPage
    Friend WithEvents TabPage_Devices As TabPage
    Friend WithEvents btn_MainPicturePath As Button
    Friend WithEvents ed_MainPicturePath As TextBox
    Friend WithEvents lbl_MainPicturePath As Label
    Friend WithEvents btn_DatabasePath As Button
    Friend WithEvents ed_DatabasePath As TextBox
    Friend WithEvents lbl_DatabasePath As Label
    Friend WithEvents GroupBox_Comment As GroupBox
    Friend WithEvents Label_Comment2 As Label
    Friend WithEvents TextBox_Comment2 As TextBox
    Friend WithEvents Label_Comment5 As Label
    Friend WithEvents TextBox_Comment5 As TextBox
    Friend WithEvents Label_Comment4 As Label
    Friend WithEvents TextBox_Comment4 As TextBox
    Friend WithEvents Label_Comment3 As Label
    Friend WithEvents TextBox_Comment3 As TextBox
    Friend WithEvents Label_Comment1 As Label
    Friend WithEvents TextBox_Comment1 As TextBox
    Friend WithEvents TabPage_Backup As TabPage
    Friend WithEvents GroupBox_Backup As GroupBox
    Friend WithEvents Button_BackupPath As Button
    Friend WithEvents TextBox_BackupPath As TextBox
    Friend WithEvents Label_BackupPath As Label
    Friend WithEvents CheckBox_BackupActive As CheckBox
    Friend WithEvents GroupBox_ImportExport As GroupBox
    Friend WithEvents ComboBox_ImportExportFormat As ComboBox
    Friend WithEvents Label_ImportExportFormat As Label
    Friend WithEvents Button_ImportExportPath As Button
    Friend WithEvents TextBox_ImportExportPath As TextBox
    Friend WithEvents Label_ImportExportPath As Label
    Friend WithEvents ComboBox_ImportExportInterface As ComboBox
    Friend WithEvents Label_ImportExportInterface As Label
    Friend WithEvents CheckBox_BackupIncludesBitmaps As CheckBox
    Friend WithEvents TabPage_Email As TabPage
    Friend WithEvents RadioButton_EmailSMTP As RadioButton
    Friend WithEvents RadioButton_EmailMAPI As RadioButton
    Friend WithEvents RadioButton_EmailDisable As RadioButton
    Friend WithEvents GroupBox_EmailSMTP As GroupBox
    Friend WithEvents Label_EMailSMTPPwd As Label
    Friend WithEvents TextBox_EMailSMTPUser As TextBox
    Friend WithEvents Label_EMailSMTPUser As Label
    Friend WithEvents CheckBox_EMailSMTPUseCredentials As CheckBox
    Friend WithEvents TextBox_EmailSMTPServer As TextBox
    Friend WithEvents Label_EMailSMTPServer As Label
    Friend WithEvents GroupBox_EMailDefaultText As GroupBox
    Friend WithEvents TextBox_EmailSubject As TextBox
    Friend WithEvents Label_EmailSubject As Label
    Friend WithEvents TextBox_EmailBody As TextBox
    Friend WithEvents Label_EMailBody As Label
    ''' <summary>
    ''' The SMTP password uses a MaskedTextBox, while the user name and server use plain TextBox
    ''' fields.
    ''' </summary>
    Friend WithEvents MaskedTextBox_EMailSMTPPwd As MaskedTextBox
    Friend WithEvents TextBox_EmailFrom As TextBox
    Friend WithEvents Label_EmailFrom As Label
    Friend WithEvents TabPage_Hecht As TabPage
    Friend WithEvents TextBox_HechtEmailSender As TextBox
    Friend WithEvents Label_Hecht_EmailSender As Label
    Friend WithEvents CheckBox_Activate_Hecht As CheckBox
    Friend WithEvents CheckBox_Hecht_OpenExportFolder As CheckBox
    Friend WithEvents TextBox_Hecht_KundenNummer As TextBox
    Friend WithEvents Label_Hecht_KundenNummer As Label
    Friend WithEvents TextBox_Hecht_ExportFolder As TextBox
    Friend WithEvents Label_Hecht_ExportFolder As Label
    Friend WithEvents Button_Hecht_ExportFolder As Button
    Friend WithEvents CheckBox_Hecht_AnonymizeZIP As CheckBox
    Friend WithEvents TextBox_Hecht_URL As TextBox
    Friend WithEvents Label_Hecht_URL As Label
#End Region


#Region "Variables"
    'Variables

    Public sTempPath As String

#Region "Misc Variables"

    'Patient Comments
    Public dImportSplitRatio As Double
    ''' <summary>
    ''' Private snapshot of the import split ratio, visible only inside this class, kept alongside
    ''' the public dImportSplitRatio.
    ''' </summary>
    Private dImportSplitRatio_Load As Double
    ''' <summary>
    ''' Import window position and size are held as separate Integer fields, each with a private
    ''' "_Load" twin below.
    ''' </summary>
    Public iImportPosX As Integer
    Public iImportPosY As Integer
    Public iImportSizeX As Integer
    Public iImportSizeY As Integer
    Private iImportPosX_Load As Integer
    Private iImportPosY_Load As Integer
    Private iImportSizeX_Load As Integer
    Private iImportSizeY_Load As Integer

#End Region

#Region "Path Variables"

    ''' <summary>
    ''' Path values are held as plain Strings; nothing in these declarations checks that a path
    ''' exists or is well formed.
    ''' </summary>
    Public sSerialPort As String
    Public sBackupPath As String
    Public sImportExportPath As String
    Public boolIncludeBitmaps As Boolean
    Public boolBackupEnabled As Boolean

    Public boolOldHash As Boolean
    ''' <summary>
    ''' As a Byte this field holds 0 to 255. With Option Strict On, an Integer must be converted
    ''' with CByte, which throws an OverflowException for a value such as 256.
    ''' </summary>
    Public bExportFormat As Byte
    Public bExportWithValidAttachmentOnly As Byte
    Public boolExportShowAnonymStart As Boolean
    Public boolImportRemoveSource As Boolean
    Public boolImportIgnoreID As Boolean
    Public boolAutoExportEnabled As Boolean
    Public sAutoExportPath As String
    ''' <summary>
    ''' A Byte like bExportFormat, with the same 0 to 255 range and the same need for an explicit
    ''' conversion.
    ''' </summary>
    Public bEmailFormat As Byte
    Public sEmailSubject As String
    ''' <summary>
    ''' The e-mail subject and body each pair a public value with a private "_Load" copy, the same
    ''' pattern used for the import window values.
    ''' </summary>
    Private sEmailSubject_Load As String
    Public sEmailBody As String
    Private sEmailBody_Load As String
    Public sEmailSMTPServer As String
    Public sEmailSMTPFrom As String
    Public sEmailSMTPUser As String
    ''' <summary>
    ''' Held as a plain String field, publicly readable like every other value here.
    ''' </summary>
    Public sEmailSMTPPwd As String
    Public sHechtEmailSender As String
    Public boolHechtAktiv As Boolean
    Public boolEmailSMTPUseCredentials As Boolean
    Public sHechtKundenNummer As String
    Public boolHechtOpenExportFolder As Boolean
    Public boolHechtAnonymizeData As Boolean
    Public sHechtExportFolder As String
    Public sHechtURL As String
    ''' <summary>
    ''' The Minetia fields match the Hecht fields one for one: sender, active flag, customer number,
    ''' open-folder flag, anonymize flag, export folder and URL.
    ''' </summary>
    Public sMinetiaEmailSender As String
    Public boolMinetiaAktiv As Boolean
    Public sMinetiaKundenNummer As String
    Public boolMinetiaOpenExportFolder As Boolean
    Public boolMinetiaAnonymizeData As Boolean
    Public sMinetiaExportFolder As String
    Public sMinetiaURL As String


    ''' <summary>
    ''' The HL7, GDT, Corvis and DICOM settings each pair path strings with Boolean enable flags;
    ''' the flags and paths are independent fields.
    ''' </summary>
    Public sHL7inputPath As String
    Public sHL7outputPath As String
    Public sGDTinputPath As String
    Public sGDTinputFilter As String
    Public boolHL7enabled As Boolean
    Public sCorvisAutoImportPath As String
    Public boolCorvisAutoImportEnable As Boolean
    Public boolCorvisAutoImportRemoveSource As Boolean
    Public sDICOMoutputPath As String
    Public boolDICOMenabled As Boolean
    Public boolDCMTKenabled As Boolean
    Public sDCMTK_MWL_Arguments As String
    Public boolGDTenabled As Boolean
    Public boolGDTignoreVersion As Boolean
    Public boolGDTselectByID As Boolean
    Public boolGDTignoreID As Boolean
    Public boolMWLignoreID As Boolean
    Public boolMWLreplaceID As Boolean
    Public boolMWLselectByID As Boolean
    Public boolMWLuseNameFromPNonly As Boolean
    Public boolMWLaddMiddleNametoFirstName As Boolean
    ''' <summary>
    ''' The MWL option flags are separate Booleans, so any combination of them can be set at once.
    ''' </summary>
    Public boolMWLstartScheduledAETitle As Boolean
    Public boolMWLremovePatientAfterExamination As Boolean


#End Region

#Region "Smartcard Variables"

    ''' <summary>
    ''' This field is distinct from boolMWLremovePatientAfterExamination above, and each one holds
    ''' its own value.
    ''' </summary>
    Public boolRemovePatientAfterExamination As Boolean

#End Region

#Region "Misc Variables"

    Public boolDefaultPatUsePatID As Boolean
    Public boolDefaultPatReplacePatID As Boolean
    Public boolDefaultPatSelectByID As Boolean
    Public boolAutoCase As Boolean
    Public boolMasterMode As Boolean
    Public boolCheckStartOldGO As Boolean
    Public boolStartup_ReinitDatabase As Boolean
    ''' <summary>
    ''' UInt16 limits these values to 0 through 65535. Under Option Strict, an Integer source needs
    ''' CUShort, which throws an OverflowException on a negative value or one above that range.
    ''' </summary>
    Public uiGO2xCodepageSource As UInt16
    Public uiGO2xCodepageTarget As UInt16
    Public uiStandardCodepage As UInt16
    Public uiDefaultMWLCodepage As UInt16
    Public uiHashVariant As UInt16

    Public uiDefaultPatEncodingIndex As UInt16
    ''' <summary>
    ''' A single Boolean flag, separate from the UInt16 encoding index above it.
    ''' </summary>
    Public bool16bitCompatibility As Boolean

    Public boolAllowStartWithoutPatient As Boolean

    ''' <summary>
    ''' Sort column and order are stored as free Strings, not enums, so any text can be assigned.
    ''' </summary>
    Public sExamSortColumn As String
    Public sExamSortOrder As String
    Public sPatientSortColumn As String
    Public sPatientSortOrder As String

#End Region

#Region "Window Variables"

    Public iMainWindowLeft As Integer
    Public iMainWindowTop As Integer
    Public iMainWindowWidth As Integer
    Public iMainWindowHeight As Integer
    ''' <summary>
    ''' The window state is kept as an Integer. Converting it to or from a Windows Forms enum needs
    ''' an explicit CType under Option Strict.
    ''' </summary>
    Public iMainWindowState As Integer
    ''' <summary>
    ''' A Double, like dImportSplitRatio, so fractional ratios are kept without rounding.
    ''' </summary>
    Public dMainSplitRatio As Double

    ''' <summary>
    ''' Private and UInt32, so this value is reachable only from inside this class and cannot be
    ''' negative.
    ''' </summary>
    Private uiHashGoRes As UInt32

    Public boolF10Enabled As Boolean
    Public boolShowWipeDatabaseButton As Boolean
    ''' <summary>
    ''' A plain Integer, so nothing in its declaration blocks zero or negative values.
    ''' </summary>
    Public iWipeDaysCount As Integer

    Public iRealFileNameMode As Integer
    ''' <summary>
    ''' As a Const this value is fixed at compile time and shared by every instance, so callers can
    ''' read it as Settings.MAX_RANKING without creating a form.
    ''' </summary>
    Public Const MAX_RANKING As Integer = 9

    Public boolShowStartDeviceInfo As Boolean
    ''' <summary>
    ''' A plain public Boolean, defaulting to False until some code assigns it.
    ''' </summary>
    Public boolUseShellExecute As Boolean

#End Region

#End Region


End Class
