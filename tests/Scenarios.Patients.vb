Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports Prog = PatientDataManagement.Main

''' <summary>Patients and examinations: what a user does with them in the main window.</summary>
Partial Public Class Scenarios

    ''' <summary>Lets the program's timers and queued events run for a while.</summary>
    Private Shared Sub Pump(iMs As Integer)
        Dim dEnd As Date = Date.Now.AddMilliseconds(iMs)
        Do While Date.Now < dEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Raises a control's event as Windows Forms does (OnClick, OnKeyUp...).</summary>
    Private Shared Sub Key(c As Control, k As Keys)
        Raise(c, "OnKeyUp", New KeyEventArgs(k))
    End Sub

    Private Shared Sub TypePatient(m As Program, sLast As String, sFirst As String, sDOB As String, sID As String)
        m.btn_NewPatient.PerformClick()
        m.ed_LastName.Text = sLast
        m.ed_FirstName.Text = sFirst
        m.TextBox_DOB.Text = sDOB
        m.ed_ID.Text = sID
        m.btn_SavePatient.PerformClick()
        Pump(200)
    End Sub

    Private Shared Function Names(g As DataGridView) As String
        Return String.Join(",", g.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("LastName").Value)).OrderBy(Function(s) s))
    End Function

    ''' <summary>Selects the patient as a click in the list does and waits for the examination list.</summary>
    Private Shared Function SelectPatient(m As Program, sLast As String) As String
        ' While a new patient is typed the list narrows to it (Timer_Search); where that search
        ' ran, "All times" lists every patient again.
        If Not m.DataGridView_Patients.Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Cells("LastName").Value) = sLast) Then
            Raise(m.RadioButton_ExamFilterAll, "OnClick", EventArgs.Empty)
        End If
        m.DataGridView_Patients.ClearSelection()
        For Each r As DataGridViewRow In m.DataGridView_Patients.Rows
            If CStr(r.Cells("LastName").Value) = sLast Then
                m.DataGridView_Patients.CurrentCell = r.Cells("LastName")
                r.Selected = True
                Pump(400)
                Return Prog.GLB_Settings.OcuDB(Prog.GLB_Settings.iUsedDatabaseIndex).sMainDataPath & "\" & CStr(r.Cells("FileName").Value)
            End If
        Next
        Throw New Exception("no patient " & sLast)
    End Function

    ''' <summary>
    ''' Appends one examination of device 23 to a patient file, in the record layout that
    ''' TempPat.GetExaminationInfo reads: a first page with state, page count, device, eye, date,
    ''' time, type letter and result, a second page with the info text (read only when another page
    ''' follows) and an empty third page.
    ''' </summary>
    Public Shared Sub AddExam(sFile As String, bEye As Byte, d As Date, cKind As Char, sInfo As String, sLog As String)
        Dim b(767) As Byte
        b(6) = 3 : b(9) = 23 : b(10) = bEye
        b(11) = d.Day : b(12) = d.Month : b(13) = d.Year Mod 100
        b(28) = d.Hour : b(29) = d.Minute : b(30) = d.Second
        b(41) = Asc(cKind) - 64
        Text.Encoding.ASCII.GetBytes(sLog).CopyTo(b, 66)
        Text.Encoding.ASCII.GetBytes(sInfo).CopyTo(b, 256)
        Using f As New FileStream(sFile, FileMode.Append)
            f.Write(b, 0, b.Length)
        End Using
    End Sub

    ''' <summary>
    ''' Three patients typed in; Muster has an examination today and one in May 2020, Berg one three
    ''' days ago, Klein none. Selecting each reads its file into tblExamination.
    ''' </summary>
    Public Shared Sub MakePatients(main As Form)
        Dim m = CType(main, Program)
        TypePatient(m, "Muster", "Max", "03.03.1961", "ID42")
        TypePatient(m, "Berg", "Anna", "07.07.1975", "ID7")
        TypePatient(m, "Klein", "Otto", "01.01.1950", "")
        Dim sMuster As String = SelectPatient(m, "Muster")
        AddExam(sMuster, 2, Date.Today.AddHours(10), "A"c, "glare test", "1.20")
        AddExam(sMuster, 1, New Date(2020, 5, 10, 9, 30, 0), "B"c, "contrast", "0.80")
        AddExam(SelectPatient(m, "Berg"), 1, Date.Today.AddDays(-3), "B"c, "glare night", "1.50")
        SelectPatient(m, "Muster")
        Assert.Equal(2, m.DataGridView_ExaminationList.Rows.Count)
        SelectPatient(m, "Berg")
        Assert.Equal(1, m.DataGridView_ExaminationList.Rows.Count)
        Assert.Equal("Berg,Klein,Muster", Names(m.DataGridView_Patients))
    End Sub

    ''' <summary>Refused saves: no last name, then no date of birth; then Cancel leaves the list as it was.</summary>
    Public Shared Sub RefusedPatients(main As Form)
        Dim m = CType(main, Program)
        TypePatient(m, "", "Eva", "05.05.1980", "")
        m.ed_LastName.Text = "Lang"
        m.TextBox_DOB.Text = ""
        m.btn_SavePatient.PerformClick()
        Pump(200)
        Assert.True(m.btn_SavePatient.Visible)
        m.btn_Cancel.PerformClick()
        Pump(200)
        Assert.False(m.btn_SavePatient.Visible)
        Assert.Equal("Berg,Klein,Muster", Names(m.DataGridView_Patients))
    End Sub

    ''' <summary>Renames Berg (Change, answered Yes), then clears the entry area.</summary>
    Public Shared Sub RenameAndClear(main As Form)
        Dim m = CType(main, Program)
        Dim sOld As String = SelectPatient(m, "Berg")
        m.btn_RenamePatient.PerformClick()
        Pump(300)
        m.ed_LastName.Text = "Bergmann"
        m.btn_SavePatient.PerformClick()
        Pump(300)
        Assert.Equal("Bergmann,Klein,Muster", Names(m.DataGridView_Patients))
        Assert.False(File.Exists(sOld))
        ' The examinations went along into the renamed patient's file.
        SelectPatient(m, "Bergmann")
        Assert.Equal(1, m.DataGridView_ExaminationList.Rows.Count)
        m.btn_ClearPatient.PerformClick()
        Assert.Equal("", m.ed_LastName.Text)
        Assert.Equal(0, m.DataGridView_Patients.SelectedRows.Count)
    End Sub

    ''' <summary>Del in the list deletes nothing; Delete Patient with the Alert dialog deletes Bergmann.</summary>
    Public Shared Sub DeletePatient(main As Form)
        Dim m = CType(main, Program)
        Dim sFile As String = SelectPatient(m, "Bergmann")
        m.DataGridView_Patients.Focus()
        Raise(m.DataGridView_Patients, "OnKeyDown", New KeyEventArgs(Keys.Delete))
        Pump(200)
        Assert.Equal(3, m.DataGridView_Patients.Rows.Count)
        Launcher.OnDialog = Sub(f) CType(f, Global.PatientDataManagement.Alert).OK_Button.PerformClick()
        m.btn_DeletePatient.PerformClick()
        Pump(300)
        Assert.Equal("Klein,Muster", Names(m.DataGridView_Patients))
        Assert.False(File.Exists(sFile))
    End Sub

    ''' <summary>Search mode: the live search while typing, inverted, Ctrl+F, F5.</summary>
    Public Shared Sub LiveSearch(main As Form)
        Dim m = CType(main, Program)
        m.btn_Search.PerformClick()
        m.ed_LastName.Text = "mu"
        Assert.Equal("Muster", Found(m))
        Raise(m.CheckBox_InvertResult, "OnClick", EventArgs.Empty)
        Assert.Equal("Berg,Klein", Found(m))
        Raise(m.CheckBox_InvertResult, "OnClick", EventArgs.Empty)
        m.ed_LastName.Text = ""
        m.ed_ID.Text = "7"
        Assert.Equal("Berg", Found(m))
        m.btn_Cancel.PerformClick()
        Pump(300)
        Assert.Equal(3, m.DataGridView_Patients.Rows.Count)
        Key(m.DataGridView_Patients, Keys.F Or Keys.Control)
        Assert.True(m.btn_Cancel.Visible)
        m.btn_Cancel.PerformClick()
        Pump(300)
        Key(m.DataGridView_Patients, Keys.F5)
        Assert.Equal(3, m.DataGridView_Patients.Rows.Count)
        ' A typed letter selects the first patient with that initial.
        Key(m.DataGridView_Patients, Keys.K)
        Assert.Equal("Klein", m.DataGridView_Patients.SelectedRows(0).Cells("LastName").Value)
    End Sub

    ''' <summary>Runs a search with the extended fields as they are and gives the patients found.</summary>
    Private Shared Function Found(m As Program) As String
        Dim dEnd As Date = Date.Now.AddSeconds(10)
        Do While m.Timer_Search.Enabled And Date.Now < dEnd
            Pump(50)
        Loop
        Return Names(m.DataGridView_Patients)
    End Function

    ''' <summary>
    ''' A new choice in a picker or a list: Windows raises TextChanged with it, Mono's controls do
    ''' not, so it is raised here as Windows would.
    ''' </summary>
    Private Shared Function Changed(m As Program, c As Control) As Program
        Raise(c, "OnTextChanged", EventArgs.Empty)
        Return m
    End Function

    ''' <summary>The extended search by each examination field, and inverted.</summary>
    Public Shared Sub ExtendedSearch(main As Form)
        Dim m = CType(main, Program)
        m.btn_Search.PerformClick()
        Raise(m.CheckBox_ExtendedSearch, "OnClick", EventArgs.Empty)
        Pump(300)
        Assert.True(m.CheckBox_ExtendedSearch.Checked)
        For Each c As Control In {m.DateTimePicker_ExamDate, m.ComboBox_Device, m.ComboBox_Eye, m.TextBox_UntTyp, m.TextBox_InfoText, m.TextBox_Result, m.CheckBox_InvertResult}
            Assert.True(c.Visible, c.Name)
        Next
        Assert.Equal("Berg,Klein,Muster", Found(m))
        Assert.Equal(3, m.DataGridView_SearchList.Rows.Count)

        m.DateTimePicker_ExamDate.Value = New Date(2020, 5, 1)
        m.DateTimePicker_ExamDate.Checked = True
        m.DateTimePicker_ExamDate2.Value = New Date(2020, 5, 10)
        m.DateTimePicker_ExamDate2.Checked = True
        Assert.Equal("Muster", Found(Changed(m, m.DateTimePicker_ExamDate2)))
        Assert.Equal(1, m.DataGridView_SearchList.Rows.Count)
        m.DateTimePicker_ExamDate2.Value = New Date(2020, 5, 9)
        Assert.Equal("", Found(Changed(m, m.DateTimePicker_ExamDate2)))
        m.DateTimePicker_ExamDate.Checked = False
        m.DateTimePicker_ExamDate2.Checked = False

        m.ComboBox_Device.SelectedIndex = 23
        Assert.Equal("Berg,Muster", Found(Changed(m, m.ComboBox_Device)))
        m.ComboBox_Device.SelectedIndex = 1
        Assert.Equal("", Found(Changed(m, m.ComboBox_Device)))
        m.ComboBox_Device.SelectedIndex = 0

        m.ComboBox_Eye.SelectedIndex = 2
        Assert.Equal("Muster", Found(Changed(m, m.ComboBox_Eye)))
        m.ComboBox_Eye.SelectedIndex = 1
        Assert.Equal("Berg,Muster", Found(Changed(m, m.ComboBox_Eye)))
        m.ComboBox_Eye.SelectedIndex = 0

        m.TextBox_UntTyp.Text = "A"
        Assert.Equal("Muster", Found(m))
        Raise(m.CheckBox_InvertResult, "OnClick", EventArgs.Empty)
        Assert.Equal("Berg,Klein", Found(m))
        Raise(m.CheckBox_InvertResult, "OnClick", EventArgs.Empty)
        m.TextBox_UntTyp.Text = ""

        m.TextBox_InfoText.Text = "glare"
        Assert.Equal("Berg,Muster", Found(m))
        m.TextBox_InfoText.Text = "con*"
        Assert.Equal("Muster", Found(m))
        m.TextBox_InfoText.Text = ""

        m.TextBox_Result.Text = "Log(s): 1.5"
        Assert.Equal("Berg", Found(m))
        Assert.Equal("glare night", m.DataGridView_SearchList.Rows(0).Cells("Comment").Value)
        m.TextBox_Result.Text = ""
    End Sub

    ''' <summary>The exam-date filter of the patient list: today, last week, last month, all.</summary>
    Public Shared Sub ExamFilter(main As Form)
        Dim m = CType(main, Program)
        m.RadioButton_ExamFilterDay.PerformClick()
        Assert.Equal("Muster", Names(m.DataGridView_Patients))
        m.RadioButton_ExamFilterWeek.PerformClick()
        Assert.Equal("Berg,Muster", Names(m.DataGridView_Patients))
        m.RadioButton_ExamFilterMonth.PerformClick()
        Assert.Equal("Berg,Muster", Names(m.DataGridView_Patients))
        m.RadioButton_ExamFilterAll.PerformClick()
        Assert.Equal("Berg,Klein,Muster", Names(m.DataGridView_Patients))
    End Sub

End Class
