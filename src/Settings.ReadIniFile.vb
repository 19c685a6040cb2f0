' Loads every setting into the form's shared fields in three stages. First each field gets a
' built-in default. Then go.xml in the current directory overrides values element by element.
' Finally a legacy GO.CFG, and GO.INI if present, in the program folder overrides them again,
' provided that file has not been imported before. After parsing, derived values are built:
' catalog file paths, the decrypted SMTP password, the temp folder and the device ranking table,
' and vendor-specific tabs are removed. After a legacy import WriteIniFile runs, so the values
' persist in go.xml while GO.CFG survives only as GO.CFG.parsed.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Text
Imports System.Math
Imports System.Data.SqlClient
Imports System.Reflection
Partial Public Class Settings
    Inherits System.Windows.Forms.Form

    Sub ReadIniFile()

        Dim a, i As Integer
        Dim sRead As String
        Dim sRanking As String
        Dim Section(3) As String
        Dim ibLowZero As Byte
        Dim boolNotEOF As Boolean
        Dim boolFound As Boolean
        Dim fgo_cfglength As Boolean
        ' Set only when the legacy GO.CFG import completes; at the end of the method it triggers
        ' WriteIniFile.
        Dim bDataExibitExists As Boolean
        Dim fstr_old As System.IO.FileStream
        Dim br_old As System.IO.BinaryReader
        Dim infoReader As System.IO.StreamReader
        Dim info As System.IO.FileInfo
        Dim boolContinue As Boolean
        ' Receives the encrypted password text from go.xml; it is decrypted only after parsing has
        ' finished.
        Dim sSMTPPwd As String
        Dim Reader As XmlTextReader

        boolFound = False
        sSMTPPwd = ""
        bDataExibitExists = False

        ' The wait cursor stays until the last line of the method, so an exception during parsing
        ' leaves the method without restoring the arrow.
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' go.xml and go.xml.bak are opened below by relative name, so they resolve against the
        ' current directory. Outside terminal-server mode that directory is pinned to the program
        ' folder; in terminal-server mode the process's existing current directory is used.
        If PatientDataManagement.boolModeTerminalServer = False Then
            System.Environment.CurrentDirectory = PatientDataManagement.sExePath
        End If

        ' ------------------------------------------------------
        ' Default Settings
        ' ------------------------------------------------------
        iLanguage = 0

        boolAutoCase = True

        ' Defines the main data path
        OcuDB(0).sConnectionString = ""
        ' Slot 0 of OcuDB is the standard database. Its data and bitmap files default to names
        ' inside the program folder built from GetLastPart's result plus .DAT and .BMP, and its
        ' database folder defaults to the program folder until go.xml or GO.CFG supplies others.
        OcuDB(0).sMainDataPath = PatientDataManagement.sExePath & "\" & GetLastPart(PatientDataManagement.sExePath) & ".DAT"

        ' bmp-Path : Standardpath like dat-File
        OcuDB(0).sMainBitmapPath = PatientDataManagement.sExePath & "\" & GetLastPart(PatientDataManagement.sExePath) & ".BMP"
        OcuDB(0).sDatabasePath = PatientDataManagement.sExePath
        OcuDB(0).sDatabasePathOld = PatientDataManagement.sExePath
        sTempPath = PatientDataManagement.sExePath & "\TMP_FILE"

        ' Slots 1 to MAX_DB_COUNT start as disabled placeholders named "User 1", "User 2" and so
        ' on, with empty paths; only DatabaseEnabledN elements can enable them. Slot 0 is left
        ' alone here and is named and enabled after parsing.
        For i = 1 To MAX_DB_COUNT
            OcuDB(i).sDatabaseName = "User " & i
            OcuDB(i).sConnectionString = ""
            OcuDB(i).sMainDataPath = ""
            OcuDB(i).sMainBitmapPath = ""
            OcuDB(i).sDatabasePath = ""
            OcuDB(i).sDatabasePathOld = ""
            OcuDB(i).boolEnabled = False
            OcuDB(i).bShowExamDataFromFile = True
        Next
        ' Index 0, the standard database, is used unless the Data section contains a
        ' StartupDatabaseIndex element.
        iUsedDatabaseIndex = 0

        ' HL7-Pfad : LEER : keine Verzeichnisse definiert
        sHL7inputPath = ""
        sHL7outputPath = ""
        boolHL7enabled = False

        'Corvis AUto Import Directory
        sCorvisAutoImportPath = "C:\CORVIS"
        boolCorvisAutoImportEnable = False
        boolCorvisAutoImportRemoveSource = True

        ' DICOM-Pfad : LEER : keine Verzeichnisse definiert
        sDICOMoutputPath = ""
        boolDICOMenabled = False

        ' DCMTK configuration
        boolDCMTKenabled = False
        ' The default findscu argument string is assembled from a network part and a list of -k
        ' query keys; a findscuArguments element replaces the whole string.
        Dim sDCM_MWL_networkArgs As String
        Dim sDCM_MWL_tagArgs As String
        sDCM_MWL_networkArgs = "-W 192.168.101.7 3320"
        sDCM_MWL_networkArgs = sDCM_MWL_networkArgs & " -aec MWL_SERVER -aet PENTACAM"
        sDCM_MWL_tagArgs = "-k ScheduledProcedureStepSequence[0].Modality=OT -k ScheduledProcedureStepSequence[0].ScheduledStationAETitle=PENTACAM"
        sDCM_MWL_tagArgs = sDCM_MWL_tagArgs & " -k SpecificCharacterSet -k PatientsBirthDate -k StudyInstanceUID -k PatientsSex -k ReferringPhysiciansName"
        sDCM_MWL_tagArgs = sDCM_MWL_tagArgs & " -k PerformedProcedureStepID -k ScheduledProcedureStepSequence"
        sDCM_MWL_tagArgs = sDCM_MWL_tagArgs & " -k RequestedProcedureDescription  -k RequestedProcedureCodeSequence"
        sDCMTK_MWL_Arguments = sDCM_MWL_networkArgs & " " & sDCM_MWL_tagArgs
        uiDefaultMWLCodepage = 65001    ' this is utf-8
        uiDefaultPatEncodingIndex = 0

        ' Import GDT
        sGDTinputPath = ""
        sGDTinputFilter = "*.GDT"
        boolGDTenabled = False
        boolGDTignoreVersion = False
        boolGDTselectByID = False
        boolGDTignoreID = False

        ' import of patient from HL7/GDT message worklist probe file
        ' by default the UID of the imported patient is replaced by the UID of the HL7/GDT worklist message
        ' but sometimes this may lead to duplicate UID problems ...
        boolMWLreplaceID = False
        boolMWLselectByID = False
        boolMWLuseNameFromPNonly = False
        boolMWLaddMiddleNametoFirstName = False
        boolMWLstartScheduledAETitle = False
        boolMWLremovePatientAfterExamination = False
        boolRemovePatientAfterExamination = False
        boolMWLignoreID = False
        ' the default patient handling routine
        boolDefaultPatUsePatID = True
        ' By default patient handling uses the patient ID but neither replaces it nor selects by
        ' it; each flag can be overridden in the Interfaces section.
        boolDefaultPatReplacePatID = False
        boolDefaultPatSelectByID = False

        ' Dateinamenmodus : Standard
        iRealFileNameMode = 0             '0= old Style
        bool16bitCompatibility = True       ' default is to use 16bit file format

        ' default BACKUP PATH
        sBackupPath = ""
        sImportExportPath = ""
        sAutoExportPath = ""
        boolAutoExportEnabled = False
        boolCloseAppAfterImportU12 = True
        boolIncludeBitmaps = True
        boolBackupEnabled = False
        boolImportIgnoreID = False
        boolImportRemoveSource = False
        boolOldHash = False
        bExportFormat = 1
        bExportWithValidAttachmentOnly = 0
        boolExportShowAnonymStart = False

        ' Serial PORt
        sSerialPort = ""
        boolAllowStartWithoutPatient = False

        ' Captions for the five patient comment items default to "Comment1" to "Comment5" (Format$
        ' turns 3 into "3"), and none is mandatory until PatientViewOptionItemIsMandatoryN
        ' elements say otherwise.
        For i = 1 To 5
            sPatientComment(i) = "Comment" & Format$(i)
            boolMandatoryComment(i) = False
        Next i
        boolF10Enabled = True
        sPatientSortColumn = "LastName"
        sPatientSortOrder = "Ascending"
        sExamSortColumn = "ExamDate"
        sExamSortOrder = "Descending"

        ' OCUMAIL: Standardwert Email
        bEmailFormat = 0
        ' The subject is built from translated texts with English fallbacks around the OEM vendor
        ' name, e.g. "Export from <vendor> Patient data management". boolSubjectIsDefault stays
        ' True unless go.xml supplies a non-empty DefaultSubject.
        sEmailSubject = Language.T(3940, "Export from") & " " & Global.PatientDataManagement.Devices.OEM_VENDORNAME & " " & Language.T(3941, "Patient data management")
        boolSubjectIsDefault = True

        ' The default body is assembled the same way from translated lines. The %P token is
        ' written into it unchanged here, and boolBodyIsDefault tracks whether a custom body
        ' replaced it.
        sEmailBody = Language.T(3942, "Dear Sir or Madam,") & vbNewLine & vbNewLine
        sEmailBody = sEmailBody & Language.T(3943, "attached you recieve the examinations of the following patients:") & vbNewLine & vbNewLine & "%P"
        sEmailBody = sEmailBody & vbNewLine & vbNewLine & Language.T(3944, "best regards") & vbNewLine & vbNewLine
        boolBodyIsDefault = True

        ' OCUMAIL: SMTP-Server and credentials
        sEmailSMTPServer = ""
        sEmailSMTPUser = ""
        sEmailSMTPPwd = "0815123"
        boolEmailSMTPUseCredentials = True
        sEmailSMTPFrom = ""


        ' Oculus : Minetia Email
        sMinetiaEmailSender = ""

        sMinetiaURL = "https://transfer.example/?title=%SUBJECT%&msg=%BODY%"

        ' Oculus Minetia WeTransfer Export
        boolMinetiaOpenExportFolder = True
        boolMinetiaAktiv = False
        sMinetiaExportFolder = ""

        ' Masterstart :  Keiner als Mastergerät definiert
        boolMasterMode = False
        boolCheckStartOldGO = False
        boolStartup_ReinitDatabase = False

        boolShowStartDeviceInfo = False
        boolUseShellExecute = False
        uiGO2xCodepageSource = 437      'MS-DOS US codepage which was used by GO 2x (<= v5.0.28) to write GO.MDB
        uiGO2xCodepageTarget = CUShort(Encoding.Default.CodePage)      '1252 = local ANSI codepage to use and to write in GO.MDB
        uiStandardCodepage = CUShort(Encoding.Default.CodePage)        'this is the standard codepage derived from Windows Versions OS-language
        uiHashVariant = 0

        boolShowWipeDatabaseButton = False
        iWipeDaysCount = 183

        ' Alle Geräte auf DISABLED setzen
        For a = 1 To Global.PatientDataManagement.Devices.iDevicesCount
            Devices.aDevices(a).bEnabled = False
            If File.Exists(Devices.aDevices(a).sProgramFile) Then
                Devices.aDevices(a).bEnabled = False
                Devices.aDevices(a).bKnowsRelFolder = False
                Devices.aDevices(a).bKnowsQuotes = False
            End If
        Next a
        ' Ranking: Defaultmaessig Gerätenummer
        boolFound = False
        ' Without a Device/Ranking element boolFound stays False, and the ranking is later filled
        ' from enabled devices in index order.
        sRanking = ""

        ' The names are spelled as WriteIniFile writes them, in lower case: file names are
        ' case-sensitive outside Windows.
        If File.Exists("go.xml") Then
            ' A go.xml shorter than 7 bytes counts as corrupt. It is replaced by the backup only
            ' if the backup is longer than 7 bytes, so a 7-byte backup is rejected while a 7-byte
            ' go.xml is accepted. Without a usable file all values keep their defaults, and the
            ' legacy import below still runs.
            boolContinue = True
            info = My.Computer.FileSystem.GetFileInfo("go.xml")
            If info.Length < 7 Then
                MsgBox("Config-File is corrupt. Repairing.")
                If File.Exists("go.xml.bak") Then
                    info = My.Computer.FileSystem.GetFileInfo("go.xml.bak")
                    If info.Length > 7 Then
                        File.Copy("go.xml.bak", "go.xml", True)
                    Else
                        boolContinue = False
                    End If
                Else
                    boolContinue = False
                End If
            End If
            If boolContinue Then
                Reader = New XmlTextReader("go.xml")
                ' With no resolver, the reader fetches no external DTD or entity that the file
                ' might reference.
                Reader.XmlResolver = Nothing
                ' The Try has no Catch. A value that cannot be converted to its field's type
                ' raises an exception that leaves ReadIniFile after the Finally has closed the
                ' reader, and fields set from earlier elements keep their new values.
                Try
                With Reader
                    Do While (.Read())
                        Select Case .NodeType
                            Case XmlNodeType.Element
                                ' Each start tag stores its name at its own depth. For
                                ' <root><Main><Language>1</Language></Main></root>, Section(1) is
                                ' "Main" and Section(2) is "Language" when the text "1" arrives.
                                ' End tags clear nothing, so text is matched against the element
                                ' last opened at each depth; Section has room for depths 0 to 3.
                                Section(.Depth) = .Name
                            Case XmlNodeType.Text
                                ' Text is routed first by the section name at depth 1, then by the
                                ' key name at depth 2. Unknown sections or keys are ignored, so
                                ' those fields keep their defaults.
                                Select Case Section(1)
                                    Case "Main"
                                        Select Case Section(2)

                                            ' Option Strict Off lets .Value strings convert
                                            ' implicitly to each field's type: "True"/"False" for
                                            ' Booleans and digit strings for numbers. A Language
                                            ' value such as "x" raises InvalidCastException.
                                            Case "Language" : iLanguage = .Value
                                            Case "Autocasing" : boolAutoCase = .Value
                                            Case "EnableF10" : boolF10Enabled = .Value
                                            Case "OldHash" : boolOldHash = .Value
                                            ' The value goes through CInt, then CUShort, so
                                            ' anything outside 0 to 65535 raises OverflowException
                                            ' instead of wrapping. The other code page and index
                                            ' fields below use the same conversion.
                                            Case "HashVariant" : uiHashVariant = CUShort(CInt(.Value))
                                            Case "PatientViewSortColumn" : sPatientSortColumn = .Value
                                            Case "PatientViewSortOrder" : sPatientSortOrder = .Value
                                            Case "ExaminationViewSortColumn" : sExamSortColumn = .Value
                                            Case "ExaminationViewSortOrder" : sExamSortOrder = .Value
                                            Case "ShowWipeDatabaseButton" : boolShowWipeDatabaseButton = .Value
                                            Case "WipeDaysCount" : iWipeDaysCount = .Value
                                            Case "RealFileNameMode" : iRealFileNameMode = .Value
                                            Case "Compatibility16Bit" : bool16bitCompatibility = .Value
                                        End Select
                                        ' Key names carry the item number as a suffix. For
                                        ' "PatientViewOptionItem3" the characters from 22 on are
                                        ' "3", so Val gives 3 and sPatientComment(3) gets the
                                        ' text. "PatientViewOptionItemIsMandatory2" also passes
                                        ' this 21-character prefix test; Val("IsMandatory2") is 0,
                                        ' so sPatientComment(0) receives that text too.
                                        If Mid$(Section(2), 1, 21) = "PatientViewOptionItem" Then
                                            a = Val(Mid$(Section(2), 22))
                                            sPatientComment(a) = .Value
                                        End If
                                        ' Same scheme with a 32-character prefix:
                                        ' "PatientViewOptionItemIsMandatory2" yields index 2 in
                                        ' boolMandatoryComment.
                                        If Mid$(Section(2), 1, 32) = "PatientViewOptionItemIsMandatory" Then
                                            a = Val(Mid$(Section(2), 33))
                                            boolMandatoryComment(a) = .Value
                                        End If
                                    Case "Device"
                                        Select Case Section(2)
                                            Case "Ranking"
                                                ' Only the raw comma-separated string is kept here.
                                                ' It is parsed near the end, once the enabled state
                                                ' of every device is final.
                                                sRanking = .Value
                                                boolFound = True
                                        End Select
                                    Case "Data"
                                        Select Case Section(2)
                                            Case "ConnectionString" : OcuDB(0).sConnectionString = .Value
                                            Case "MainDataFolder" : OcuDB(0).sMainDataPath = .Value
                                            Case "MainBitmapFolder" : OcuDB(0).sMainBitmapPath = .Value
                                            ' DatabaseFolder fills both the current and the Old
                                            ' path, so the two start equal after loading.
                                            Case "DatabaseFolder" : OcuDB(0).sDatabasePath = .Value : OcuDB(0).sDatabasePathOld = .Value
                                            Case "TempFolder" : sTempPath = .Value
                                            ' Sets the index used now and the remembered startup
                                            ' index to the same value.
                                            Case "StartupDatabaseIndex" : iUsedDatabaseIndex = .Value : iStartupDatabaseIndex = iUsedDatabaseIndex
                                            Case Else
                                                ' Per-database keys carry the slot number as a
                                                ' suffix: "MainDataFolder2" matches when i is 2 and
                                                ' sets OcuDB(2).sMainDataPath. Each comparison is an
                                                ' exact string match, so "DatabaseName1" matches
                                                ' slot 1 only. Keys without a suffix are handled by
                                                ' the cases above and never reach this loop.
                                                For i = 1 To MAX_DB_COUNT
                                                    If Section(2) = "DatabaseName" & i Then OcuDB(i).sDatabaseName = .Value : Exit For
                                                    If Section(2) = "ShowExamDataFromFile" & i Then OcuDB(i).bShowExamDataFromFile = .Value : Exit For
                                                    If Section(2) = "ConnectionString" & i Then OcuDB(i).sConnectionString = .Value : Exit For
                                                    If Section(2) = "MainDataFolder" & i Then OcuDB(i).sMainDataPath = .Value : Exit For
                                                    If Section(2) = "MainBitmapFolder" & i Then OcuDB(i).sMainBitmapPath = .Value : Exit For
                                                    If Section(2) = "DatabaseFolder" & i Then OcuDB(i).sDatabasePath = .Value : OcuDB(i).sDatabasePathOld = .Value : Exit For
                                                    ' This test has no Exit For, so the loop simply runs
                                                    ' out its remaining iterations without further
                                                    ' matches.
                                                    If Section(2) = "DatabaseEnabled" & i Then OcuDB(i).boolEnabled = .Value
                                                Next
                                        End Select
                                    Case "DCMTK"
                                        Select Case Section(2)
                                            Case "MWLenabled"
                                                ' The worklist switch is taken from the file only
                                                ' for two specific OEM vendor names; for any other
                                                ' vendor boolDCMTKenabled stays False. DICOMenabled
                                                ' in the Interfaces section is gated the same way.
                                                If Global.PatientDataManagement.Devices.OEM_VENDORNAME = "OCULUS" Or Global.PatientDataManagement.Devices.OEM_VENDORNAME = "Pellavel" Then
                                                    boolDCMTKenabled = .Value
                                                End If
                                            ' A stored argument string replaces the built-in
                                            ' default completely and is then passed through
                                            ' DCMTK_TranslateTags before it is kept.
                                            Case "findscuArguments" : sDCMTK_MWL_Arguments = .Value : sDCMTK_MWL_Arguments = DCMTK_TranslateTags(sDCMTK_MWL_Arguments)
                                            Case "DefaultMWLCodePage" : uiDefaultMWLCodepage = CUShort(CInt(.Value))
                                        End Select
                                    Case "Interfaces"
                                        Select Case Section(2)
                                            Case "CorvisAutoImportPath" : sCorvisAutoImportPath = .Value
                                            Case "CorvisAutoImportEnable" : boolCorvisAutoImportEnable = .Value
                                            Case "CorvisAutoImportRemoveSource" : boolCorvisAutoImportRemoveSource = .Value
                                            ' import of patient worklist files in HL7 or GDT format
                                            Case "HL7inputPath" : sHL7inputPath = .Value
                                            Case "HL7outputPath" : sHL7outputPath = .Value
                                            Case "HL7enabled" : boolHL7enabled = .Value
                                            ' direct HL7-based interfacing to devices like SOLIDWORKS NT-2 is obsolete
                                            ' instead a DICOM interface module is now available
                                            Case "DICOMoutputPath" : sDICOMoutputPath = .Value
                                            Case "DICOMenabled"
                                                If Global.PatientDataManagement.Devices.OEM_VENDORNAME = "OCULUS" Or Global.PatientDataManagement.Devices.OEM_VENDORNAME = "Pellavel" Then
                                                    boolDICOMenabled = .Value
                                                End If
                                            Case "GDTinputPath" : sGDTinputPath = .Value
                                            Case "GDTinputFilter" : sGDTinputFilter = .Value
                                            Case "GDTenabled" : boolGDTenabled = .Value
                                            Case "GDTignoreVersion" : boolGDTignoreVersion = .Value
                                            Case "GDTselectPatientByID" : boolGDTselectByID = .Value
                                            Case "GDTignoreID" : boolGDTignoreID = .Value
                                            Case "MWLignoreID" : boolMWLignoreID = .Value
                                            Case "MWLreplaceID" : boolMWLreplaceID = .Value
                                            Case "MWLuseNameFromPNonly" : boolMWLuseNameFromPNonly = .Value
                                            Case "MWLaddMiddleNametoFirstName" : boolMWLaddMiddleNametoFirstName = .Value
                                            Case "MWLstartScheduledAETitle" : boolMWLstartScheduledAETitle = .Value
                                            Case "MWLremovePatientAfterExamination" : boolMWLremovePatientAfterExamination = .Value
                                            Case "MWLselectPatientByID" : boolMWLselectByID = .Value
                                            Case "DefaultPatUsePatID" : boolDefaultPatUsePatID = .Value
                                            Case "DefaultPatReplacePatID" : boolDefaultPatReplacePatID = .Value
                                            Case "DefaultPatSelectPatientByID" : boolDefaultPatSelectByID = .Value
                                            Case "DefaultPatEncodingIndex" : uiDefaultPatEncodingIndex = CUShort(CInt(.Value))
                                        End Select
                                    Case "ImportExport"
                                        Select Case Section(2)
                                            Case "BackupFolder" : sBackupPath = .Value
                                            Case "ImportExportFolder" : sImportExportPath = .Value
                                            Case "IncludeBitmaps" : boolIncludeBitmaps = .Value
                                            Case "BackupEnabled" : boolBackupEnabled = .Value
                                            Case "ExportFormat" : bExportFormat = CByte(CInt(.Value))
                                            Case "ExportWithValidAttachmentOnly" : bExportWithValidAttachmentOnly = CByte(CInt(.Value))
                                            Case "ImportRemoveSource" : boolImportRemoveSource = .Value
                                            Case "IgnoreID" : boolImportIgnoreID = .Value
                                            Case "AutoExportFolder" : sAutoExportPath = .Value
                                            Case "AutoExportEnabled" : boolAutoExportEnabled = .Value
                                            Case "CloseAppAfterAutoImportU12" : boolCloseAppAfterImportU12 = .Value
                                            Case "ShowAnonymStartindex" : boolExportShowAnonymStart = .Value
                                        End Select
                                    Case "Communication"
                                        Select Case Section(2)
                                            Case "SerialPort" : sSerialPort = .Value
                                        End Select
                                    Case "Email"
                                        Select Case Section(2)
                                            Case "Format" : bEmailFormat = .Value
                                            Case "DefaultSubject"
                                                ' An empty DefaultSubject or DefaultBody keeps the
                                                ' translated default and leaves its IsDefault flag
                                                ' True.
                                                If .Value <> "" Then sEmailSubject = .Value : boolSubjectIsDefault = False
                                            Case "DefaultBody"
                                                If .Value <> "" Then sEmailBody = .Value : boolBodyIsDefault = False
                                            Case "SMTPServer" : sEmailSMTPServer = .Value
                                            Case "SMTPUser" : sEmailSMTPUser = .Value
                                            ' The password is held in a local and decrypted only
                                            ' after parsing, so sEmailSMTPPwd keeps its built-in
                                            ' value when the element is absent or empty.
                                            Case "SMTPPwd" : sSMTPPwd = .Value
                                            Case "SMTPUseCredentials" : boolEmailSMTPUseCredentials = .Value
                                            Case "SMTPFromAddress" : sEmailSMTPFrom = .Value
                                        End Select
                                    Case "Minetia"
                                        Select Case Section(2)
                                            Case "EmailSender" : sMinetiaEmailSender = .Value
                                            ' Active is honoured for only one OEM vendor name. For
                                            ' any other vendor it stays False, which matches the
                                            ' tab removal further down.
                                            Case "Active" : If Global.PatientDataManagement.Devices.OEM_VENDORNAME = "OCULUS" Then boolMinetiaAktiv = .Value
                                            Case "OpenExportFolder" : boolMinetiaOpenExportFolder = .Value
                                            Case "ExportFolder" : sMinetiaExportFolder = .Value
                                            Case "URL" : sMinetiaURL = .Value
                                            Case "CustomerNumber" : sMinetiaKundenNummer = .Value
                                            Case "AnonymizeData" : boolMinetiaAnonymizeData = .Value
                                            Case "Designator" : sMinetiaName = .Value
                                        End Select
                                    Case "Misc"
                                        Select Case Section(2)
                                            Case "Mastermode" : boolMasterMode = .Value
                                            Case "CheckStartOldGO" : boolCheckStartOldGO = .Value
                                            Case "Startup_ReinitDatabase" : boolStartup_ReinitDatabase = .Value
                                            Case "GO2xCodePageSource" : uiGO2xCodepageSource = CUShort(CInt(.Value))
                                            Case "GO2xCodePageTarget" : uiGO2xCodepageTarget = CUShort(CInt(.Value))
                                            Case "StandardCodePage" : uiStandardCodepage = CUShort(CInt(.Value))
                                            Case "AllowStartupWithoutPatient" : boolAllowStartWithoutPatient = .Value
                                            Case "RemovePatientAfterExamination" : boolRemovePatientAfterExamination = .Value
                                        End Select
                                    Case "StartDevice"
                                        Select Case Section(2)
                                            Case "ShowArguments" : boolShowStartDeviceInfo = .Value
                                            Case "UseShellExecute" : boolUseShellExecute = .Value
                                        End Select
                                End Select
                                ' Read Devices
                                If Mid$(Section(1), 1, 6) = "Device" Then
                                    ' Sections named DeviceN address Devices.aDevices(N), so
                                    ' "Device3" gives Val("3") = 3. The plain "Device" section
                                    ' that holds Ranking gives Val("") = 0, but Ranking is not one
                                    ' of the keys below, so nothing is written to aDevices(0).
                                    a = Val(Mid$(Section(1), 7))
                                    Select Case Section(2)
                                        Case "Enabled" : Devices.aDevices(a).bEnabled = .Value
                                        Case "ProgramFile"
                                            Devices.aDevices(a).sProgramFile = .Value
                                            ' The program file is split at its last backslash:
                                            ' "C:\Tools\App.exe" gives path "C:\Tools" and the
                                            ' upper-cased name "APP.EXE", which selects a
                                            ' capability rule below. Without a backslash the name
                                            ' stays empty, no rule matches and sProgramPath is
                                            ' left unchanged.
                                            i = InStrRev(Devices.aDevices(a).sProgramFile, "\")
                                            Dim sProgramFileName As String = ""
                                            If i > 0 Then
                                                Devices.aDevices(a).sProgramPath = Microsoft.VisualBasic.Left(Devices.aDevices(a).sProgramFile, i - 1)
                                                sProgramFileName = Microsoft.VisualBasic.Mid(Devices.aDevices(a).sProgramFile, i + 1)
                                                sProgramFileName = sProgramFileName.ToUpper
                                            End If

                                            ' Quote and multiple-device support are cleared before
                                            ' re-evaluation; relative-folder support is only ever
                                            ' set to True in this branch.
                                            Devices.aDevices(a).bKnowsQuotes = False
                                            Devices.aDevices(a).bKnowsMultipleDevices = False

                                            ' Version-based capabilities are evaluated only when
                                            ' the program file exists; otherwise the device keeps
                                            ' the cleared flags.
                                            If File.Exists(Devices.aDevices(a).sProgramFile) Then
                                                ' Fileversion bestimmen
                                                Dim versionInfo As FileVersionInfo
                                                Dim lngVersion As ULong
                                                versionInfo = FileVersionInfo.GetVersionInfo(Devices.aDevices(a).sProgramFile)
                                                ' The file version is packed into one comparable
                                                ' number, major × 100000000 + minor × 100000 +
                                                ' build, ignoring the private part. Version 3.2.15
                                                ' gives 300000000 + 200000 + 15 = 300200015.
                                                ' Ordering holds while minor stays below 1000 and
                                                ' build below 100000.
                                                lngVersion = CType(versionInfo.FileMajorPart, ULong)
                                                lngVersion = lngVersion * 100000000
                                                lngVersion = lngVersion + (versionInfo.FileMinorPart * 100000UL)
                                                lngVersion = lngVersion + versionInfo.FileBuildPart

                                                ' New in GO2x
                                                Select Case sProgramFileName
                                                    ' Commandline.exe, CMDLINE.bat and COMMANDLINE.BAT
                                                    Case "COMMANDLINE.EXE", "CMDLINE.BAT", "COMMANDLINE.BAT"
                                                        Devices.aDevices(a).bKnowsQuotes = True
                                                        Devices.aDevices(a).bKnowsRelFolder = True
                                                        ' Pentacam Interface is on Version 1.0.0
                                                    Case "PENTACAM.EXE"
                                                        ' Thresholds are compared with >, so a packed
                                                        ' version equal to the threshold does not get the
                                                        ' capability. Quote and relative-folder support each
                                                        ' have their own threshold.
                                                        If lngVersion > 101700040 Then Devices.aDevices(a).bKnowsQuotes = True
                                                        If lngVersion > 102000096 Then Devices.aDevices(a).bKnowsRelFolder = True
                                                    Case "TWIN.EXE", "CENTER.EXE", "PERIVIEW.EXE", "EASY.EXE"
                                                        'Version 3.0.0 - erste Version - habe leider die Slash-Version nicht gefunden
                                                        If lngVersion > 301300010 Then
                                                            Devices.aDevices(a).bKnowsQuotes = True
                                                            Devices.aDevices(a).bKnowsRelFolder = True
                                                        End If
                                                        'Version 3.0.1 unterstützt Multiple *.REF Files - siehe GOOH-1953
                                                        If lngVersion > 301800970 Then
                                                            Devices.aDevices(a).bKnowsMultipleDevices = True
                                                        End If
                                                    Case "SMARTFIELD.EXE"
                                                        Devices.aDevices(a).bKnowsQuotes = True
                                                        Devices.aDevices(a).bKnowsRelFolder = True
                                                    Case "TOPO.EXE", "TOPO_QT.EXE", "EADYGRPH.EXE"
                                                        ' Any version resource with a non-zero part gives a
                                                        ' value above 0. A file without version information
                                                        ' packs to 0 and gets neither flag set here.
                                                        If lngVersion > 0 Then
                                                            Devices.aDevices(a).bKnowsQuotes = True
                                                            Devices.aDevices(a).bKnowsRelFolder = True
                                                        End If
                                                    Case "CORVIS.EXE"
                                                        Devices.aDevices(a).bKnowsQuotes = True
                                                        Devices.aDevices(a).bKnowsRelFolder = True
                                                        ' For this executable quotes and relative folders
                                                        ' are always set; only multiple-device support
                                                        ' depends on the version.
                                                        If lngVersion > 100301312 Then
                                                            Devices.aDevices(a).bKnowsMultipleDevices = True
                                                        End If
                                                    Case "MMT.EXE"
                                                        Devices.aDevices(a).bKnowsQuotes = True
                                                        Devices.aDevices(a).bKnowsRelFolder = True
                                                    Case "BINO4.EXE"
                                                        Devices.aDevices(a).bKnowsQuotes = True
                                                        Devices.aDevices(a).bKnowsRelFolder = True
                                                    Case "AL.EXE"
                                                        Devices.aDevices(a).bKnowsQuotes = True
                                                        Devices.aDevices(a).bKnowsRelFolder = True
                                                    Case "MYOVIEWAPP.EXE"
                                                        Devices.aDevices(a).bKnowsQuotes = True
                                                        Devices.aDevices(a).bKnowsRelFolder = True
                                                        Devices.aDevices(a).bKnowsMultipleDevices = True
                                                End Select
                                                ' Each evaluated program is logged with its path,
                                                ' upper-cased name, packed version and resulting
                                                ' flags.
                                                PatientDataManagement.LogInfoMessage($"Evaluate Fileversion : >{Devices.aDevices(a).sProgramFile}<, >{sProgramFileName}<, {lngVersion}, quotes={Devices.aDevices(a).bKnowsQuotes}, relFolder={Devices.aDevices(a).bKnowsRelFolder}")
                                            End If

                                        ' The remaining device keys copy straight into the device
                                        ' record, with DeviceNumber and WritePermission going
                                        ' through the implicit conversion.
                                        Case "DataPath" : Devices.aDevices(a).sDataPath = .Value
                                        Case "WritePermission" : Devices.aDevices(a).bWritePermission = .Value
                                        Case "DeviceNumber" : Devices.aDevices(a).iNumber = .Value
                                        Case "Name" : Devices.aDevices(a).sName = .Value
                                        Case "DeviceName" : Devices.aDevices(a).sDeviceName = .Value
                                        Case "CommandlineParameter" : Devices.aDevices(a).sAdditionalArguments = .Value
                                        Case "AETitle" : Devices.aDevices(a).sAETitle = .Value
                                    End Select
                                End If
                        End Select
                    Loop
                    .Close()
                End With
                Finally
                    ' Runs even when a conversion error aborts the loop; on normal completion the
                    ' reader has already been closed by .Close() above.
                    Reader.Close()
                End Try

                ' enforce path without backslash
                If sBackupPath.EndsWith("\") Then sBackupPath = sBackupPath.Remove(sBackupPath.Length - 1)

                'On Mandatory comment show also Comment Item
                For i = 1 To 5
                    ' A mandatory comment forces its patient view item visible. Comment i maps to
                    ' myPatientViewItems(i + 5), so comment 1 shows item 6 and comment 5 shows
                    ' item 10.
                    If boolMandatoryComment(i) Then
                        myPatientViewItems(i + 5).boolVisible = True
                    End If
                Next i
            End If
        End If


        ' Catalog paths are derived after parsing so they follow the configured folders; a slot
        ' with an empty folder gets "\catalog.mdb". The legacy import below recomputes slot 0's
        ' path when it changes that folder.
        OcuDB(0).sDataBaseFile = OcuDB(0).sDatabasePath & "\" & "catalog.mdb"

        ' Slot 0 is always enabled and named from its translation entry, whatever the
        ' configuration says.
        OcuDB(0).boolEnabled = True
        OcuDB(0).sDatabaseName = Language.T(2917, "Standard")
        For i = 1 To MAX_DB_COUNT
            OcuDB(i).sDataBaseFile = OcuDB(i).sDatabasePath & "\" & "catalog.mdb"
        Next i

        ' Decryption runs once, after parsing; an empty or missing SMTPPwd leaves the built-in
        ' value untouched.
        If sSMTPPwd <> "" Then
            sEmailSMTPPwd = DeCryptString(sSMTPPwd)
        End If

        ' Check if an old GO.CFG and GO.INI exists
        Dim bGO_CFG_INI_Exist As Boolean
        Dim bGO_CFG_INI_AlreadyParsed As Boolean
        bGO_CFG_INI_Exist = File.Exists(PatientDataManagement.sExePath & "\" & "GO.CFG")
        ' GO.CFG.parsed marks a finished import. While that file exists GO.CFG is ignored, even if
        ' a new one appears.
        bGO_CFG_INI_AlreadyParsed = File.Exists(PatientDataManagement.sExePath & "\" & "GO.CFG.parsed")
        ' Runs whether or not go.xml was read, and its values override those from go.xml.
        If bGO_CFG_INI_Exist = True And bGO_CFG_INI_AlreadyParsed = False Then
            fstr_old = New System.IO.FileStream(PatientDataManagement.sExePath & "\" & "GO.CFG", FileMode.Open, FileAccess.Read)
            infoReader = New System.IO.StreamReader(fstr_old)
            br_old = New System.IO.BinaryReader(fstr_old)
            Try

            ' Read GO.CFG
            sRead = GO2x_LineInput(br_old, fgo_cfglength)
            ' Only a first line of exactly "0001" is recognised. With any other header nothing is
            ' read, no marker is written and GO.CFG stays in place, so the same check repeats on
            ' the next call.
            If sRead = "0001" Then
                ' Version 1
                sRead = GO2x_LineInput(br_old, fgo_cfglength)
                ' After these two reads sRead holds the third line, which stays unchanged until
                ' the HL7 split below.
                sRead = GO2x_LineInput(br_old, fgo_cfglength)
                ' Lines four and five hold the main data and bitmap paths. A trailing backslash is
                ' stripped from the data path before its parent folder is taken.
                OcuDB(0).sMainDataPath = GO2x_LineInput(br_old, fgo_cfglength)
                OcuDB(0).sMainBitmapPath = GO2x_LineInput(br_old, fgo_cfglength)
                If Microsoft.VisualBasic.Right$(OcuDB(0).sMainDataPath, 1) = "\" Then
                    OcuDB(0).sMainDataPath = Microsoft.VisualBasic.Left$(OcuDB(0).sMainDataPath, Len(OcuDB(0).sMainDataPath) - 1)
                End If

                Dim sDbPath As DirectoryInfo
                ' The database folder becomes the parent of the main data path, so "D:\Exam\Data"
                ' gives "D:\Exam". If that folder does not exist, the program folder is used
                ' instead.
                sDbPath = Directory.GetParent(OcuDB(0).sMainDataPath)
                OcuDB(0).sDatabasePath = sDbPath.ToString()
                If False = Directory.Exists(OcuDB(0).sDatabasePath) Then OcuDB(0).sDatabasePath = PatientDataManagement.sExePath

                OcuDB(0).sDataBaseFile = OcuDB(0).sDatabasePath & "\" & "catalog.mdb"

                ' When no catalog exists there yet and empty.mdb is present, a fresh catalog is
                ' copied from it and an empty "firststart" file is created in the program folder.
                If File.Exists(PatientDataManagement.sExePath & "\" & "empty.mdb") And Not File.Exists(OcuDB(0).sDataBaseFile) Then
                    File.Copy(PatientDataManagement.sExePath & "\" & "empty.mdb", OcuDB(0).sDataBaseFile, True)
                    Dim fsNew As FileStream
                    fsNew = File.Create(PatientDataManagement.sExePath & "\" & "firststart", 1, FileOptions.None)
                    fsNew.Close()
                End If

                ' HL7 Path
                sHL7inputPath = ""
                sHL7outputPath = ""
                boolHL7enabled = False
                sGDTinputPath = ""
                boolGDTenabled = False
                ' The third line holds the HL7 input and output folders separated by "#":
                ' "C:\In#C:\Out" gives input "C:\In" and output "C:\Out". HL7 is enabled only when
                ' both folders exist. Without a "#" both paths stay empty, and the GDT settings
                ' are cleared in either case.
                If InStr(sRead, "#") <> 0 Then
                    sHL7inputPath = Microsoft.VisualBasic.Left$(sRead, InStr(sRead, "#") - 1)
                    sHL7outputPath = Microsoft.VisualBasic.Mid$(sRead, InStr(sRead, "#") + 1)
                    boolHL7enabled = False
                    If Directory.Exists(sHL7inputPath) And Directory.Exists(sHL7outputPath) Then
                        boolHL7enabled = True
                    End If

                End If

                ' next Line
                sRead = GO2x_LineInput(br_old, fgo_cfglength)         ' 7 Oculusdevices
                sRead = GO2x_LineInput(br_old, fgo_cfglength)         ' 8 Comment1
                sRead = GO2x_LineInput(br_old, fgo_cfglength)         ' 9 Comment2
                sRead = GO2x_LineInput(br_old, fgo_cfglength)         '10 Comment3
                sRead = GO2x_LineInput(br_old, fgo_cfglength)         '11 Comment4
                sRead = GO2x_LineInput(br_old, fgo_cfglength)         '12 Comment5
                sRead = GO2x_LineInput(br_old, fgo_cfglength)         '13 User1
                sRead = GO2x_LineInput(br_old, fgo_cfglength)         '14 User2
                ' Each device occupies twelve lines in device index order: the enabled flag, a
                ' discarded line, the program file name, the program folder, the data path, a
                ' discarded line, the write permission, then five more discarded lines.
                For i = 1 To Global.PatientDataManagement.Devices.iDevicesCount

                    sRead = GO2x_LineInput(br_old, fgo_cfglength)               'n Enabled?
                    Devices.aDevices(i).bEnabled = False
                    ' Only the exact text "1" enables the device; "01" or an empty line leaves it
                    ' disabled. Write permission below follows the same rule.
                    If sRead = "1" Then Devices.aDevices(i).bEnabled = True
                    sRead = GO2x_LineInput(br_old, fgo_cfglength)
                    Devices.aDevices(i).sProgramFile = GO2x_LineInput(br_old, fgo_cfglength)
                    Devices.aDevices(i).sProgramPath = GO2x_LineInput(br_old, fgo_cfglength)
                    If Microsoft.VisualBasic.Right$(Devices.aDevices(i).sProgramPath, 1) = "\" Then
                        ' Folder and file are joined with exactly one backslash: "C:\Dev\" or
                        ' "C:\Dev" with "x.exe" both give "C:\Dev\x.exe". sProgramPath itself
                        ' keeps any trailing backslash.
                        Devices.aDevices(i).sProgramFile = Devices.aDevices(i).sProgramPath & Devices.aDevices(i).sProgramFile
                    Else
                        Devices.aDevices(i).sProgramFile = Devices.aDevices(i).sProgramPath & "\" & Devices.aDevices(i).sProgramFile
                    End If
                    Devices.aDevices(i).sDataPath = GO2x_LineInput(br_old, fgo_cfglength)
                    sRead = GO2x_LineInput(br_old, fgo_cfglength)
                    sRead = GO2x_LineInput(br_old, fgo_cfglength)
                    Devices.aDevices(i).bWritePermission = False
                    If sRead = "1" Then Devices.aDevices(i).bWritePermission = True

                    sRead = GO2x_LineInput(br_old, fgo_cfglength)                      ' Nr CommandLine Parameter
                    sRead = GO2x_LineInput(br_old, fgo_cfglength)                      ' dwRectanglesFreeData
                    sRead = GO2x_LineInput(br_old, fgo_cfglength)
                    sRead = GO2x_LineInput(br_old, fgo_cfglength)
                    sRead = GO2x_LineInput(br_old, fgo_cfglength)


                Next i
                ' The import is flagged only after every device line has been read. GO.CFG is then
                ' copied to GO.CFG.parsed and deleted.
                fstr_old.Close()
                bDataExibitExists = True
                File.Copy(PatientDataManagement.sExePath & "\" & "GO.CFG", PatientDataManagement.sExePath & "\" & "GO.CFG.parsed", True)
                File.Delete(PatientDataManagement.sExePath & "\" & "GO.CFG")

                ' read GO.ini (will be deleted later)
                If File.Exists(PatientDataManagement.sExePath & "\" & "GO.INI") Then
                    ' GO.INI is read only inside a successful GO.CFG import and is deleted
                    ' afterwards. It is a byte stream, not text lines.
                    fstr_old = New System.IO.FileStream(PatientDataManagement.sExePath & "\" & "GO.INI", FileMode.Open, FileAccess.Read)
                    br_old = New System.IO.BinaryReader(fstr_old)

                    ' Every read is guarded by an end-of-file check, so on a short file the read
                    ' is skipped and ibLowZero keeps the previous byte. The first byte is
                    ' overwritten unread; the second decides whether bitmaps are included, where 0
                    ' means no.
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte

                    boolIncludeBitmaps = True
                    If ibLowZero = 0 Then boolIncludeBitmaps = False
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    boolBackupEnabled = False
                    If ibLowZero <> 0 Then boolBackupEnabled = True
                    ' This byte is the length of the backup path, and that many following bytes
                    ' are turned into characters by Chr, so a length of 12 reads twelve
                    ' characters. The path is taken only if the folder exists; otherwise the
                    ' backup path from go.xml stays.
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    ' Backup Path
                    sRead = ""
                    For i = 1 To ibLowZero
                        If fstr_old.Position <> fstr_old.Length Then sRead = sRead & Chr(br_old.ReadByte)
                    Next i
                    If Directory.Exists(sRead) Then sBackupPath = sRead
                    ' The import/export path uses the same length-prefixed layout and the same
                    ' folder-existence check.
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    ' Import Export Path ( bmp und idx )
                    sRead = ""
                    For i = 1 To ibLowZero
                        If fstr_old.Position <> fstr_old.Length Then sRead = sRead & Chr(br_old.ReadByte)
                    Next i
                    If Directory.Exists(sRead) Then sImportExportPath = sRead
                    ' Eight bytes follow. The first seven are overwritten unread, and the last is
                    ' the serial port number.
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte

                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte

                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte


                    sSerialPort = ""
                    ' A port byte of 3 gives "COM3"; 0 leaves the serial port empty.
                    If ibLowZero > 0 Then sSerialPort = "COM" & ibLowZero.ToString()
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte
                    bExportFormat = 0
                    ' Any non-zero byte selects export format 1 and zero selects 0. One further
                    ' byte is then read without being used.
                    If ibLowZero <> 0 Then bExportFormat = 1
                    If fstr_old.Position <> fstr_old.Length Then ibLowZero = br_old.ReadByte

                    br_old.Close()
                    fstr_old.Close()

                    File.Delete(PatientDataManagement.sExePath & "\" & "GO.INI")
                End If ' GO.INI existiert
            End If ' Erste Zeile des Files war die richtige Versionsvermerk 
            Finally
                ' Closes whichever stream fstr_old refers to at this point, including when an
                ' exception occurred while reading.
                fstr_old.Close()
            End Try
        End If  ' GO.CFG vorhanden

        ' check, if Windows 98
        If System.Environment.OSVersion.Platform = PlatformID.Win32Windows Then
            ' On the Win32Windows platform family, master mode and the GDT, HL7 and DICOM
            ' interfaces are forced off regardless of any loaded setting.
            boolMasterMode = False
            boolGDTenabled = False
            boolHL7enabled = False
            boolDICOMenabled = False
        End If


        If Global.PatientDataManagement.Devices.OEM_VENDORNAME = "LORLELIN" Then 'TFS Bug 2299
            ' Tabs are removed according to the OEM vendor name. One vendor loses the DICOM tab,
            ' another loses the devices, backup, email, interface and miscellaneous tabs, and
            ' every vendor but one loses the transfer-export tab.
            TabControl_Settings.Controls.Remove(TabPage_DICOM)
        End If

        If Global.PatientDataManagement.Devices.OEM_VENDORNAME = "Pellavel" Then
            TabControl_Settings.Controls.Remove(TabPage_Devices)
            TabControl_Settings.Controls.Remove(TabPage_Backup)
            TabControl_Settings.Controls.Remove(TabPage_Email)
            TabControl_Settings.Controls.Remove(TabPage_Interface)
            TabControl_Settings.Controls.Remove(TabPage_Misc)
        End If
        ' tabpage Minetia is only available for Oculus as of now
        If Global.PatientDataManagement.Devices.OEM_VENDORNAME <> "OCULUS" Then
            TabControl_Settings.Controls.Remove(TabPage_Minetia)
        End If

        ' Temporären Verzeichnis Name zusammenbauen
        If InStrRev(sTempPath.ToUpper(), "\TMP_FILE") = 0 Then
            ' The temp folder must contain a TMP_FILE subfolder, checked without regard to case. A
            ' configured "D:\Work" becomes "D:\Work\TMP_FILE", while the default already contains
            ' it and stays as is.
            sTempPath = sTempPath & "\" & "TMP_FILE"
        End If

        ' Leeres Ranking verteilen - daten aufzeichnen für **  > bestimmen
        For i = 0 To 9
            ' Slots 0 to 9 are cleared, but only slots 1 to 9 are filled below, so slot 0 stays 0,
            ' as does every slot left unfilled.
            aDeviceRanking(i) = 0
        Next i

        If boolFound = True Then
            Dim iNummer As Integer
            iNummer = 0
            ' The ranking string is consumed left to right. "3, 1,7" gives Val = 3; the rest "
            ' 1,7" is trimmed to "1,7", giving 1, then "7". A number is added only if its device
            ' is enabled, so disabled devices leave no gap. The loop stops after nine entries or
            ' when no comma remains.
            Do Until sRanking = ""
                sRanking = Trim(sRanking)
                a = Val(sRanking)
                If Devices.aDevices(a).bEnabled = True Then
                    iNummer = iNummer + 1
                    aDeviceRanking(iNummer) = a
                End If
                i = InStr(sRanking, ",")
                sRanking = Mid$(sRanking, i + 1)
                If iNummer = 9 Then Exit Do
                If i = 0 Then Exit Do
            Loop
        Else   ' <<= Else found
            Dim iNummer As Integer
            iNummer = 0
            ' Without a stored ranking, enabled devices are ranked by index from 0 upward: enabled
            ' devices 2 and 5 give slot 1 = 2 and slot 2 = 5. At most nine are taken.
            For i = 0 To 255
                If Devices.aDevices(i).bEnabled = True Then
                    iNummer = iNummer + 1
                    aDeviceRanking(iNummer) = i
                    If iNummer = 9 Then Exit For
                End If
            Next i
        End If ' << == Else found

        ' Snapshots of the subject and body as finally loaded, taken after the defaults, go.xml
        ' and the translated texts have all been applied.
        sEmailSubject_Load = sEmailSubject
        sEmailBody_Load = sEmailBody


        ' After a legacy import the merged settings are written back, so go.xml holds them on the
        ' next start while GO.CFG is already gone.
        If bDataExibitExists = True Then WriteIniFile()

        ' Frischauf Windows - animated handwatch removed
        System.Windows.Forms.Application.DoEvents()
        ' Called only after every path has its final value, with the 16-bit compatibility flag;
        ' the arrow cursor returns only once this call has finished.
        Convert2ShortPathName(bool16bitCompatibility)
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub

End Class
