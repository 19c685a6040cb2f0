' Keeps the settings as public fields of the Settings form, with database slots, devices, patient
' comments, table view items, import filters and flags set to starting values when the form is
' built. The constructor creates the designer components, and disposal releases them before the
' base form is disposed.
Imports System.ComponentModel
Imports Xceed.Zip
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Reflection.Emit

Partial Public Class Settings
    Inherits System.Windows.Forms.Form

    Public sXCEED_LICENSEKEY As String = "YOUR-XCEED-LICENSE-KEY"

    Public MAX_DB_COUNT As Integer = 20

    'Set to zero for English
    Public iLanguage As Integer = 0
    Public iWriteIniMode As Integer = 0

    'Maximum number of different databases
    Public OcuDB(MAX_DB_COUNT) As DB
    Public iUsedDatabaseIndex As Integer = 0
    Public iStartupDatabaseIndex As Integer = 0
    Public Devices As New Devices

    ''' <summary>
    ''' Bound 5 gives six entries, indices 0 to 5, the same size as boolMandatoryComment.
    ''' </summary>
    Public sPatientComment(5) As String
    Public boolMandatoryComment(5) As Boolean
    Public myPatientViewItems(12) As TableItem
    Public myExaminationViewItems(8) As TableItem

    'Import filter
    Public myImportPatientViewItems(12) As TableItem
    Public myImportPatientViewItems_Load(12) As TableItem
    Public myImportExaminationViewItems(8) As TableItem
    Public myImportExaminationViewItems_Load(8) As TableItem

    Public boolCloseAppAfterImportU12 As Boolean = True

    Public sHechtName As String = "Hecht"
    Public sMinetiaName As String = "Minetia"

    Public iPatientFilterIndex As Integer = 0
    Public aDeviceRanking(9) As Byte
    Public boolSubjectIsDefault As Boolean = False
    Public boolBodyIsDefault As Boolean = False

    Public iCurrentDatabaseIndex As Integer = 0
    'Flag: Main-Form is loaded. Necessary to avoid event-cascades
    Public boolInitialisationComplete As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose, when disposing is True and the
        ' designer created a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.

End Class
