' Stand-in for the outside audit-log library and its logging service.
' Each call is written as one readable line to a plain text file:
'   auditlog.txt in the folder of the running exe, or the file named by the
'   environment variable PDM_AUDITLOG.
' LibraryPresent: the log file can be opened for appending right now.
' IsServiceConnected: the last write (or the start-up probe) succeeded.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Public Class AuditLog

    Public Enum Status
        STATUS_SUCCESS
        STATUS_FAILURE
    End Enum

    ' Identity of a patient as written to the log.
    Public Structure Proband
        Public LastName As String
        Public FirstName As String
        Public Id As String
        Public DateOfBirth As Date
    End Structure

    Private Shared ReadOnly WriteLock As New Object
    Private ReadOnly m_sLogFile As String
    Private m_boolLastWriteOk As Boolean

    Public Sub New()
        Dim sEnv As String = Environment.GetEnvironmentVariable("PDM_AUDITLOG")
        If String.IsNullOrEmpty(sEnv) Then
            m_sLogFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "auditlog.txt")
        Else
            m_sLogFile = sEnv
        End If
        m_boolLastWriteOk = CanOpenForAppend()
    End Sub

    Public ReadOnly Property LogFile As String
        Get
            Return m_sLogFile
        End Get
    End Property

    Public ReadOnly Property LibraryPresent As Boolean
        Get
            Return CanOpenForAppend()
        End Get
    End Property

    Public ReadOnly Property IsServiceConnected As Boolean
        Get
            Return m_boolLastWriteOk
        End Get
    End Property

    ' ---- events called by the program ----

    Public Sub PDMopened(eStatus As Status, sMessage As String)
        Write("PDM opened", eStatus, Clean(sMessage))
    End Sub

    Public Sub PDMclosed(eStatus As Status, sMessage As String)
        Write("PDM closed", eStatus, Clean(sMessage))
    End Sub

    Public Sub PatientCreated(eStatus As Status, patient As Proband)
        Write("patient created", eStatus, "patient: " & Describe(patient))
    End Sub

    Public Sub PatientRenamed(eStatus As Status, previous As Proband, current As Proband)
        Write("patient renamed", eStatus, "from: " & Describe(previous) & " | to: " & Describe(current))
    End Sub

    Public Sub PatientDeleted(eStatus As Status, patient As Proband)
        Write("patient deleted", eStatus, "patient: " & Describe(patient))
    End Sub

    Public Sub PatientViewed(eStatus As Status, patient As Proband)
        Write("patient viewed", eStatus, "patient: " & Describe(patient))
    End Sub

    Public Sub PatientReadExaminationList(eStatus As Status, patient As Proband)
        Write("patient read examination list", eStatus, "patient: " & Describe(patient))
    End Sub

    Public Sub ExaminationViewed(eStatus As Status, examDate As Date, patient As Proband)
        Write("examination viewed", eStatus, "patient: " & Describe(patient) & " | exams: " & Dates(New Date() {examDate}))
    End Sub

    Public Sub ExaminationsDeleted(eStatus As Status, patient As Proband, examDates As IEnumerable(Of Date))
        WriteExams("examinations deleted", eStatus, patient, examDates)
    End Sub

    Public Sub ExaminationsImported(eStatus As Status, patient As Proband, examDates As IEnumerable(Of Date))
        WriteExams("examinations imported", eStatus, patient, examDates)
    End Sub

    Public Sub ExaminationsExported(eStatus As Status, patient As Proband, examDates As IEnumerable(Of Date))
        WriteExams("examinations exported", eStatus, patient, examDates)
    End Sub

    Public Sub ExaminationsBackedUp(eStatus As Status, patient As Proband, examDates As IEnumerable(Of Date))
        WriteExams("examinations backed up", eStatus, patient, examDates)
    End Sub

    Public Sub ExaminationsModified(eStatus As Status, patient As Proband, examDates As IEnumerable(Of Date))
        WriteExams("examinations modified", eStatus, patient, examDates)
    End Sub

    Public Sub ExaminationsCreated(eStatus As Status, patient As Proband, examDates As IEnumerable(Of Date))
        WriteExams("examinations created", eStatus, patient, examDates)
    End Sub

    Public Sub ExaminationsMoved(eStatus As Status, source As Proband, target As Proband, examDates As IEnumerable(Of Date))
        Write("examinations moved", eStatus, "source: " & Describe(source) & " | target: " & Describe(target) & " | exams: " & Dates(examDates))
    End Sub

    Public Sub ExaminationsCopied(eStatus As Status, source As Proband, target As Proband, examDates As IEnumerable(Of Date))
        Write("examinations copied", eStatus, "source: " & Describe(source) & " | target: " & Describe(target) & " | exams: " & Dates(examDates))
    End Sub

    ' ---- formatting and writing ----

    Private Sub WriteExams(sEvent As String, eStatus As Status, patient As Proband, examDates As IEnumerable(Of Date))
        Write(sEvent, eStatus, "patient: " & Describe(patient) & " | exams: " & Dates(examDates))
    End Sub

    Private Shared Function Describe(p As Proband) As String
        Return Clean(p.LastName) & ", " & Clean(p.FirstName) & ", " & Clean(p.Id) & ", " & p.DateOfBirth.ToString("yyyy-MM-dd")
    End Function

    Private Shared Function Dates(examDates As IEnumerable(Of Date)) As String
        If examDates Is Nothing Then Return "(none)"
        Dim sb As New StringBuilder
        For Each d As Date In examDates
            If sb.Length > 0 Then sb.Append("; ")
            sb.Append(d.ToString("yyyy-MM-dd HH:mm:ss"))
        Next
        If sb.Length = 0 Then Return "(none)"
        Return sb.ToString()
    End Function

    ' Keeps every entry on one line.
    Private Shared Function Clean(s As String) As String
        If s Is Nothing Then Return ""
        Return s.Replace(vbCr, " ").Replace(vbLf, " ")
    End Function

    Private Sub Write(sEvent As String, eStatus As Status, sDetails As String)
        Dim sLine As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " | " & sEvent & " | " &
            If(eStatus = Status.STATUS_SUCCESS, "SUCCESS", "FAILURE") & " | " & sDetails & Environment.NewLine
        SyncLock WriteLock
            Try
                File.AppendAllText(m_sLogFile, sLine, New UTF8Encoding(False))
                m_boolLastWriteOk = True
            Catch ex As Exception
                m_boolLastWriteOk = False
            End Try
        End SyncLock
    End Sub

    Private Function CanOpenForAppend() As Boolean
        SyncLock WriteLock
            Try
                Dim sFolder As String = Path.GetDirectoryName(Path.GetFullPath(m_sLogFile))
                If Not Directory.Exists(sFolder) Then Return False
                Using fs As New FileStream(m_sLogFile, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End SyncLock
    End Function

End Class
