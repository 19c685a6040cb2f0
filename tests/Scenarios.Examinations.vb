Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports Prog = PatientDataManagement.Main

''' <summary>Examinations, databases and service functions.</summary>
Partial Public Class Scenarios

    ''' <summary>A right click on a column header and a click on the menu entry with this tag.</summary>
    Private Shared Sub ColumnMenu(g As DataGridView, menu As ContextMenuStrip, iTag As Integer)
        Dim e As New DataGridViewCellMouseEventArgs(1, -1, 0, 0, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        GetType(DataGridView).GetMethod("OnColumnHeaderMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {e})
        Dim item = menu.Items.Cast(Of ToolStripItem).First(Function(i) CInt(i.Tag) = iTag)
        GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(menu, {New ToolStripItemClickedEventArgs(item)})
        Pump(100)
    End Sub

    ''' <summary>
    ''' Deletes Muster's examination of 2020 (answered Yes), hides the first-name and eye columns
    ''' through the column menus and widens a column of each grid.
    ''' </summary>
    Public Shared Sub DeleteExamAndColumns(main As Form)
        Dim m = CType(main, Program)
        SelectPatient(m, "Muster")
        Dim g = m.DataGridView_ExaminationList
        g.ClearSelection()
        g.Rows.Cast(Of DataGridViewRow).First(Function(r) CDate(r.Cells(1).Value).Year = 2020).Selected = True
        m.btn_DeleteExamination.PerformClick()
        Pump(400)
        Assert.Equal(1, g.Rows.Count)
        Assert.Equal(Date.Today, CDate(g.Rows(0).Cells(1).Value).Date)

        ColumnMenu(m.DataGridView_Patients, m.ContextMenuStrip_PatientView, 2)
        Assert.False(m.DataGridView_Patients.Columns(2).Visible)
        ColumnMenu(g, m.ContextMenuStrip_Examinationview, 4)
        Assert.False(g.Columns(4).Visible)
        m.DataGridView_Patients.Columns(3).Width = 151
        g.Columns(5).Width = 123
    End Sub

    ''' <summary>The next start shows the columns as they were left.</summary>
    Public Shared Sub ColumnsKept(main As Form)
        Dim m = CType(main, Program)
        SelectPatient(m, "Muster")
        Assert.False(m.DataGridView_Patients.Columns(2).Visible)
        Assert.False(m.DataGridView_ExaminationList.Columns(4).Visible)
        Assert.Equal(151, m.DataGridView_Patients.Columns(3).Width)
        Assert.Equal(123, m.DataGridView_ExaminationList.Columns(5).Width)
    End Sub

    ''' <summary>
    ''' Two databases: the second (empty) is chosen in the list, a patient is typed into it, then
    ''' the first is chosen again.
    ''' </summary>
    Public Shared Sub SwitchDatabase(main As Form)
        Dim m = CType(main, Program)
        Assert.True(m.ComboBox_DataBase.Visible)
        Assert.Equal(2, m.ComboBox_DataBase.Items.Count)
        m.ComboBox_DataBase.SelectedIndex = 1
        Pump(300)
        Assert.Equal(1, Prog.GLB_Settings.iUsedDatabaseIndex)
        Assert.Equal("", Names(m.DataGridView_Patients))
        TypePatient(m, "Zweit", "Zora", "04.04.1984", "")
        Assert.Equal("Zweit", Names(m.DataGridView_Patients))
        m.ComboBox_DataBase.SelectedIndex = 0
        Pump(300)
        Assert.Equal("Berg,Klein,Muster", Names(m.DataGridView_Patients))
    End Sub

    ''' <summary>Waits until the list shows these patients (the watcher and the list timer).</summary>
    Private Shared Sub WaitFor(m As Program, sNames As String)
        Dim dEnd As Date = Date.Now.AddSeconds(10)
        Do While Names(m.DataGridView_Patients) <> sNames And Date.Now < dEnd
            Pump(100)
        Loop
        Assert.Equal(sNames, Names(m.DataGridView_Patients))
    End Sub

    ''' <summary>
    ''' Master mode: the start synced the table with the files (Klein's file was removed before);
    ''' a patient file another PC writes into the data folder comes into the list, and goes when
    ''' deleted.
    ''' </summary>
    Public Shared Sub MasterWatcher(main As Form)
        Dim m = CType(main, Program)
        Assert.Equal("Berg,Muster", Names(m.DataGridView_Patients))
        Dim sBerg As String = SelectPatient(m, "Berg").Replace("\", "/")
        Dim sCopy As String = Path.Combine(Path.GetDirectoryName(sBerg), "ZZNEW001.PAT")
        Global.PatientDataManagement.TempPat.GeneratePatientFile(sCopy, 2, "Neu", "Nina", "N1", "", "", "", "", "", New Date(1990, 2, 2), 0, 0)
        WaitFor(m, "Berg,Muster,Neu")
        File.Delete(sCopy)
        WaitFor(m, "Berg,Muster")
    End Sub

    ''' <summary>
    ''' A device run left temp_pat.dat behind (Berg's file): starting the device for Muster offers
    ''' it through Dialog_SelectDatabase: the second database is chosen, then Cancel; no device starts.
    ''' </summary>
    Public Shared Sub OrphanedData(main As Form)
        Dim m = CType(main, Program)
        Dim sTemp As String = Path.Combine(Directory.GetCurrentDirectory(), "dev", "temp_pat.dat")
        File.Copy(SelectPatient(m, "Berg").Replace("\", "/"), sTemp)
        SelectPatient(m, "Muster")
        Dim sOffered As String = ""
        Launcher.OnDialog = Sub(f)
                                Dim d = CType(f, Global.PatientDataManagement.Dialog_SelectDatabase)
                                sOffered = d.Text & ":" & String.Join(",", d.ComboBox_Database.Items.Cast(Of String))
                                d.ComboBox_Database.SelectedIndex = 1
                                d.OK_Button.PerformClick()
                            End Sub
        m.btn_Device1.PerformClick()
        Pump(1000)
        Assert.Equal("Orphaned data found:Standard,Second", sOffered)
        Assert.False(File.Exists(sTemp))
        Assert.False(File.Exists(Path.Combine(Directory.GetCurrentDirectory(), "dev", "GO_CALL.NFO")))
        ' Cancel keeps the data under a new name in the device folder.
        File.Copy(SelectPatient(m, "Berg").Replace("\", "/"), sTemp)
        SelectPatient(m, "Muster")
        Launcher.OnDialog = Sub(f) CType(f, Global.PatientDataManagement.Dialog_SelectDatabase).Cancel_Button.PerformClick()
        m.btn_Device1.PerformClick()
        Pump(1000)
        Assert.False(File.Exists(sTemp))
        Assert.Single(Directory.GetFiles(Path.GetDirectoryName(sTemp), "temp_pat_*.dat"))
    End Sub

    ''' <summary>L, U, S typed in the patient list shows Label_Pi and unlocks the service keys.</summary>
    Private Shared Sub Unlock(m As Program)
        For Each k In {Keys.L, Keys.U, Keys.S}
            Key(m.DataGridView_Patients, k)
        Next
        Assert.True(m.Label_Pi.Visible)
    End Sub

    ''' <summary>Chooses this patient in the MoveExam dialog by typing its initial, and OK.</summary>
    Private Shared Sub MoveTo(sLast As String)
        Launcher.OnDialog = Sub(f)
                                Dim d = CType(f, Global.PatientDataManagement.MoveExam)
                                Raise(d.DataGridView_PatientList, "OnKeyUp", New KeyEventArgs(CType(Asc(sLast), Keys)))
                                d.OK_Button.PerformClick()
                            End Sub
    End Sub

    ''' <summary>
    ''' F2 file info; F6 moves Muster's examination of 2020 to Berg; F12 copies Berg's to Klein;
    ''' Ctrl+F9 numbers the IDs, Ctrl+F7 clears them; Alt+F7, F7, F8, Shift+F9 rewrite the files.
    ''' </summary>
    Public Shared Sub ServiceKeys(main As Form)
        Dim m = CType(main, Program)
        Dim g = m.DataGridView_ExaminationList
        SelectPatient(m, "Muster")
        Key(m.DataGridView_Patients, Keys.F12)
        Unlock(m)
        SelectPatient(m, "Muster")
        Key(m.DataGridView_Patients, Keys.F2)
        g.ClearSelection()
        g.Rows.Cast(Of DataGridViewRow).First(Function(r) CDate(r.Cells(1).Value).Year = 2020).Selected = True
        MoveTo("Berg")
        Key(g, Keys.F6)
        Pump(500)
        Assert.Equal(1, g.Rows.Count)
        SelectPatient(m, "Berg")
        Assert.Equal(2, g.Rows.Count)
        g.SelectAll()
        MoveTo("Klein")
        Key(g, Keys.F12)
        Pump(300)
        SelectPatient(m, "Berg")
        Assert.Equal(2, g.Rows.Count)
        SelectPatient(m, "Klein")
        Assert.Equal(2, g.Rows.Count)

        ' Neither rereads the list; F5 does.
        Key(m.DataGridView_Patients, Keys.F9 Or Keys.Control)
        Key(m.DataGridView_Patients, Keys.F5)
        Assert.Equal(", 1;ID7, 2;ID42", String.Join(",", m.DataGridView_Patients.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ExternalID").Value.ToString).OrderBy(Function(s) s)))
        Key(m.DataGridView_Patients, Keys.F7 Or Keys.Control)
        Key(m.DataGridView_Patients, Keys.F5)
        Assert.Equal(",,", String.Join(",", m.DataGridView_Patients.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ExternalID").Value.ToString)))
        ' Alt+F7 asks for the code page (InputBox).
        Dim sAsked As String = ""
        Launcher.OnDialog = Sub(f)
                                sAsked = f.Text
                                f.Controls.OfType(Of TextBox).First().Text = "1252"
                                f.AcceptButton.PerformClick()
                            End Sub
        For Each k In {Keys.F7 Or Keys.Alt, Keys.F7, Keys.F8, Keys.F9 Or Keys.Shift}
            Key(m.DataGridView_Patients, k)
            Pump(300)
            Assert.Equal("Berg,Klein,Muster", Names(m.DataGridView_Patients))
        Next
        Assert.NotEqual("", sAsked)
        SelectPatient(m, "Klein")
        Assert.Equal(2, g.Rows.Count)
    End Sub

    ''' <summary>
    ''' A second Muster, born the same day, with another ID: F9 merges the two after the choice in
    ''' Dialog_MultipleChanges, and a second Klein, with an ID, unasked (a file's empty ID read as
    ''' empty); F10 and Shift+F10 rebuild the list and the files (FirstStart).
    ''' </summary>
    Public Shared Sub MergeAndRebuild(main As Form)
        Dim m = CType(main, Program)
        TypePatient(m, "Muster", "Max", "03.03.1961", "ID43")
        TypePatient(m, "Klein", "Otto", "01.01.1950", "K1")
        ' Three Wolfs: the middle one, without an ID, goes into the first, which then meets the last.
        TypePatient(m, "Wolf", "Zoe", "02.02.1960", "L1")
        TypePatient(m, "Wolf", "Zoe", "02.02.1960", "")
        TypePatient(m, "Wolf", "Zoe", "02.02.1960", "L2")
        Assert.Equal("Berg,Klein,Klein,Muster,Muster,Wolf,Wolf,Wolf", Names(m.DataGridView_Patients))
        Unlock(m)
        Dim sOffered As String = ""
        Launcher.OnDialog = Sub(f)
                                Dim d = CType(f, Global.PatientDataManagement.Dialog_MultipleChanges)
                                sOffered &= d.RadioButton1.Text & "|" & d.RadioButton2.Text & ";"
                                d.OK_Button.PerformClick()
                            End Sub
        Key(m.DataGridView_Patients, Keys.F9)
        Pump(500)
        Assert.Contains("ID42", sOffered)
        Assert.Contains("ID43", sOffered)
        Assert.Contains("L1|", sOffered)
        Assert.Contains("L2;", sOffered)
        ' Klein without an ID goes into Klein with one unasked.
        Assert.DoesNotContain("Klein", sOffered)
        Assert.Equal("Berg,Klein,Muster,Wolf", Names(m.DataGridView_Patients))
        ' The chosen record (RadioButton1, checked) is kept, though both IDs have the same length.
        Dim sKept = m.DataGridView_Patients.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("LastName").Value) = "Muster").Cells("ExternalID").Value
        Assert.EndsWith(", " & sKept, sOffered.Split("|"c)(0))
        Launcher.OnDialog = Nothing
        Key(m.DataGridView_Patients, Keys.F10)
        Pump(1000)
        Assert.Equal("Berg,Klein,Muster,Wolf", Names(m.DataGridView_Patients))
        Key(m.DataGridView_Patients, Keys.F10 Or Keys.Shift)
        Pump(1000)
        Assert.Equal("Berg,Klein,Muster,Wolf", Names(m.DataGridView_Patients))
        SelectPatient(m, "Muster")
        Assert.Equal(2, m.DataGridView_ExaminationList.Rows.Count)
    End Sub

End Class
