' Turns incoming patient orders into rows of tblPatient and matching patient files under the main
' data path, then reloads and selects the patient in DataGridView_Patients. AddMWLPatient and
' AddGDTPatient match an order to a grid row, either by external ID or by a search routine. A
' matched patient whose data differ is rewritten through ChangeGDTPatient, or re-keyed through
' ReplacePatID; an unmatched one gets a hash-named file and a new row. Watcher handlers read GDT
' and HL7 files from their folders, retrying until the reader reports success, and then delete
' them. On the master PC, a patient file without a table row is turned into a record of type 90002
' and passed to ProcessGDT. Otherwise the data-folder handlers set GLB_boolDatabaseNeedsRedrawing,
' which the update timer clears before reloading the grid.
Imports System.Data.OleDb
Imports System.IO
Imports System.Threading
Imports System.Text

Partial Public Class PatientDataManagement
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When the ExternalID in grid row iFound differs, ignoring case, from the order's sPatID, the
    ''' patient is re-keyed. Its data are read back from its file, the table row is deleted and
    ''' inserted again with the new ID, and the file is regenerated and merged so it carries the new
    ''' ID. The function returns whatever SearchPatientFromDataGridViewMWL gives after the grid
    ''' reload; with equal IDs iFound comes back unchanged.
    ''' </summary>
    Private Function ReplacePatID(ByVal iFound As Integer, ByVal patient As GDTsatz) As Integer

        Dim sID As New Object
        Dim _Sex As Byte
        Dim adapter_Patient As OleDbDataAdapter
        Dim cb_Patient As OleDbCommandBuilder
        Dim newPatient As DataRow
        Dim PatientDateTime As New DateTime
        Dim CurrentCommandCount As Integer
        Dim MaxCommandCount As Integer
        Dim boolUpdateHash As Byte
        Dim dataset_Patient As DataSet
        Dim dataTable_Patient As DataTable

        ' A DBNull cell gives an empty string through ToString, which then differs from any
        ' non-empty sPatID.
        sID = DataGridView_Patients.Rows(iFound).Cells("ExternalID").Value
        If sID.ToString.ToUpper <> patient.sPatID.ToUpper Then
            'PatID unterschiedlich - ersetze Pat-ID
            dataset_Patient = New DataSet()

            Dim sFileName As String = DataGridView_Patients.Rows(iFound).Cells("FileName").Value
            Dim _InternalID As Integer
            Dim sLastName As String = ""
            Dim sFirstName As String = ""
            Dim sExternalID As String = ""
            Dim sComment1 As String = ""
            Dim sComment2 As String = ""
            Dim sComment3 As String = ""
            Dim sComment4 As String = ""
            Dim sComment5 As String = ""

            '1. Read Patient File
            Dim sFilePat As String = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFileName
            Dim boolBildDataFrom00A0Exists As Boolean
            ' Fills sex, names, birth date, ID, the five comments and the counters from the
            ' existing patient file; only the ID is replaced before the data are written back.
            TempPat.GetPatientInfoFromFile(sFilePat, _Sex, sLastName, sFirstName, PatientDateTime, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, boolBildDataFrom00A0Exists, CurrentCommandCount, MaxCommandCount)
            boolUpdateHash = boolBildDataFrom00A0Exists

            '2. Delete Old Record
            _InternalID = DataGridView_Patients.Rows(iFound).Cells("InternalID").Value
            ' The row is fetched by its InternalID, formatted as plain digits into the SQL text,
            ' and the command builder derives the DELETE that Update sends. Rows(0) requires that
            ' such a row exists, otherwise indexing throws.
            adapter_Patient = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID=" & Format(_InternalID, ""), GLB_objConn)
            cb_Patient = New OleDbCommandBuilder(adapter_Patient)
            adapter_Patient.Fill(dataset_Patient, "tblPatient")
            dataTable_Patient = dataset_Patient.Tables("tblPatient")
            dataTable_Patient.Rows(0).Delete()
            adapter_Patient.Update(dataset_Patient, "tblPatient")

            '3. Insert New Record
            sExternalID = patient.sPatID

            ' The same DataSet is filled again with the whole table. After the previous Update the
            ' deleted row was accepted and dropped, so the table holds the current rows, and the
            ' new builder derives the INSERT.
            adapter_Patient = New OleDbDataAdapter("SELECT * FROM tblPatient", GLB_objConn)
            cb_Patient = New OleDbCommandBuilder(adapter_Patient)
            adapter_Patient.Fill(dataset_Patient, "tblPatient")
            dataTable_Patient = dataset_Patient.Tables("tblPatient")
            newPatient = dataTable_Patient.NewRow()
            newPatient.Item("Sex") = _Sex
            ' Empty strings leave their columns at DBNull. Sex, birth date and the old file name
            ' are written unconditionally, so the patient keeps its existing file and only its ID
            ' changes.
            If Len(sLastName) <> 0 Then newPatient.Item("LastName") = sLastName
            If Len(sFirstName) <> 0 Then newPatient.Item("FirstName") = sFirstName
            newPatient.Item("DateOfBirth") = PatientDateTime
            If Len(sExternalID) <> 0 Then newPatient.Item("ExternalID") = sExternalID
            newPatient.Item("FileName") = sFileName
            If Len(sComment1) <> 0 Then newPatient.Item("Comment1") = sComment1
            If Len(sComment2) <> 0 Then newPatient.Item("Comment2") = sComment2
            If Len(sComment3) <> 0 Then newPatient.Item("Comment3") = sComment3
            If Len(sComment4) <> 0 Then newPatient.Item("Comment4") = sComment4
            If Len(sComment5) <> 0 Then newPatient.Item("Comment5") = sComment5
            dataTable_Patient.Rows.Add(newPatient)
            adapter_Patient.Update(dataset_Patient, "tblPatient")

            '4. Update patfile
            sExternalID = patient.sPatID
            ' GetTempFileName creates an empty file; it is removed so that GeneratePatientFile
            ' writes under a free name.
            Dim sTempFile As String = IO.Path.GetTempFileName
            If File.Exists(sTempFile) Then File.Delete(sTempFile)
            TempPat.GeneratePatientFile(sTempFile, _Sex, sLastName, sFirstName, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, PatientDateTime, CurrentCommandCount, MaxCommandCount)
            ' Merges the existing patient file with the freshly generated one. The code then
            ' treats the temporary file as the result, copying it over the original and deleting
            ' it.
            TempPat.MergePatFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFileName, sTempFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainBitmapPath, Nothing, True, True, False, False, "", False, False, TempPat.MergePatAuditLogMode.NoLog)
            File.Delete(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFileName)
            File.Copy(sTempFile, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFileName, True)
            File.Delete(sTempFile)

            ' The reload changes row positions, so the patient is searched again and that new
            ' index is returned.
            ResetDataBinding("")
            iFound = SearchPatientFromDataGridViewMWL(patient)
        End If

        Return iFound

    End Function

    ''' <summary>
    ''' Handles one worklist order: it finds the patient in the grid, updates or re-keys an existing
    ''' entry, or creates a new hash-named file and table row. The chosen file name ends up in
    ''' TextBox_FileName.
    ''' </summary>
    Private Sub AddMWLPatient(ByVal GDT As GDTsatz)

        ' Missing names become "empty" before trimming, so a name of only blanks such as "   " is
        ' not replaced, ends up as "" after Trim, and leaves its column DBNull in a new row.
        If GDT.sVorname = Nothing Then GDT.sVorname = "empty"
        If GDT.sNachname = Nothing Then GDT.sNachname = "empty"
        If GDT.sVorname.Length = 0 Then GDT.sVorname = "empty"
        If GDT.sNachname.Length = 0 Then GDT.sNachname = "empty"
        GDT.sNachname = Trim(GDT.sNachname)
        GDT.sVorname = Trim(GDT.sVorname)
        GDT.sPatID = Trim(GDT.sPatID)
        GDT.sComment1 = Trim(GDT.sComment1)
        GDT.sComment2 = Trim(GDT.sComment2)
        GDT.sComment3 = Trim(GDT.sComment3)
        GDT.sComment4 = Trim(GDT.sComment4)
        GDT.sComment5 = Trim(GDT.sComment5)

        Dim iFound As Integer
        Dim sFilename As String = ""
        Dim i As Integer
        Dim boolFound As Boolean = False

        'Search for Patient
        iFound = -1 'not found
        ' With ID matching on, the first row whose trimmed ExternalID equals the trimmed order ID,
        ' compared case-sensitively, is taken. iFound stays -1 here, but boolFound makes the end
        ' of the method reload the grid with this row's file name.
        If GLB_Settings.boolMWLselectByID Then
            For i = 0 To DataGridView_Patients.Rows.Count - 1
                Dim sPD_ID As New Object
                sPD_ID = DataGridView_Patients.Rows(i).Cells("ExternalID").Value
                If Trim(sPD_ID.ToString) = GDT.sPatID Then
                    Dim actRow As New DataGridViewRow
                    Dim actDOB As System.DateTime = New DateTime
                    Dim boolPatHasChanged As Boolean = False
                    Dim _Sex As Byte
                    Dim sFirstName As String
                    Dim sLastName As String
                    Dim csID As New Object

                    actRow = DataGridView_Patients.Rows(i)

                    csID = actRow.Cells("Sex").Value
                    ' Val turns the stored sex text into a number, e.g. "2" into 2, so it can be
                    ' compared with bGeschlecht.
                    _Sex = Val(csID.ToString)

                    csID = actRow.Cells("FirstName").Value
                    sFirstName = csID.ToString

                    csID = actRow.Cells("LastName").Value
                    sLastName = csID.ToString

                    csID = actRow.Cells("FileName").Value
                    sFilename = csID.ToString

                    ' Birth dates below the picker's minimum are rebuilt as year 1900 plus the
                    ' last two digits. For example, 0045-03-07 is built from 0001-01-01 as
                    ' 0001-01-07, then 0001-03-07, then 1945-03-07.
                    actDOB = actRow.Cells("DateOfBirth").Value
                    If actDOB < DateTimePicker_DOB.MinDate Then
                        Dim abc As New DateTime
                        actDOB = abc.AddDays(actDOB.Day - 1).AddMonths(actDOB.Month - 1).AddYears(actDOB.Year Mod 100 + 1899)
                    End If

                    ' Any difference in first name, last name, birth date or sex lets
                    ' ChangeGDTPatient rewrite the patient and supply the file name to use;
                    ' without a difference the row's own file name is kept.
                    If sFirstName <> GDT.sVorname Then boolPatHasChanged = True
                    If sLastName <> GDT.sNachname Then boolPatHasChanged = True
                    If actDOB <> GDT.dDOB Then boolPatHasChanged = True
                    If _Sex <> GDT.bGeschlecht Then boolPatHasChanged = True
                    If boolPatHasChanged Then sFilename = ChangeGDTPatient(GDT)

                    boolFound = True
                    Exit For

                End If
            Next i
        End If
        ' Without an ID hit, the MWL search routine is used instead. When ID replacement is
        ' enabled, a found row is re-keyed first, and its index may change through the reload.
        If Not boolFound Then
            iFound = SearchPatientFromDataGridViewMWL(GDT)
            'Replace Pat-ID
            If GLB_Settings.boolMWLreplaceID And Not iFound = -1 Then
                iFound = ReplacePatID(iFound, GDT)
            End If

            If iFound <> -1 Then
                'Gefunden
                DataGridView_Patients.Rows(iFound).Selected = True
                DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(iFound).Cells(DataGridView_Patients.FirstDisplayedScrollingColumnIndex)
                sFilename = DataGridView_Patients.Rows(iFound).Cells("Filename").Value.ToString
                If Val(DataGridView_Patients.Rows(iFound).Cells("Sex").Value.ToString) <> GDT.bGeschlecht Then
                    ' Filename searching algorithm may find a patient with wrong gender
                    ' Replace Filename in GDT data with our XTR file
                    sFilename = ChangeGDTPatient(GDT)
                End If
            Else
                'Nicht gefunden
                boolFound = TempPat.GetHashFileName(sFilename, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\", GDT.sNachname, GDT.sVorname, GDT.dDOB, GDT.sPatID)

                'Anlegen
                Dim dataset_Patient As New DataSet()

                'populate dataset_Patient
                Dim strConnection As String = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
                ' A separate connection built from the settings is used for the insert. The
                ' adapter opens and closes it around Fill and Update, and it is closed once more
                ' at the end.
                Dim objConn As New OleDbConnection(strConnection)

                Dim adapter_Patient As New OleDbDataAdapter("SELECT * FROM tblPatient", objConn)
                Dim cb_Patient As New OleDbCommandBuilder(adapter_Patient)
                Dim newPatient As DataRow

                ' Fill loads the whole table, which gives NewRow the table's columns and lets the
                ' builder derive the INSERT.
                adapter_Patient.Fill(dataset_Patient, "tblPatient")
                Dim dataTable_Patient As DataTable = dataset_Patient.Tables("tblPatient")
                newPatient = dataTable_Patient.NewRow()

                ' Names are cut to 30 characters after trimming, so a 35-character last name keeps
                ' its first 30. The hash file name above was computed from the untruncated names,
                ' and comments are stored even when empty.
                If Len(GDT.sNachname) > 30 Then GDT.sNachname = Strings.Left(GDT.sNachname, 30)
                If Len(GDT.sVorname) > 30 Then GDT.sVorname = Strings.Left(GDT.sVorname, 30)
                If Len(GDT.sNachname) <> 0 Then newPatient.Item("LastName") = GDT.sNachname
                If Len(GDT.sVorname) <> 0 Then newPatient.Item("FirstName") = GDT.sVorname
                newPatient.Item("DateOfBirth") = GDT.dDOB
                newPatient.Item("Sex") = GDT.bGeschlecht
                If Len(GDT.sPatID) <> 0 Then newPatient.Item("ExternalID") = GDT.sPatID
                newPatient.Item("FileName") = sFilename
                newPatient.Item("Comment1") = GDT.sComment1
                newPatient.Item("Comment2") = GDT.sComment2
                newPatient.Item("Comment3") = GDT.sComment3
                newPatient.Item("Comment4") = GDT.sComment4
                newPatient.Item("Comment5") = GDT.sComment5
                dataTable_Patient.Rows.Add(newPatient)

                ' Only a hash name without an existing file gets a new patient file. Its code page
                ' is the system ANSI one unless the order carries a non-zero code page, and
                ' boolFound is then set so that the grid is reloaded below.
                If Not boolFound Then
                    Dim CurrentCommandCount As Integer = 0
                    Dim currentEncoding As System.Text.Encoding = System.Text.Encoding.Default
                    Dim codepage As Integer = currentEncoding.CodePage
                    If GDT.iCodePage <> 0 Then codepage = GDT.iCodePage

                    TempPat.GeneratePatientFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFilename, GDT.bGeschlecht, GDT.sNachname, GDT.sVorname, GDT.sPatID, GDT.sComment1, GDT.sComment2, GDT.sComment3, GDT.sComment4, GDT.sComment5, GDT.dDOB, CurrentCommandCount, codepage)
                    boolFound = True
                End If

                'Alle Informationen in die Datenbank schreiben
                adapter_Patient.Update(dataset_Patient, "tblPatient")
                dataset_Patient.Dispose()
                adapter_Patient.Dispose()
                objConn.Close()
            End If
        End If

        ' A row found by the MWL search keeps boolFound False, so it is only selected and not
        ' reloaded. The ID-match and creation paths reload the grid with sFilename and refresh the
        ' examination view.
        If boolFound Then
            ResetDataBinding(sFilename)
            UpdateExaminationView(False)
        End If
        TextBox_FileName.Text = sFilename

    End Sub

    ''' <summary>
    ''' Handles one GDT order. It matches the order to a grid row, gives a matched row that lacks a
    ''' file name a hash name, and creates a file and row for a new patient. It then selects the
    ''' patient and starts the requested device, on the examination dated dateExamPointer when one
    ''' exists.
    ''' </summary>
    Private Sub AddGDTPatient(ByVal GDT As GDTsatz)

        Dim bIndex As Byte
        Dim boolFound As Boolean
        Dim dataset_Patient As New DataSet()
        Dim sFilename As String = ""
        Dim adapter_Patient As OleDbDataAdapter
        Dim cb_Patient As OleDbCommandBuilder
        Dim newPatient As DataRow
        Dim i, j, k As Integer
        Dim currentEncoding As System.Text.Encoding = System.Text.Encoding.Default
        Dim iCurrentCommandCount As Integer = 0
        Dim iCodePage As Integer = currentEncoding.CodePage
        Dim bInfoOK As Boolean

        ' With the system ANSI code page 1252, new files are written with code page 437; a
        ' non-zero code page in the order overrides both.
        If iCodePage = 1252 Then iCodePage = 437
        If GDT.iCodePage <> 0 Then iCodePage = GDT.iCodePage

        'Search for Patient
        boolFound = False

        If GDT.sVorname = Nothing Then GDT.sVorname = "empty"
        If GDT.sNachname = Nothing Then GDT.sNachname = "empty"
        If GDT.sVorname.Length = 0 Then GDT.sVorname = "empty"
        If GDT.sNachname.Length = 0 Then GDT.sNachname = "empty"
        GDT.sNachname = Trim(GDT.sNachname)
        GDT.sVorname = Trim(GDT.sVorname)
        GDT.sPatID = Trim(GDT.sPatID)
        GDT.sComment1 = Trim(GDT.sComment1)
        GDT.sComment2 = Trim(GDT.sComment2)
        GDT.sComment3 = Trim(GDT.sComment3)
        GDT.sComment4 = Trim(GDT.sComment4)
        GDT.sComment5 = Trim(GDT.sComment5)

        ' After Exit For, i still holds the matched row index; the file-name repair below reads
        ' InternalID from row i in this mode, or row k in name mode.
        If GLB_Settings.boolGDTselectByID Then
            '======================================================================================
            'Vergleichen anhand der PatID
            '======================================================================================
            For i = 0 To DataGridView_Patients.Rows.Count - 1
                Dim sPD_ID As New Object
                sPD_ID = DataGridView_Patients.Rows(i).Cells("ExternalID").Value
                If Trim(sPD_ID.ToString) = GDT.sPatID Then
                    Dim actRow As New DataGridViewRow
                    Dim actDOB As System.DateTime = New DateTime
                    Dim boolPatHasChanged As Boolean = False
                    Dim _Sex As Byte
                    Dim sFirstName As String
                    Dim sLastName As String
                    Dim csID As New Object

                    actRow = DataGridView_Patients.Rows(i)

                    csID = actRow.Cells("Sex").Value
                    _Sex = Val(csID.ToString)

                    csID = actRow.Cells("FirstName").Value
                    sFirstName = csID.ToString

                    csID = actRow.Cells("LastName").Value
                    sLastName = csID.ToString

                    csID = actRow.Cells("FileName").Value
                    sFilename = csID.ToString

                    actDOB = actRow.Cells("DateOfBirth").Value
                    If actDOB < DateTimePicker_DOB.MinDate Then
                        Dim abc As New DateTime
                        actDOB = abc.AddDays(actDOB.Day - 1).AddMonths(actDOB.Month - 1).AddYears(actDOB.Year Mod 100 + 1899)
                    End If

                    If sFirstName <> GDT.sVorname Then boolPatHasChanged = True
                    If sLastName <> GDT.sNachname Then boolPatHasChanged = True
                    If actDOB <> GDT.dDOB Then boolPatHasChanged = True
                    If _Sex <> GDT.bGeschlecht Then boolPatHasChanged = True
                    If boolPatHasChanged Then sFilename = ChangeGDTPatient(GDT)

                    boolFound = True
                    Exit For

                End If
            Next i
        Else
            '======================================================================================
            'Vergleichen anhand der Namen
            '======================================================================================
            'Search for Patient
            k = SearchPatientFromDataGridViewGDT(GDT)
            If k <> -1 Then
                Dim actRow As New DataGridViewRow
                Dim csID As New Object
                actRow = DataGridView_Patients.Rows(k)
                csID = actRow.Cells("FileName").Value
                sFilename = csID.ToString
                boolFound = True
            End If
        End If

        If boolFound Then
            If sFilename = "" Then
                ' An existing row without a file name gets a hash name, which is stored in the
                ' row; the file is created when missing, and the row counts as found either way.
                LogInfoMessage("AddGDTPatient: Get an empty filename for existing patient. Creating new filename. >" & GDT.sNachname & "," & GDT.sVorname & "<")
                If Not TempPat.GetHashFileName(sFilename, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\", GDT.sNachname, GDT.sVorname, GDT.dDOB, GDT.sPatID) Then
                    TempPat.GeneratePatientFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFilename, GDT.bGeschlecht, GDT.sNachname, GDT.sVorname, GDT.sPatID, GDT.sComment1, GDT.sComment2, GDT.sComment3, GDT.sComment4, GDT.sComment5, GDT.dDOB, iCurrentCommandCount, iCodePage)
                End If
                Dim dataset_FileName As New DataSet()
                ' The matched row is fetched by parameter, and Rows(0) requires that row to be
                ' present. Update writes the row back with its new FileName.
                adapter_Patient = New OleDbDataAdapter("SELECT * FROM tblPatient WHERE InternalID = ?", GLB_objConn)
                adapter_Patient.SelectCommand.Parameters.AddWithValue("InternalID", DataGridView_Patients.Rows(If(GLB_Settings.boolGDTselectByID, i, k)).Cells("InternalID").Value)
                cb_Patient = New OleDbCommandBuilder(adapter_Patient)
                adapter_Patient.Fill(dataset_FileName, "tblPatient")
                dataset_FileName.Tables("tblPatient").Rows(0).Item("FileName") = sFilename
                adapter_Patient.Update(dataset_FileName, "tblPatient")
                dataset_FileName.Dispose()
                adapter_Patient.Dispose()
                ResetDataBinding(sFilename)
            End If
        Else
            ' Without a grid match, boolFound becomes True when a file under the hash name already
            ' exists. In that case no row is inserted, and the search below only tries to select
            ' an existing row.
            boolFound = TempPat.GetHashFileName(sFilename, GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\", GDT.sNachname, GDT.sVorname, GDT.dDOB, GDT.sPatID)
        End If
        ' Record type 90002 takes the insert path even after a match, and the file is not
        ' regenerated for it. The master-mode Created handler builds such records for patient
        ' files that have no table row.
        If GDT.iSatzart = 90002 Then boolFound = False

        If boolFound Then
            'Patientendatei existiert
            'Gefunden
            k = SearchPatientFromDataGridViewGDT(GDT)
            If k <> -1 Then
                DataGridView_Patients.Rows(k).Selected = True
                DataGridView_Patients.CurrentCell = DataGridView_Patients.Rows(k).Cells(DataGridView_Patients.FirstDisplayedScrollingColumnIndex)
            End If
        Else
            Dim strConnection As String = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
            Dim objConn As New OleDbConnection(strConnection)

            adapter_Patient = New OleDbDataAdapter("SELECT * FROM tblPatient", objConn)
            cb_Patient = New OleDbCommandBuilder(adapter_Patient)

            adapter_Patient.Fill(dataset_Patient, "tblPatient")
            Dim dataTable_Patient As DataTable = dataset_Patient.Tables("tblPatient")
            newPatient = dataTable_Patient.NewRow()

            ' Same row layout and 30-character limit as in AddMWLPatient; here the file is
            ' generated before the row is written as well.
            If Len(GDT.sNachname) > 30 Then GDT.sNachname = Strings.Left(GDT.sNachname, 30)
            If Len(GDT.sVorname) > 30 Then GDT.sVorname = Strings.Left(GDT.sVorname, 30)
            If Len(GDT.sNachname) <> 0 Then newPatient.Item("LastName") = GDT.sNachname
            If Len(GDT.sVorname) <> 0 Then newPatient.Item("FirstName") = GDT.sVorname
            newPatient.Item("DateOfBirth") = GDT.dDOB
            newPatient.Item("Sex") = GDT.bGeschlecht
            If Len(GDT.sPatID) <> 0 Then newPatient.Item("ExternalID") = GDT.sPatID
            newPatient.Item("FileName") = sFilename
            newPatient.Item("Comment1") = GDT.sComment1
            newPatient.Item("Comment2") = GDT.sComment2
            newPatient.Item("Comment3") = GDT.sComment3
            newPatient.Item("Comment4") = GDT.sComment4
            newPatient.Item("Comment5") = GDT.sComment5
            dataTable_Patient.Rows.Add(newPatient)

            'Wird nur bei neu erzeugter Datei zurückgesetzt, da kein Untersuchung vorhanden ist
            If GDT.iSatzart <> 90002 Then TempPat.GeneratePatientFile(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFilename, GDT.bGeschlecht, GDT.sNachname, GDT.sVorname, GDT.sPatID, GDT.sComment1, GDT.sComment2, GDT.sComment3, GDT.sComment4, GDT.sComment5, GDT.dDOB, iCurrentCommandCount, iCodePage)
            'Alle Informationen in die Datenbank schreiben
            adapter_Patient.Update(dataset_Patient, "tblPatient")
            dataset_Patient.Dispose()
            adapter_Patient.Dispose()
            objConn.Close()
            ResetDataBinding(sFilename)
            UpdateExaminationView(False)
        End If

        TextBox_FileName.Text = sFilename

        'Check Device
        bIndex = 0
        ' Scans device entries 1 to iDevicesCount for an iNumber equal to bDeviceToStart. With
        ' several matches the last one wins, and bIndex 0 means no device is started.
        For i = 1 To Devices.iDevicesCount
            If GLB_Devices.aDevices(i).iNumber = GDT.bDeviceToStart Then
                bIndex = i
            End If
        Next i
        If bIndex > 0 Then
            ' A device is only started when exactly one grid row is selected, and the file name is
            ' taken from that selected row rather than from sFilename above.
            If DataGridView_Patients.SelectedRows.Count = 1 Then
                Dim ExaminationInfos As TempPat.Examination
                sFilename = DataGridView_Patients.SelectedRows.Item(0).Cells("FileName").Value

                ExaminationInfos = TempPat.GetExaminationInfo(GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + sFilename, bInfoOK)
                j = 0
                If bInfoOK Then
                    For k = 1 To ExaminationInfos.iExamCount
                        If Not ExaminationInfos.ExamInfo(k).boolIsDeleted Then
                            If ExaminationInfos.ExamInfo(k).dExamDate = GDT.dateExamPointer Then
                                ' j is the position, from 1, of the last non-deleted examination
                                ' dated dateExamPointer, counted over all entries including
                                ' deleted ones, as StartDevice counts them. Without a match j
                                ' stays 0 and the device starts without an examination.
                                j = k
                            End If
                        End If
                    Next k
                    ' StartDevice gets False and -1 when no examination matched, otherwise True
                    ' and the position j.
                    If j = 0 Then
                        StartDevice(bIndex, False, -1, 0, False, False, Nothing)
                    Else
                        StartDevice(bIndex, True, j, 0, False, False, Nothing)
                    End If
                Else
                    MessageBox.Show("Error in File: " & sFilename)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Splits a GDT line into the four-character field identifier at positions 4 to 7 and the
    ''' content from position 8 on; the first three characters do not affect the result. For
    ''' example, "0121234ABCD" gives iKennung 1234 and sContent "ABCD", and a non-numeric identifier
    ''' gives 0 through Val.
    ''' </summary>
    Private Shared Sub GetGDTLine(ByVal sLine As String, ByRef iKennung As Integer, ByRef sContent As String)

        Dim s As String
        s = Mid(sLine, 1, 3)
        s = Mid(sLine, 4, 4)
        iKennung = Val(s)
        sContent = Mid(sLine, 8)

    End Sub

    ''' <summary>
    ''' Polls a file until it can be opened read/write with a lock that excludes all other access,
    ''' which fails while another process still holds it. It sleeps 10 ms before each attempt,
    ''' returns True on the first success, and returns False after 101 failed attempts, which is at
    ''' least about one second of sleeping.
    ''' </summary>
    Private Function waitFileIsNotOpened(ByVal sFile As String) As Boolean

        Dim boolWaitForFileCreation As Boolean = True
        Dim boolAbort As Boolean = False
        Dim iAbortCount As Integer = 0
        Dim iFileHandle As Short
        Dim e As Exception

        While boolWaitForFileCreation And boolAbort = False
            System.Threading.Thread.Sleep(10)
            Try
                iFileHandle = FreeFile()
                FileOpen(iFileHandle, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(iFileHandle)
                boolWaitForFileCreation = False
                Return True
            Catch e
                iAbortCount += 1
                If iAbortCount > 100 Then boolAbort = True
            End Try
        End While

        Return False

    End Function

    Private Sub FileSystemWatcher_GDT_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher_GDT.Created
        Dim sFile As String = e.FullPath

        ' Only a file that became free is read. GDT_ReadFile is called again until it returns
        ' True, with no retry limit, and the file is then deleted; a file that stays locked
        ' remains in the folder, where GDT_EvalPath would pick it up.
        If waitFileIsNotOpened(sFile) Then
            Do
            Loop Until GDT_ReadFile(sFile)
            File.Delete(sFile)
            Me.Focus()
        End If
    End Sub

    Private Sub GDT_EvalPath()

        Dim diTemp As New DirectoryInfo(FileSystemWatcher_GDT.Path)
        Dim fi As FileInfo
        Dim sFilename As String

        For Each fi In diTemp.GetFiles
            sFilename = fi.FullName
            ' The test is on the upper-cased full path, so both "x.gdt" and "xgdt" match; other
            ' files are left in the folder.
            If sFilename.ToUpper.EndsWith("GDT") Then
                Do
                Loop Until GDT_ReadFile(sFilename)
                File.Delete(sFilename)
            End If
        Next

    End Sub

    Private Sub HL7_EvalPath()

        Dim diTemp As New DirectoryInfo(FileSystemWatcher_HL7.Path)
        Dim fi As FileInfo
        Dim sFilename As String

        ' Every file is read regardless of extension, and without the lock check used for GDT
        ' files; each is deleted once HL7_ReadFile returns True.
        For Each fi In diTemp.GetFiles
            sFilename = fi.FullName
            Do
            Loop Until HL7_ReadFile(sFilename)
            File.Delete(sFilename)
        Next

    End Sub

    Private Sub FileSystemWatcher_HL7_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher_HL7.Created
        ' Raising is paused while the folder is scanned, so files created meanwhile raise no
        ' events. Files that appear after GetFiles took its list wait for the next Created event.
        FileSystemWatcher_HL7.EnableRaisingEvents = False
        HL7_EvalPath()
        FileSystemWatcher_HL7.EnableRaisingEvents = True
        Me.Focus()
    End Sub

    Private Sub Timer_UpdatePatientList_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_UpdatePatientList.Tick
        Dim sFilename As String = ""

        ' The flag is cleared before the reload, so a change that arrives during the reload sets
        ' it again for the next tick.
        If GLB_boolDatabaseNeedsRedrawing Then
            GLB_boolDatabaseNeedsRedrawing = False
            Try
                If DataGridView_Patients.SelectedRows.Count = 1 Then
                    ' The selected patient's file name is passed to ResetDataBinding; with no
                    ' selected row, or several, it stays empty.
                    sFilename = DataGridView_Patients.SelectedRows.Item(0).Cells("FileName").Value
                End If
                DataGridView_Patients.CurrentCell = Nothing
                Application.DoEvents()
                ResetDataBinding(sFilename)
            Catch ex As Exception
                ' On failure the flag stays cleared and the cursor is set back to the arrow.
                Me.Cursor = Cursors.Arrow
            End Try
        End If
    End Sub

    Private Sub FileSystemWatcher_DatabaseChanged_Created(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher_DatabaseChanged.Created

        Dim patient As New GDTsatz
        Dim boolFound As Boolean

        ' Only names accepted by TempPat.FileOK count as patient files; other names fall through
        ' to the CATALOG.MDB check.
        If TempPat.FileOK(e.Name) Then
            If GLB_Settings.boolMasterMode Then
                Try
                    '======================================================================================
                    'Master PC - Detectect new patients and broadcast them to all other slave PCs
                    '======================================================================================
                    Dim _Sex As Byte
                    Dim bBildDataFrom00A0Exists As Boolean
                    Dim dtDOB As DateTime
                    Dim iCurrentCommandCount As Integer
                    Dim iMaxCommandCount As Integer

                    boolFound = False
                    Dim strConnection As String = GLB_Settings.getConnectionString(GLB_Settings.iUsedDatabaseIndex)
                    Dim objConn As New OleDbConnection(strConnection)

                    Dim Sql As String = "SELECT * FROM tblPatient WHERE FileName = ?"
                    Dim dataSet_Patients As New DataSet()
                    Dim adapter_Patient = New OleDbDataAdapter(Sql, objConn)
                    adapter_Patient.SelectCommand.Parameters.AddWithValue("?", e.Name)
                    Dim cb_Patient = New OleDbCommandBuilder(adapter_Patient)
                    adapter_Patient.Fill(dataSet_Patients, "DT_Patients")
                    Dim dataTable_Patients As DataTable = dataSet_Patients.Tables("DT_Patients")
                    ' Exactly one row with this file name counts as known. Zero rows or several
                    ' lead to the record being built from the file and passed to ProcessGDT.
                    If dataTable_Patients.Rows.Count = 1 Then boolFound = True
                    dataSet_Patients.Dispose()
                    adapter_Patient.Dispose()
                    objConn.Close()
                    If Not boolFound Then
                        'Das erstmalige CopyGDT teilt uns die neue Patientendatei mit, d.h. alles in der GDT bereits enthalten. Alle anderen Systemen holen sich vollst. Patient von uns.
                        Dim sFilePat As String = GLB_Settings.OcuDB(GLB_Settings.iUsedDatabaseIndex).sMainDataPath + "\" + e.Name
                        Dim sLastName As String = ""
                        Dim sFirstName As String = ""
                        Dim sExternalID As String = ""
                        Dim sComment1 As String = ""
                        Dim sComment2 As String = ""
                        Dim sComment3 As String = ""
                        Dim sComment4 As String = ""
                        Dim sComment5 As String = ""
                        TempPat.GetPatientInfoFromFile(sFilePat, _Sex, sLastName, sFirstName, dtDOB, sExternalID, sComment1, sComment2, sComment3, sComment4, sComment5, bBildDataFrom00A0Exists, iCurrentCommandCount, iMaxCommandCount)

                        ' The record is filled from the file with device 0 and the birth date also
                        ' as examination date. Its record type is 90002, for which AddGDTPatient
                        ' adds a table row without regenerating the file.
                        patient.sPatID = sExternalID
                        patient.sComment1 = sComment1
                        patient.sComment2 = sComment2
                        patient.sComment3 = sComment3
                        patient.sComment4 = sComment4
                        patient.sComment5 = sComment5
                        patient.bGeschlecht = _Sex
                        patient.bDeviceToStart = 0
                        patient.dateExamPointer = dtDOB
                        patient.sNachname = sLastName
                        patient.sVorname = sFirstName
                        patient.dDOB = dtDOB
                        patient.iSatzart = 90002
                        patient.iVersionGDT = 100
                        ProcessGDT(patient)

                    End If
                Catch ex As Exception
                    ExceptionMessage(ex, "FileSystemWatcher_DatabaseChanged_Created failed.", False)
                    Me.Cursor = Cursors.Arrow
                End Try

            Else
                '======================================================================================
                'Slave PCs - Do not process any PAT-File and wait for the master patient list
                '======================================================================================
                GLB_boolDatabaseNeedsRedrawing = True
            End If
        ElseIf e.Name = "CATALOG.MDB" And Not GLB_Settings.boolMasterMode Then
            ' A change of CATALOG.MDB on a slave PC also marks the list for reloading by the
            ' timer.
            GLB_boolDatabaseNeedsRedrawing = True
        End If

    End Sub

    ''' <summary>
    ''' Like the Created handler: on the master PC the table follows the files first, so the
    ''' removed patient leaves the list; on the slave PCs the list is only reloaded.
    ''' </summary>
    Private Sub FileSystemWatcher_DatabaseChanged_Deleted(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher_DatabaseChanged.Deleted
        If TempPat.FileOK(e.Name) Then
            If GLB_Settings.boolMasterMode Then
                Try
                    TempPat.SyncDatabaseMaster()
                Catch ex As Exception
                    ExceptionMessage(ex, "FileSystemWatcher_DatabaseChanged_Deleted failed.", False)
                End Try
            End If
            ' This is set even after a failed sync, so the next timer tick reloads the list in
            ' both modes.
            GLB_boolDatabaseNeedsRedrawing = True
        ElseIf e.Name = "CATALOG.MDB" And Not GLB_Settings.boolMasterMode Then
            GLB_boolDatabaseNeedsRedrawing = True
        End If
    End Sub

End Class
