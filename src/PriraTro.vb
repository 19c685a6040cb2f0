' Reads the patient list from a USB-connected unit into aPatientList and the objPatients table,
' and loads the interface texts from numbered language files. ReadPatientListUSB opens the device
' link if the watchdog is not already running and asks for a record count. It then reads one
' 128-byte record per patient and decodes name, birth date and file name, and it can append one
' extra fixed entry. Language.GetLangLabel scans the language files for their labels and must run
' before ReadLanguage. ReadLanguage fills the table that Language.T looks up by number whenever a
' non-zero language is selected.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class Import
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each kept record's row stores its array position in Index, so a selected row leads back to
    ''' aPatientList(I); records with a rejected birth date get no row but still advance the
    ''' progress bar.
    ''' </summary>
    Private Sub ReadPatientListUSB()
        Dim bRead() As Byte
        Dim bOK As Boolean
        Dim I As Integer
        Dim dtBirthDate As DateTime = New DateTime
        Dim y As Integer
        Dim m As Integer
        Dim d As Integer
        Dim nr As Integer
        Dim sEndPointRead As Byte
        Dim sEndPointWrite As Byte
        Dim ret As Boolean
        Dim cphar As Char

        ' Upper bound 128 gives 129 bytes; only indices 0 to 127 are filled by each Marshal.Copy
        ' below.
        ReDim bRead(128)
        ret = False
        Me.Cursor = Cursors.WaitCursor
        MyUSBIO.iDeviceID = cUSBDeviceID

        ' The flag stays True for the whole exchange and is cleared at the end on both the success
        ' path and the no-device path.
        GLB_boolUSBIOactive = True

        ToolStripStatusLabel_Import.Text = Language.T(3911, "Generating Patient List")
        Application.DoEvents()
        ' A running watchdog means the pipes were already set up, so setup is skipped; otherwise
        ' setup runs only if the ping succeeds, and GetEndpoints must come first because it fills
        ' the two endpoint bytes passed to DeviceSetPipes.
        If MyUSBIO.tmr_Watchdog.Enabled = True Then
            ret = True
        Else
            If MyUSBIO.PingOK = True Then
                MyUSBIO.GetEndpoints(MyUSBIO.hUSBIODeviceWRITE, sEndPointRead, sEndPointWrite)
                MyUSBIO.SetConfiguration()
                MyUSBIO.DeviceSetPipes(sEndPointRead, sEndPointWrite)
                MyUSBIO.tmr_Watchdog.Enabled = True
                ret = True
            End If
        End If
        If ret = True Then
            Dim pongCluster As Integer
            ' Three bytes are sent as a request; bytes 1 and 2 of the 64-byte reply give the loop
            ' count big-endian, e.g. 0x01 and 0x2C give 300.
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 0, &H10)
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 1, &H50)
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H0)
            MyUSBIO.Write(3)
            MyUSBIO.Read(64, pongCluster)
            Dim cnt As Integer = Runtime.InteropServices.Marshal.ReadByte(MyUSBIO.pReadBuffer, 1) * 256
            cnt += Runtime.InteropServices.Marshal.ReadByte(MyUSBIO.pReadBuffer, 2)
            ' Only byte 2 is rewritten before this second three-byte write; bytes 0 and 1 are not
            ' set again, and the records are then read one per loop pass.
            Marshal.WriteByte(MyUSBIO.pWriteBuffer, 2, &H1)
            MyUSBIO.Write(3)

            objPatients.Rows.Clear()

            Dim newRow As DataRow
            Me.Cursor = Cursors.WaitCursor
            'Anzahl der PatIds lesen
            ToolStripStatusLabel_Import.Text = Language.T(3911, "Generating Patient List")
            ToolStripProgressBar_Import.Maximum = cnt
            Application.DoEvents()
            ' Bounds are 0 to cnt; slot 0 stays unused because records go to 1 to cnt, and with
            ' cnt 0 the loop does not run.
            ReDim Preserve aPatientList(cnt)
            For I = 1 To cnt
                MyUSBIO.Read(128, pongCluster)

                System.Runtime.InteropServices.Marshal.Copy(MyUSBIO.pReadBuffer, bRead, 0, 128)

                nr = bRead(3) * 256 + bRead(4)

                dtBirthDate = New DateTime
                ' Bytes 50 to 53 hold day, month and a big-endian year; one is subtracted from
                ' each because they are added to 1 January of year 1, e.g. year bytes 0x07,0xC6
                ' (1990), month 5, day 17 give y 1989, m 4, d 16 and so 17 May 1990.
                y = bRead(52) * 256 + bRead(53) - 1
                m = bRead(51) - 1
                d = bRead(50) - 1
                bOK = True
                ' Raw years from 1801 upward, raw months 1 to 12 and raw days 1 to 31 pass; any
                ' other value drops the record, and since the day is added after the month, a day
                ' past the month's length carries into the next month.
                If y < 1800 Or y > DateTime.MaxValue.Year Then bOK = False
                If m < 0 Or m > 11 Then bOK = False
                If d < 0 Or d > 30 Then bOK = False
                If bOK = True Then
                    dtBirthDate = dtBirthDate.AddYears(y)
                    dtBirthDate = dtBirthDate.AddMonths(m)
                    dtBirthDate = dtBirthDate.AddDays(d)

                    nr = bRead(3) * 256 + bRead(4)

                    aPatientList(I).bSex = &H0
                    aPatientList(I).DateOfBirth = dtBirthDate

                    aPatientList(I).FirstName = ""
                    aPatientList(I).LastName = ""
                    ' Bytes 5 to 35 hold the last name and bytes 69 to 99 the first name; zero
                    ' bytes are skipped wherever they occur rather than ending the name, and each
                    ' other byte goes through CharHBT2PC.
                    For z = 5 To 35
                        cphar = CharHBT2PC(Chr(bRead(z)))
                        If bRead(z) <> 0 Then aPatientList(I).LastName = aPatientList(I).LastName + cphar
                    Next
                    ' An all-zero name field becomes the literal text "empty".
                    If aPatientList(I).LastName = "" Then aPatientList(I).LastName = "empty"
                    For z = 69 To 99
                        cphar = CharHBT2PC(Chr(bRead(z)))
                        If bRead(z) <> 0 Then
                            aPatientList(I).FirstName = aPatientList(I).FirstName + cphar
                        End If
                    Next
                    If aPatientList(I).FirstName = "" Then aPatientList(I).FirstName = "empty"
                    ' The record number in lowercase hex, padded to four digits, e.g. nr 26 gives
                    ' "USB001a" and 65535 gives "USBffff".
                    aPatientList(I).FileName = "USB" + Microsoft.VisualBasic.Right("000" + Convert.ToString(nr, 16), 4)
                    aPatientList(I).Id = ""
                    aPatientList(I).sComment1 = ""
                    aPatientList(I).sComment2 = ""
                    aPatientList(I).sComment3 = ""
                    aPatientList(I).sComment4 = ""
                    aPatientList(I).sComment5 = ""

                    newRow = objPatients.NewRow()
                    newRow("Index") = I
                    newRow("LastName") = aPatientList(I).LastName
                    newRow("FirstName") = aPatientList(I).FirstName
                    newRow("DateOfBirth") = aPatientList(I).DateOfBirth
                    newRow("ExternalID") = aPatientList(I).Id
                    newRow("FileName") = aPatientList(I).FileName
                    newRow("Sex") = aPatientList(I).bSex
                    newRow("Comment1") = aPatientList(I).sComment1
                    newRow("Comment2") = aPatientList(I).sComment2
                    newRow("Comment3") = aPatientList(I).sComment3
                    newRow("Comment4") = aPatientList(I).sComment4
                    newRow("Comment5") = aPatientList(I).sComment5

                    objPatients.Rows.Add(newRow)

                End If
                ToolStripProgressBar_Import.Value = I
            Next
            ' When USB_GetExamCount reports exams for &HFFFC, one extra entry with fixed fields is
            ' added at index cnt plus one, with file name "USBfffc".
            If USB_GetExamCount(&HFFFC) > 0 Then
                cnt += 1
                ReDim Preserve aPatientList(cnt)
                I = cnt

                nr = &HFFFC
                aPatientList(I).FileName = "USB" + Microsoft.VisualBasic.Right("000" + Convert.ToString(nr, 16), 4)
                aPatientList(I).Id = "1.3.6.1.4.1.34714.65000"
                aPatientList(I).sComment1 = ""
                aPatientList(I).sComment2 = ""
                aPatientList(I).sComment3 = ""
                aPatientList(I).sComment4 = ""
                aPatientList(I).sComment5 = ""
                aPatientList(I).LastName = Language.T(1859, "Printbuffer")
                aPatientList(I).FirstName = "PARK1"

                dtBirthDate = New DateTime
                ' 1 January of year 1 plus 1972 years, 9 months and 22 days gives 23 October 1973.
                dtBirthDate = dtBirthDate.AddYears(1972)
                dtBirthDate = dtBirthDate.AddMonths(9)
                dtBirthDate = dtBirthDate.AddDays(22)
                aPatientList(I).DateOfBirth = dtBirthDate

                aPatientList(I).bSex = &H0

                newRow = objPatients.NewRow()
                newRow("Index") = I
                newRow("LastName") = aPatientList(I).LastName
                newRow("FirstName") = aPatientList(I).FirstName
                newRow("DateOfBirth") = aPatientList(I).DateOfBirth
                newRow("ExternalID") = aPatientList(I).Id
                newRow("FileName") = aPatientList(I).FileName
                newRow("Sex") = aPatientList(I).bSex
                newRow("Comment1") = aPatientList(I).sComment1
                newRow("Comment2") = aPatientList(I).sComment2
                newRow("Comment3") = aPatientList(I).sComment3
                newRow("Comment4") = aPatientList(I).sComment4
                newRow("Comment5") = aPatientList(I).sComment5

                objPatients.Rows.Add(newRow)

            End If


            ToolStripStatusLabel_Import.Text = ""
            ToolStripProgressBar_Import.Value = 0
            Application.DoEvents()

            Me.Cursor = Cursors.Arrow
        Else
            ' Reached when there is neither a running watchdog nor a successful ping; the unit
            ' radio button is then cleared.
            MessageBox.Show(Language.T(3906, "Be sure that the device is connected to the PC."), Language.T(3907, "No Device found."), MessageBoxButtons.OK, MessageBoxIcon.Error)
            RadioButton_Unit.Checked = False
        End If
        GLB_boolUSBIOactive = False

        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub CheckBox_RemoveSource_Click(sender As Object, e As EventArgs) Handles CheckBox_RemoveSource.Click
        ' Kept in step on each click, so other code reads the checkbox state from
        ' boolRemoveSourceFiles.
        boolRemoveSourceFiles = CheckBox_RemoveSource.Checked
    End Sub

    Private Sub Import_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' With bytModus 2 the OK handler runs as soon as the form is shown, without user input.
        If bytModus = 2 Then
            OK_Button_Click(sender, e)
        End If
    End Sub

End Class

Public Class Language

    ''' <summary>
    ''' The language arrays below use this as their upper bound, giving indices 0 to 100, while file
    ''' probing covers only 1 to 99.
    ''' </summary>
    Public Const MAX_SPRACHEN As Integer = 100

    Public Shared iLanguageID As Integer    ' ID der gewählten Sprache (zum Lesen aus der Sprachdatei)
    Public Shared sLanguageFileName As String
    Public Structure LanguageName
        Dim sString As String
        Dim iIndex As Integer
        ''' <summary>
        ''' With no name set, falls back to the label read from the language file minus its first
        ''' character, e.g. "$GERMAN" gives "GERMAN", so GetLangLabel should have run first.
        ''' </summary>
        Public Overrides Function ToString() As String
            If sString = "" Then
                sString = Right(sLangLabel(iIndex), Len(sLangLabel(iIndex)) - 1)
            End If
            Return sString
        End Function
    End Structure
    Public Shared sLanguageName(MAX_SPRACHEN) As LanguageName   ' Sprachen, die im Dialog gewählt werden können
    Public Shared bOK(MAX_SPRACHEN) As Boolean
    Private Shared sLangLabel(MAX_SPRACHEN) As String

    ''' <summary>
    ''' Indexed directly by text number, so the text numbers in a language file must lie between 0
    ''' and 30000.
    ''' </summary>
    Private Shared saSprache(30000) As String                   ' Array mit Texten der verschiedenen Sprachen

    ''' <summary>
    ''' Language 0 returns the default text passed in; any other language returns the entry loaded
    ''' by ReadLanguage, which is Nothing for a number the file did not set.
    ''' </summary>
    Public Shared Function T(iTextNumber As Integer, sText As String) As String
        Dim sReturn As String

        sReturn = sText
        If iLanguageID <> 0 Then sReturn = saSprache(iTextNumber)
        Return sReturn
    End Function

    Public Shared Sub GetLangLabel()
        Dim sh As String
        Dim z As Integer
        Dim iLang As Integer

        z = 0
        ' Labels 0 and 1 are preset, and a file with suffix .l01 overwrites label 1; English is
        ' always marked available and never probed.
        sLangLabel(0) = "$ENGLISH"
        sLangLabel(1) = "$GERMAN"
        bOK(0) = True
        iLang = 1
        Do
            ' File names are the base name plus ".l" and a two-digit number, e.g. ".l05"; the
            ' label is everything after the first "=" of the file's first line, or the whole line
            ' when it has no "=".
            sh = sLanguageFileName + ".l" + Format(iLang, "00")
            If File.Exists(sh) = True Then
                bOK(iLang) = True
                Dim HBTReader As New StreamReader(sh, System.Text.Encoding.GetEncoding(1252))
                Dim tmp As String = HBTReader.ReadLine()
                sLangLabel(iLang) = Mid(tmp, InStr(tmp, "=") + 1)
                sLanguageName(iLang).iIndex = iLang
                HBTReader.Close()

            Else
                bOK(iLang) = False
            End If
            iLang = iLang + 1
        Loop Until iLang = 100

    End Sub
    Public Shared Sub ReadLanguage()
        Dim sLine As String
        Dim sText As String
        Dim iZeiger As Integer
        Dim iInString As Integer
        Dim iLineLen As Integer
        Dim bBereichLesen As Boolean
        Dim enc_Win1252 As System.Text.Encoding
        Dim enc_Shift_JIS As System.Text.Encoding
        Dim b2ByteAscii As Boolean
        Dim bShiftJIS As Boolean
        Dim bCodePage As Boolean
        Dim codePageNumber As Integer

        enc_Win1252 = System.Text.Encoding.GetEncoding(1252)
        enc_Shift_JIS = System.Text.Encoding.GetEncoding("shift-jis")


        b2ByteAscii = False
        bShiftJIS = False
        bCodePage = False
        codePageNumber = 1250

        sLanguageName(0).sString = "English"
        sLanguageName(1).sString = "German"
        sLanguageName(2).sString = "French"
        sLanguageName(3).sString = "Italian"
        sLanguageName(4).sString = "Spanish"
        sLanguageName(5).sString = "Japanese"


        If iLanguageID > 0 Then ' Sprache aus Datei einlesen
            Dim sSprachFileName As String
            Dim iTextNr As Integer
            Dim iId As Integer

            ' Directive flags set below are never reset within the file, so an encoding directive
            ' affects every text line after it.
            sSprachFileName = sLanguageFileName + ".l" + Format(iLanguageID, "00")
            If File.Exists(sSprachFileName) Then
                Dim SprachReader As New StreamReader(sSprachFileName, System.Text.Encoding.GetEncoding(1252))
                bBereichLesen = False

                Do
                    sLine = SprachReader.ReadLine()
                    ' The final ReadLine returns Nothing, whose length is 0, so that pass does
                    ' nothing and the loop ends.
                    iLineLen = Len(sLine)
                    If iLineLen > 0 Then
                        iInString = InStr(sLine, ":")
                        If InStr(sLine, "$2BYTE-ASCII") <> 0 Then b2ByteAscii = True
                        If InStr(sLine, "$SHIFTJIS_CHARSET") <> 0 Then bShiftJIS = True
                        ' Val reads the number after "=", e.g. "$CODEPAGE=1250" sets 1250; the
                        ' $LANGUAGE name starts two characters after "=", skipping the one
                        ' character that follows it.
                        If InStr(sLine, "$CODEPAGE") <> 0 Then bCodePage = True : codePageNumber = Val(Mid(sLine, InStr(sLine, "=") + 1))
                        If InStr(sLine, "$LANGUAGE") <> 0 Then sLanguageName(iLanguageID).sString = Mid(sLine, InStr(sLine, "=") + 2)

                        ' The end marker clears the section flag before its own line is handled,
                        ' while the start marker sets it only afterwards, so neither marker line
                        ' is read as a label line.
                        If InStr(sLine, "$DEF-END") <> 0 Then bBereichLesen = False
                        ' Any line with a colon is a text line: Val of its first six characters
                        ' gives the number, and the text starts two characters after the colon and
                        ' drops the last character, e.g. "000012: Abc;" stores "Abc" at index 12.
                        If iInString > 0 Then
                            iTextNr = Val(Mid(sLine, 1, 6))
                            sText = Mid(sLine, iInString + 2, iLineLen - iInString - 2)
                            ' Lines are read as Windows-1252; turning the text back into those
                            ' bytes and decoding them with Shift-JIS or the given code page
                            ' recovers multi-byte text.
                            If b2ByteAscii And bShiftJIS Then
                                Dim bytes As Byte() = enc_Win1252.GetBytes(sText)
                                sText = enc_Shift_JIS.GetString(bytes)
                            End If
                            If b2ByteAscii = False And bCodePage = True Then
                                Dim bytes As Byte() = enc_Win1252.GetBytes(sText)
                                sText = System.Text.Encoding.GetEncoding(codePageNumber).GetString(bytes)
                            End If
                            saSprache(iTextNr) = sText
                            ' Inside the section, a text line containing a known label followed by
                            ' "=" also sets that language's display name to the text after the
                            ' first "=" minus its last character; such lines need a colon to get
                            ' here and are stored in saSprache too.
                            If bBereichLesen Then
                                For iId = 0 To MAX_SPRACHEN
                                    If bOK(iId) Then
                                        iZeiger = InStr(sLine, sLangLabel(iId) + "=")
                                        If iZeiger > 0 Then
                                            sLanguageName(iId).sString = Mid(sLine, InStr(sLine, "=") + 1)
                                            sLanguageName(iId).sString = Left(sLanguageName(iId).sString, Len(sLanguageName(iId).sString) - 1)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        If InStr(sLine, "$DEF-LANGUAGE") <> 0 Then bBereichLesen = True
                    End If
                Loop Until sLine Is Nothing
                SprachReader.Close()
            End If

        End If

    End Sub

End Class
