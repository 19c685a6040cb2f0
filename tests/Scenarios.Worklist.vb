Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports Worklist = PatientDataManagement.DCMTK_MWL

''' <summary>Worklist.</summary>
Partial Public Class Scenarios

    ''' <summary>MWL, Berger's entry taken from the listed entries, twice (the first time it
    ''' creates the patient, the second time it finds him); the device starts each time.</summary>
    Public Shared Sub WorklistEntryTakenTwice(main As Form)
        Dim m = CType(main, Program)
        For Each iExams In {1, 2}
            Assert.Equal(2, TakeFromWorklist(m, "Berger"))
            WaitFor(Function() m.DataGridView_ExaminationList.Rows.Count = iExams AndAlso m.Enabled)
        Next
        Assert.Equal(1, m.DataGridView_Patients.Rows.Count)
    End Sub

    ''' <summary>Clicks MWL; once the dialog lists two entries or more (at most 10 s), selects the
    ''' named one and clicks Transfer. The dialog is one form shown anew each time, so it is
    ''' looked for here and not left to Launcher.OnDialog. Returns how many entries were listed.</summary>
    Private Shared Function TakeFromWorklist(m As Program, sLastName As String) As Integer
        Dim listed As Integer = 0
        Dim ticks As Integer = 0
        Dim take As New Timer With {.Interval = 100}
        AddHandler take.Tick, Sub()
                                  Dim mwl = Application.OpenForms.OfType(Of Worklist)().FirstOrDefault(Function(f) f.Visible)
                                  ticks += 1
                                  If mwl Is Nothing OrElse (mwl.DataGridView_MWL.Rows.Count < 2 AndAlso ticks < 100) Then Exit Sub
                                  take.Stop()
                                  listed = mwl.DataGridView_MWL.Rows.Count
                                  For Each row As DataGridViewRow In mwl.DataGridView_MWL.Rows
                                      row.Selected = (CStr(row.Cells("LastName").Value) = sLastName)
                                  Next
                                  mwl.Button_Uebernehmen.PerformClick()
                              End Sub
        take.Start()
        m.Button_CheckMWL.PerformClick()
        take.Stop()
        Return listed
    End Function

End Class
