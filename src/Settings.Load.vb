' Loads the import window's layout from go_import.xml and keeps a copy of the values as loaded,
' fills the short-path fields for databases and devices, and fills every control of the settings
' dialog from the settings fields when the form opens. The Load handler calls RefreshTexte first,
' so captions and the localized name of database slot 0 are in place before the combo boxes are
' filled. It then sets each control and finishes with UpdateDeviceWindow and UpdateDatabaseWindow,
' which fill the detail fields from the current combo selections. boolInitialisationComplete is
' set only at the very end.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.IO.Ports
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Partial Public Class Settings
    Inherits System.Windows.Forms.Form

#Region "  Members "
#End Region

#Region "  Constructors "
#End Region

#Region "  Public Methods "
    ''' <summary>
    ''' Sets defaults first, then overrides them from go_import.xml, so any value missing from the
    ''' file keeps its default. Text values are assigned without explicit conversion, which Option
    ''' Strict Off allows; text that does not convert throws, the Finally closes the reader, and the
    ''' exception leaves this method.
    ''' </summary>
    Public Sub ReadIniFile_Import()
        Dim i As Integer
        Dim aNode(3) As String


        ' Outside terminal-server mode the working directory becomes the exe folder, so the
        ' relative name go_import.xml is found there; in terminal-server mode it is resolved
        ' against whatever the current directory already is.
        If Not (PatientDataManagement.boolModeTerminalServer) Then
            Environment.CurrentDirectory = PatientDataManagement.sExePath
        End If

        iImportPosX = 50
        iImportPosY = 50
        iImportSizeX = 800
        iImportSizeY = 600
        dImportSplitRatio = 0.5
        ' Patient view items use slots 1 to 10 here and examination items use slots 0 to 8; every
        ' slot gets visible and width 80 before the file is read.
        For i = 1 To 10
            myImportPatientViewItems(i).boolVisible = True
            myImportPatientViewItems(i).iWidth = 80
        Next i

        For i = 0 To 8
            myImportExaminationViewItems(i).boolVisible = True
            myImportExaminationViewItems(i).iWidth = 80
        Next i

        If (File.Exists("go_import.xml")) Then

            Dim aXmlDocument As New XmlTextReader("go_import.xml")
            With aXmlDocument
                Try
                Do While .Read
                    Select Case .NodeType
                        Case XmlNodeType.Element
                            ' aNode keeps the element name seen at each depth, so a text node
                            ' knows its path: depth 1 must be "Import" and depth 2 names the
                            ' setting.
                            aNode(.Depth) = .Name
                        Case XmlNodeType.Text
                            ' The root element at depth 0 can have any name; only text under an
                            ' Import element at depth 1 is used.
                            Select Case aNode(1)
                                Case "Import"
                                    Select Case aNode(2)
                                        Case "PosX"
                                            iImportPosX = .Value
                                        Case "PosY"
                                            iImportPosY = .Value

                                        Case "SizeX"
                                            iImportSizeX = .Value

                                        Case "SizeY"
                                            iImportSizeY = .Value

                                        Case "SplitContainerRatio"
                                            ' Parsed with en-US culture, so the file always uses a
                                            ' decimal point (for example "0.35") whatever the
                                            ' machine's regional settings are.
                                            dImportSplitRatio = Convert.ToDouble(.Value, New CultureInfo("en-US"))
                                    End Select
                                    ' Numbered item names carry their index after a fixed prefix:
                                    ' for <PatientViewItemWidth3>120</...>, the first 20
                                    ' characters match "PatientViewItemWidth", Val of the rest
                                    ' gives 3, and item 3 gets width 120. The prefixes are 22, 20,
                                    ' 26 and 24 characters long.
                                    If Mid(aNode(2), 1, 22) = "PatientViewItemVisible" Then
                                        i = Val(Mid(aNode(2), 23))
                                        myImportPatientViewItems(i).boolVisible = .Value
                                    End If
                                    If Mid(aNode(2), 1, 20) = "PatientViewItemWidth" Then
                                        i = Val(Mid(aNode(2), 21))
                                        myImportPatientViewItems(i).iWidth = .Value
                                    End If

                                    If Mid(aNode(2), 1, 26) = "ExaminationViewItemVisible" Then
                                        i = Val(Mid(aNode(2), 27))
                                        myImportExaminationViewItems(i).boolVisible = .Value
                                    End If
                                    If Mid(aNode(2), 1, 24) = "ExaminationViewItemWidth" Then
                                        i = Val(Mid(aNode(2), 25))
                                        myImportExaminationViewItems(i).iWidth = .Value
                                    End If


                            End Select


                    End Select
                Loop
                Finally
                .Close()
                End Try
            End With

        End If

        ' The ratio is kept between 0.1 and 1: for example, 1.2 or 0.05 become 0.5, while 0.1 and
        ' 1 are kept.
        If (dImportSplitRatio > 1) Then
            dImportSplitRatio = 0.5
        End If
        If (dImportSplitRatio < 0.1) Then
            dImportSplitRatio = 0.5
        End If
        ' The _Load fields keep the values as they were after loading.
        dImportSplitRatio_Load = dImportSplitRatio
        iImportPosX_Load = iImportPosX
        iImportPosY_Load = iImportPosY
        iImportSizeX_Load = iImportSizeX
        iImportSizeY_Load = iImportSizeY
        ' Copies examination items 1 to 8 and patient items 1 to 12 into the _Load arrays.
        For i = 1 To 8
            myImportExaminationViewItems_Load(i) = myImportExaminationViewItems(i)
        Next i
        For i = 1 To 12

            myImportPatientViewItems_Load(i) = myImportPatientViewItems(i)
        Next i
    End Sub

    ''' <summary>
    ''' Each Short field first gets a copy of its long path, but only when that path exists; Short
    ''' fields of paths that do not exist are left as they were.
    ''' </summary>
    Friend Sub Convert2ShortPathName(bool16bitCompatibility As Boolean)
        Dim i As Integer
        ' Database slots run from 0 to MAX_DB_COUNT inclusive, while devices are 1-based, from 1
        ' to iDevicesCount.
        For i = 0 To MAX_DB_COUNT
            If (Directory.Exists(OcuDB(i).sMainBitmapPath)) Then
                OcuDB(i).sMainBitmapPathShort = OcuDB(i).sMainBitmapPath
            End If
        Next i

        For i = 1 To Devices.iDevicesCount
            If (Directory.Exists(Devices.aDevices(i).sDataPath)) Then
                Devices.aDevices(i).sDataPathShort = Devices.aDevices(i).sDataPath
            End If

            If (File.Exists(Devices.aDevices(i).sProgramFile)) Then
                Devices.aDevices(i).sProgramFileShort = Devices.aDevices(i).sProgramFile
            End If
        Next i


        ' With 16-bit compatibility the copies are replaced by the results of
        ' ocu32ext.ShortPathName, so this pass has to run after the plain copy above.
        If (bool16bitCompatibility) Then
            For i = 0 To MAX_DB_COUNT
                ' The non-empty test comes before Substring(0, 2) looks at the first two
                ' characters.
                If ((Directory.Exists(OcuDB(i).sMainBitmapPath)) AndAlso OcuDB(i).sMainBitmapPath <> "") Then
                    ' Database paths that begin with "\\" keep their long form, while every other
                    ' existing path goes through ShortPathName; device paths get no such check.
                    If (OcuDB(i).sMainBitmapPath.Substring(0, 2) = "\\") Then
                        OcuDB(i).sMainBitmapPathShort = OcuDB(i).sMainBitmapPath
                    Else
                        OcuDB(i).sMainBitmapPathShort = ocu32ext.ShortPathName(OcuDB(i).sMainBitmapPath)
                    End If
                End If
            Next i

            For i = 1 To Devices.iDevicesCount
                If (Directory.Exists(Devices.aDevices(i).sDataPath)) Then
                    Devices.aDevices(i).sDataPathShort = ocu32ext.ShortPathName(Devices.aDevices(i).sDataPath)
                End If
                If (File.Exists(Devices.aDevices(i).sProgramFile)) Then
                    Devices.aDevices(i).sProgramFileShort = ocu32ext.ShortPathName(Devices.aDevices(i).sProgramFile)
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash: "C:\Data\Pat" gives i = 8 and the result "Pat".
    ''' With no backslash InStrRev gives 0 and the whole string comes back; a trailing backslash
    ''' gives "".
    ''' </summary>
    Private Function GetLastPart(sPath As String) As String
        Dim i As Integer
        Dim sResult As String = ""

        i = InStrRev(sPath, "\")
        sResult = Mid(sPath, i + 1)
        Return sResult
    End Function

    Private Sub Settings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim device_found As Boolean = False
        Dim n As Integer
        Dim iHeaderDelta As Integer

        ' Opens 80 pixels right of and below the main window's stored position.
        Left = iMainWindowLeft + 80
        Top = iMainWindowTop + 80
        ' The width fits the tab control with its left margin on both sides, plus 5 pixels.
        Width = TabControl_Settings.Width + TabControl_Settings.Left * 2 + 5

        ' iHeaderDelta is the non-client height (title bar and borders): with Height 500 and
        ' ClientSize.Height 461 it is 39, and a Save button at Top 420 with Height 25 gives Height
        ' = 420 + 25 + 5 + 39 = 489, so the button ends 5 pixels above the client bottom.
        iHeaderDelta = (Me.Height - Me.ClientSize.Height)
        Height = btn_Settings_Save.Top + btn_Settings_Save.Height + 5 + iHeaderDelta


        ' Must run first: it sets captions and overwrites OcuDB(0).sDatabaseName with the
        ' localized "Standard" before the database combo is filled.
        RefreshTexte()


        ' Language
        n = 0
        cb_Sprache.Items.Clear()
        ' Only slots 0 to 100 with bOK set are added, and n counts the items added, so the
        ' selected index is the position in the combo, not the slot number. If slots 0 and 3 are
        ' valid and slot 3 matches iLanguage, index 1 is selected.
        For i = 0 To 100
            If (Language.bOK(i) = True) Then
                cb_Sprache.Items.Add(Language.sLanguageName(i))
                If (Language.sLanguageName(i).iIndex = iLanguage) Then
                    cb_Sprache.SelectedIndex = n
                End If
                n = n + 1
            End If
        Next i

        ' Autocasing
        CheckBox_AutoCase.Checked = boolAutoCase

        ComboBox_DefaultPat_Encoding.Items.Clear()
        ' Index 0 is Windows-1252 and index 1 is UTF-8; uiDefaultPatEncodingIndex must be 0 or 1,
        ' because SelectedIndex rejects other values.
        ComboBox_DefaultPat_Encoding.Items.Add(Encoding.GetEncoding(1252).EncodingName)
        ComboBox_DefaultPat_Encoding.Items.Add(Encoding.UTF8.EncodingName)
        ComboBox_DefaultPat_Encoding.SelectedIndex = uiDefaultPatEncodingIndex

        ' Database
        If (OcuDB(0).sDatabaseName = "") Then
            OcuDB(0).sDatabaseName = "Standard"
        End If
        ComboBox_Database.Items.Clear()
        ' The combo holds MAX_DB_COUNT + 1 entries, so a combo index equals an OcuDB slot index.
        For i = 0 To MAX_DB_COUNT
            ComboBox_Database.Items.Add(OcuDB(i).sDatabaseName)
        Next i
        ComboBox_Database.SelectedIndex = 0

        ' Devices

        device_found = False
        cb_Devices.Items.Clear()
        For i = 1 To Devices.iDevicesCount
            ' Combo index i - 1 maps to aDevices(i); UpdateDeviceWindow relies on this offset.
            cb_Devices.Items.Add(Devices.aDevices(i))
            ' Das erste aktive Gerät auswählen
            If ((Devices.aDevices(i).bEnabled = True) And (device_found = False)) Then
                cb_Devices.SelectedIndex = i - 1
                device_found = True
            End If
        Next i

        ' Wenn es kein aktives Gerät gibt auf 0 setzen
        If (device_found = False) Then
            ' Needs at least one device in the list, because SelectedIndex 0 on an empty combo
            ' throws.
            cb_Devices.SelectedIndex = 0
        End If


        ' These three boxes are filled again by UpdateDatabaseWindow below from the combo's
        ' selected slot, which is 0 at that point.
        ed_DatabasePath.Text = OcuDB(iCurrentDatabaseIndex).sDatabasePath
        ed_MaindataPath.Text = OcuDB(iCurrentDatabaseIndex).sMainDataPath
        ed_MainPicturePath.Text = OcuDB(iCurrentDatabaseIndex).sMainBitmapPath

        ed_TempPath.Text = sTempPath
        TextBox_Comment1.Text = sPatientComment(1)
        TextBox_Comment2.Text = sPatientComment(2)
        TextBox_Comment3.Text = sPatientComment(3)
        TextBox_Comment4.Text = sPatientComment(4)
        TextBox_Comment5.Text = sPatientComment(5)
        CheckBox_MandatoryComment1.Checked = boolMandatoryComment(1)
        CheckBox_MandatoryComment2.Checked = boolMandatoryComment(2)
        CheckBox_MandatoryComment3.Checked = boolMandatoryComment(3)
        CheckBox_MandatoryComment4.Checked = boolMandatoryComment(4)
        CheckBox_MandatoryComment5.Checked = boolMandatoryComment(5)

        ComboBox_ImportExportInterface.Items.Clear()
        ComboBox_ImportExportInterface.Items.Add("USB (Park)")
        ComboBox_ImportExportInterface.Items.Add("USB (Corvis)")
        ' Two fixed USB entries come first, then the serial ports present right now, so the
        ' positions of the ports change from machine to machine.
        Dim comports As String() = SerialPort.GetPortNames()
        For i = 0 To comports.Length - 1
            ComboBox_ImportExportInterface.Items.Add(comports(i))
        Next


        ' Matched by text rather than by index, because the position of a stored port is not
        ' fixed.
        ComboBox_ImportExportInterface.Text = sSerialPort
        TextBox_BackupPath.Text = sBackupPath
        TextBox_ImportExportPath.Text = sImportExportPath
        CheckBox_BackupIncludesBitmaps.Checked = boolIncludeBitmaps
        CheckBox_BackupActive.Checked = boolBackupEnabled
        TextBox_AutoExportPath.Text = sAutoExportPath
        CheckBox_AutoExportEnable.Checked = boolAutoExportEnabled

        ComboBox_ImportExportFormat.Items.Clear()
        ComboBox_ImportExportFormat.Items.Add(Language.T(1755, "Folder"))
        ComboBox_ImportExportFormat.Items.Add("U12")
        ' bExportFormat 0 means Folder and 1 means U12.
        ComboBox_ImportExportFormat.SelectedIndex = bExportFormat

        CheckBox_ImportRemoveSource.Checked = boolImportRemoveSource
        CheckBox_ImportIgnoreID.Checked = boolImportIgnoreID

        ' 0 is disabled, 1 MAPI and 2 SMTP; any other value leaves the radio buttons as they are
        ' in the designer.
        Select Case bEmailFormat
            Case 0
                RadioButton_EmailDisable.Checked = True
            Case 1
                RadioButton_EmailMAPI.Checked = True
            Case 2
                RadioButton_EmailSMTP.Checked = True
            Case Else
        End Select

        TextBox_EmailSubject.Text = sEmailSubject
        TextBox_EmailBody.Text = sEmailBody
        TextBox_EmailSMTPServer.Text = sEmailSMTPServer
        TextBox_EMailSMTPUser.Text = sEmailSMTPUser
        MaskedTextBox_EMailSMTPPwd.Text = sEmailSMTPPwd
        ' Only ever checks the box; a false setting leaves the designer state.
        If (boolEmailSMTPUseCredentials) Then
            CheckBox_EMailSMTPUseCredentials.Checked = True
        End If

        TextBox_EmailFrom.Text = sEmailSMTPFrom

        TextBox_HL7input.Text = sHL7inputPath
        TextBox_HL7output.Text = sHL7outputPath
        CheckBox_HL7enable.Checked = boolHL7enabled

        TextBox_GDTinput.Text = sGDTinputPath
        CheckBox_GDTenable.Checked = boolGDTenabled

        ' Kompatibilitätsoptions
        CheckBox_DefaultPat_IgnorePatID.Checked = (Not boolDefaultPatUsePatID)
        CheckBox_DefaultPat_ReplacePatID.Checked = boolDefaultPatReplacePatID
        CheckBox_DefaultPat_SelectPatientByID.Checked = boolDefaultPatSelectByID
        TextBox_CorvisAutoImport.Text = sCorvisAutoImportPath
        CheckBox_CorvisAutoimportEnable.Checked = boolCorvisAutoImportEnable
        CheckBox_MasterMode.Checked = boolMasterMode
        CheckBox_CheckStart_OldGO.Checked = boolCheckStartOldGO

        CheckBox_Misc_AllowStartWithoutPatient.Checked = boolAllowStartWithoutPatient

        ' DICOM Export
        TextBox_DICOMoutput.Text = sDICOMoutputPath
        CheckBox_DICOMenable.Checked = boolDICOMenabled

        CheckBox_DICOM_MWL.Checked = boolDCMTKenabled
        TextBox_DICOM_MWL_Parameter.Text = sDCMTK_MWL_Arguments
        CheckBox_DICOM_MWL_NameOnly.Checked = boolMWLuseNameFromPNonly
        CheckBox_DICOM_MWL_ScheduledStationAETitle.Checked = boolMWLstartScheduledAETitle

        ' On the Win32Windows platform family, HL7, DICOM, GDT, master mode and Corvis auto import
        ' are all unchecked and locked, overriding the values loaded above.
        If (Environment.OSVersion.Platform = PlatformID.Win32Windows) Then
            CheckBox_HL7enable.Enabled = False
            CheckBox_HL7enable.Checked = False
            CheckBox_DICOMenable.Enabled = False
            CheckBox_DICOMenable.Checked = False
            CheckBox_GDTenable.Enabled = False
            CheckBox_GDTenable.Checked = False
            CheckBox_MasterMode.Checked = False
            CheckBox_MasterMode.Enabled = False
            CheckBox_CorvisAutoimportEnable.Checked = False
            CheckBox_CorvisAutoimportEnable.Enabled = False

        End If
        Label_VersionNumber.Text = "Version: " & PatientDataManagement.sVersion

        TextBox_MinetiaEmailSender.Text = sMinetiaEmailSender
        CheckBox_Activate_Minetia.Checked = boolMinetiaAktiv
        TextBox_Minetia_KundenNummer.Text = sMinetiaKundenNummer

        CheckBox_Minetia_OpenExportFolder.Checked = boolMinetiaOpenExportFolder

        TextBox_Minetia_ExportFolder.Text = sMinetiaExportFolder

        CheckBox_Minetia_AnonymizeZIP.Checked = boolMinetiaAnonymizeData
        TextBox_Minetia_URL.Text = sMinetiaURL

        ' The device window is filled before the database window, and both read the current combo
        ' selections set above.
        UpdateDeviceWindow()
        UpdateDatabaseWindow()

        ' The worklist group is shown only when findscu.exe exists in the DCMTK subfolder of the
        ' exe path.
        If (Not File.Exists(PatientDataManagement.sExePath & "\DCMTK\findscu.exe")) Then
            GroupBox_DICOM_MWL.Visible = False
        End If
        ' Set only after all controls have their values.
        boolInitialisationComplete = True
    End Sub

    ''' <summary>
    ''' Fills the database detail controls for the slot selected in ComboBox_Database.
    ''' </summary>
    Private Sub UpdateDatabaseWindow()

        Dim sDirName As String
        Dim sAppPath As String
        Dim index As Integer
        index = ComboBox_Database.SelectedIndex
        ' Slot 0 is always shown as enabled and cannot be unchecked; every other slot shows its
        ' own boolEnabled.
        Select Case (index)
            Case 0
                CheckBox_DatabaseEnabled.Checked = True
                CheckBox_DatabaseEnabled.Enabled = False
            Case Else
                CheckBox_DatabaseEnabled.Checked = OcuDB(index).boolEnabled
                CheckBox_DatabaseEnabled.Enabled = True
        End Select

        If (index = iStartupDatabaseIndex) Then
            RadioButton_DatabaseStartup.Checked = True
        Else
            RadioButton_DatabaseStartup.Checked = False
        End If

        ed_DatabasePath.Text = OcuDB(index).sDatabasePath
        ed_MaindataPath.Text = OcuDB(index).sMainDataPath
        ed_MainPicturePath.Text = OcuDB(index).sMainBitmapPath
        ' Empty paths get defaults built from the exe folder and the database name with spaces
        ' turned into underscores: "Clinic A" with the exe in C:\App gives C:\App\Clinic_A,
        ' C:\App\Clinic_A\Clinic_A.DAT and C:\App\Clinic_A\Clinic_A.BMP. Only the text boxes
        ' change; OcuDB keeps its empty values.
        sDirName = OcuDB(index).sDatabaseName.Replace(" ", "_")
        sAppPath = Path.GetDirectoryName(Application.ExecutablePath)
        If (ed_DatabasePath.Text = "") Then
            ed_DatabasePath.Text = sAppPath & "\" & sDirName
        End If
        If (ed_MaindataPath.Text = "") Then
            ed_MaindataPath.Text = sAppPath & "\" & sDirName & "\" & sDirName & ".DAT"
        End If
        If (ed_MainPicturePath.Text = "") Then
            ed_MainPicturePath.Text = sAppPath & "\" & sDirName & "\" & sDirName & ".BMP"
        End If
    End Sub

    Private Sub UpdateDeviceWindow()
        Dim index As Integer
        Dim sVersion As String = ""
        Dim sVersionFile As String = ""

        ' Adds 1 because the device combo is 0-based and aDevices is 1-based.
        index = cb_Devices.SelectedIndex + 1

        chk_DeviceActive.Checked = Devices.aDevices(index).bEnabled
        ed_DeviceFilename.Text = Devices.aDevices(index).sProgramFile
        ed_DataPath.Text = Devices.aDevices(index).sDataPath
        chk_WritePermission.Checked = Devices.aDevices(index).bWritePermission
        Dim FileVersion As FileVersionInfo

        If (File.Exists(Devices.aDevices(index).sProgramFile)) Then

            FileVersion = FileVersionInfo.GetVersionInfo(Devices.aDevices(index).sProgramFile)
            ' Reads the version resource of the device program; if that is empty, the first line
            ' of a sibling file whose last three characters are replaced by "VER" is used instead.
            sVersion = String.Format("{0}", FileVersion.FileVersion)
            If sVersion = "" Then
                sVersionFile = Devices.aDevices(index).sProgramFile
                If (sVersionFile.Length > 3) Then
                    ' "C:\Dev\scan.exe" becomes "C:\Dev\scan.VER"; Mid keeps the dot because only
                    ' the last three characters are dropped.
                    sVersionFile = Mid(sVersionFile, 1, sVersionFile.Length - 3) + "VER"
                End If
                If (File.Exists(sVersionFile)) Then
                    Dim fs As StreamReader = File.OpenText(sVersionFile)
                    sVersion = fs.ReadLine()
                    fs.Close()
                End If
            End If
        End If

        ' With no version found the label is left blank instead of showing "Version: ".
        If sVersion = "" Then
            Label_DeviceVersion.Text = sVersion
        Else
            Label_DeviceVersion.Text = ("Version: " & sVersion)
        End If
    End Sub
    ''' <summary>
    ''' Sets every caption from Language.T, each with a numeric key and an English text; protocol
    ''' names such as MAPI, SMTP, HL7, GDT and DICOM are fixed literals.
    ''' </summary>
    Private Sub RefreshTexte()
        ' Main
        Me.Text = Language.T(3317, "Settings")

        fr_Sprache.Text = Language.T(2902, "Language")
        fr_Database.Text = Language.T(2903, "Database")
        CheckBox_DatabaseEnabled.Text = Language.T(2915, "Enable")

        lbl_DatabasePath.Text = Language.T(2912, "Database-folder:")
        RadioButton_DatabaseStartup.Text = Language.T(2914, "load while starting")
        lbl_MaindataPath.Text = Language.T(2904, "Data-folder:")
        lbl_MainPicturePath.Text = Language.T(2913, "Picture-folder:")
        lbl_TempPath.Text = Language.T(2922, "Temporary-folder:")

        fr_Devices.Text = Language.T(2905, "Devices:")
        chk_DeviceActive.Text = Language.T(2906, "Active")
        lbl_DeviceFilename.Text = Language.T(2907, "File:")
        lbl_DataPath.Text = Language.T(2911, "Transfer-folder:")
        chk_WritePermission.Text = Language.T(2910, "Write permission")

        btn_Settings_Save.Text = Language.T(2926, "Save")
        btn_Settings_Cancel.Text = Language.T(2927, "Cancel")

        ' Neue Tabs
        TabPage_Main.Text = Language.T(4020, "Main")
        CheckBox_AutoCase.Text = Language.T(4022, "Autocasing")
        TabPage_Devices.Text = Language.T(4021, "Devices")

        GroupBox_Comment.Text = Language.T(2930, "Optional items for patient")

        Label_Comment1.Text = Language.T(2931, "Option") + "1:"
        Label_Comment2.Text = Language.T(2931, "Option") + "2:"
        Label_Comment3.Text = Language.T(2931, "Option") + "3:"
        Label_Comment4.Text = Language.T(2931, "Option") + "4:"
        Label_Comment5.Text = Language.T(2931, "Option") + "5:"
        CheckBox_MandatoryComment1.Text = Language.T(2932, "Mandatory")
        CheckBox_MandatoryComment2.Text = Language.T(2932, "Mandatory")
        CheckBox_MandatoryComment3.Text = Language.T(2932, "Mandatory")
        CheckBox_MandatoryComment4.Text = Language.T(2932, "Mandatory")
        CheckBox_MandatoryComment5.Text = Language.T(2932, "Mandatory")

        ' Backup / Import / Export
        TabPage_Backup.Text = Language.T(2916, "Import/Export")
        Label_BackupPath.Text = Language.T(3953, "Folder:")
        GroupBox_Backup.Text = Language.T(3954, "Automatic backup")
        CheckBox_BackupIncludesBitmaps.Text = Language.T(3205, "Including Bitmaps")
        CheckBox_BackupActive.Text = Language.T(2915, "Enable")
        GroupBox_AutoExport.Text = Language.T(3990, "Automatic Export")
        Label_AutoExport.Text = Language.T(3953, "Folder:")
        CheckBox_AutoExportEnable.Text = Language.T(2915, "Enable")
        GroupBox_ImportExport.Text = Language.T(2916, "Import/Export")
        Label_ImportExportPath.Text = Language.T(3953, "Folder:")
        Label_ImportExportFormat.Text = Language.T(3952, "Format:")
        Label_ImportExportInterface.Text = Language.T(3951, "Control unit:")
        CheckBox_ImportRemoveSource.Text = Language.T(3959, "Remove source files (import only)")
        CheckBox_ImportIgnoreID.Text = Language.T(3946, "Ignore Patient ID (import only)")

        ' E-Mail
        TabPage_Email.Text = Language.T(3969, "Email")
        RadioButton_EmailDisable.Text = Language.T(3970, "Disabled")
        RadioButton_EmailMAPI.Text = "MAPI"
        RadioButton_EmailSMTP.Text = "SMTP"
        GroupBox_EMailDefaultText.Text = Language.T(3971, "Default Text")
        Label_EmailSubject.Text = Language.T(3972, "Subject:")
        Label_EMailBody.Text = Language.T(3973, "Body:")
        GroupBox_EmailSMTP.Text = "SMTP"
        Label_EMailSMTPServer.Text = Language.T(3974, "Server:")
        CheckBox_EMailSMTPUseCredentials.Text = Language.T(3975, "Use authentification")
        Label_EMailSMTPUser.Text = Language.T(3976, "User:")
        Label_EMailSMTPPwd.Text = Language.T(3977, "Password:")
        Label_EmailFrom.Text = Language.T(3978, "Emailaddress:")

        ' Interface
        TabPage_Interface.Text = Language.T(3985, "Interface")
        GroupBox_HL7.Text = "HL7"
        Label_HL7input.Text = Language.T(3987, "Input folder") & ":"
        Label_HL7output.Text = Language.T(3988, "Output folder") & ":"
        CheckBox_HL7enable.Text = Language.T(2915, "Enable")

        GroupBox_GDT.Text = "GDT"
        Label_GDTinput.Text = Language.T(3987, "Input folder") & ":"
        CheckBox_GDTenable.Text = Language.T(2915, "Enable")

        GroupBox_DefaultPat.Text = "Default.pat"
        CheckBox_DefaultPat_IgnorePatID.Text = Language.T(2921, "Ignore ID")
        CheckBox_DefaultPat_ReplacePatID.Text = Language.T(2924, "Replace ID")
        CheckBox_DefaultPat_SelectPatientByID.Text = Language.T(2925, "Select by ID")

        GroupBox_CorvisAutoImport.Text = Language.T(2933, "Grabber-Autoimport")
        CheckBox_CorvisAutoimportEnable.Text = Language.T(2915, "Enable")
        Label_CorvisAutoImport.Text = Language.T(3987, "Input folder") & ":"

        GroupBox_Compatibility_OldGO.Text = Language.T(2949, "Compatibility")
        TabPage_Misc.Text = Language.T(2950, "Misc")
        CheckBox_MasterMode.Text = Language.T(2951, "Update database in a network with GO older than Version 6.0") & vbNewLine & Language.T(2952, "This option is allowed once in a network environment only.")

        CheckBox_CheckStart_OldGO.Text = Language.T(2954, "Reinitialize database on startup if changed with GO older than Version 6.0")

        GroupBox_Misc.Text = Language.T(2950, "Misc")
        CheckBox_Misc_AllowStartWithoutPatient.Text = Language.T(2956, "Allow the device to start without patientdata. - Only suitable for selected devices (e.g. Perimeter).")

        GroupBox_DICOM_Export.Text = Language.T(3310, "Export")
        TabPage_DICOM.Text = "DICOM"
        Label_DICOMoutput.Text = Language.T(3988, "Output folder") & ":"
        CheckBox_DICOMenable.Text = Language.T(2915, "Enable")

        GroupBox_DICOM_MWL.Text = "Modality Worklist"
        CheckBox_DICOM_MWL.Text = Language.T(2915, "Enable")
        Label_DICOM_MWL_Parameter.Text = Language.T(2923, "Parameter") & ":"
        CheckBox_DICOM_MWL_NameOnly.Text = Language.T(2971, "Use lastname and firstname only")
        CheckBox_DICOM_MWL_ScheduledStationAETitle.Text = Language.T(2972, "Start device that corresponds to ScheduledStationAETitle")

        ' Runs on every call, so slot 0 always shows the localized name rather than a stored one.
        OcuDB(0).sDatabaseName = Language.T(2917, "Standard")

        'Tooptips
        ToolTip_DeviceFilename.ToolTipTitle = Language.T(2918, "Attention")
        ToolTip_DeviceFilename.SetToolTip(ed_DeviceFilename, Language.T(2919, "This file should be situated on a local drive. (e.g. C:...)"))
        ToolTip_DeviceFilename.SetToolTip(btn_DeviceFilename, Language.T(2919, "This file should be situated on a local drive. (e.g. C:...)"))
        ToolTip_DataPath.ToolTipTitle = Language.T(2918, "Attention")
        ToolTip_DataPath.SetToolTip(ed_DataPath, Language.T(2920, "This path should be situated on a local drive. (e.g. C:...)"))
        ToolTip_DataPath.SetToolTip(btn_DataPath, Language.T(2920, "This path should be situated on a local drive. (e.g. C:...)"))
        ToolTip_DataPath.SetToolTip(ed_TempPath, Language.T(2920, "This path should be situated on a local drive. (e.g. C:...)"))

        ' The tab caption comes from the sMinetiaName setting, not from Language.T.
        TabPage_Minetia.Text = sMinetiaName
        Label_Minetia_EmailSender.Text = Language.T(3986, "Your Emailaddress:")
        CheckBox_Activate_Minetia.Text = Language.T(2906, "Active")
        Label_Minetia_KundenNummer.Text = Language.T(3989, "Customer number:")
        CheckBox_Minetia_OpenExportFolder.Text = Language.T(3991, "Open folder after generating export file")
        Label_Minetia_ExportFolder.Text = Language.T(3988, "Output folder") & ":"
        CheckBox_Minetia_AnonymizeZIP.Text = Language.T(3207, "Anonymous data")
        Label_Minetia_URL.Text = "URL:"
        Label_DefaultPat_Encoding.Text = Language.T(2980, "Encoding:")
    End Sub

#End Region

    Private Sub Button_Minetia_ExportFolder_Click(sender As Object, e As EventArgs) Handles Button_Minetia_ExportFolder.Click
        ' This local variable hides the form's sTempPath field inside this method, so the
        ' temporary-folder setting is not changed.
        Dim sTempPath As String

        ' The current folder is preset, and the dialog result is not checked. Cancel leaves
        ' SelectedPath at that preset, so the stored value stays the same.
        FolderBrowserDialog.SelectedPath = Main.GLB_Settings.sMinetiaExportFolder
        FolderBrowserDialog.ShowDialog()
        sTempPath = FolderBrowserDialog.SelectedPath

        ' Written straight to Main.GLB_Settings, before Save is pressed.
        Main.GLB_Settings.sMinetiaExportFolder = sTempPath
        TextBox_Minetia_ExportFolder.Text = sTempPath
    End Sub

    ''' <summary>
    ''' Closes the form; nothing on it is written back here.
    ''' </summary>
    Private Sub btn_Settings_Cancel_Click(sender As Object, e As EventArgs) Handles btn_Settings_Cancel.Click
        Close()
    End Sub
End Class
