Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Program = PatientDataManagement.PatientDataManagement
Imports Prog = PatientDataManagement.Main

''' <summary>Examinations, databases and service functions (issue 3, second part).</summary>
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

End Class
