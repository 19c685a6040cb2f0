Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement

''' <summary>What a user does in the main window; each runs inside the program (Launcher).</summary>
Partial Public Class Scenarios

    ''' <summary>Raises a control's event as Windows would (On... method).</summary>
    Friend Shared Sub Raise(c As Control, sOn As String, e As EventArgs)
        GetType(Control).GetMethod(sOn, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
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
