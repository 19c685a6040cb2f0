Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement

''' <summary>Devices and the programs that call this one.</summary>
Partial Public Class Scenarios

    ''' <summary>Lets the program work until the condition holds (at most 30 s).</summary>
    Private Shared Sub WaitFor(condition As Func(Of Boolean))
        Dim sw = Stopwatch.StartNew()
        While Not condition() AndAlso sw.ElapsedMilliseconds < 30000
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(condition())
    End Sub

    ''' <summary>Raises a control's event as the user's input does (OnKeyUp, OnDoubleClick...).</summary>
    ''' <summary>Device button, then with the examination selected, then a double-click on the patient.</summary>
    Public Shared Sub StartDeviceThreeWays(main As Form)
        Dim m = CType(main, Program)
        TypePatient(m, "Muster", "Max", "02.03.1961", "ID42")
        m.btn_Device1.PerformClick()
        WaitFor(Function() m.DataGridView_ExaminationList.Rows.Count = 1 AndAlso m.Enabled)
        Assert.Equal("Topo", m.DataGridView_ExaminationList.Rows(0).Cells("Device").Value)
        m.DataGridView_ExaminationList.Rows(0).Selected = True
        m.btn_Device1.PerformClick()
        WaitFor(Function() m.DataGridView_ExaminationList.Rows.Count = 2 AndAlso m.Enabled)
        Raise(m.DataGridView_Patients, "OnDoubleClick", EventArgs.Empty)
        WaitFor(Function() m.DataGridView_ExaminationList.Rows.Count = 3 AndAlso m.Enabled)
    End Sub

    ''' <summary>The device button for a new patient, until its examination is listed.</summary>
    Public Shared Sub StartDeviceOnce(main As Form)
        Dim m = CType(main, Program)
        TypePatient(m, "Muster", "Max", "02.03.1961", "ID42")
        m.btn_Device1.PerformClick()
        WaitFor(Function() m.DataGridView_ExaminationList.Rows.Count = 1 AndAlso m.Enabled)
    End Sub

    ''' <summary>F11 on two patients, the quit button pressed as soon as it shows.</summary>
    Public Shared Sub CallAllCancelled(main As Form)
        Dim m = CType(main, Program)
        TypePatient(m, "Muster", "Max", "02.03.1961", "ID42")
        TypePatient(m, "Beispiel", "Eva", "04.05.1970", "ID43")
        Launcher.OnDialog = Sub(f) f.AcceptButton.PerformClick()
        Dim quit As New Timer With {.Interval = 50}
        AddHandler quit.Tick, Sub()
                                  If m.Panel_StartDevice.Visible Then m.Button_CancelCallAll.PerformClick() : quit.Stop()
                              End Sub
        quit.Start()
        Raise(m.DataGridView_Patients, "OnKeyUp", New KeyEventArgs(Keys.F11))
        Assert.False(m.Panel_StartDevice.Visible)
    End Sub

    ''' <summary>An order message for the receiving application named (MSH-5) at the ward's
    ''' facility (MSH-6), dropped into the HL7 inbox.</summary>
    Private Shared Sub DropHl7(sName As String, sReceiver As String, Optional sPatientName As String = "Order^Olga^")
        IO.File.WriteAllText(IO.Path.Combine("hl7in", sName & ".hl7"), "MSH|^~\&|RIS|CLINIC|" & sReceiver & "|WARD|20240101120000||ORM^O01|CTRL" & sName & "|P|2.3|" & vbCr &
                             "PID|1||ID8" & sName & "||" & sPatientName & "||19750606|F|" & vbCr)
        WaitFor(Function() IO.Directory.GetFiles("hl7in").Length = 0)
    End Sub

    ''' <summary>An order for another application (rejected), then one for this program, and one
    ''' whose patient has a family name only.</summary>
    Public Shared Sub Hl7Inbox(main As Form)
        Dim m = CType(main, Program)
        DropHl7("1", "OTHER")
        Assert.Equal(0, m.DataGridView_Patients.Rows.Count)
        DropHl7("2", Global.PatientDataManagement.Devices.OEM_VENDORNAME)
        Assert.Equal("Order", m.DataGridView_Patients.SelectedRows(0).Cells("LastName").Value)
        DropHl7("3", Global.PatientDataManagement.Devices.OEM_VENDORNAME, "Solo")
        Assert.Equal("Solo", m.DataGridView_Patients.SelectedRows(0).Cells("LastName").Value)
    End Sub

    ''' <summary>OK in the Import dialog that :RESTORE and a U12 argument show at the start, once it
    ''' lists the patients (it is shown while it still reads them).</summary>
    Public Shared Sub ImportOnStart_Before()
        Launcher.OnDialog = Sub(f)
                                ' The first start's notice (FirstStart) can show beside it.
                                Dim import = TryCast(f, Global.PatientDataManagement.Import)
                                If import Is Nothing Then Exit Sub
                                Dim ok As New Timer With {.Interval = 100}
                                AddHandler ok.Tick, Sub()
                                                        If import.DataGridView_PatientList.Rows.Count > 0 Then ok.Stop() : import.OK_Button.PerformClick()
                                                    End Sub
                                ok.Start()
                            End Sub
    End Sub

    Public Shared Sub ImportOnStart(main As Form)
    End Sub

    ''' <summary>OK on the birth date that the start proposes for a default.pat year without its century.</summary>
    Public Shared Sub ProposedCentury_Before()
        Launcher.OnDialog = Sub(f) f.AcceptButton.PerformClick()
    End Sub

    Public Shared Sub ProposedCentury(main As Form)
    End Sub

    ''' <summary>A GDT order (record 6302, version 2.10) asking to start device 3.</summary>
    Private Shared Sub DropGdt(sLast As String, sFirst As String, sDOB As String, sID As String)
        Dim sText As String = ""
        For Each sField In {"80006302", "921802.10", "3000" & sID, "3101" & sLast, "3102" & sFirst, "3103" & sDOB, "6330DeviceToStart", "63313"}
            sText &= (sField.Length + 5).ToString("000") & sField & vbCrLf
        Next
        IO.File.WriteAllText(IO.Path.Combine("gdt", sID & ".GDT"), sText)
    End Sub

    ''' <summary>GDT orders for a known and a new patient dropped into the inbox.</summary>
    Public Shared Sub GdtInbox(main As Form)
        Dim m = CType(main, Program)
        TypePatient(m, "Muster", "Max", "03.03.1961", "ID42")
        DropGdt("Muster", "Max", "03031961", "ID42")
        WaitFor(Function() m.DataGridView_ExaminationList.Rows.Count = 1 AndAlso m.Enabled)
        DropGdt("Neu", "Nina", "24121980", "ID77")
        WaitFor(Function() m.DataGridView_Patients.Rows.Count = 2 AndAlso m.ed_LastName.Text = "Neu" AndAlso m.DataGridView_ExaminationList.Rows.Count = 1 AndAlso m.Enabled)
        Assert.Empty(IO.Directory.GetFiles("gdt"))
    End Sub

End Class
