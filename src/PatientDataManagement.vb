' Declares the shared state, database objects and designer controls of the patient data management
' window, a Windows Forms form split across partial class files. It keeps two independent OLE DB
' connection, adapter and command-builder sets, one for the main patient grid and one for the
' search grid. The window procedure is overridden so that a WM_USER message carrying one specific
' wParam can deliver an integer value in lParam. Shared fields such as version, temp path,
' executable path and icon are reachable through the class name without a form instance.
Option Explicit On 'sets rule requiring declaration of variables before they are used
Option Strict On 'Requires you to explicitly convert between other data types 
Imports System.Data
Imports System.Data.OleDb
Imports Xceed.Zip
Imports Xceed.FileSystem
Imports System.IO
Imports System.IO.Compression
Imports System.Threading
Imports System.Runtime.InteropServices
Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

    Public Shared boolModeTerminalServer As Boolean = False 'boolModeTerminalServer needs to be public shared in PatientDataManagement Class. We need to be able to see the variable always
    Private simpleThread As Thread
    Private GLB_sStartDeviceTempPatFile As String
    Private GLB_sStartDevicePatientFileName As String
    Public Shared sVersion As String = ""
    Public Shared sTempPath As String
    Public Shared sExePath As String
    Public Shared myIcon As Icon
    ''' <summary>
    ''' A command builder generates insert, update and delete commands from its adapter's select
    ''' command, so these three objects must stay paired for saving grid edits back to the database.
    ''' </summary>
    Private GLB_objCmd As OleDbDataAdapter
    Private GLB_objBuilder As OleDbCommandBuilder
    Private GLB_objConn As OleDbConnection

    ''' <summary>
    ''' This second set lets search queries run and refill the search grid without replacing the
    ''' main adapter's select command or the commands built from it.
    ''' </summary>
    Private GLB_objSearchCmd As OleDbDataAdapter
    Private GLB_objSearchBuilder As OleDbCommandBuilder
    Private GLB_objSearchConn As OleDbConnection

    Private GLB_DefaultPat As DefaultPat
    Private GLB_sGoDir As String        'Go-directory in UserProfiles\AppData\Local\GO

    ''' <summary>
    ''' The grid row and its file name before renaming are kept in fields so they remain available
    ''' between separate event handlers.
    ''' </summary>
    Private GLB_RenameRow As DataGridViewRow
    Private GLB_sOldFileName As String

    Private m_nSlot As Integer

    ''' <summary>
    ''' SetLastError lets Marshal.GetLastWin32Error report the cause when the call returns zero,
    ''' which means the message was not queued.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="PostMessage", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function PostMessage(ByVal hWnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
    End Function

    Friend WithEvents Timer_CorvisAutoImport As System.Windows.Forms.Timer
    Friend WithEvents btn_MinetiaWipeDB As System.Windows.Forms.Button
    Friend WithEvents btn_SearchCSV As System.Windows.Forms.Button
    Friend WithEvents RadioButton_ExamFilterMonth As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_ExamFilterWeek As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_ExamFilterDay As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_ExamFilterAll As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox_PatientFilter As System.Windows.Forms.GroupBox
    Friend WithEvents btn_ClearPatient As System.Windows.Forms.Button
    ''' <summary>
    ''' The base handler runs first, so default message processing is unchanged and this override
    ''' only observes messages afterwards.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef msg As Message)
        MyBase.WndProc(msg)
        Select Case msg.Msg
            Case 1024 'WM_USER
                ' Other WM_USER messages with any other wParam are ignored; CInt on the IntPtr
                ' throws an OverflowException if lParam does not fit in 32 bits.
                If msg.WParam = CType(15421, IntPtr) Then
                    GLB_hIPadReport = CInt(msg.LParam)
                End If
        End Select
    End Sub
    Friend WithEvents btn_Import As System.Windows.Forms.Button
    Friend WithEvents btn_RenamePatient As System.Windows.Forms.Button
    Friend WithEvents btn_Export As System.Windows.Forms.Button
    Friend WithEvents btn_DeletePatient As System.Windows.Forms.Button
    Friend WithEvents DataGridView_Patients As System.Windows.Forms.DataGridView
    Friend WithEvents Timer_UpdateExaminationViewFast As System.Windows.Forms.Timer
    Friend WithEvents Button_CancelCallAll As System.Windows.Forms.Button
    Friend WithEvents Label_StartDeviceInfo As System.Windows.Forms.Label
    Friend WithEvents Panel_StartDevice As System.Windows.Forms.Panel
    Friend WithEvents Label_Pi As System.Windows.Forms.Label
    ''' <summary>
    ''' Process components declared WithEvents allow handlers, such as one for Exited, to react when
    ''' the external program started through them finishes.
    ''' </summary>
    Friend WithEvents Process_StartDeviceBDT2MDW As System.Diagnostics.Process
    Friend WithEvents OpenFileDialog_SendFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SplitContainer_Main As System.Windows.Forms.SplitContainer
    Friend WithEvents TextBox_FileName As System.Windows.Forms.TextBox
    Friend WithEvents btn_ExportMinetia As System.Windows.Forms.Button
    Friend WithEvents DataGridView_SearchList As System.Windows.Forms.DataGridView
    Friend WithEvents Button_CheckMWL As System.Windows.Forms.Button
    Friend WithEvents Process_IPadReport As System.Diagnostics.Process

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fr_Patient As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_Patientlist As System.Windows.Forms.Label
    Friend WithEvents lbl_FirstName As System.Windows.Forms.Label
    Friend WithEvents ed_FirstName As System.Windows.Forms.TextBox
    Friend WithEvents lbl_DOB As System.Windows.Forms.Label
    Friend WithEvents lbl_ID As System.Windows.Forms.Label
    Friend WithEvents ed_ID As System.Windows.Forms.TextBox
    Friend WithEvents lbl_LastName As System.Windows.Forms.Label
    Friend WithEvents ed_LastName As System.Windows.Forms.TextBox
    Friend WithEvents btn_SavePatient As System.Windows.Forms.Button
    Friend WithEvents btn_NewPatient As System.Windows.Forms.Button
    Friend WithEvents fr_Functions As System.Windows.Forms.GroupBox
    Friend WithEvents btn_Settings As System.Windows.Forms.Button
    Friend WithEvents btn_Ende As System.Windows.Forms.Button
    Friend WithEvents btn_Device1 As System.Windows.Forms.Button
    Friend WithEvents btn_Device2 As System.Windows.Forms.Button
    Friend WithEvents btn_Device3 As System.Windows.Forms.Button
    Friend WithEvents btn_Device4 As System.Windows.Forms.Button
    Friend WithEvents btn_Device5 As System.Windows.Forms.Button
    Friend WithEvents DateTimePicker_DOB As System.Windows.Forms.DateTimePicker

End Class
