' Holds the shared state of a patient data form: datasets for patients and search results, flags
' that track startup, binding, saving, resizing and device activity, and fixed column indices used
' to address grid cells. Field initializers run when the form is created, before the constructor
' builds the controls through InitializeComponent. Dispose releases the designer component
' container together with the form.
Option Explicit On
Option Strict On

Imports System.Diagnostics
Imports System.Data
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Drawing
Imports System.ComponentModel
Imports System.Threading.Timer
Imports System.Threading.Thread


Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form


#Region "Definitions"

    ' Interne Variablen
    Private boolStartUpCondition As Boolean = True  'GO
    ''' <summary>
    ''' Declared with upper bound 20, so it holds 21 integers at indices 0 through 20, all zero at
    ''' start.
    ''' </summary>
    Private iButton2Device(20) As Integer

    ' Globale Variablen
    Private GLB_objDS As New DataSet
    Private GLB_objSearchDS As New DataSet

    Private SHOW_ERROR As Boolean = False

    ' Globale Einstellungen
    Private GLB_boolEvaluateSmartcard As Boolean = True
    Private GLB_boolDatabaseNeedsRedrawing As Boolean = False
    Private GLB_boolLUSettings As Boolean = True

    ' Handle des IPad Berichts merken
    Private GLB_hIPadReport As Integer = 0
    Private GLB_calledFromWML As Boolean = False

    Private GLB_CommandLine As New CmdLine
    Private GLB_boolSearchMode As Boolean = False

    Private GLB_boolResizeInProgress As Boolean = False

    Dim GLB_Devices As New Devices
    Private GLB_iSaveStatus As Integer = 0       '0=alles ok, -1=fehler@save, 1=Save for selected Patient, 2=save for new Patient

    Private GLB_boolDatabaseBindingOK As Boolean = False
    Private GLB_boolDatabaseBindingSearchOK As Boolean = False
    Private GLB_boolExaminationColumnsCreated As Boolean = False
    Dim objExaminations As New Data.DataTable("Examinations")
    Dim GLB_boolFirststart As Boolean = False

    Dim GLB_boolDeviceActive As Boolean = False
    Dim GLB_boolCancelCallAll As Boolean = False
    Private GLB_CallAll_iMode As Integer = 0
    Friend WithEvents btn_ExportHecht As System.Windows.Forms.Button
    Dim GLB_boolLockChangeEvent As Boolean = False

    ' Column positions in DataGridView_Patients (tblPatient order) and DataGridView_ExaminationList.
    Private Const PCOL_sex As Integer = 5
    ''' <summary>
    ''' The five option columns follow the sex column without gaps, so option n sits at index 5 + n;
    ''' for example, Option3 is at 8.
    ''' </summary>
    Private Const PCOL_Option1 As Integer = 6
    Private Const PCOL_Option2 As Integer = 7
    Private Const PCOL_Option3 As Integer = 8
    Private Const PCOL_Option4 As Integer = 9
    Private Const PCOL_Option5 As Integer = 10
    ''' <summary>
    ''' Indices into the examination list grid, kept apart from the patient grid indices above.
    ''' </summary>
    Private Const EXCOL_DateTime As Integer = 1
    Private Const EXCOL_Device As Integer = 3
    Private Const EXCOL_Eye As Integer = 4
    Private Const EXCOL_UntTyp As Integer = 5
    Private Const EXCOL_InfoText As Integer = 6
    Private Const EXCOL_Result As Integer = 7

#End Region ''Definitions''


#Region "Functions"


#End Region 'Functions'

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' AndAlso skips the call when no component container exists. On finalizer calls, disposing
        ' is False and managed members are left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
