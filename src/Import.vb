Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.ComponentModel
Imports Xceed.Zip


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Import
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Button_PathSelect As Button
    Friend WithEvents Label_Path As Label
    Friend WithEvents Label_PatientList As Label
    Friend WithEvents Label_ExaminationList As Label
    Friend WithEvents FolderBrowserDialog As FolderBrowserDialog
    Friend WithEvents OpenFileDialog As OpenFileDialog
    Friend WithEvents DataGridView_Examinations As DataGridView
    Friend WithEvents DataGridView_PatientList As DataGridView
    Friend WithEvents StatusStrip_Import As StatusStrip
    Friend WithEvents ToolStripStatusLabel_Import As ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar_Import As ToolStripProgressBar
    ''' <summary>
    ''' SerialPort raises DataReceived on a thread-pool thread, not the UI thread, so any handler
    ''' must use Invoke before touching the grids, labels or progress bar.
    ''' </summary>
    Friend WithEvents SerialPort_Import As IO.Ports.SerialPort
    Friend WithEvents TextBox_HHU As TextBox
    Friend WithEvents ContextMenuStrip_PatientView As ContextMenuStrip
    Friend WithEvents SplitContainer_PatExam As SplitContainer
    Friend WithEvents ContextMenuStrip_Examinationview As ContextMenuStrip
    Friend WithEvents Label_Search As Label
    Friend WithEvents TextBox_Search As TextBox
    Friend WithEvents CheckBox_GrossKlein As CheckBox
    Friend WithEvents Timer_Search As Timer
    Friend WithEvents CheckBox_IgnoreID As CheckBox
    Friend WithEvents CheckBox_RemoveSource As CheckBox
    Friend WithEvents ToolStripStatusLabel_Counter As ToolStripStatusLabel

    ''' <summary>
    ''' The (1) is the upper bound, so the array starts with two elements, indexes 0 and 1.
    ''' </summary>
    Private aPatientList(1) As TempPat.Proband                                  ' Array used to store the patient imported from an CSV File.
    Private iPatientCount As Integer

    Private objDS As New DataSet                                                ' Declare a DataSet.
    Private objCmd As OleDbDataAdapter

    ' Button variables
    Public bytModus As Byte = 0                                                 ' Defines the modus in which this form is used.
    Public GLB_sPatientFolder As String
    Public sLastImportedFile As String = ""
    Public boolSuperUser As Boolean = False
    Public boolRemoveSourceFiles As Boolean = False
    Public boolIgnoreID As Boolean = False
    Public sAutoImportFolder As String = ""

    ' General variables
    Private m_boolFormLoaded As Boolean = False                                 ' Has this form already been loaded?
    Private m_iDatabaseIndex As Integer = 0                                     'My Database index low bounds for Database Array

    Private objPatients As New DataTable("Patients")
    Private objExaminations As New DataTable("Examinations")

    ' Value variables
    Private bRadioButtonStatus As Byte = 1

    ' Cancel variables
    Private boolCancel As Boolean = False

    'Resize Variable
    Private GLB_boolResizeInProgress As Boolean = False

    'USB Variables
    Private MyUSBIO As New USBIO
    Private GLB_boolUSBIOactive As Boolean = False
    Public sAutoImportU12file As String = ""
    Public sAutoImportU12fileExt As String = ""
    Private cUSBDeviceID As UShort = 0                                          ' U12 Device ID

    ''' <summary>
    ''' InitializeComponent creates the WithEvents controls; until it has run they are Nothing and
    ''' their Handles events are not connected.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False the call comes from the finalizer, and other managed objects
        ' must not be touched then. Components is Nothing if the designer added nothing that needs
        ' disposal.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs in both cases so the base form still releases its window handle and controls.
        MyBase.Dispose(disposing)
    End Sub

End Class
