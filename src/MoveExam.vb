' A modal dialog in which the user picks the target patient for moving or copying an examination.
' Before showing it, callers set the shared fields sSourcePatient, sExamInfo and bytCopyMode. On
' load it fills a grid from tblPatient of the currently used database and sorts it by the
' configured column. Selecting a row shows a summary of that patient, and typing a letter jumps to
' the first last name starting with it. OK writes the chosen row's FileName into the shared
' sTargetPatient and closes with DialogResult.OK; Cancel closes with DialogResult.Cancel.
Imports System.IO
Imports System.Globalization
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Data.Common
Imports System.Data
Imports System.Data.OleDb
Public Class MoveExam
    Public Shared sSourcePatient As String
    Public Shared sExamInfo As String
    ''' <summary>
    ''' Load never resets this shared field, so it keeps a value from an earlier use until OK
    ''' overwrites it.
    ''' </summary>
    Public Shared sTargetPatient As String = ""   '! Returnvalue
    ''' <summary>
    ''' 1 sets the move captions and 2 the copy captions; any other value leaves the title and OK
    ''' button text as the designer set them.
    ''' </summary>
    Public Shared bytCopyMode As Byte = 1

#Region "Auto created procedures"

    'Variablen für einen Zugriff auf DB
    Dim objDS As New DataSet
    Dim objCmd As System.Data.OleDb.OleDbDataAdapter
    Dim objBuilder As System.Data.OleDb.OleDbCommandBuilder
    ''' <summary>
    ''' Created in MoveExam_Load and only used there to fill objDS.
    ''' </summary>
    Dim objConn As System.Data.OleDb.OleDbConnection

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim oRow As DataGridViewRow

        ' Überprüfen ob eine Zeile selektiert wurde
        If DataGridView_PatientList.SelectedRows.Count = 1 Then
            ' The loop runs exactly once, because the check above allows only a single selected
            ' row. FileName is read from a hidden column.
            For Each oRow In DataGridView_PatientList.SelectedRows
                sTargetPatient = oRow.Cells("FileName").Value.ToString
            Next
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show(T(1010, "Select a patient !"))       ' Select a patient!
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub MoveExam_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oFIQ As FileInfo
        Dim sConn As String

        ' The same mode test is repeated below for the OK button caption, so title and button
        ' always name the same action.
        If bytCopyMode = 1 Then
            Me.Text = T(3260, "Move examination")   ' Move examination
        End If
        If bytCopyMode = 2 Then
            Me.Text = T(3265, "Copy examination")   ' Copy examination
        End If
        Label_Source.Text = T(3261, "Patient source") & ":"        ' Patient source
        Label_SourceInfo.Text = sSourcePatient   '! Angabe des selektierten Patienten
        Label_Exam.Text = T(3262, "Examination") & ":"          ' Examination
        Label_ExamInfo.Text = sExamInfo          '! Angabe des selektierten Examens
        Label_Target.Text = T(3263, "Patient target") & ":"        ' Patient target
        Label_TargetInfo.Text = ""               '! Angabe des selektierten Ziels
        Cancel_Button.Text = T(1761, "Cancel")             ' Cancel
        If bytCopyMode = 1 Then
            OK_Button.Text = T(3260, "Move examination")             ' OK / Move examination
        End If
        If bytCopyMode = 2 Then
            OK_Button.Text = T(3265, "Copy examination")             ' Copy examination
        End If

        ' Überprüfen, ob eine gültige DB angegeben wurde
        oFIQ = New FileInfo(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sDataBaseFile)
        ' If the configured database file is missing, the grid stays unbound and empty, so no row
        ' can be selected and OK only shows the message.
        If oFIQ.Exists Then
            ' DFB Verbindung
            sConn = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
            objConn = New OleDbConnection(sConn)
            ' Fill opens the closed connection itself and closes it again afterwards, so the
            ' explicit Close below finds it already closed.
            objCmd = New OleDbDataAdapter("SELECT * FROM tblPatient", objConn)

            ' Neue Selektion -> alle vorhergehenden löschen
            DataGridView_PatientList.ClearSelection()

            ' Datagridview clear
            objDS.Clear()

            ' Tabelle in Dataset laden
            objCmd.Fill(objDS, "tblPatient")
            objBuilder = New OleDbCommandBuilder(objCmd)

            ' Daten sichtbar machen
            DataGridView_PatientList.DataSource = objDS
            ' The DataMember binds the grid to the table loaded above, and the grid columns are
            ' generated from that table's fields. Every column name used below must exist there,
            ' or the lookup fails.
            DataGridView_PatientList.DataMember = "tblPatient"
            objConn.Close()

            DataGridView_PatientList.Columns("InternalID").Visible = False
            DataGridView_PatientList.Columns("Sex").Visible = False
            DataGridView_PatientList.Columns("Comment1").Visible = False
            DataGridView_PatientList.Columns("Comment2").Visible = False
            DataGridView_PatientList.Columns("Comment3").Visible = False
            DataGridView_PatientList.Columns("Comment4").Visible = False
            DataGridView_PatientList.Columns("Comment5").Visible = False
            ' FileName is hidden but still read by OK_Button_Click.
            DataGridView_PatientList.Columns("FileName").Visible = False

            DataGridView_PatientList.Columns("LastName").HeaderText = T(4003, "Lastname")         ' Lastname
            DataGridView_PatientList.Columns("FirstName").HeaderText = T(4004, "Firstname")        ' Firstname
            DataGridView_PatientList.Columns("DateOfBirth").HeaderText = T(4005, "Date of birth")      ' Date of birth
            DataGridView_PatientList.Columns("ExternalID").HeaderText = T(4006, "ID")       ' ID

            ' Alle Spaltenbreiten anpassen
            DataGridView_PatientList.AutoResizeColumns()

            ' Kriterium für Sortierung eintragen
            If GLB_Settings.sPatientSortOrder = "Ascending" Then
                DataGridView_PatientList.Sort(DataGridView_PatientList.Columns(GLB_Settings.sPatientSortColumn), System.ComponentModel.ListSortDirection.Ascending)
            Else
                DataGridView_PatientList.Sort(DataGridView_PatientList.Columns(GLB_Settings.sPatientSortColumn), System.ComponentModel.ListSortDirection.Descending)
            End If
        End If
    End Sub

#End Region

#Region " Datagrid selection"


    ' Anzeige des selektierten Ziels
    Private Sub DataGridView_PatientList_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView_PatientList.CurrentCellChanged
        Dim oRow As DataGridViewRow
        Dim sDateF As String

        ' Um sich an die Ausgabeeinstellungen des Betriebssystems zu halten
        sDateF = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

        ' If several rows are selected, the label shows the last one visited. For example, with
        ' ShortDatePattern "dd.MM.yyyy" the text reads "Meier, Anna, 05.03.1960, 1234".
        For Each oRow In DataGridView_PatientList.SelectedRows
            Label_TargetInfo.Text = oRow.Cells("LastName").Value.ToString & ", " & oRow.Cells("FirstName").Value.ToString & ", " & Format(oRow.Cells("DateOfBirth").Value, sDateF) & ", " & oRow.Cells("ExternalID").Value.ToString
        Next
    End Sub

    Private Sub DataGridView_PatientList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView_PatientList.KeyUp
        ' Code für die Navigation im Datagrid
        '.Fokussiert bei Tastendruck auf den entsprechenden Ersten Buchstaben im Nachnamen
        Dim iRow, iSelR As Integer
        Dim bFound As Boolean
        Dim sT As String
        Dim sL As String

        ' Key codes 65 to 90 are the letters A to Z, so digits, navigation and other keys are
        ' ignored.
        If e.KeyCode < 65 Or e.KeyCode > 90 Then
            Exit Sub
        End If

        If DataGridView_PatientList.Rows.Count <= 0 Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        ' Chr(77) gives "M", which is compared with the upper-cased first character of each last
        ' name.
        sT = Chr(e.KeyCode)

        ' The search only runs while the LastName column is visible.
        If DataGridView_PatientList.Columns("LastName").Visible Then
            ' Nachnamen vergleichen
            bFound = False
            iSelR = 0
            ' Rows are scanned in their current sorted order, and the loop stops at the first
            ' match. For example, with rows Adams, Meier, Müller, pressing M picks row 1 (Meier).
            For iRow = 0 To DataGridView_PatientList.Rows.Count - 1
                sL = Mid(Convert.ToString(DataGridView_PatientList.Rows(iRow).Cells("LastName").Value), 1, 1).ToUpper
                If sL = sT Then
                    bFound = True
                    iSelR = iRow
                End If
                If bFound Then
                    Exit For
                End If
            Next iRow

            If bFound Then
                ' Ersten treffen selektieren
                DataGridView_PatientList.ClearSelection()
                DataGridView_PatientList.Rows(iSelR).Selected = True

                ' Erste Zeile ausgeben
                DataGridView_PatientList.CurrentCell = DataGridView_PatientList.Rows(iSelR).Cells(DataGridView_PatientList.FirstDisplayedScrollingColumnIndex)
            End If
        End If

        Me.Cursor = Cursors.Arrow
    End Sub


#End Region

End Class
