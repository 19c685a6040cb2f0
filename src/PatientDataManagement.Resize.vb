' Recomputes by hand the position, size and visibility of every control on the patient management
' form each time the form is resized. It first picks which grids are visible from the
' extended-search checkbox. It then builds the left side top-down: the patient group box, whose
' height grows with each configured optional field, then the date filter box, the patient grid,
' and the row of action buttons beneath it. The fields inside the patient box follow, then the
' device-button frame on the right, and last the examination grid, whose bottom is made to line up
' with the patient grid's bottom. Many later values are read from controls placed earlier, so the
' order of the blocks matters, and the global resize flag is True from the start of the pass until
' its last statement.
Imports System.Data.SqlClient

Imports System.IO.Ports

Imports System.Runtime.InteropServices



Imports System.Runtime.InteropServices.Marshal



Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Also callable directly: the split container is only stretched to the client area when the
    ''' form itself is the sender; any other sender keeps the container's current size.
    ''' </summary>
    Private Sub PatientDataManagement_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim iNoOfElements As Integer
        Dim iWidth As Integer
        Dim iTop As Integer
        Dim iTmp As Integer
        Dim boolOK As Boolean
        Dim boolWipeDB As Boolean

        ' Read once and used twice below: it adds a slot to the bottom button row and places the
        ' wipe button.
        boolWipeDB = GLB_Settings.boolShowWipeDatabaseButton

        ' Extended search swaps the patient and examination grids for the single search grid in
        ' the same space and relabels the list caption.
        If CheckBox_ExtendedSearch.Checked Then
            ' Wir befinden uns in der Suchansicht
            DataGridView_Patients.Visible = False
            DataGridView_ExaminationList.Visible = False
            DataGridView_SearchList.Visible = True
            Label_Examinations.Visible = False
            lbl_Patientlist.Text = T(2709, "Previous examinations:")
        Else
            ' Derzeit sind wir in der normalen Ansicht
            DataGridView_SearchList.Visible = False
            DataGridView_Patients.Visible = True
            DataGridView_ExaminationList.Visible = True
            lbl_Patientlist.Visible = True
            Label_Examinations.Visible = True
            lbl_Patientlist.Text = T(3308, "Patient list:")
        End If

        ' Stays True until the final statement of this method, so code elsewhere that reads it can
        ' tell that a layout pass is running.
        GLB_boolResizeInProgress = True

        If sender.Equals(Me) Then
            ' Größe am Splitcontainer anpassen
            SplitContainer_Main.Left = 10
            SplitContainer_Main.Width = ClientSize.Width
            SplitContainer_Main.Height = ClientSize.Height
        End If

        ' Patientengruppe größenmäßig positionieren
        fr_Patient.Left = 5
        fr_Patient.Top = 5
        ' Base height is four button rows plus 50 px, with a button row being the font height plus
        ' 10; with a font height of 13 that is 23 * 4 + 50 = 142.
        fr_Patient.Height = (btn_NewPatient.Font.Height + 10) * 4 + 50  ' Oberen Knöpfe dazurechnen
        ' Only the sex and option columns among ids 1 to 10 count here; each one configured
        ' visible adds a row plus 5 px, so with sex and two options visible at font height 13 the
        ' box grows by 3 * 28 = 84 to 226.
        For iTmp = 1 To 10
            Select Case iTmp
                Case PCOL_sex, PCOL_Option1, PCOL_Option2, PCOL_Option3, PCOL_Option4, PCOL_Option5
                    If GLB_Settings.myPatientViewItems(iTmp).boolVisible = True Then
                        fr_Patient.Height += (btn_NewPatient.Font.Height + 10 + 5)
                    End If
            End Select
        Next

        ' In extended search every visible examination column from 0 to EXCOL_Result gets its own
        ' row, and one more row is added for the invert-result checkbox placed near the end of
        ' this method.
        If CheckBox_ExtendedSearch.Checked = True Then
            For iTmp = 0 To EXCOL_Result
                If GLB_Settings.myExaminationViewItems(iTmp).boolVisible = True Then
                    fr_Patient.Height += (btn_NewPatient.Font.Height + 10 + 5)
                End If
            Next
            fr_Patient.Height += (btn_NewPatient.Font.Height + 10 + 5)
        End If

        ' Untere Gruppe für Datumauswahl positionieren
        GroupBox_PatientFilter.Top = fr_Patient.Top + fr_Patient.Height + 10
        GroupBox_PatientFilter.Left = fr_Patient.Left
        GroupBox_PatientFilter.Width = fr_Patient.Width
        GroupBox_PatientFilter.Height = 60

        ' The Double quotient is rounded on assignment to Integer; for a 400 px box each radio
        ' button is 400 / 4 - 20 = 80 px wide.
        iTmp = (GroupBox_PatientFilter.Width / 4) - 20 ' Breite jedes Radiobuttons
        RadioButton_ExamFilterAll.Top = 25
        RadioButton_ExamFilterAll.Width = iTmp
        ' Left-to-right order is Day, Week, Month, All, each 10 px after the previous; with 80 px
        ' buttons the Left values are 10, 100, 190 and 280, and All must be set last because it
        ' depends on Month.
        RadioButton_ExamFilterDay.Left = 10
        RadioButton_ExamFilterDay.Top = RadioButton_ExamFilterAll.Top
        RadioButton_ExamFilterDay.Width = iTmp
        RadioButton_ExamFilterWeek.Left = RadioButton_ExamFilterDay.Left + iTmp + 10
        RadioButton_ExamFilterWeek.Top = RadioButton_ExamFilterAll.Top
        RadioButton_ExamFilterWeek.Width = iTmp
        RadioButton_ExamFilterMonth.Left = RadioButton_ExamFilterWeek.Left + iTmp + 10
        RadioButton_ExamFilterMonth.Top = RadioButton_ExamFilterAll.Top
        RadioButton_ExamFilterMonth.Width = iTmp
        RadioButton_ExamFilterAll.Left = RadioButton_ExamFilterMonth.Left + iTmp + 10

        ' Tabelle mit Patientenliste links-oben positionieren
        DataGridView_Patients.Left = fr_Patient.Left
        ' The 50 px gap leaves room for the caption label and the database combo box placed above
        ' the grid.
        DataGridView_Patients.Top = GroupBox_PatientFilter.Top + GroupBox_PatientFilter.Height + 50
        DataGridView_Patients.Width = SplitContainer_Main.Panel1.Width - 10
        ' Example: client height 800, patient box 226 and filter box 60 give 800 - 226 - 70 - 150
        ' = 354 px of grid height.
        DataGridView_Patients.Height = ClientSize.Height - fr_Patient.Height - (GroupBox_PatientFilter.Height + 10) - 150

        lbl_Patientlist.Left = fr_Patient.Left
        lbl_Patientlist.Height = 20
        lbl_Patientlist.Width = DataGridView_Patients.Width
        lbl_Patientlist.Top = DataGridView_Patients.Top - lbl_Patientlist.Height - 5

        ' Right-aligned to the grid's right edge, on the same line as the caption label.
        ComboBox_DataBase.Left = DataGridView_Patients.Left + DataGridView_Patients.Width - ComboBox_DataBase.Width
        ComboBox_DataBase.Top = DataGridView_Patients.Top - ComboBox_DataBase.Height - 5
        boolOK = False
        ' The combo box is shown only if at least one database slot from 1 to MAX_DB_COUNT is
        ' enabled; with none enabled it stays hidden.
        For iTmp = 1 To My.Forms.Settings.MAX_DB_COUNT
            If GLB_Settings.OcuDB(iTmp).boolEnabled Then
                boolOK = True
            End If
        Next
        ComboBox_DataBase.Visible = boolOK

        ' Die SearchList wird nun postioniert
        DataGridView_SearchList.Left = DataGridView_Patients.Left + SplitContainer_Main.Left
        DataGridView_SearchList.Top = DataGridView_Patients.Top + SplitContainer_Main.Top
        DataGridView_SearchList.Height = DataGridView_Patients.Height
        DataGridView_SearchList.Width = SplitContainer_Main.Width - 25

        ' boolOK is reused here with a new meaning and drives the optional export button below;
        ' the base count of three covers Import, Export and Delete.
        boolOK = GLB_Settings.boolMinetiaAktiv
        iNoOfElements = 3
        If boolOK Then
            iNoOfElements = iNoOfElements + 1
        End If
        If boolWipeDB Then
            iNoOfElements = iNoOfElements + 1
        End If
        ' Buttons share the grid width minus 10 px gaps; with a 400 px grid and four buttons, (400
        ' - 30) / 4 = 92.5, which rounds to 92 on assignment to Integer.
        btn_Import.Width = ((DataGridView_Patients.Width - ((iNoOfElements - 1) * 10)) / iNoOfElements)
        btn_Import.Height = btn_Import.Font.Height + 10
        btn_Export.Size = btn_Import.Size
        btn_DeletePatient.Size = btn_Import.Size

        btn_Import.Top = DataGridView_Patients.Top + DataGridView_Patients.Height + 10
        btn_Export.Top = btn_Import.Top
        btn_DeletePatient.Top = btn_Import.Top

        btn_Import.Left = DataGridView_Patients.Left
        ' iTmp now acts as a cursor for the next free left edge and advances by one button width
        ' plus 10 after each button, giving the order Import, Export, optional export, Delete,
        ' optional wipe.
        iTmp = btn_Import.Left + btn_Import.Width + 10
        btn_Export.Left = iTmp
        iTmp = iTmp + btn_Import.Width + 10
        If boolOK Then

            btn_ExportMinetia.Visible = True
            btn_ExportMinetia.Size = btn_Import.Size
            btn_ExportMinetia.Top = btn_Import.Top
            btn_ExportMinetia.Left = iTmp
            iTmp = iTmp + btn_Import.Width + 10
        Else
            btn_ExportMinetia.Visible = False
        End If

        btn_DeletePatient.Left = iTmp
        iTmp = iTmp + btn_Import.Width + 10
        If boolWipeDB Then
            btn_MinetiaWipeDB.Size = btn_Import.Size
            btn_MinetiaWipeDB.Left = iTmp
            iTmp = iTmp + btn_Import.Width + 10
            btn_MinetiaWipeDB.Top = btn_Import.Top
            btn_MinetiaWipeDB.Visible = True
        End If

        ' Die Group um den einzelnen Patienten positionieren
        fr_Patient.Width = DataGridView_Patients.Width

        ' Die Größe der Edits einstellen und die Radiobuttons positionieren
        iTop = 30
        ' Fixed rows start at y 30 and are 25 px apart (30, 55, 80, 105), leaving iTop at 130
        ' after the ID row.
        lbl_LastName.Location = New Point(20, iTop)
        iTop = iTop + 25
        lbl_FirstName.Location = New Point(20, iTop)
        iTop = iTop + 25
        lbl_DOB.Location = New Point(20, iTop)
        iTop = iTop + 25
        lbl_ID.Location = New Point(20, iTop)
        iTop = iTop + 25

        ' Labels take the first 80 px from x 20; the value controls start at x 110, which leaves a
        ' 10 px gap.
        Label_Sex.Size = New Size(80, 20)
        lbl_LastName.Size = New Size(80, 20)
        lbl_FirstName.Size = New Size(80, 20)
        lbl_DOB.Size = New Size(80, 20)
        lbl_ID.Size = New Size(80, 20)
        Label_Option1.Size = New Size(80, 20)
        Label_Option2.Size = New Size(80, 20)
        Label_Option3.Size = New Size(80, 20)
        Label_Option4.Size = New Size(80, 20)
        Label_Option5.Size = New Size(80, 20)
        ' The examination search controls copy the size and Left of the patient field controls so
        ' the columns line up; only their Top is set later, by the visibility loop.
        Label_ExamDate.Size = lbl_LastName.Size
        Label_ExamDate.Left = lbl_LastName.Left
        DateTimePicker_ExamDate.Size = DateTimePicker_DOB.Size
        DateTimePicker_ExamDate2.Size = DateTimePicker_DOB2.Size
        DateTimePicker_ExamDate.Left = DateTimePicker_DOB.Left
        DateTimePicker_ExamDate2.Left = DateTimePicker_DOB2.Left

        Label_Device.Size = Label_ExamDate.Size
        Label_Device.Left = Label_ExamDate.Left
        ComboBox_Device.Size = ed_LastName.Size
        ComboBox_Device.Left = DateTimePicker_ExamDate.Left

        Label_Eye.Size = Label_ExamDate.Size
        Label_Eye.Left = Label_ExamDate.Left
        ComboBox_Eye.Size = ed_LastName.Size
        ComboBox_Eye.Left = DateTimePicker_ExamDate.Left

        Label_UntTyp.Size = Label_ExamDate.Size
        Label_UntTyp.Left = Label_ExamDate.Left
        TextBox_UntTyp.Size = ed_LastName.Size
        TextBox_UntTyp.Left = ed_LastName.Left

        Label_InfoText.Size = Label_ExamDate.Size
        Label_InfoText.Left = Label_ExamDate.Left
        TextBox_InfoText.Size = ed_LastName.Size
        TextBox_InfoText.Left = ed_LastName.Left

        Label_Result.Size = Label_ExamDate.Size
        Label_Result.Left = Label_ExamDate.Left
        TextBox_Result.Size = ed_LastName.Size
        TextBox_Result.Left = ed_LastName.Left
        CheckBox_InvertResult.Left = ed_LastName.Left
        CheckBox_InvertResult.Size = ed_LastName.Size

        ' Every optional row is hidden first and shown again only if configured visible, so a
        ' setting switched off takes effect on the next resize.
        Label_Option1.Visible = False
        Label_Option2.Visible = False
        Label_Option3.Visible = False
        Label_Option4.Visible = False
        Label_Option5.Visible = False

        TextBox_Option1.Visible = False
        TextBox_Option2.Visible = False
        TextBox_Option3.Visible = False
        TextBox_Option4.Visible = False
        TextBox_Option5.Visible = False
        Label_ExamDate.Visible = False
        DateTimePicker_ExamDate.Visible = False
        DateTimePicker_ExamDate2.Visible = False
        Label_Device.Visible = False
        ComboBox_Device.Visible = False
        Label_Eye.Visible = False
        ComboBox_Eye.Visible = False
        Label_UntTyp.Visible = False
        TextBox_UntTyp.Visible = False
        Label_InfoText.Visible = False
        TextBox_InfoText.Visible = False
        Label_Result.Visible = False
        TextBox_Result.Visible = False
        CheckBox_InvertResult.Visible = False
        Label_Sex.Visible = False
        ComboBox_Sex.Visible = False
        ' Steps iTop back to the ID row (105) so the first increment in the loop below lands on
        ' 130.
        iTop = iTop - 25

        ' iNoOfElements is reused as the loop variable; each visible column takes the next 25 px
        ' row, so rows appear in the order of the PCOL constants with no gaps for hidden ones.
        For iNoOfElements = PCOL_sex To PCOL_Option5
            If GLB_Settings.myPatientViewItems(iNoOfElements).boolVisible Then
                iTop = iTop + 25
                Select Case iNoOfElements
                    Case PCOL_sex
                        ' Only the label is placed here; ComboBox_Sex is placed further down from
                        ' Label_Sex.Top.
                        Label_Sex.Location = New Point(20, iTop)
                        Label_Sex.Visible = True
                        ComboBox_Sex.Visible = True
                    Case PCOL_Option1
                        Label_Option1.Location = New Point(20, iTop)
                        TextBox_Option1.Location = New Point(110, iTop)
                        Label_Option1.Visible = True
                        TextBox_Option1.Visible = True
                    Case PCOL_Option2
                        Label_Option2.Location = New Point(20, iTop)
                        TextBox_Option2.Location = New Point(110, iTop)
                        Label_Option2.Visible = True
                        TextBox_Option2.Visible = True
                    Case PCOL_Option3
                        Label_Option3.Location = New Point(20, iTop)
                        TextBox_Option3.Location = New Point(110, iTop)
                        Label_Option3.Visible = True
                        TextBox_Option3.Visible = True
                    Case PCOL_Option4
                        Label_Option4.Location = New Point(20, iTop)
                        TextBox_Option4.Location = New Point(110, iTop)
                        Label_Option4.Visible = True
                        TextBox_Option4.Visible = True
                    Case PCOL_Option5
                        Label_Option5.Location = New Point(20, iTop)
                        TextBox_Option5.Location = New Point(110, iTop)
                        Label_Option5.Visible = True
                        TextBox_Option5.Visible = True
                End Select
            End If
        Next

        ' Examination search rows continue below the last patient row, using the same 25 px step.
        If CheckBox_ExtendedSearch.Checked = True Then
            For iNoOfElements = 0 To EXCOL_Result
                If GLB_Settings.myExaminationViewItems(iNoOfElements).boolVisible Then
                    iTop = iTop + 25
                    Select Case iNoOfElements
                        Case EXCOL_DateTime
                            Label_ExamDate.Top = iTop
                            DateTimePicker_ExamDate.Top = iTop
                            DateTimePicker_ExamDate2.Top = iTop
                            Label_ExamDate.Visible = True
                            DateTimePicker_ExamDate.Visible = True
                            DateTimePicker_ExamDate2.Visible = True
                        Case EXCOL_Device
                            ' For this one vendor name the device row stays hidden, but iTop has
                            ' already advanced, so an empty 25 px row remains at that point.
                            If Devices.OEM_VENDORNAME = "Keeler" Then
                            Else
                                Label_Device.Top = iTop
                                ComboBox_Device.Top = iTop
                                Label_Device.Visible = True
                                ComboBox_Device.Visible = True
                            End If
                        Case EXCOL_Eye
                            Label_Eye.Top = iTop
                            ComboBox_Eye.Top = iTop
                            Label_Eye.Visible = True
                            ComboBox_Eye.Visible = True
                        Case EXCOL_UntTyp
                            Label_UntTyp.Top = iTop
                            TextBox_UntTyp.Top = iTop
                            Label_UntTyp.Visible = True
                            TextBox_UntTyp.Visible = True
                        Case EXCOL_InfoText
                            Label_InfoText.Top = iTop
                            TextBox_InfoText.Top = iTop
                            Label_InfoText.Visible = True
                            TextBox_InfoText.Visible = True
                        Case EXCOL_Result
                            Label_Result.Top = iTop
                            TextBox_Result.Top = iTop
                            Label_Result.Visible = True
                            TextBox_Result.Visible = True
                    End Select
                End If
            Next
            ' This extra row matches the additional height added to fr_Patient earlier in extended
            ' search mode.
            iTop = iTop + 25
            CheckBox_InvertResult.Visible = True
            CheckBox_InvertResult.Top = iTop
        End If

        ' All value controls sit at x 110 on their label's row; ComboBox_Sex takes Label_Sex.Top
        ' even when both are hidden.
        ComboBox_Sex.Location = New Point(110, Label_Sex.Top)
        ed_LastName.Location = New Point(110, lbl_LastName.Top)
        ed_FirstName.Location = New Point(110, lbl_FirstName.Top)
        DateTimePicker_DOB.Location = New Point(110, lbl_DOB.Top)
        ed_ID.Location = New Point(110, lbl_ID.Top)


        ' When start without a patient is allowed, New shrinks to 40 px and Clear takes the same
        ' size right beside it; otherwise New is 80 px and Clear collapses to 0 x 0. Either way
        ' the pair ends 20 px (lbl_LastName.Left) from the box's right edge, e.g. 400 - 80 - 20 =
        ' 300.
        If GLB_Settings.boolAllowStartWithoutPatient Then
            btn_NewPatient.Size = New Size(40, btn_NewPatient.Font.Height + 10)
            btn_ClearPatient.Size = btn_NewPatient.Size
            btn_NewPatient.Location = New Point(fr_Patient.Width - (2 * btn_NewPatient.Width) - lbl_LastName.Left, 30)
        Else
            btn_NewPatient.Size = New Size(80, btn_NewPatient.Font.Height + 10)
            btn_NewPatient.Location = New Point(fr_Patient.Width - btn_NewPatient.Width - lbl_LastName.Left, 30)
            btn_ClearPatient.Size = New Size(0, 0)
        End If
        btn_ClearPatient.Location = New Point(btn_NewPatient.Left + btn_NewPatient.Width, btn_NewPatient.Top)
        btn_SavePatient.Size = New Size(80, btn_NewPatient.Font.Height + 10)
        ' Save takes exactly the same spot as New.
        btn_SavePatient.Location = btn_NewPatient.Location

        btn_RenamePatient.Size = btn_SavePatient.Size
        ' The right-hand button column sits at New's Left, with fixed rows at y 55, 80 and 105.
        btn_RenamePatient.Location = New Point(btn_NewPatient.Left, 55)
        btn_Search.Size = btn_SavePatient.Size
        btn_Search.Location = New Point(btn_NewPatient.Left, 80)

        CheckBox_ExtendedSearch.Size = btn_SavePatient.Size
        CheckBox_ExtendedSearch.Location = New Point(btn_NewPatient.Left, 105)

        Button_CheckMWL.Left = btn_SavePatient.Left
        ' Anchored 35 px above the bottom of the patient box, so it moves with the box's computed
        ' height.
        Button_CheckMWL.Top = fr_Patient.Height - 35
        Button_CheckMWL.Size = btn_SavePatient.Size
        Dim objFontHeight = btn_NewPatient.Font.Height
        ' Editor width is the box width minus the button column, the label column and 60 px; for a
        ' 400 px box that is 400 - 80 - 80 - 60 = 180, shared by every editor below.
        ComboBox_Sex.Size = New Size(fr_Patient.Width - btn_SavePatient.Width - lbl_LastName.Width - 60, objFontHeight)
        ed_LastName.Size = New Size(ComboBox_Sex.Width, objFontHeight)
        ed_FirstName.Size = New Size(ed_LastName.Width, objFontHeight)
        ed_ID.Size = New Size(ed_LastName.Width, objFontHeight)
        TextBox_Option1.Size = New Size(ed_LastName.Width, objFontHeight)
        TextBox_Option2.Size = New Size(ed_LastName.Width, objFontHeight)
        TextBox_Option3.Size = New Size(ed_LastName.Width, objFontHeight)
        TextBox_Option4.Size = New Size(ed_LastName.Width, objFontHeight)
        TextBox_Option5.Size = New Size(ed_LastName.Width, objFontHeight)

        ' In search mode the DOB picker takes half the editor width minus 5 so a second picker can
        ' sit beside it as a range, and Cancel moves up to y 80; otherwise the picker is full
        ' width and Cancel sits at y 105.
        If GLB_boolSearchMode Then
            DateTimePicker_DOB.Height = ed_LastName.Height
            DateTimePicker_DOB.Width = (ed_LastName.Width * 0.5) - 5
            btn_Cancel.Size = New Size(95, btn_Cancel.Font.Height + 10)
            btn_Cancel.Location = New Point(btn_NewPatient.Left, 80)
        Else
            DateTimePicker_DOB.Size = New Size(ed_LastName.Width, objFontHeight)
            btn_Cancel.Size = New Size(80, btn_Cancel.Font.Height + 10)
            btn_Cancel.Location = New Point(btn_NewPatient.Left, 105)
        End If

        ' Shares the Rename button's size and location.
        btn_SearchCSV.Size = btn_RenamePatient.Size
        btn_SearchCSV.Location = btn_RenamePatient.Location

        ' The DOB text box exactly overlays the date picker.
        TextBox_DOB.Size = DateTimePicker_DOB.Size
        TextBox_DOB.Location = DateTimePicker_DOB.Location
        DateTimePicker_DOB2.Top = DateTimePicker_DOB.Top
        DateTimePicker_DOB2.Height = ed_LastName.Height
        DateTimePicker_DOB2.Width = ((ed_LastName.Width * 0.5) - 5)
        ' With a 180 px editor width at x 110, DOB2 is 85 px wide and starts at 110 + 85 + 10 =
        ' 205.
        DateTimePicker_DOB2.Left = ed_LastName.Left + DateTimePicker_DOB2.Width + 10

        ' Die Höhe richtet sich nach der Zahl der Geräte um fast mit dem Ausschnitt der Patienten überein zu stimmen
        iWidth = CInt(Math.Min(SplitContainer_Main.Panel2.Width - 25, SplitContainer_Main.Width * 0.65))
        fr_Functions.Width = iWidth
        fr_Functions.Height = 300
        fr_Functions.Left = SplitContainer_Main.Panel2.Width - iWidth - 20
        fr_Functions.Top = fr_Patient.Top
        ' The three command buttons stack on the frame's right side at y 25, 60 and 95.
        btn_Settings.Size = New Size(130, 25)
        Button_Backup.Size = btn_Settings.Size
        btn_Ende.Size = btn_Settings.Size
        btn_Settings.Location = New Point(fr_Functions.Width - btn_Settings.Width - 15, 25)
        Button_Backup.Location = New Point(btn_Settings.Left, btn_Settings.Top + btn_Settings.Height + 10)
        btn_Ende.Location = New Point(btn_Settings.Left, Button_Backup.Top + Button_Backup.Height + 10)
        ' Every device button gets one width: the widest caption of the nine, at least 94 px, plus
        ' the side margins and 10; a widest caption of 120 px with 3 px margins gives 136.
        iTmp = 94
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device1.Text, btn_Device1.Font).Width))
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device2.Text, btn_Device2.Font).Width))
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device3.Text, btn_Device3.Font).Width))
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device4.Text, btn_Device4.Font).Width))
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device5.Text, btn_Device5.Font).Width))
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device6.Text, btn_Device6.Font).Width))
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device7.Text, btn_Device7.Font).Width))
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device8.Text, btn_Device8.Font).Width))
        iTmp = Math.Max(iTmp, (TextRenderer.MeasureText(btn_Device9.Text, btn_Device9.Font).Width))
        iTmp = iTmp + (btn_Device1.Margin.Left + btn_Device1.Margin.Right + 10)
        btn_Device1.Size = New Size(iTmp, 25)
        btn_Device2.Size = btn_Device1.Size
        btn_Device3.Size = btn_Device1.Size
        btn_Device4.Size = btn_Device1.Size
        btn_Device5.Size = btn_Device1.Size
        btn_Device6.Size = btn_Device1.Size
        btn_Device7.Size = btn_Device1.Size
        btn_Device8.Size = btn_Device1.Size
        btn_Device9.Size = btn_Device1.Size

        ' Buttons stack 35 px apart from y 25, so button n has Top 25 + (n - 1) * 35.
        btn_Device1.Location = New Point(15, 25)
        btn_Device2.Location = New Point(15, btn_Device1.Top + btn_Device1.Height + 10)
        btn_Device3.Location = New Point(15, btn_Device2.Top + btn_Device2.Height + 10)
        btn_Device4.Location = New Point(15, btn_Device3.Top + btn_Device3.Height + 10)
        btn_Device5.Location = New Point(15, btn_Device4.Top + btn_Device4.Height + 10)
        btn_Device6.Location = New Point(15, btn_Device5.Top + btn_Device5.Height + 10)
        btn_Device7.Location = New Point(15, btn_Device6.Top + btn_Device6.Height + 10)
        btn_Device8.Location = New Point(15, btn_Device7.Top + btn_Device7.Height + 10)
        btn_Device9.Location = New Point(15, btn_Device8.Top + btn_Device8.Height + 10)
        ' The frame ends 20 px below the lowest visible button from 4 to 9, and covers at least
        ' button 3 (95 + 25 + 20 = 140); with buttons up to 5 visible it is 165 + 25 + 20 = 210.
        fr_Functions.Height = btn_Device3.Top + btn_Device9.Height + 20
        If btn_Device4.Visible Then
            fr_Functions.Height = btn_Device4.Top + btn_Device9.Height + 20
        End If
        If btn_Device5.Visible Then
            fr_Functions.Height = btn_Device5.Top + btn_Device9.Height + 20
        End If
        If btn_Device6.Visible Then
            fr_Functions.Height = btn_Device6.Top + btn_Device9.Height + 20
        End If
        If btn_Device7.Visible Then
            fr_Functions.Height = btn_Device7.Top + btn_Device9.Height + 20
        End If
        If btn_Device8.Visible Then
            fr_Functions.Height = btn_Device8.Top + btn_Device9.Height + 20
        End If
        If btn_Device9.Visible Then
            fr_Functions.Height = btn_Device9.Top + btn_Device9.Height + 20
        End If
        ' Die Liste der Untersuchungen positionieren
        If fr_Functions.Height < fr_Patient.Height Then
            ' The frame is never shorter than the patient box, so the grids below both sides start
            ' from comparable heights.
            fr_Functions.Height = fr_Patient.Height
        End If

        DataGridView_ExaminationList.Left = 5
        ' The height is chosen so the examination grid's bottom edge matches the patient grid's
        ' bottom edge.
        DataGridView_ExaminationList.Top = fr_Functions.Top + fr_Functions.Height + 50
        DataGridView_ExaminationList.Width = SplitContainer_Main.Panel2.Width - 25
        DataGridView_ExaminationList.Height = (DataGridView_Patients.Height + DataGridView_Patients.Top) - DataGridView_ExaminationList.Top

        Label_Examinations.Left = DataGridView_ExaminationList.Left
        Label_Examinations.Height = 20
        Label_Examinations.Width = DataGridView_ExaminationList.Width
        ' The caption sits directly on top of the grid, with no gap.
        Label_Examinations.Top = DataGridView_ExaminationList.Top - Label_Examinations.Height

        ' Column widths are restored from the settings only once the columns exist; patient
        ' columns 1 to PCOL_Option5 are set, and column 0 keeps its width.
        If GLB_boolDatabaseBindingOK Then

            For iTmp = 1 To PCOL_Option5
                DataGridView_Patients.Columns(iTmp).Width = GLB_Settings.myPatientViewItems(iTmp).iWidth
            Next
        End If

        ' Examination columns 0 to 7 take their stored widths only after they have been created.
        If GLB_boolExaminationColumnsCreated Then

            For iTmp = 0 To 7
                DataGridView_ExaminationList.Columns(iTmp).Width = GLB_Settings.myExaminationViewItems(iTmp).iWidth
            Next
        End If

        btn_DeleteExamination.Size = btn_Export.Size
        btn_DeleteExamination.Top = btn_Export.Top
        ' Right-aligned under the examination grid, on the same row as the patient action buttons,
        ' with Label_Pi 1 px to its right.
        btn_DeleteExamination.Left = DataGridView_ExaminationList.Left + DataGridView_ExaminationList.Width - btn_DeleteExamination.Width
        Label_Pi.Left = btn_DeleteExamination.Left + btn_DeleteExamination.Width + 1
        Label_Pi.Top = btn_DeleteExamination.Top

        ' Window state and size are written back to the settings on every resize except during
        ' startup, so the sizing done while starting cannot overwrite the stored values.
        If boolStartUpCondition = False Then
            GLB_Settings.iMainWindowState = Me.WindowState
            GLB_Settings.iMainWindowHeight = Me.Height
            GLB_Settings.iMainWindowWidth = Me.Width
        End If
        GLB_boolResizeInProgress = False

    End Sub

    ' End of Patient Data Management

End Class
