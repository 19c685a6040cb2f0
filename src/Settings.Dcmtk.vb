' Loads the main window's saved size, position, state and split ratio, the patient filter index,
' and the visibility and width of the patient and examination list columns from go_res.xml into
' shared fields. Defaults are set first, the file then overrides them, and a consistency check
' replaces implausible window values before a hash of the result is stored. The same class also
' reads CR-LF terminated lines byte by byte from a binary stream, checks whether the DCMTK findscu
' tool is present, and turns readable DICOM attribute names into (group,element) tag addresses.
Imports System.Xml
Imports System.IO
Imports System.Globalization

Partial Public Class Settings
    Inherits Form

    '********************************************************************************************
    ' ReadIniFile_MainWindowSize liest die Größe und Position des Windows aus der Datei go_res.xml
    ' Falls der Inhalt der Datei unsinnig ist, wird der Standardwert eingesetzt.

    Sub ReadIniFile_MainWindowSize()

        ' sSectionPath holds the most recent element name seen at each depth from 0 to 3, so a
        ' text node is matched against the path of elements that encloses it.
        Dim boolWindowOK As Boolean,
            i As Integer, iColIndex As Integer,
            sSectionPath(3) As String

        ' Die Zeichenfolge CurrentDirectory muss jedesmal neu gesetzt werden, weil das Programm eine Exe-Datei
        ' aus einem beliebigen Verzeichnis ausführt; dabei ändert sich auch CurrentDirectory
        If Not PatientDataManagement.boolModeTerminalServer Then Environment.CurrentDirectory = PatientDataManagement.sExePath

        ' Vorbelegung setzen:

        iMainWindowState = FormWindowState.Maximized
        iMainWindowLeft = 0
        iMainWindowTop = 0
        ' The default size is capped by the primary screen's working area, e.g. a 1920 pixel wide
        ' area gives 1024 and an 800 pixel wide area gives 800.
        iMainWindowWidth = Math.Min(Screen.PrimaryScreen.WorkingArea.Width, 1024)
        iMainWindowHeight = Math.Min(Screen.PrimaryScreen.WorkingArea.Height, 768)
        dMainSplitRatio = 0.5

        iPatientFilterIndex = 0

        ' Patient columns 1 to 4 start visible and columns 5 to 10 start hidden; index 0 is not
        ' set here.
        For i = 1 To 4
            myPatientViewItems(i).boolVisible = True
            myPatientViewItems(i).iWidth = 80
        Next i
        myPatientViewItems(3).iWidth = 90
        For i = 5 To 10
            myPatientViewItems(i).boolVisible = False
            myPatientViewItems(i).iWidth = 80
        Next i
        For i = 0 To 8
            myExaminationViewItems(i).boolVisible = True
            myExaminationViewItems(i).iWidth = 80
        Next i

        ' The relative file name resolves against CurrentDirectory, which is why that directory is
        ' set before this check.
        If File.Exists("go_res.xml") Then

            Dim tReader As XmlTextReader
            tReader = New XmlTextReader("go_res.xml")
            ' With no resolver, external entities and DTDs referenced by the file are not fetched.
            tReader.XmlResolver = Nothing

            With tReader
                Try

                    While .Read()

                        Select Case .NodeType
                            Case XmlNodeType.Element
                                ' For <root><Main><Left>12</Left>, slot 0 holds root, slot 1 holds
                                ' Main and slot 2 holds Left, so the text 12 is routed to
                                ' iMainWindowLeft.
                                sSectionPath(.Depth) = .Name
                            Case XmlNodeType.Text
                                Select Case sSectionPath(1)

                                    Case "Main"
                                        Select Case sSectionPath(2)
                                            Case "WindowState"
                                                iMainWindowState = CInt(.Value)
                                            Case "Left"
                                                iMainWindowLeft = CInt(.Value)
                                            Case "Top"
                                                iMainWindowTop = CInt(.Value)
                                            Case "Width"
                                                iMainWindowWidth = CInt(.Value)
                                            Case "Height"
                                                iMainWindowHeight = CInt(.Value)
                                            Case "PatientFilterIndex"
                                                iPatientFilterIndex = CInt(.Value)
                                            Case "SplitContainerRatio"
                                                ' A fixed en-US culture makes a stored value such as
                                                ' 0.35 parse with a dot, whatever the system locale
                                                ' is.
                                                dMainSplitRatio = Convert.ToDouble(.Value, New CultureInfo("en-US"))
                                            Case Else
                                                ' The column index follows the name prefix, e.g.
                                                ' PatientViewItemWidth7 matches the 20 character
                                                ' prefix, Mid from position 21 gives "7" and Val
                                                ' returns 7.
                                                If Mid(sSectionPath(2), 1, 22) = "PatientViewItemVisible" Then
                                                    iColIndex = Val(Mid(sSectionPath(2), 23))
                                                    myPatientViewItems(iColIndex).boolVisible = CBool(.Value)
                                                End If
                                                If Mid(sSectionPath(2), 1, 20) = "PatientViewItemWidth" Then
                                                    iColIndex = Val(Mid(sSectionPath(2), 21))
                                                    myPatientViewItems(iColIndex).iWidth = CInt(.Value)
                                                End If
                                                If Mid(sSectionPath(2), 1, 26) = "ExaminationViewItemVisible" Then
                                                    iColIndex = Val(Mid(sSectionPath(2), 27))
                                                    myExaminationViewItems(iColIndex).boolVisible = CBool(.Value)
                                                End If
                                                If Mid(sSectionPath(2), 1, 24) = "ExaminationViewItemWidth" Then
                                                    iColIndex = Val(Mid(sSectionPath(2), 25))
                                                    myExaminationViewItems(iColIndex).iWidth = CInt(.Value)
                                                End If
                                        End Select

                                End Select
                        End Select

                    End While

                    .Close()

                Catch eInputError As Exception

                    ' Values read before the failure are kept and the rest keep their defaults;
                    ' the consistency check below still runs.
                    .Close()

                    PatientDataManagement.ExceptionMessage(eInputError, "Reading go_res.xml failed.", False)

                End Try
            End With

        End If

        ' Konsistenzprüfung

        boolWindowOK = True
        ' Any negative position or a size below 640 by 480 resets all window values together, e.g.
        ' a stored width of 600 restores the maximized default.
        If iMainWindowLeft < 0 Then boolWindowOK = False
        If iMainWindowTop < 0 Then boolWindowOK = False
        If iMainWindowWidth < 640 Then boolWindowOK = False
        If iMainWindowHeight < 480 Then boolWindowOK = False

        ' The split ratio is checked on its own and falls back to 0.5 when it lies outside 0.1 to
        ' 1.
        If dMainSplitRatio > 1 Then dMainSplitRatio = 0.5
        If dMainSplitRatio < 0.1 Then dMainSplitRatio = 0.5

        If Not boolWindowOK Then
            iMainWindowState = FormWindowState.Maximized
            iMainWindowLeft = 0
            iMainWindowTop = 0
            iMainWindowWidth = Math.Min(Screen.PrimaryScreen.WorkingArea.Width, 1024)
            iMainWindowHeight = Math.Min(Screen.PrimaryScreen.WorkingArea.Height, 768)
            dMainSplitRatio = 0.5
        End If

        ' Hashwert aktualisieren, um Schreibvorgänge beim Beenden auszusparen, falls
        ' sich kein Parameter geändert hat:

        uiHashGoRes = CalcHash_GoRes()

    End Sub


    ''' <summary>
    ''' Collects bytes as characters until a CR is followed by an LF; CR bytes are never appended,
    ''' so "AB" CR LF yields "AB". If a read fails, for example at the end of the stream, boolFehler
    ''' is set and the text gathered so far is returned.
    ''' </summary>
    Private Function GO2x_LineInput(ByRef br As BinaryReader, ByRef boolFehler As Boolean) As String

        Dim bByte1 As Byte,
            bByte2 As Byte,
            boolLineEnd As Boolean

        boolLineEnd = False
        bByte1 = 0
        bByte2 = 0
        boolFehler = False
        Dim result = ""
        Try

            Do
                bByte2 = br.ReadByte
                ' Once a CR has been stored in bByte1 it is no longer replaced, so each following
                ' byte is only tested for LF.
                If bByte1 = Asc(vbCr) Then
                    If bByte2 = Asc(vbLf) Then boolLineEnd = True
                Else
                    bByte1 = bByte2

                    If bByte1 <> Asc(vbCr) Then result = result & Chr(bByte1)

                End If
            Loop While Not boolLineEnd

        Catch eInputError As Exception

            PatientDataManagement.ExceptionMessage(eInputError, "GO2x_LineInput failed", False)

            boolFehler = True

        End Try

        Return result

    End Function

    Function CheckDCMTK() As Boolean

        ' The tool is looked up under the executable's folder, not under CurrentDirectory.
        If File.Exists(PatientDataManagement.sExePath & "\DCMTK\findscu.exe") Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Each Replace works on any substring and is case sensitive, so a readable name is replaced
    ''' wherever it appears in the text, including inside a longer word.
    ''' </summary>
    Private Function DCMTK_TranslateTags(ByVal sReadableTags As String) As String

        ' Wandelt verständliche Tag-Namen aus Xml-Datei in die im Quellcode verwendeten Tag-Adressen um

        Dim sTags As String

        sTags = ""
        sTags = sReadableTags

        sTags = sTags.Replace("ScheduledProcedureStepSequence", "(0040,0100)")
        sTags = sTags.Replace("ScheduledStationAETitle", "(0040,0001)")
        sTags = sTags.Replace("Modality", "(0008,0060)")
        sTags = sTags.Replace("SpecificCharacterSet", "(0008,0005)")
        sTags = sTags.Replace("PatientsBirthDate", "(0010,0030)")
        sTags = sTags.Replace("StudyInstanceUID", "(0020,000D)")
        sTags = sTags.Replace("PatientsSex", "(0010,0040)")
        sTags = sTags.Replace("ReferringPhysiciansName", "(0008,0090)")
        sTags = sTags.Replace("PerformedProcedureStepID", "(0040,0253)")
        sTags = sTags.Replace("ScheduledProcedureStepSequence", "(0040,0100)")
        sTags = sTags.Replace("RequestedProcedureDescription", "(0032,1060)")
        sTags = sTags.Replace("RequestedProcedureCodeSequence", "(0032,1064)")
        ' One pass replaces each pair of spaces with a single space, so four spaces in a row
        ' become two.
        sTags = sTags.Replace("  ", " ")

        Return sTags

    End Function

End Class
