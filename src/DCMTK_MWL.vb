''' <summary>
''' Runs the DCMTK findscu tool as a modality worklist query, parses its text dump into a DataTable
''' bound to the grid, and copies the chosen entry into the caller's Patient object. Load builds the
''' table columns once and seeds the modality, station AE title and date boxes from the configured
''' arguments; Shown then runs the first query, and Enter in a filter box or F5 in the grid repeats
''' it. QueryMWL builds the arguments from the boxes, joins both output streams into sOutput and
''' hands them to EvaluateRAWstring, which emits one row per response between dashed separator
''' lines. Each row also carries a list of quoted keys in RawInfo, and that list goes to the patient
''' on transfer.
''' </summary>
Public Class DCMTK_MWL

    ''' <summary>
    ''' Raw text of the last findscu run with both streams joined; it is shared by the query, the
    ''' raw-data viewer and the parser, and the viewer may replace it with edited text.
    ''' </summary>
    Private sOutput As String
    Private boolQueryExecuted As Boolean = False
    ''' <summary>
    ''' Worklist rows bound to the grid; its columns are added once per form instance in Load, and
    ''' each parse replaces its rows.
    ''' </summary>
    Private objMWL As New DataTable("MWL_Patient")

    ''' <summary>
    ''' Program folder supplied by the caller; findscu is expected in its dcmtk subfolder, and an
    ''' empty value stops the query with an error box.
    ''' </summary>
    Public sExePath As String
    ''' <summary>
    ''' Receives the transferred worklist entry; it must be assigned before the transfer button is
    ''' used, since the handler writes into it without creating it.
    ''' </summary>
    Public Patient As Patient

    Private Sub DCMTK_MWL_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' Only the rows are removed; the columns stay, which matches the Static guard in Load that
        ' will not add them again on this instance.
        objMWL.Clear()

    End Sub

    Private Sub DCMTK_MWL_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' A Static local in an instance method lives once per form instance, so the column setup
        ' and argument seeding below run only on the first Load; adding the same column names a
        ' second time would make the DataTable throw.
        Static boolTableExists As Boolean = False

        Button_Uebernehmen.Text = Language.T(1104, "Transfer")
        Button_Cancel.Text = Language.T(1103, "Cancel")

        Me.Text = "Modality Worklist"

        Me.Icon = PatientDataManagement.myIcon

        If boolTableExists = False Then

            boolTableExists = True

            Dim column00 As New DataColumn
            column00.DataType = GetType(String)
            column00.ColumnName = "LastName"

            Dim column01 As New DataColumn
            column01.DataType = GetType(String)
            column01.ColumnName = "FirstName"

            Dim column02 As New DataColumn
            column02.DataType = GetType(String)
            column02.ColumnName = "PatientID"

            Dim column02A As New DataColumn
            column02A.DataType = GetType(String)
            column02A.ColumnName = "StudyInstanceUID"

            Dim column03 As New DataColumn
            column03.DataType = GetType(Date)
            column03.ColumnName = "DateOfBirth"

            Dim column03A As New DataColumn
            column03A.DataType = GetType(String)
            column03A.ColumnName = "Sex"

            Dim column04 As New DataColumn
            column04.DataType = GetType(String)
            column04.ColumnName = "AccessionNumber"

            Dim column05 As New DataColumn
            column05.DataType = GetType(String)
            column05.ColumnName = "RequestedProcedureID"

            Dim column06 As New DataColumn
            column06.DataType = GetType(String)
            column06.ColumnName = "ScheduledProcedureStepStartDate"

            Dim column07 As New DataColumn
            column07.DataType = GetType(String)
            column07.ColumnName = "Modality"

            Dim column08 As New DataColumn
            column08.DataType = GetType(String)
            column08.ColumnName = "ScheduledStationAETitle"

            Dim column09 As New DataColumn
            column09.DataType = GetType(String)
            column09.ColumnName = "ScheduledProcedureStepDescription"

            Dim column10 As New DataColumn
            column10.DataType = GetType(String)
            column10.ColumnName = "RawInfo"

            Dim column11 As New DataColumn
            column11.DataType = GetType(String)
            column11.ColumnName = "CharSet"

            ' The order of these Add calls sets the grid's column order, so DateOfBirth and Sex
            ' come before StudyInstanceUID although they are declared after it; the names must
            ' match those that EvaluateRAWstring and the transfer handler index by.
            objMWL.Columns.Add(column00)
            objMWL.Columns.Add(column01)
            objMWL.Columns.Add(column02)
            objMWL.Columns.Add(column03)
            objMWL.Columns.Add(column03A)
            objMWL.Columns.Add(column02A)
            objMWL.Columns.Add(column04)
            objMWL.Columns.Add(column05)
            objMWL.Columns.Add(column06)
            objMWL.Columns.Add(column07)
            objMWL.Columns.Add(column08)
            objMWL.Columns.Add(column09)
            objMWL.Columns.Add(column10)
            objMWL.Columns.Add(column11)

            DataGridView_MWL.DataSource = objMWL

            ' RawInfo holds the list of quoted keys built while parsing; it is kept for the
            ' transfer but hidden from view.
            DataGridView_MWL.Columns("RawInfo").Visible = False

            Dim pz As String = """"
            Dim sArguments As String = GLB_Settings.sDCMTK_MWL_Arguments
            Dim sMod As String

            ' Today's date as eight digits with month and day zero-padded, matching the YYYYMMDD
            ' form sent as the scheduled start date key.
            TextBox_ScheduledProcedureStepStartDate.Text = DateTime.Now.Year.ToString + DateTime.Now.Month.ToString("00") + DateTime.Now.Day.ToString("00")

            sMod = ""

            ' The keyword form is tried first, then the numeric tag form. Whichever matches is
            ' moved out of the argument text into the modality box, because
            ' BuildCommandlineFindSCU appends that key itself from the box. For example, "-k
            ' ScheduledProcedureStepSequence[0].Modality=CR" leaves the box showing CR and drops
            ' that key from the arguments.
            sMod = GetTag(sArguments, "ScheduledProcedureStepSequence[0].Modality")

            If sMod <> "" Then
                '-k ScheduledProcedureStepSequence[0].Modality=CR
                RemoveTag(sArguments, "ScheduledProcedureStepSequence[0].Modality")
            Else
                sMod = GetTag(sArguments, "(0040,0100)[0].(0008,0060)")
                If sMod <> "" Then
                    '-k (0040,0100)[0].(0008,0060)=CR
                    RemoveTag(sArguments, "(0040,0100)[0].(0008,0060)")
                End If
            End If

            TextBox_Modality.Text = sMod

            Dim sAET As String = ""

            ' Uses the same two-form lookup and removal for the scheduled station AE title, which
            ' BuildCommandlineFindSCU also appends from its own box.
            sAET = GetTag(sArguments, "ScheduledProcedureStepSequence[0].ScheduledStationAETitle")

            If sAET <> "" Then
                '-k ScheduledProcedureStepSequence[0].ScheduledStationAETitle=RIS
                RemoveTag(sArguments, "ScheduledProcedureStepSequence[0].ScheduledStationAETitle")
            Else
                sAET = GetTag(sArguments, "(0040,0100)[0].(0040,0001)")
                If sAET <> "" Then
                    '-k (0040,0100)[0].(0040,0001)=
                    RemoveTag(sArguments, "(0040,0100)[0].(0040,0001)")
                End If
            End If

            TextBox_ScheduledStationAEtitle.Text = sAET

            ' What remains of the configured arguments becomes the editable base of every query
            ' command line.
            TextBox_Arguments.Text = sArguments

        End If

        ' Sizes the grid for the current DPI before the form is first shown.
        DCMTK_MWL_Resize(sender, e)

    End Sub

    ''' <summary>
    ''' Normalizes every line break to CRLF. Collapsing existing CRLF pairs to LF first stops them
    ''' from becoming CR CR LF in the second step, so "a CRLF b LF c" ends as "a CRLF b CRLF c". The
    ''' parser later splits on LF, so each line keeps a trailing CR, which on element lines lies
    ''' after the "#" length field.
    ''' </summary>
    Private Function FixNewLineChars(sText As String) As String

        FixNewLineChars = Replace(sText, vbCrLf, vbLf)

        FixNewLineChars = Replace(FixNewLineChars, vbLf, vbCrLf)

    End Function

    ''' <summary>
    ''' Each NUL becomes exactly one space, so the length and the character positions that the
    ''' fixed-offset parser relies on stay the same.
    ''' </summary>
    Private Function FixNullChars(sText As String) As String

        'Replace by a space

        FixNullChars = Replace(sText, vbNullChar, " ")

    End Function

    ''' <summary>
    ''' Maps a symbolic UID name, including the "=" prefix the parser keeps for such values, back to
    ''' its numeric UID; any other text is returned trimmed and otherwise unchanged.
    ''' </summary>
    Private Function DCMTK_ReTranslateUID(ByVal sText As String) As String

        Dim sOriginalText As String
        Dim sTempString As String

        sText = Trim(sText)

        sOriginalText = sText

        sTempString = sText

        Select Case sTempString
            Case "=DetachedStudyManagementSOPClass"

                sText = "1.2.840.10008.3.1.2.3.1"

            Case Else

        End Select

        DCMTK_ReTranslateUID = sText

    End Function

    ''' <summary>
    ''' Splits a DICOM person name at "^" into last and first name and decodes each part with
    ''' ToUnicode for the given character set. The results come back through the ByRef parameters.
    ''' If any decoding fails, the last name is cleared, and that keeps the record out of the grid,
    ''' because a row needs a non-empty name.
    ''' </summary>
    Private Sub evaluatePN(sPNString As String, sCharSet As String, ByRef sLastName As String, ByRef sFirstName As String)

        Dim Result As Boolean = False

        ' In component mode, "Doe^John^Paul" gives last name "Doe" and first name "John", or "John
        ' Paul" when the middle-name setting is on; components after the third are ignored.
        If GLB_Settings.boolMWLuseNameFromPNonly = True Then
            Dim objPN() As Object = sPNString.Split("^")
            Dim objPNtemp As Object = objPN.GetLength(0)

            Result = ToUnicode(Trim(CStr(objPN(0))), sCharSet, sLastName)

            If objPNtemp > 1 Then
                If Result = True Then
                    Result = ToUnicode(Trim(CStr(objPN(1))), sCharSet, sFirstName)
                End If
            Else
                ' A name with a single component gets a one-space first name in both modes, not an
                ' empty one.
                sFirstName = " "
            End If

            Dim sTempMiddleName As String = ""

            If objPNtemp > 2 Then
                If Result = True Then
                    Result = ToUnicode(Trim(CStr(objPN(2))), sCharSet, sTempMiddleName)
                End If
            End If

            If sTempMiddleName <> "" Then

                If GLB_Settings.boolMWLaddMiddleNametoFirstName = True Then

                    sFirstName = sFirstName & " " & sTempMiddleName

                End If

            End If
        Else


            ' In split mode only the first "^" counts, so "Doe^John^Paul" gives last name "Doe"
            ' and first name "John^Paul", with no trimming.
            Dim iTemp As Integer = InStr(sPNString, "^")

            If iTemp > 0 Then
                Result = ToUnicode(Mid(sPNString, 1, iTemp - 1), sCharSet, sLastName)
                If Result = True Then
                    Result = ToUnicode(Mid(sPNString, iTemp + 1), sCharSet, sFirstName)
                End If
            Else
                Result = ToUnicode(sPNString, sCharSet, sLastName)
                sFirstName = " "
            End If

        End If

        If Result = False Then
            sLastName = ""
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Parses the findscu dump line by line and rebuilds the grid rows. Element lines are read at
    ''' fixed offsets from the first "(", giving the tag, the VR and a value whose length comes from
    ''' the number after the last "#". SQ lines and the delimiter lines track nesting, so that
    ''' nested values can be written back as path keys such as "(0040,0100)[0].(0008,0060)=CR".
    ''' Field values build up until a dashed separator line or the last line, where a row may be
    ''' emitted.
    ''' </summary>
    Private Sub EvaluateRAWstring(sOutput As String)

        Dim i As Integer
        '
        Dim iElement As Integer
        Dim iElementLength As Integer
        Dim sElement As String
        '
        Dim iSqDepth As Integer
        ' State per nesting depth: ID holds the tag of the open sequence at each depth and iSQitem
        ' its current item index, both counted from 1; depth 0 means top level.
        Dim iSQitem() As Integer
        Dim ID(10) As String
        '
        Dim iCompare As Integer
        '
        Dim iPos As Integer
        Dim sTempString As String
        Dim iTemp1 As Integer, iTemp2 As Integer
        Dim iElementCounter As Integer
        '
        Dim sPatientsName As String
        Dim sPatientsFirstName As String
        Dim sPatientsID As String
        Dim sRequestedProcedureID As String
        '
        Dim dDOB As DateTime
        Dim rDataRow As DataRow
        Dim sPatientsBirthDate As String
        Dim sPatientsSex As String
        ''
        Dim sTempModality As String
        ''
        Dim sStudyInstanceUID As String
        Dim sSOPInstanceUID As String
        Dim sAccessionNumber As String
        ''
        Dim sElementHead As String
        Dim sElementTail As String
        ''
        Dim sCharSet As String
        ''
        Dim sScheduledProcedureStepStartDate As String
        '
        Dim sScheduledProcedureStepDescription As String
        Dim sScheduledStationAETitle As String
        ''
        Dim sCommandLine As String
        Dim pz As String = """"

        sPatientsBirthDate = ""
        sPatientsName = ""
        sPatientsFirstName = ""
        sPatientsID = ""
        sRequestedProcedureID = ""
        ''
        sPatientsSex = ""
        ''
        sAccessionNumber = ""
        sScheduledProcedureStepStartDate = ""
        ''
        sTempModality = ""
        ''
        sStudyInstanceUID = ""
        sSOPInstanceUID = ""
        ''
        sScheduledProcedureStepDescription = ""
        sScheduledStationAETitle = ""
        ''
        sCommandLine = ""
        ''
        sCharSet = ""

        ' Parsing starts from an empty table, so rows from an earlier parse are gone even when
        ' this output yields none.
        objMWL.Clear()

        ReDim iSQitem(10)

        'Split through Out

        Dim ResultStringArray() As String = sOutput.Split(vbLf)

        iSqDepth = 0

        For iElementCounter = 0 To ResultStringArray.Length - 1

            ' Lines starting with "W: RESPONSE:" are response headers and are not parsed as
            ' elements, but they still reach the separator and row checks below.
            If Strings.Left(ResultStringArray(iElementCounter), 12) <> "W: RESPONSE:" Then

                iTemp1 = InStr(ResultStringArray(iElementCounter), "(")

                If iTemp1 > 0 Then

                    ' For a line like "(0010,0010) PN [Doe^John]  #   8, 1", sElement is
                    ' "(0010,0010)", the head is the element number "0010", the VR "PN" follows
                    ' the closing parenthesis and one space, and the length 8 is read after the
                    ' last "#".
                    sElement = Mid(ResultStringArray(iElementCounter), iTemp1, 11).ToUpper

                    sElementHead = Mid(sElement, 7, 4)

                    sElementTail = Mid(ResultStringArray(iElementCounter), iTemp1 + 12, 2)

                    iTemp2 = InStrRev(ResultStringArray(iElementCounter), "#")
                    iElementLength = Val(Mid(ResultStringArray(iElementCounter), iTemp2 + 1))

                    sTempString = ""

                    ' Bracketed values start one character after "[" and run for the reported
                    ' length; any "]" inside the span taken is removed.
                    If InStr(ResultStringArray(iElementCounter), "[") <> 0 Then

                        sTempString = Mid(ResultStringArray(iElementCounter), iTemp1 + 16, iElementLength)

                        sTempString = sTempString.Replace("]", "")

                    Else
                        ' Unbracketed values that start with "=" are symbolic names, so the span
                        ' is measured from the "=" up to just before the last "#" instead of using
                        ' the reported length. The "=" is kept, and DCMTK_ReTranslateUID matches
                        ' on it.
                        If Mid(ResultStringArray(iElementCounter), iTemp1 + 15, 1) = "=" Then
                            iElementLength = iTemp2 - 1 - (iTemp1 + 15)
                            sTempString = Mid(ResultStringArray(iElementCounter), iTemp1 + 15, iElementLength)
                        Else
                            sTempString = Mid(ResultStringArray(iElementCounter), iTemp1 + 15, iElementLength)
                        End If
                    End If

                    sTempString = Trim$(sTempString)

                    ' An SQ line opens a sequence one level deeper with item index 0 and records
                    ' its tag for building path keys.
                    If sElementTail = "SQ" Then
                        '''Starting a new sequence
                        '''Record identifier for sequence
                        iSqDepth = iSqDepth + 1
                        iSQitem(iSqDepth) = 0
                        ID(iSqDepth) = sElement
                    Else

                        ' Most top-level values go into the key list as quoted "tag=value" lines,
                        ' while name, birth date and sex are only stored. The character set must
                        ' come before the name line for the name to decode with it, and the order
                        ' of the output decides this.
                        If iSqDepth = 0 Then ' is this a consecutive sequence element?
                            Select Case sElement
                                Case "(0008,0005)"
                                    sCharSet = sTempString
                                    sCommandLine = sCommandLine & pz & sElement & "=" & sCharSet & pz & vbCrLf
                                Case "(0008,0050)"
                                    sAccessionNumber = sTempString
                                    sCommandLine = sCommandLine & pz & sElement & "=" & sAccessionNumber & pz & vbCrLf
                                Case "(0010,0010)"
                                    evaluatePN(sTempString, sCharSet, sPatientsName, sPatientsFirstName)
                                Case "(0010,0020)"
                                    sPatientsID = sTempString
                                    sCommandLine = sCommandLine & pz & sElement & "=" & sPatientsID & pz & vbCrLf
                                Case "(0010,0030)"
                                    sPatientsBirthDate = sTempString
                                Case "(0010,0040)"
                                    sPatientsSex = sTempString
                                Case "(0020,000D)"
                                    sStudyInstanceUID = sTempString
                                    sCommandLine = sCommandLine & pz & sElement & "=" & sStudyInstanceUID & pz & vbCrLf
                                Case "(0040,1001)"
                                    sRequestedProcedureID = sTempString
                                    sCommandLine = sCommandLine & pz & sElement & "=" & sRequestedProcedureID & pz & vbCrLf
                                Case Else
                                    ' Other top-level elements are listed only when their value is
                                    ' non-empty and they are not a group length (element number
                                    ' 0000).
                                    If sElementHead <> "0000" Then
                                        If sTempString <> "" Then
                                            sCommandLine = sCommandLine & pz & sElement & "=" & sTempString & pz & vbCrLf
                                        End If
                                    End If
                            End Select
                        Else
                            ' Nested group lengths are skipped. Kept values are written with the
                            ' full sequence path, so a value at depth 1 in item 0 of (0040,0100)
                            ' is written as "(0040,0100)[0].tag=value".
                            If sElementHead <> "0000" Then
                                Select Case sElement
                                    Case "(0008,1150)"
                                        ' Symbolic UIDs are turned back into numeric form before
                                        ' they are written into the key list.
                                        sTempString = DCMTK_ReTranslateUID(sTempString)

                                        sCommandLine = sCommandLine & pz

                                        ''Need to repeat the sequences first
                                        For i = 1 To iSqDepth
                                            'bis hierhin Command Line is wie für findscu
                                            sCommandLine = sCommandLine & ID(i) & "[" & iSQitem(i) & "]" & "."
                                        Next i

                                        sCommandLine = sCommandLine & sElement & "=" & sTempString & pz & vbCrLf

                                    ' Modality, start date and station AE title fill grid fields
                                    ' only when read directly inside the (0040,0100) sequence at
                                    ' depth 1, and they are not added to the key list.
                                    Case "(0008,0060)"
                                        'modality
                                        If iSqDepth = 1 And ID(1) = "(0040,0100)" Then
                                            sTempModality = sTempString
                                        End If
                                    Case "(0040,0002)" 'Scheduled Procedure Step Start Date
                                        If iSqDepth = 1 And ID(1) = "(0040,0100)" Then
                                            sScheduledProcedureStepStartDate = sTempString
                                        End If
                                    ' The start time is recognised but neither stored nor listed.
                                    Case "(0040,0003)" 'Scheduled Procedure Step Start Time
                                        If iSqDepth = 1 And ID(1) = "(0040,0100)" Then
                                        End If
                                    Case "(0040,0001)" 'Scheduled Station AE Title
                                        If iSqDepth = 1 And ID(1) = "(0040,0100)" Then
                                            sScheduledStationAETitle = sTempString
                                        End If
                                    Case "(0040,0009)" 'Scheduled Procedure Step ID
                                        ' The scheduled procedure step ID is listed under the
                                        ' fixed path "(0040,0275)[0]." instead of its real
                                        ' sequence path, e.g. "(0040,0275)[0].(0040,0009)=SPS1".
                                        sCommandLine = sCommandLine & pz & "(0040,0275)[0]." & sElement & "=" & sTempString & pz & vbCrLf
                                    ' The description fills the grid field when read at depth 1 in
                                    ' (0040,0100), and in every case it is listed under the same
                                    ' fixed "(0040,0275)[0]." path.
                                    Case "(0040,0007)" 'Scheduled Procedure Step Description
                                        If iSqDepth = 1 And ID(1) = "(0040,0100)" Then
                                            sScheduledProcedureStepDescription = sTempString
                                        End If
                                        sCommandLine = sCommandLine & pz & "(0040,0275)[0]." & sElement & "=" & sTempString & pz & vbCrLf
                                    ' An item start changes nothing. The item index advances only
                                    ' on an item delimitation line, so items that have no such
                                    ' line are all numbered [0].
                                    Case "(FFFE,E000)" 'Item in a sequence
                                    Case "(FFFE,E00D)" 'Item-Delimitation (only applies to sequence items with undefined length)
                                        iSQitem(iSqDepth) = iSQitem(iSqDepth) + 1
                                    Case "(FFFE,E0DD)" 'Sequence Delimitation
                                        ' Sequence delimitation closes one level; the ID and index
                                        ' slots of the closed level keep their values until the
                                        ' next SQ at that depth overwrites them.
                                        iSqDepth = iSqDepth - 1
                                    Case Else
                                        ' Empty nested values are not listed.
                                        If sTempString <> "" Then
                                            sCommandLine = sCommandLine & pz
                                            ''Need to repeat the sequences first
                                            For i = 1 To iSqDepth
                                                sCommandLine = sCommandLine & ID(i) & "[" & iSQitem(i) & "]" & "."
                                            Next i
                                            'Command Line is back to normal
                                            sCommandLine = sCommandLine & sElement & "=" & sTempString & pz & vbCrLf
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If

            End If

            ' A row is considered at each dashed separator and at the last line. It is built only
            ' when both birth date and name were found and the character set is empty, "ISO_IR
            ' 100" or "ISO_IR 192", so records in any other set are dropped. The last-line test
            ' picks up a final record that has no trailing separator.
            If (Strings.Left(ResultStringArray(iElementCounter), 11) = "W: --------" Or Strings.Left(ResultStringArray(iElementCounter), 11) = "I: --------" Or iElementCounter = ResultStringArray.Length - 1) AndAlso (sPatientsBirthDate <> "" And sPatientsName <> "") AndAlso (sCharSet = "ISO_IR 100" Or sCharSet = "ISO_IR 192" Or sCharSet = "") Then

                rDataRow = objMWL.NewRow

                rDataRow("LastName") = sPatientsName
                rDataRow("FirstName") = sPatientsFirstName
                rDataRow("PatientID") = sPatientsID

                rDataRow("RequestedProcedureID") = sRequestedProcedureID

                ' The birth date must have at least 8 digits, YYYYMMDD. Characters 1–4, 5–6 and
                ' 7–8 become year, month and day; records with shorter or invalid dates are not listed.
                Dim boolDOBValid As Boolean = DateTime.TryParseExact(Strings.Left(sPatientsBirthDate, 8), "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dDOB)
                rDataRow("DateOfBirth") = dDOB

                rDataRow("Sex") = sPatientsSex

                rDataRow("StudyInstanceUID") = sStudyInstanceUID

                rDataRow("AccessionNumber") = sAccessionNumber

                rDataRow("ScheduledProcedureStepStartDate") = sScheduledProcedureStepStartDate

                rDataRow("Modality") = sTempModality

                rDataRow("ScheduledStationAETitle") = sScheduledStationAETitle
                rDataRow("ScheduledProcedureStepDescription") = sScheduledProcedureStepDescription

                ' The key list, a run of quoted "tag=value" lines, travels with the row and is
                ' copied to the patient on transfer.
                rDataRow("RawInfo") = sCommandLine

                rDataRow("CharSet") = sCharSet

                If boolDOBValid Then objMWL.Rows.Add(rDataRow)

            End If

            ' A record ends at its separator line whether it was listed or not. Only these fields
            ' are reset between records. Accession number, requested procedure ID, sex, modality,
            ' station AE title, start date, description and character set carry over into the
            ' next record when it does not send them.
            If Strings.Left(ResultStringArray(iElementCounter), 11) = "W: --------" Or Strings.Left(ResultStringArray(iElementCounter), 11) = "I: --------" Then

                sSOPInstanceUID = ""
                sPatientsName = ""
                sPatientsFirstName = ""
                sPatientsID = ""
                sPatientsBirthDate = ""

                sStudyInstanceUID = ""

                sCommandLine = ""

            End If

        Next

    End Sub

    ''' <summary>
    ''' Runs findscu with the arguments from BuildCommandlineFindSCU, waits for it to finish,
    ''' normalizes the combined output and parses it into the grid. The call blocks the UI thread
    ''' until the tool exits, and a wait cursor shows meanwhile.
    ''' </summary>
    Private Sub QueryMWL()

        Dim startInfo As New System.Diagnostics.ProcessStartInfo
        Dim sTempArguments As String, sExeDCMTK_MWL As String

        sExeDCMTK_MWL = sExePath & "\dcmtk\findscu.exe"

        ' Only an empty folder is reported here; when the folder is set but the executable is
        ' absent, the table is just cleared and nothing runs.
        If sExePath = "" Then
            MessageBox.Show("FindSCU.EXE does not exist.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        objMWL.Clear()

        ' Lets the grid repaint empty before the blocking run starts.
        Application.DoEvents()

        Cursor.Current = Cursors.WaitCursor

        If IO.File.Exists(sExeDCMTK_MWL) = True Then

            sTempArguments = BuildCommandlineFindSCU()

            startInfo.RedirectStandardOutput = True
            startInfo.RedirectStandardError = True
            ' Redirecting the streams requires UseShellExecute to be False; CreateNoWindow keeps a
            ' console window from appearing.
            startInfo.UseShellExecute = False
            startInfo.FileName = sExeDCMTK_MWL
            startInfo.Arguments = sTempArguments
            startInfo.CreateNoWindow = True

            Dim processDCMTK_MWL As Process = Process.Start(startInfo)

            ' Standard error and standard output are read together, and both are joined in that
            ' order for parsing.
            Dim taskStdErr As System.Threading.Tasks.Task(Of String) = processDCMTK_MWL.StandardError.ReadToEndAsync()
            ' Standard error drains on a task while standard output is read here, so the tool
            ' cannot stall on a full error pipe, as it could if the two streams were read one
            ' after the other.
            sOutput = processDCMTK_MWL.StandardOutput.ReadToEnd
            sOutput = taskStdErr.Result & sOutput

            ' Both streams have reached their end by now, and WaitForExit makes sure the process
            ' has ended before its handle is released.
            processDCMTK_MWL.WaitForExit()
            processDCMTK_MWL.Close()

            sOutput = FixNewLineChars(sOutput)
            sOutput = FixNullChars(sOutput)

            ' VB treats an empty string as equal to Nothing, so empty output also ends here and
            ' leaves the grid empty.
            If sOutput = Nothing Then
                Cursor.Current = Cursors.Default
                boolQueryExecuted = True
                Exit Sub
            End If

            EvaluateRAWstring(sOutput)
            boolQueryExecuted = True

        End If

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Turns the text back into bytes with the system default encoding and decodes those bytes with
    ''' the encoding chosen by the DICOM character set. On success it returns True with the text in
    ''' sResult. On failure it reports the exception, leaves sResult empty and returns False.
    ''' </summary>
    Private Function ToUnicode(sTxt As String, sDICOMEncodingString As String, ByRef sResult As String) As Boolean


        Dim b1() As Byte

        ToUnicode = False

        ' sResult is cleared first so that a failed conversion never hands back stale text.
        sResult = String.Empty

        b1 = System.Text.Encoding.[Default].GetBytes(sTxt)

        ' A leading backslash is dropped, so "\ISO_IR 192" selects the same branch as "ISO_IR
        ' 192".
        If Mid(sDICOMEncodingString, 1, 1) = "\" Then
            sDICOMEncodingString = Mid(sDICOMEncodingString, 2)
        End If

        ' Empty input succeeds with an empty result before any encoding is looked up.
        If sTxt = String.Empty Then
            ToUnicode = True
            Exit Function
        End If

        Try

            Select Case sDICOMEncodingString

                Case "ISO_IR 100"
                    sResult = System.Text.Encoding.GetEncoding(1252).GetString(b1)
                Case "ISO_IR 192"
                    sResult = System.Text.Encoding.UTF8.GetString(b1)
                Case "GB18030"
                    sResult = System.Text.Encoding.GetEncoding("GB18030").GetString(b1)
                Case "ISO_IR 126"
                    sResult = System.Text.Encoding.GetEncoding(1253).GetString(b1)
                Case "ISO_IR 127"
                    sResult = System.Text.Encoding.GetEncoding(1256).GetString(b1)
                Case "ISO_IR 138"
                    sResult = System.Text.Encoding.GetEncoding(1255).GetString(b1)
                Case "ISO_IR 144"
                    sResult = System.Text.Encoding.GetEncoding(1251).GetString(b1)
                Case "ISO 2022 IR 149"
                    sResult = System.Text.Encoding.GetEncoding(1363).GetString(b1)
                ' Unlisted and empty character sets use the configured default code page; the
                ' value 65001 is served through the UTF8 property directly rather than looked up
                ' by number.
                Case Else
                    If GLB_Settings.uiDefaultMWLCodepage = 65001 Then
                        sResult = System.Text.Encoding.UTF8.GetString(b1)
                    Else
                        sResult = System.Text.Encoding.GetEncoding(CInt(GLB_Settings.uiDefaultMWLCodepage)).GetString(b1)
                    End If

            End Select

            ToUnicode = True

        Catch ex As Exception

            ' Any failure to get or apply an encoding ends here, and the caller sees False.
            PatientDataManagement.ExceptionMessage(ex, "DCMTK_MWL.ToUnicode failed: >" & sDICOMEncodingString & "<", False)

            ToUnicode = False

        End Try

        Exit Function


    End Function

    ''' <summary>
    ''' Transfers the single selected worklist row into Patient and closes with OK; with no row or
    ''' several rows selected, the form closes with Cancel instead. Sex letters map to codes: M to
    ''' 1, F to 2, O to 3, and anything else to 0.
    ''' </summary>
    Private Sub Button_Uebernehmen_Click(sender As Object, e As EventArgs) Handles Button_Uebernehmen.Click

        Dim sTemp As String = ""

        If DataGridView_MWL.SelectedRows.Count = 1 Then

            Dim objSelectedRow As DataGridViewRow

            objSelectedRow = DataGridView_MWL.SelectedRows.Item(0)

            Select Case objSelectedRow.Cells("Sex").Value

                Case "M"

                    Patient.bSex = 1

                Case "F"

                    Patient.bSex = 2

                Case "O"

                    Patient.bSex = 3

                Case Else

                    Patient.bSex = 0

            End Select

            Patient.sLastName = CStr(objSelectedRow.Cells("LastName").Value)
            Patient.sFirstName = CStr(objSelectedRow.Cells("FirstName").Value)
            ' Every row in the table passed the birth-date parse before it was added, so this cell
            ' holds a date.
            Patient.dDOB = CDate(objSelectedRow.Cells("DateOfBirth").Value)
            Patient.sID = CStr(objSelectedRow.Cells("PatientID").Value)


            ' The hidden key list goes with the patient, and the code page comes from the standard
            ' setting, not from the row's character set.
            Patient.sMWLRawInfo = CStr(objSelectedRow.Cells("RawInfo").Value)

            Patient.iCodePage = GLB_Settings.uiStandardCodepage

            Patient.sScheduledStationAETitle = CStr(objSelectedRow.Cells("ScheduledStationAETitle").Value)

            Me.DialogResult = Windows.Forms.DialogResult.OK

        Else

            Me.DialogResult = Windows.Forms.DialogResult.Cancel

        End If

        Me.Close()

    End Sub
    
    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the raw output in the Info dialog. If the user confirms, the text, possibly edited,
    ''' replaces sOutput and is parsed again; cancelling leaves both the grid and the output
    ''' unchanged.
    ''' </summary>
    Private Sub Button_ShowRawData_Click(sender As Object, e As EventArgs) Handles Button_ShowRawData.Click

        Info.sInfoText = sOutput

        If Info.ShowDialog() = Windows.Forms.DialogResult.OK Then
            sOutput = Info.sInfoText
        Else
            Exit Sub
        End If

        EvaluateRAWstring(sOutput)

    End Sub

    Private Sub TextBox_Arguments_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_Arguments.KeyUp

        Select Case e.KeyCode

            Case Keys.Enter

                QueryMWL()

            Case Else

        End Select

    End Sub

    Private Sub DataGridView_MWL_KeyUp(sender As Object, e As KeyEventArgs) Handles DataGridView_MWL.KeyUp

        Select Case e.KeyCode

            Case Keys.F1

                ' F1 toggles the argument box and the raw-data button together, so both are shown
                ' or hidden as a pair.
                TextBox_Arguments.Visible = Not TextBox_Arguments.Visible

                Button_ShowRawData.Visible = TextBox_Arguments.Visible

            Case Keys.F5

                ' F5 reruns the query with the current box contents.
                QueryMWL()

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Keeps the margins in proportion to DPI: the width margin is 32 and the height margin 250 per
    ''' 100 dots per inch, so at 96 DPI the grid is about 31 pixels narrower and 240 pixels shorter
    ''' than the form. The argument box follows the grid's width.
    ''' </summary>
    Private Sub DCMTK_MWL_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        Using objGraphics As System.Drawing.Graphics = Me.CreateGraphics()
            DataGridView_MWL.Width = Me.Width - 32 * objGraphics.DpiX * 0.01
            TextBox_Arguments.Width = DataGridView_MWL.Width

            DataGridView_MWL.Height = Me.Height - 250 * objGraphics.DpiY * 0.01
        End Using

    End Sub

    ''' <summary>
    ''' DoEvents lets the form paint before the blocking first query runs.
    ''' </summary>
    Private Sub DCMTK_MWL_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Application.DoEvents()

        QueryMWL()

    End Sub

    ''' <summary>
    ''' Removes a "-k tag=value" key from the argument text in place. The tag's regex special
    ''' characters are escaped. The value may be unquoted letters, digits and underscores, or a
    ''' quoted run that may also hold spaces. Every occurrence of the matched text is removed.
    ''' </summary>
    Private Sub RemoveTag(ByRef sArguments As String, sTag As String)

        Dim match As System.Text.RegularExpressions.Match
        Dim pz As String = """"

        sTag = sTag.Replace("[", "\[")
        sTag = sTag.Replace("]", "\]")
        sTag = sTag.Replace(".", "\.")
        sTag = sTag.Replace("(", "\(")
        sTag = sTag.Replace(")", "\)")
        sTag = sTag.Replace(",", "\,")

        sTag = "\-k[ ]+" & sTag & "=?(\ )*((" & pz & "[a-zA-Z_0-9 ]*" & pz & ")|([a-zA-Z_0-9]+))"
        match = System.Text.RegularExpressions.Regex.Match(sArguments, sTag)

        If match.Success = True Then
            sArguments = sArguments.Replace(match.Value, "")
        End If

    End Sub

    ''' <summary>
    ''' Finds the same "-k tag=value" pattern as RemoveTag and returns the text after the first "="
    ''' with quotes removed, or an empty string when the key is absent or has no "=". For example,
    ''' -k (0040,0100)[0].(0040,0001)="RIS" returns RIS.
    ''' </summary>
    Private Function GetTag(sArguments As String, sTag As String) As String

        Dim iTemp As Integer
        Dim sTempString As String = ""
        Dim sFoundTag As String = ""
        Dim match As System.Text.RegularExpressions.Match
        Dim pz As String = """"

        sTag = sTag.Replace("[", "\[")
        sTag = sTag.Replace("]", "\]")
        sTag = sTag.Replace(".", "\.")
        sTag = sTag.Replace("(", "\(")
        sTag = sTag.Replace(")", "\)")
        sTag = sTag.Replace(",", "\,")

        sTag = "\-k[ ]+" & sTag & "=?(\ )*((" & pz & "[a-zA-Z_0-9 ]*" & pz & ")|([a-zA-Z_0-9]+))"
        match = System.Text.RegularExpressions.Regex.Match(sArguments, sTag)

        If match.Success = True Then
            sFoundTag = match.Value
            iTemp = InStr(sFoundTag, "=")

            If iTemp > 0 Then
                sTempString = Mid(sFoundTag, iTemp + 1)
                sTempString = sTempString.Replace(pz, "")
            End If

        End If

        GetTag = sTempString

    End Function

    ''' <summary>
    ''' Appends the query keys to the text of the argument box. Each box adds its key with no value
    ''' when empty, or with a quoted value when filled, with any double quotes inside removed; a
    ''' patient ID of 123 adds -k (0010,0020)="123". The description, protocol code sequence and
    ''' step ID keys are always added without a value.
    ''' </summary>
    Private Function BuildCommandlineFindSCU() As String

        Dim Result As Object = ""

        Result = TextBox_Arguments.Text

        Result += " -k (0010,0010)"
        If TextBox_PatientName.Text <> "" Then
            Result += "=" + ChrW(&H22) + TextBox_PatientName.Text.Replace("""", "") + ChrW(&H22)
        End If

        Result += " -k (0010,0020)"
        If TextBox_PatientID.Text <> "" Then
            Result += "=" + ChrW(&H22) + TextBox_PatientID.Text.Replace("""", "") + ChrW(&H22)
        End If

        Result += " -k (0008,0050)"
        If TextBox_AccessionNumber.Text <> "" Then
            Result += "=" + ChrW(&H22) + TextBox_AccessionNumber.Text.Replace("""", "") + ChrW(&H22)
        End If

        Result += " -k (0040,1001)"
        If TextBox_RequestedProcedureID.Text <> "" Then
            Result += "=" + ChrW(&H22) + TextBox_RequestedProcedureID.Text.Replace("""", "") + ChrW(&H22)
        End If

        Result += " -k (0040,0100)[0].(0040,0002)"
        If TextBox_ScheduledProcedureStepStartDate.Text <> "" Then
            Result += "=" + ChrW(&H22) + TextBox_ScheduledProcedureStepStartDate.Text.Replace("""", "") + ChrW(&H22)
        End If

        Result += " -k (0040,0100)[0].(0008,0060)"
        If TextBox_Modality.Text <> "" Then
            Result += "=" + ChrW(&H22) + TextBox_Modality.Text.Replace("""", "") + ChrW(&H22)
        End If

        Result += " -k (0040,0100)[0].(0040,0001)"
        If TextBox_ScheduledStationAEtitle.Text <> "" Then
            Result += "=" + ChrW(&H22) + TextBox_ScheduledStationAEtitle.Text.Replace("""", "") + ChrW(&H22)
        End If

        Result += " -k (0040,0100)[0].(0040,0007)"
        Result += " -k (0040,0100)[0].(0040,0008)"

        '(0040,0100)[0].(0040,0008) -> Scheduled Protocol Code Sequence

        Result += " -k (0040,0100)[0].(0040,0009)"

        '(0040,0100)[0].(0040,0009) -> Scheduled Procedure Step ID

        BuildCommandlineFindSCU = Result

    End Function

    ''' <summary>
    ''' Enter in any filter box, the argument box included, reruns the query with the current
    ''' contents.
    ''' </summary>
    Private Sub TextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox_Arguments.KeyUp, TextBox_Modality.KeyUp, TextBox_ScheduledProcedureStepStartDate.KeyUp, TextBox_ScheduledStationAEtitle.KeyUp, TextBox_RequestedProcedureID.KeyUp, TextBox_PatientName.KeyUp, TextBox_PatientID.KeyUp, TextBox_AccessionNumber.KeyUp

        Select Case e.KeyCode

            Case Keys.Enter

                QueryMWL()

            Case Else

        End Select

    End Sub

End Class
