Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports ImportDialog = PatientDataManagement.Import

''' <summary>Import, bulk import, automatic import and backup (issue 6).</summary>
Partial Public Class Scenarios

    ''' <summary>
    ''' Hands the Import dialog to act once its Load has ended (Load lets messages run, so the
    ''' dialog is up before its lists are), other dialogs to other.
    ''' </summary>
    Private Shared Sub OnImport(act As Action(Of ImportDialog), Optional other As Action(Of Form) = Nothing)
        Launcher.OnDialog = Sub(f)
                                Dim imp = TryCast(f, ImportDialog)
                                If imp Is Nothing Then
                                    If other IsNot Nothing Then other(f)
                                    Exit Sub
                                End If
                                Dim loaded As FieldInfo = GetType(ImportDialog).GetField("m_boolFormLoaded", BindingFlags.NonPublic Or BindingFlags.Instance)
                                Dim wait As New Timer With {.Interval = 100}
                                AddHandler wait.Tick, Sub()
                                                          If Not CBool(loaded.GetValue(imp)) Then Exit Sub
                                                          wait.Stop()
                                                          act(imp)
                                                      End Sub
                                wait.Start()
                            End Sub
    End Sub

    ''' <summary>Import dialog on the folder of the settings: both listed patients are imported with OK.</summary>
    Public Shared Sub ImportFolder(main As Form)
        Dim m = CType(main, Program)
        Dim iListed As Integer = -1
        OnImport(Sub(imp)
                     iListed = imp.DataGridView_PatientList.Rows.Count
                     imp.OK_Button.PerformClick()
                 End Sub)
        m.btn_Import.PerformClick()
        Application.DoEvents()
        Assert.Equal(2, iListed)
        Assert.Equal(2, m.DataGridView_Patients.Rows.Count)
    End Sub

End Class
