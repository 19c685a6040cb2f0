Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement

''' <summary>What a user does in the main window; each runs inside the program (Launcher).</summary>
Partial Public Class Scenarios

    ''' <summary>Raises a control's event as Windows would (On... method).</summary>
    Friend Shared Sub Raise(c As Control, sOn As String, e As EventArgs)
        GetType(Control).GetMethod(sOn, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>Ctrl held down, in the key state Mono's X11 driver keeps for Control.ModifierKeys.</summary>
    Friend Shared Sub HoldCtrl(boolDown As Boolean)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Instance
        Dim keyboard As Object = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", flags).GetValue(Nothing)
        Dim keyState = CType(keyboard.GetType().GetField("key_state_table", flags).GetValue(keyboard), Byte())
        keyState(Keys.ControlKey) = If(boolDown, CByte(&H80), CByte(0))
    End Sub

    Public Shared Sub Nothing_(main As Form)
    End Sub

    ''' <summary>Types a new patient and saves it.</summary>
    Public Shared Sub NewPatient(main As Form)
        Dim m = CType(main, Program)
        m.btn_NewPatient.PerformClick()
        m.ed_LastName.Text = "Muster"
        m.ed_FirstName.Text = "Max"
        m.TextBox_DOB.Text = "02.03.1961"
        m.ed_ID.Text = "ID42"
        m.btn_SavePatient.PerformClick()
        Application.DoEvents()
        Assert.Equal(1, m.DataGridView_Patients.Rows.Count)
    End Sub

    ''' <summary>The patient list as it stands after the start.</summary>
    Public Shared Sub ListHasMuster(main As Form)
        Dim m = CType(main, Program)
        Assert.Equal("Muster", m.DataGridView_Patients.Rows(0).Cells("LastName").Value)
    End Sub

End Class
