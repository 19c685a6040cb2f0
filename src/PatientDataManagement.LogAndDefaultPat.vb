' Loads a default patient from a line-based default.pat file next to the executable into the
' shared GLB_DefaultPat record, rebuilding birth and examination dates from the digits in two of
' its lines. The form's other handlers use shared settings: closing saves window and import
' settings, stops a worker thread, keeps a copy of the catalog and notifies another window. Shared
' helpers write info, warning and exception entries to the application log with a version and time
' prefix. Further helpers pick the export folder, compute a year difference and apply a
' vendor-specific icon and color scheme.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

    Public Sub InitMinetia()
        Dim sExportFolder

        ' Runs only while the setting is empty, so a folder already set in the settings is kept.
        ' The fixed folder is created if it does not exist before it is stored.
        sExportFolder = "C:\Users\public\Export Minetia"
        If GLB_Settings.sMinetiaExportFolder = "" Then
            If Directory.Exists(sExportFolder) Then
                GLB_Settings.sMinetiaExportFolder = sExportFolder
            Else
                Directory.CreateDirectory(sExportFolder)
                GLB_Settings.sMinetiaExportFolder = sExportFolder
            End If
        End If
    End Sub

    ''' <summary>
    ''' DateDiff with DateInterval.Year counts calendar year boundaries crossed, not birthdays
    ''' passed, so the last day of one year to the first day of the next gives 1.
    ''' </summary>
    Public Function CalcAge(ByVal date1 As Date, ByVal date2 As Date) As Integer
        Dim age As Integer

        age = DateDiff(DateInterval.Year, date1, date2)
        Return age
    End Function


    Private Sub CheckDefaultPat()
        Dim sELine As String

        Dim iPos As Integer
        Dim intDOB As Integer
        Dim sDOB As String
        Dim sExamPointer As String
        Dim intExamPointer As Integer
        Dim boolCorrectDateOfBirth As Boolean
        Dim iInnerAge As Integer
        Dim sNewDate As String
        Dim dateTemp As Date
        Dim sChar As String

        ' Code page 1252 is the default, and setting index 1 switches to UTF-8. The file must be
        ' saved in the matching encoding or non-ASCII name characters are misread.
        Dim encoding As Encoding = Encoding.GetEncoding(1252) 'Western European (Windows)
        If GLB_Settings.uiDefaultPatEncodingIndex = 1 Then encoding = Encoding.UTF8

        ' Starts disabled so the record stays unused when the file is missing; it is enabled only
        ' after all fields are parsed.
        GLB_DefaultPat.Enabled = False
        'default start in normal mode
        GLB_DefaultPat.boolStartNormal = True

        'DefaultFile checken
        If File.Exists(sExePath & "\default.pat") Then
            ' The filter index is reset whenever a default.pat file is found, before any of its
            ' contents are read.
            GLB_Settings.iPatientFilterIndex = 0
            Dim objIniFile As New FileStream(sExePath & "\default.pat", FileMode.Open, FileAccess.Read)
            Dim objIniReader As New StreamReader(objIniFile, encoding)

            'Import StartMode Normal
            GLB_DefaultPat.sLastname = Trim(objIniReader.ReadLine)
            ' Fields are read strictly in line order, so a missing or extra line shifts every
            ' later field. Past the end, ReadLine returns Nothing: trimmed fields become empty
            ' strings, and untrimmed ones receive Nothing.
            GLB_DefaultPat.sFirstname = Trim(objIniReader.ReadLine)
            sDOB = UCase(Trim(objIniReader.ReadLine))
            GLB_DefaultPat.sID = Trim(objIniReader.ReadLine)
            GLB_DefaultPat.bDevice = objIniReader.ReadLine
            GLB_DefaultPat.sComment1 = Trim(objIniReader.ReadLine)
            GLB_DefaultPat.sComment2 = Trim(objIniReader.ReadLine)
            GLB_DefaultPat.sComment3 = Trim(objIniReader.ReadLine)
            GLB_DefaultPat.sComment4 = Trim(objIniReader.ReadLine)
            GLB_DefaultPat.sComment5 = Trim(objIniReader.ReadLine)
            sExamPointer = Trim(objIniReader.ReadLine)
            ' Only the first character of the line is kept, upper-cased.
            GLB_DefaultPat.sSex = Mid(Trim(objIniReader.ReadLine).ToUpper, 1, 1)
            GLB_DefaultPat.sDICOM = objIniReader.ReadLine
            GLB_DefaultPat.sCommand = objIniReader.ReadLine
            GLB_DefaultPat.sCommandArgs = objIniReader.ReadLine

            objIniReader.Close()
            objIniFile.Close()

            ' A device value of zero keeps the normal start, and any other value clears it.
            If GLB_DefaultPat.bDevice = 0 Then
                GLB_DefaultPat.boolStartNormal = True
            Else
                GLB_DefaultPat.boolStartNormal = False
            End If

            ' dateTemp is never assigned, so it holds the Date default of year 1, January 1,
            ' midnight. Each field is added to that base minus one, so a field value n lands on n.
            GLB_DefaultPat.dDOB = dateTemp

            sELine = ""
            ' Keeps only the digits, so separators such as dots, dashes or spaces do not matter.
            For iPos = 1 To Len(sDOB)
                sChar = Mid(sDOB, iPos, 1)
                Select Case sChar
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                        sELine = sELine & sChar
                End Select
            Next
            boolCorrectDateOfBirth = False
            ' Eight digits are read as DDMMYYYY: a year field of 1980 adds 1979 years to year 1.
            ' Any other count, including zero, is read as DDMMYY. Mid past the end gives an empty
            ' string, and Val of that is 0, so absent fields add nothing.
            If Len(sELine) = 8 Then
                intDOB = Val(Mid(sELine, 5, 4))
                If intDOB > 0 Then GLB_DefaultPat.dDOB = GLB_DefaultPat.dDOB.AddYears(intDOB - 1)
            Else
                intDOB = Val(Mid(sELine, 5, 2))
                If intDOB > 0 Then GLB_DefaultPat.dDOB = GLB_DefaultPat.dDOB.AddYears(intDOB - 1)
                ' A two-digit year first becomes year n plus 1800. A "00" or missing year skips
                ' the first add, so one year less is added and it gives 1800.
                GLB_DefaultPat.dDOB = GLB_DefaultPat.dDOB.AddYears(If(intDOB > 0, 1800, 1799))
                'eingabe aufforderung für Jahrhundert anfügen, anschließend inneralter prüfen.
                boolCorrectDateOfBirth = True
            End If

            ' Month and day are applied after the year, for both lengths. A day larger than the
            ' month rolls forward through AddDays: month 02 with day 31 lands on the second or
            ' third of March.
            intDOB = Val(Mid(sELine, 3, 2))
            If intDOB > 0 Then GLB_DefaultPat.dDOB = GLB_DefaultPat.dDOB.AddMonths(intDOB - 1)
            intDOB = Val(Mid(sELine, 1, 2))
            If intDOB > 0 Then GLB_DefaultPat.dDOB = GLB_DefaultPat.dDOB.AddDays(intDOB - 1)

            If boolCorrectDateOfBirth Then
                'Innerage prüfen
                iInnerAge = CalcAge(GLB_DefaultPat.dDOB, Date.Now)
                ' Pushes a guessed 1800s year forward a century at a time until the age is at most
                ' 105. A two-digit year 80 first becomes 1880, and one pass moves it to 1980.
                While iInnerAge > 105
                    GLB_DefaultPat.dDOB = GLB_DefaultPat.dDOB.AddYears(100)
                    iInnerAge = CalcAge(GLB_DefaultPat.dDOB, Date.Now)
                End While
                ' Shows the guessed date so the user can confirm or correct it. Date.Parse reads
                ' the reply using the current culture's date format.
                sNewDate = InputBox(Language.T(4061, "Please check if date of birth is correct"),
                                    Language.T(4060, "Date of birth does not have century information!"),
                                    GLB_DefaultPat.dDOB.ToShortDateString)
                If sNewDate = "" Then Me.Close()
                Try
                    ' A reply that cannot be parsed is logged and shown, then the form is closed
                    ' and the whole process ends.
                    GLB_DefaultPat.dDOB = Date.Parse(sNewDate)
                Catch es As Exception
                    ExceptionMessage(es, "Default.pat: Date of Birth error")
                    Close()
                    Application.Exit()
                    End
                End Try
            End If

            'Examination
            GLB_DefaultPat.dateExamPointer = dateTemp

            sELine = ""
            For iPos = 1 To Len(sExamPointer)
                sChar = Mid(sExamPointer, iPos, 1)
                Select Case sChar
                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                        sELine = sELine & sChar
                End Select
            Next
            ' Only an exact 14-digit value, read as DDMMYYYYHHMMSS, is used. Any other length
            ' leaves the pointer at the Date default.
            If Len(sELine) = 14 Then
                intExamPointer = Val(Mid(sELine, 5, 4))
                If intExamPointer > 0 Then GLB_DefaultPat.dateExamPointer = GLB_DefaultPat.dateExamPointer.AddYears(intExamPointer - 1)
                intExamPointer = Val(Mid(sELine, 3, 2))
                If intExamPointer > 0 Then GLB_DefaultPat.dateExamPointer = GLB_DefaultPat.dateExamPointer.AddMonths(intExamPointer - 1)
                intExamPointer = Val(Mid(sELine, 1, 2))
                If intExamPointer > 0 Then GLB_DefaultPat.dateExamPointer = GLB_DefaultPat.dateExamPointer.AddDays(intExamPointer - 1)
                intExamPointer = Val(Mid(sELine, 9, 2))
                ' Time parts are added without the minus one because the base time is already
                ' midnight, so hour 13 adds 13 hours.
                If intExamPointer > 0 Then GLB_DefaultPat.dateExamPointer = GLB_DefaultPat.dateExamPointer.AddHours(intExamPointer)
                intExamPointer = Val(Mid(sELine, 11, 2))
                If intExamPointer > 0 Then GLB_DefaultPat.dateExamPointer = GLB_DefaultPat.dateExamPointer.AddMinutes(intExamPointer)
                intExamPointer = Val(Mid(sELine, 13, 2))
                If intExamPointer > 0 Then GLB_DefaultPat.dateExamPointer = GLB_DefaultPat.dateExamPointer.AddSeconds(intExamPointer)
            End If

            ' Reached only when the file existed and parsing did not end the process.
            GLB_DefaultPat.Enabled = True
            GLB_boolEvaluateSmartcard = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on every change of Enabled, in both directions, redrawing the form and raising it above
    ''' other windows.
    ''' </summary>
    Private Sub PatientDataManagement_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.EnabledChanged
        Me.Refresh()
        Me.BringToFront()
    End Sub


    Private Sub PatientDataManagement_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Die Fenstergröße und Position abspeichern
        GLB_Settings.WriteIniFile_MainWindowSize()
        ' Settings are written before the worker thread is stopped and before the catalog is
        ' copied.
        GLB_Settings.WriteIniFile_Import()
        If simpleThread IsNot Nothing Then
            simpleThread.Abort()
        End If
        'Catalog Beim Clöschen wegkopieren wegen Multidevice
        If GLB_Settings.boolMasterMode Then
            ' Only in master mode, the catalog of the database in use is copied to the executable
            ' folder as catalog.dat.last, overwriting an earlier copy.
            If File.Exists(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & "catalog.dat") Then
                File.Copy(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & "catalog.dat", sExePath & "\" & "catalog.dat.last", True)
            End If
        End If
        ' A zero handle means no window to notify. Otherwise message &H400, the first user-defined
        ' window message, is posted with 15467 as its first parameter and returns without waiting.
        If GLB_hIPadReport <> 0 Then PostMessage(GLB_hIPadReport, &H400, 15467, 0)
    End Sub

    Public Shared Sub LogInfoMessage(ByVal sMessage As String)
        ' Each entry carries the application version and the short local date and time, so entries
        ' can be matched to a build.
        My.Application.Log.WriteEntry("#### Info ""V" &
                                      My.Application.Info.Version.ToString & ", " & Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString &
                                      """: " & sMessage)
    End Sub
    Public Shared Sub LogWarningMessage(ByVal sMessage As String)
        My.Application.Log.WriteEntry("#### Warning ""V" &
                                      My.Application.Info.Version.ToString & ", " & Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString &
                                      """: " & sMessage)
    End Sub
    Public Shared Sub ExceptionMessage(ByVal ex As System.Exception, ByVal sMessage As String, Optional boolShowMessage As Boolean = True)
        Dim sMsg As String

        ' Line breaks are flattened only for the log entry, which keeps the entry on one line. The
        ' message box still shows the original text with its breaks.
        sMsg = sMessage.Replace(vbCrLf, " ")
        My.Application.Log.WriteException(ex, TraceEventType.Error, "#### ""V" _
                                      & My.Application.Info.Version.ToString & ", " & Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString _
                                      & """: " & sMsg)
        If boolShowMessage Then MessageBox.Show(sMessage, "Error occured", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub SetVendorLayout()
        ' The default icon is loaded first, so a vendor name matching no case keeps it.
        myIcon = New Icon(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("PatientDataManagement.oculus.ico"))

        Select Case Devices.OEM_VENDORNAME
            Case Is = "OCULUS"
                myIcon = New Icon(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("PatientDataManagement.oculus.ico"))
            Case Is = "LORLELIN"
                myIcon = New Icon(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("PatientDataManagement.lorlelin.ico"))
            Case Is = "Pellavel"
                myIcon = New Icon(Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("PatientDataManagement.pellavel.ico"))
        End Select
        Me.Icon = myIcon

        ' Only this vendor name gets a custom color scheme; every other vendor keeps the designer
        ' colors. Button_Backup's color is set first and then copied to the other buttons, so one
        ' value changes them all.
        If Devices.OEM_VENDORNAME = "Pellavel" Then
            Me.BackColor = Color.FromArgb(30, 51, 85)
            fr_Patient.ForeColor = Color.FromArgb(253, 166, 0)
            fr_Functions.ForeColor = fr_Patient.ForeColor
            lbl_Patientlist.ForeColor = fr_Patient.ForeColor
            Label_Examinations.ForeColor = fr_Patient.ForeColor
            Button_Backup.BackColor = Color.FromArgb(5, 123, 196)
            btn_Device1.BackColor = Button_Backup.BackColor
            btn_Device2.BackColor = Button_Backup.BackColor
            btn_Device3.BackColor = Button_Backup.BackColor
            btn_Device4.BackColor = Button_Backup.BackColor
            btn_Device5.BackColor = Button_Backup.BackColor
            btn_Device6.BackColor = Button_Backup.BackColor
            btn_Device7.BackColor = Button_Backup.BackColor
            btn_Device8.BackColor = Button_Backup.BackColor
            btn_DeletePatient.BackColor = Button_Backup.BackColor
            btn_Cancel.BackColor = Button_Backup.BackColor
            btn_DeleteExamination.BackColor = Button_Backup.BackColor
            btn_Export.BackColor = Button_Backup.BackColor
            btn_ExportMinetia.BackColor = Button_Backup.BackColor
            btn_MinetiaWipeDB.BackColor = Button_Backup.BackColor
            btn_Import.BackColor = Button_Backup.BackColor
            btn_NewPatient.BackColor = Button_Backup.BackColor
            btn_RenamePatient.BackColor = Button_Backup.BackColor
            btn_SavePatient.BackColor = Button_Backup.BackColor
            btn_Search.BackColor = Button_Backup.BackColor
            btn_SearchCSV.BackColor = Button_Backup.BackColor
            btn_Settings.BackColor = Button_Backup.BackColor

            Button_CancelCallAll.BackColor = Button_Backup.BackColor
            Button_CheckMWL.BackColor = Button_Backup.BackColor
            Button_ExamActive.BackColor = Button_Backup.BackColor
            btn_Ende.BackColor = Button_Backup.BackColor
            Button1.BackColor = Button_Backup.BackColor

            DataGridView_Patients.BackgroundColor = Color.FromArgb(176, 196, 221)
            DataGridView_Patients.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(255, 255, 255)
            DataGridView_Patients.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(0, 0, 0)
            DataGridView_Patients.RowHeadersDefaultCellStyle.BackColor = Color.FromArgb(255, 255, 255)
            DataGridView_Patients.RowHeadersDefaultCellStyle.ForeColor = Color.FromArgb(0, 0, 0)
            DataGridView_Patients.DefaultCellStyle.BackColor = Color.FromArgb(185, 209, 235)

            ' The examination grid copies each color from the patient grid, so the patient grid
            ' must be styled first.
            DataGridView_ExaminationList.BackgroundColor = DataGridView_Patients.BackgroundColor
            DataGridView_ExaminationList.ColumnHeadersDefaultCellStyle.BackColor = DataGridView_Patients.ColumnHeadersDefaultCellStyle.BackColor
            DataGridView_ExaminationList.ColumnHeadersDefaultCellStyle.ForeColor = DataGridView_Patients.ColumnHeadersDefaultCellStyle.ForeColor
            DataGridView_ExaminationList.RowHeadersDefaultCellStyle.BackColor = DataGridView_Patients.RowHeadersDefaultCellStyle.BackColor
            DataGridView_ExaminationList.RowHeadersDefaultCellStyle.ForeColor = DataGridView_Patients.RowHeadersDefaultCellStyle.ForeColor
            DataGridView_ExaminationList.DefaultCellStyle.BackColor = DataGridView_Patients.DefaultCellStyle.BackColor

            StatusStrip1.BackColor = DataGridView_Patients.BackgroundColor
            GroupBox_PatientFilter.ForeColor = fr_Patient.ForeColor
            RadioButton_ExamFilterAll.ForeColor = fr_Patient.ForeColor
            RadioButton_ExamFilterDay.ForeColor = RadioButton_ExamFilterAll.ForeColor
            RadioButton_ExamFilterMonth.ForeColor = RadioButton_ExamFilterAll.ForeColor
            RadioButton_ExamFilterWeek.ForeColor = RadioButton_ExamFilterAll.ForeColor
        End If
    End Sub
End Class
