' Writes, checks and edits the XML settings files that the program keeps beside its executable.
' WriteIniFile writes the full settings to go.xml after first copying the current file to
' go.xml.bak. CheckGOXML restores go.xml from that copy when go.xml is missing or looks empty.
' WriteIniFile_MainWindowSize writes go_res.xml and WriteIniFile_Import writes go_import.xml, and
' each skips the write when nothing has changed or the file is read-only. ReadXMLString and
' WriteXMLString get and set single values in a loaded XmlDocument under the same
' /configuration/Section/Key layout, and the last functions derive connection details from the
' OcuDB entries.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Globalization

Partial Public Class Settings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Restores go.xml from go.xml.bak when go.xml is missing, has zero length, or all of its bytes
    ''' are zero. It does nothing when there is no backup. Both names are relative, so they resolve
    ''' against the current directory, which the writers set to sExePath outside terminal-server
    ''' mode.
    ''' </summary>
    Public Sub CheckGOXML()
        Dim fs As FileStream
        Dim rdr As BinaryReader
        Dim iCheckSum As Integer
        Dim iFileLength As Integer
        Dim iByte As Byte
        Dim i As Integer

        If File.Exists("go.xml.bak") = False Then
            Return
        End If
        ' A missing go.xml is simply replaced by the backup; the overwrite flag lets the copy
        ' succeed either way.
        If File.Exists("go.xml") = False Then
            File.Copy("go.xml.bak", "go.xml", True)
            Return
        End If

        fs = New FileStream("go.xml", FileMode.Open, FileAccess.Read)
        ' From this stream, create a BinaryReader.
        iFileLength = fs.Length
        ' The stream must be closed before File.Copy, because the open read handle would otherwise
        ' block overwriting go.xml.
        If iFileLength = 0 Then
            fs.Close()
            File.Copy("go.xml.bak", "go.xml", True)
            Return
        End If
        rdr = New BinaryReader(fs)
        ' The sum of unsigned bytes can only be zero when every byte is zero, for example a file
        ' of 512 zero bytes. That is the case treated as unusable here.
        iCheckSum = 0
        For i = 1 To iFileLength
            iByte = rdr.ReadByte()
            iCheckSum += iByte
        Next i
        ' Close the streams.
        rdr.Close()
        fs.Close()
        ' Any non-zero sum keeps go.xml as it is, even if the file is not well-formed XML.
        If iCheckSum = 0 Then
            File.Copy("go.xml.bak", "go.xml", True)
        End If

    End Sub

    ''' <summary>
    ''' Saves the import window's position, size, split ratio and list columns to go_import.xml. It
    ''' writes only when a current value differs from its _Load counterpart, which holds the value
    ''' as it was when the window opened.
    ''' </summary>
    Public Sub WriteIniFile_Import()
        Dim mySettings As XmlWriterSettings
        Dim writer As XmlWriter
        Dim i As Integer
        Dim sSplitContainerRatio As String
        Dim fileattr As FileAttributes
        Dim sIni As String
        Dim boolChanged As Boolean

        sIni = "go_import.xml"

        ' boolChanged becomes True if any single compared value differs. Later steps can only
        ' force it back to False.
        boolChanged = False
        If dImportSplitRatio_Load <> dImportSplitRatio Then
            boolChanged = True
        End If
        If iImportPosX_Load <> iImportPosX Then
            boolChanged = True
        End If
        If iImportPosY_Load <> iImportPosY Then
            boolChanged = True
        End If
        If iImportSizeX_Load <> iImportSizeX Then
            boolChanged = True
        End If
        If iImportSizeY_Load <> iImportSizeY Then
            boolChanged = True
        End If
        For i = 1 To 8
            If myImportExaminationViewItems_Load(i).iWidth <> myImportExaminationViewItems(i).iWidth Then
                boolChanged = True
            End If
            If myImportExaminationViewItems_Load(i).boolVisible <> myImportExaminationViewItems(i).boolVisible Then
                boolChanged = True
            End If
        Next i
        ' The loop compares patient view items 1 to 12, and a difference in any of them triggers a
        ' save.
        For i = 1 To 12
            If myImportPatientViewItems_Load(i).iWidth <> myImportPatientViewItems(i).iWidth Then
                boolChanged = True
            End If
            If myImportPatientViewItems_Load(i).boolVisible <> myImportPatientViewItems(i).boolVisible Then
                boolChanged = True
            End If
        Next i

        ' A read-only go_import.xml cancels the save even when values changed, so a file the user
        ' has locked is never overwritten.
        If File.Exists(sIni) Then
            fileattr = File.GetAttributes(sIni)
            If (fileattr And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                boolChanged = False
            End If
        End If

        If boolChanged = False Then
            Return
        End If


        ' Writing through en-US keeps a dot as the decimal separator whatever the machine culture
        ' is, so a ratio of 0.35 is stored as "0.35" and not as "0,35".
        Dim icultureEnglish As CultureInfo = New CultureInfo("en-US")
        ' XmlWriter.Create below uses a relative name, so in normal mode the file lands in the
        ' executable folder. In terminal-server mode it lands in whatever the current directory
        ' already is.
        If PatientDataManagement.boolModeTerminalServer = False Then
            Environment.CurrentDirectory = PatientDataManagement.sExePath
        End If

        ' create the new xml file
        mySettings = New XmlWriterSettings()
        mySettings.Indent = True
        mySettings.IndentChars = vbTab
        mySettings.Encoding = System.Text.Encoding.UTF8
        mySettings.NewLineOnAttributes = True
        ' Creating the writer truncates any existing go_import.xml. WriteStartDocument(True) then
        ' emits a declaration with standalone="yes", and the file is indented with tabs and
        ' encoded in UTF-8.
        writer = XmlWriter.Create(sIni, mySettings)

        ' Open the document.
        writer.WriteStartDocument(True)

        ' Start of configuration.
        writer.WriteStartElement("configuration")

        writer.WriteStartElement("Import")
        writer.WriteElementString("PosX", CStr(iImportPosX))
        writer.WriteElementString("PosY", CStr(iImportPosY))
        writer.WriteElementString("SizeX", CStr(iImportSizeX))
        writer.WriteElementString("SizeY", CStr(iImportSizeY))
        sSplitContainerRatio = System.Convert.ToString(dImportSplitRatio, icultureEnglish)
        writer.WriteElementString("SplitContainerRatio", sSplitContainerRatio)
        ' Element names get the bare index through Format(i, ""), giving PatientViewItemVisible1
        ' and so on. CStr turns the Booleans into "True" or "False".
        For i = 1 To 10
            writer.WriteElementString("PatientViewItemVisible" + Format(i, ""), CStr(myImportPatientViewItems(i).boolVisible))
            writer.WriteElementString("PatientViewItemWidth" + Format(i, ""), CStr(myImportPatientViewItems(i).iWidth))
        Next i
        ' Examination items start at index 0, so this writes nine pairs,
        ' ExaminationViewItemVisible0 through ExaminationViewItemWidth8.
        For i = 0 To 8
            writer.WriteElementString("ExaminationViewItemVisible" + Format(i, ""), CStr(myImportExaminationViewItems(i).boolVisible))
            writer.WriteElementString("ExaminationViewItemWidth" + Format(i, ""), CStr(myImportExaminationViewItems(i).iWidth))
        Next i
        writer.WriteEndElement()

        writer.WriteEndElement()

        ' Close the document.
        writer.WriteEndDocument()
        writer.Flush()
        writer.Close()
    End Sub

    ''' <summary>
    ''' Saves the main window layout to go_res.xml. Instead of comparing each value, it compares a
    ''' checksum from CalcHash_GoRes with the stored uiHashGoRes.
    ''' </summary>
    Public Sub WriteIniFile_MainWindowSize()
        Dim mySettings As XmlWriterSettings
        Dim writer As XmlWriter
        Dim i As Integer
        Dim sSplitContainerRatio As String
        Dim fileattr As FileAttributes
        Dim sIni As String
        Dim boolChanged As Boolean
        Dim uiHash As UInt32

        sIni = "go_res.xml"

        boolChanged = False
        ' The hash differs from uiHashGoRes whenever the summed layout values differ. Two layouts
        ' with equal sums count as unchanged.
        uiHash = CalcHash_GoRes()
        If uiHashGoRes <> uiHash Then
            boolChanged = True
        End If
        ' CalcHash_GoRes returns 0 when its calculation throws, and a zero hash always cancels the
        ' save, even if uiHashGoRes differs.
        If uiHash = 0UL Then
            boolChanged = False
        End If

        ' A read-only go_res.xml blocks the write, the same way as in WriteIniFile_Import.
        If File.Exists(sIni) Then
            fileattr = File.GetAttributes(sIni)
            If (fileattr And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                boolChanged = False
            End If
        End If

        If boolChanged = False Then
            Return
        End If

        Dim icultureEnglish As CultureInfo = New CultureInfo("en-US")
        If PatientDataManagement.boolModeTerminalServer = False Then
            Environment.CurrentDirectory = PatientDataManagement.sExePath
        End If

        ' create the new xml file
        mySettings = New XmlWriterSettings()
        mySettings.Indent = True
        mySettings.IndentChars = vbTab
        mySettings.Encoding = System.Text.Encoding.UTF8
        mySettings.NewLineOnAttributes = True
        writer = XmlWriter.Create(sIni, mySettings)

        ' Open the document.
        writer.WriteStartDocument(True)

        ' Start of configuration.
        writer.WriteStartElement("configuration")

        writer.WriteStartElement("Main")
        writer.WriteElementString("WindowState", CStr(iMainWindowState))
        writer.WriteElementString("Left", CStr(iMainWindowLeft))
        writer.WriteElementString("Top", CStr(iMainWindowTop))
        writer.WriteElementString("Width", CStr(iMainWindowWidth))
        writer.WriteElementString("Height", CStr(iMainWindowHeight))
        ' The split ratio is written with the invariant en-US decimal point, so the file reads
        ' back the same under any culture.
        sSplitContainerRatio = System.Convert.ToString(dMainSplitRatio, icultureEnglish)
        writer.WriteElementString("SplitContainerRatio", sSplitContainerRatio)
        writer.WriteElementString("PatientFilterIndex", CStr(iPatientFilterIndex))
        ' These column ranges, patient 1 to 10 and examination 0 to 8, are the same ones
        ' CalcHash_GoRes sums, so each stored value takes part in the change check.
        For i = 1 To 10
            writer.WriteElementString("PatientViewItemVisible" + Format(i, ""), CStr(myPatientViewItems(i).boolVisible))
            writer.WriteElementString("PatientViewItemWidth" + Format(i, ""), CStr(myPatientViewItems(i).iWidth))
        Next i
        For i = 0 To 8
            writer.WriteElementString("ExaminationViewItemVisible" + Format(i, ""), CStr(myExaminationViewItems(i).boolVisible))
            writer.WriteElementString("ExaminationViewItemWidth" + Format(i, ""), CStr(myExaminationViewItems(i).iWidth))
        Next i
        writer.WriteEndElement()

        writer.WriteEndElement()

        ' Close the document.
        writer.WriteEndDocument()
        writer.Flush()
        writer.Close()
    End Sub

    'Liefert den Wert sKeyName aus dem Abschnitt sSection des XML-Dokuments mXMLDoc
    Public Function ReadXMLString(ByVal mXMLDoc As XmlDocument, ByVal sSection As String, ByVal sKeyName As String) As String
        ' Returns the text of /configuration/sSection/sKeyName, or an empty string when that node
        ' does not exist or the lookup fails.
        Dim xml_search As String
        Dim file_str As Object
        Dim node As XmlNode
        Dim root As XmlNode


        file_str = ""
        ' For example, section "Main" and key "Language" give "/configuration/Main/Language". This
        ' is an absolute path, so it only matches when the document element is named
        ' configuration.
        xml_search = "/configuration/" & sSection + "/" + sKeyName
        Try
            root = mXMLDoc.DocumentElement
            node = root.SelectSingleNode(xml_search)
            If node IsNot Nothing Then
                file_str = node.InnerText
            End If
        Catch ex As Exception
            ' A document without a root element, or a path made invalid by odd section or key
            ' text, ends up here. The error is reported and the empty default is returned.
            Call PatientDataManagement.ExceptionMessage(ex, "Settings.ReadXMLString failed", False)
        End Try

        Return file_str
    End Function

    ''' <summary>
    ''' Sets /configuration/sSection/sKeyName to sValue, creating the section element and the key
    ''' element when they are absent. It changes only the in-memory XmlDocument; saving it is left
    ''' to the caller.
    ''' </summary>
    Public Sub WriteXMLString(ByVal mXmlDoc As XmlDocument, ByVal sSection As String, ByVal sKeyName As String, ByVal sValue As String)
        Dim xml_search As String
        Dim xml_insert As String
        Dim xml_insert2 As String
        Dim node As XmlNode
        Dim root As XmlNode

        root = mXmlDoc.DocumentElement

        ' For section "Email" and key "SMTPServer", the path is "/configuration/Email/SMTPServer".
        ' Cutting at the last slash gives the parent "/configuration/Email".
        xml_search = "/configuration/" + sSection + "/" + sKeyName
        xml_insert = xml_search
        node = root.SelectSingleNode(xml_search)
        ' There are three cases: the key exists and its text is replaced; the section exists and
        ' only the key is added; or neither exists and both are created.
        If node Is Nothing Then
            xml_insert = xml_search.Substring(0, xml_search.LastIndexOf("/"))
            node = root.SelectSingleNode(xml_insert)
            If node Is Nothing Then
                ' The new section element is named by the text after the last slash of the parent
                ' path ("Email") and is appended to the document element, that is, to
                ' configuration.
                mXmlDoc.DocumentElement.AppendChild(mXmlDoc.CreateElement(xml_insert.Substring(xml_insert.LastIndexOf("/") + 1)))

                'write Keyname and value
                node = root.SelectSingleNode(xml_insert)
                ' The lookup is repeated so that it returns the section element just appended,
                ' which becomes the parent of the new key.
                If node IsNot Nothing Then
                    xml_insert = xml_search
                    Dim foochild As Xml.XmlElement = node.AppendChild(mXmlDoc.CreateElement(xml_insert.Substring(xml_insert.LastIndexOf("/") + 1)))
                    foochild.InnerText = sValue
                End If

            Else
                'write Keyname and value
                xml_insert2 = xml_search.Substring(xml_search.LastIndexOf("/"))
                ' xml_insert2 holds "/SMTPServer", and cutting after its slash leaves "SMTPServer"
                ' as the new element name under the existing section.
                Dim foochild As Xml.XmlElement = node.AppendChild(mXmlDoc.CreateElement(xml_insert2.Substring(xml_insert2.LastIndexOf("/") + 1)))
                foochild.InnerText = sValue
            End If
        Else
            ' Replacing InnerText overwrites the node's whole content, including any child
            ' elements.
            node.InnerText = sValue
        End If
    End Sub


    ' Speichern der Einstellungen in GO.XML
    Public Sub WriteIniFile()
        ' Rewrites go.xml completely from the current settings fields, one element per section, in
        ' a fixed order.
        Dim i As Integer
        Dim writer As XmlWriter
        Dim mySettings As XmlWriterSettings
        Dim fi As IO.FileInfo
        Dim sIni As String
        Dim sEmailSMTPPwdEnc As String

        ' The SMTP password goes through CryptString first, and only that result is written under
        ' Email/SMTPPwd.
        sIni = "go.xml"

        'EMailSMTP Password verschlüsseln
        sEmailSMTPPwdEnc = CryptString(sEmailSMTPPwd)

        Me.Cursor = Cursors.WaitCursor

        ' Alle Einstellungen in go.xml abspeichern
        If PatientDataManagement.boolModeTerminalServer = False Then
            Environment.CurrentDirectory = PatientDataManagement.sExePath
        End If
        ' create a backup of the xml file. Could be wrong, if it is not complete...
        If File.Exists(sIni) Then
            ' The backup is refreshed only when go.xml is longer than 7 bytes, so an empty or
            ' truncated file never replaces a good go.xml.bak.
            fi = My.Computer.FileSystem.GetFileInfo(sIni)
            If fi.Length > 7 Then
                File.Copy(sIni, "go.xml.bak", True)
            End If
        End If

        ' create the new xml file
        mySettings = New XmlWriterSettings()
        mySettings.Indent = True
        mySettings.IndentChars = vbTab
        mySettings.Encoding = System.Text.Encoding.UTF8
        mySettings.NewLineOnAttributes = True
        ' The copy to go.xml.bak must happen before this call, because creating the writer
        ' truncates go.xml. The backup is what CheckGOXML falls back on.
        writer = XmlWriter.Create(sIni, mySettings)

        ' Open the document.
        writer.WriteStartDocument(True)

        ' Start of configuration.
        writer.WriteStartElement("configuration")


        'MAIN
        writer.WriteStartElement("Main")
        writer.WriteElementString("Language", iLanguage.ToString)
        writer.WriteElementString("Autocasing", boolAutoCase.ToString)
        writer.WriteElementString("OldHash", boolOldHash.ToString)
        writer.WriteElementString("HashVariant", CStr(uiHashVariant))
        writer.WriteElementString("ShowWipeDatabaseButton", boolShowWipeDatabaseButton.ToString)
        writer.WriteElementString("WipeDaysCount", iWipeDaysCount.ToString)
        writer.WriteElementString("RealFileNameMode", iRealFileNameMode.ToString)
        writer.WriteElementString("Compatibility16Bit", bool16bitCompatibility.ToString)

        ' Five patient comment captions are stored, each with its own mandatory flag, numbered 1
        ' to 5.
        For i = 1 To 5
            writer.WriteElementString("PatientViewOptionItem" + Format(i, ""), sPatientComment(i))
            writer.WriteElementString("PatientViewOptionItemIsMandatory" + Format(i, ""), CStr(boolMandatoryComment(i)))
        Next i

        writer.WriteElementString("EnableF10", CStr(boolF10Enabled))
        writer.WriteElementString("PatientViewSortColumn", sPatientSortColumn)
        writer.WriteElementString("PatientViewSortOrder", sPatientSortOrder)
        writer.WriteElementString("ExaminationViewSortColumn", sExamSortColumn)
        writer.WriteElementString("ExaminationViewSortOrder", sExamSortOrder)
        writer.WriteEndElement()

        'STARTDEVICE
        writer.WriteStartElement("StartDevice")
        writer.WriteElementString("ShowArguments", boolShowStartDeviceInfo.ToString)
        writer.WriteElementString("UseShellExecute", boolUseShellExecute.ToString)
        writer.WriteEndElement()

        'DATA
        writer.WriteStartElement("Data")
        ' Index 0 holds the default database; its values are written without a number suffix.
        ' Numbered entries follow for 1 to MAX_DB_COUNT.
        writer.WriteElementString("ConnectionString", OcuDB(0).sConnectionString)
        writer.WriteElementString("MainDataFolder", OcuDB(0).sMainDataPath)
        writer.WriteElementString("MainBitmapFolder", OcuDB(0).sMainBitmapPath)
        writer.WriteElementString("DatabaseFolder", OcuDB(0).sDatabasePath)
        writer.WriteElementString("TempFolder", sTempPath)
        For i = 1 To MAX_DB_COUNT
            writer.WriteElementString("DatabaseName" + Format(i, ""), OcuDB(i).sDatabaseName)
            writer.WriteElementString("ShowExamDataFromFile" + Format(i, ""), CStr(OcuDB(i).bShowExamDataFromFile))
            writer.WriteElementString("ConnectionString" + Format(i, ""), OcuDB(i).sConnectionString)
            writer.WriteElementString("MainDataFolder" + Format(i, ""), OcuDB(i).sMainDataPath)
            writer.WriteElementString("MainBitmapFolder" + Format(i, ""), OcuDB(i).sMainBitmapPath)
            writer.WriteElementString("DatabaseFolder" + Format(i, ""), OcuDB(i).sDatabasePath)
            writer.WriteElementString("DatabaseEnabled" + Format(i, ""), CStr(OcuDB(i).boolEnabled))
        Next i
        writer.WriteElementString("StartupDatabaseIndex", CStr(iStartupDatabaseIndex))
        ' Each DatabaseName element is written a second time here, after StartupDatabaseIndex,
        ' inside the same Data element.
        For i = 1 To MAX_DB_COUNT
            writer.WriteElementString("DatabaseName" + Format(i, ""), OcuDB(i).sDatabaseName)
        Next i
        writer.WriteEndElement()


        'DEVICES
        For i = 1 To Devices.iDevicesCount 'Anzahl der Geräte
            ' Each configured device gets its own element, Device1, Device2 and so on, up to
            ' iDevicesCount.
            writer.WriteStartElement("Device" + Format(i, ""))
            writer.WriteElementString("Enabled", CStr(Devices.aDevices(i).bEnabled))
            writer.WriteElementString("ProgramFile", Devices.aDevices(i).sProgramFile)
            writer.WriteElementString("DataPath", Devices.aDevices(i).sDataPath)
            writer.WriteElementString("WritePermission", CStr(Devices.aDevices(i).bWritePermission))
            writer.WriteElementString("CommandlineParameter", Devices.aDevices(i).sAdditionalArguments)
            writer.WriteElementString("Name", Devices.aDevices(i).sName)
            writer.WriteElementString("DeviceNumber", CStr(Devices.aDevices(i).iNumber))
            writer.WriteElementString("AETitle", Devices.aDevices(i).sAETitle)
            writer.WriteEndElement()
        Next i

        ' When fewer than 18 devices are configured, slot 18 is still written, with only its name
        ' and number.
        If Devices.iDevicesCount < 18 Then
            writer.WriteStartElement("Device" + Format(18, ""))
            writer.WriteElementString("Name", Devices.aDevices(18).sName)
            writer.WriteElementString("DeviceNumber", CStr(Devices.aDevices(18).iNumber))
            writer.WriteEndElement()
        End If

        Dim sDeviceRanking As String
        Dim boolWriteRanking As Boolean
        boolWriteRanking = False
        ' The ranking is written only if at least one of the nine entries is non-zero.
        For i = 1 To 9
            If aDeviceRanking(i) <> 0 Then
                boolWriteRanking = True
            End If
        Next i
        ' Str puts a leading space before non-negative numbers, so ranks 3, 1, 0, ... become " 3,
        ' 1, 0, 0, 0, 0, 0, 0, 0".
        sDeviceRanking = Str(aDeviceRanking(1))
        For i = 2 To 9
            sDeviceRanking = sDeviceRanking + "," + Str(aDeviceRanking(i))
        Next i
        ' Bit 1 of iWriteIniMode suppresses the ranking element even when it holds values.
        If (iWriteIniMode And 1) = 1 Then
            boolWriteRanking = False
        End If

        If boolWriteRanking Then
            writer.WriteStartElement("Device")
            writer.WriteElementString("Ranking", sDeviceRanking)
            writer.WriteEndElement()
        End If

        'IMPORTEXPORT
        writer.WriteStartElement("ImportExport")
        writer.WriteElementString("BackupFolder", sBackupPath)
        writer.WriteElementString("ImportExportFolder", sImportExportPath)
        writer.WriteElementString("IncludeBitmaps", CStr(boolIncludeBitmaps))
        writer.WriteElementString("BackupEnabled", CStr(boolBackupEnabled))
        writer.WriteElementString("ExportFormat", CStr(bExportFormat))
        writer.WriteElementString("ExportWithValidAttachmentOnly", CStr(bExportWithValidAttachmentOnly))
        writer.WriteElementString("ImportRemoveSource", CStr(boolImportRemoveSource))
        writer.WriteElementString("IgnoreID", CStr(boolImportIgnoreID))
        writer.WriteElementString("AutoExportFolder", sAutoExportPath)
        writer.WriteElementString("AutoExportEnabled", CStr(boolAutoExportEnabled))
        writer.WriteElementString("CloseAppAfterAutoImportU12", CStr(boolCloseAppAfterImportU12))
        writer.WriteElementString("ShowAnonymStartindex", CStr(boolExportShowAnonymStart))
        writer.WriteEndElement()

        'COMMUNICATION
        writer.WriteStartElement("Communication")
        writer.WriteElementString("SerialPort", sSerialPort)
        writer.WriteEndElement()

        'EMAIL
        writer.WriteStartElement("Email")
        writer.WriteElementString("Format", CStr(bEmailFormat))
        writer.WriteElementString("DefaultSubject", sEmailSubject)
        writer.WriteElementString("DefaultBody", sEmailBody)
        writer.WriteElementString("SMTPServer", sEmailSMTPServer)
        writer.WriteElementString("SMTPUser", sEmailSMTPUser)
        writer.WriteElementString("SMTPPwd", sEmailSMTPPwdEnc)
        writer.WriteElementString("SMTPUseCredentials", CStr(boolEmailSMTPUseCredentials))
        writer.WriteElementString("SMTPFromAddress", sEmailSMTPFrom)
        writer.WriteEndElement()


        'INTERFACES
        writer.WriteStartElement("Interfaces")
        writer.WriteElementString("CorvisAutoImportPath", sCorvisAutoImportPath)
        writer.WriteElementString("CorvisAutoImportEnable", CStr(boolCorvisAutoImportEnable))
        writer.WriteElementString("CorvisAutoImportRemoveSource", CStr(boolCorvisAutoImportRemoveSource))

        writer.WriteElementString("HL7inputPath", sHL7inputPath)
        writer.WriteElementString("HL7outputPath", sHL7outputPath)
        writer.WriteElementString("HL7enabled", CStr(boolHL7enabled))

        writer.WriteElementString("DICOMoutputPath", sDICOMoutputPath)
        writer.WriteElementString("DICOMenabled", CStr(boolDICOMenabled))

        writer.WriteElementString("GDTinputPath", sGDTinputPath)
        writer.WriteElementString("GDTinputFilter", sGDTinputFilter)
        writer.WriteElementString("GDTenabled", CStr(boolGDTenabled))
        writer.WriteElementString("GDTignoreVersion", CStr(boolGDTignoreVersion))
        writer.WriteElementString("GDTselectPatientByID", CStr(boolGDTselectByID))
        writer.WriteElementString("GDTignoreID", CStr(boolGDTignoreID))

        writer.WriteElementString("MWLignoreID", CStr(boolMWLignoreID))
        writer.WriteElementString("MWLreplaceID", CStr(boolMWLreplaceID))
        writer.WriteElementString("MWLselectPatientByID", CStr(boolMWLselectByID))
        writer.WriteElementString("MWLuseNameFromPNonly", CStr(boolMWLuseNameFromPNonly))
        writer.WriteElementString("MWLaddMiddleNametoFirstName", CStr(boolMWLaddMiddleNametoFirstName))
        writer.WriteElementString("MWLstartScheduledAETitle", CStr(boolMWLstartScheduledAETitle))
        writer.WriteElementString("MWLremovePatientAfterExamination", CStr(boolMWLremovePatientAfterExamination))

        writer.WriteElementString("DefaultPatUsePatID", CStr(boolDefaultPatUsePatID))
        writer.WriteElementString("DefaultPatReplacePatID", CStr(boolDefaultPatReplacePatID))
        writer.WriteElementString("DefaultPatSelectPatientByID", CStr(boolDefaultPatSelectByID))
        writer.WriteElementString("DefaultPatEncodingIndex", CStr(uiDefaultPatEncodingIndex))

        writer.WriteEndElement()

        writer.WriteStartElement("DCMTK")
        writer.WriteElementString("MWLenabled", CStr(boolDCMTKenabled))
        writer.WriteElementString("findscuArguments", sDCMTK_MWL_Arguments)
        writer.WriteElementString("DefaultMWLCodePage", CStr(uiDefaultMWLCodepage))
        writer.WriteEndElement()

        'MISCELLANEOUS
        writer.WriteStartElement("Misc")
        writer.WriteElementString("Mastermode", CStr(boolMasterMode))
        writer.WriteElementString("CheckStartOldGO", CStr(boolCheckStartOldGO))
        writer.WriteElementString("Startup_ReinitDatabase", CStr(boolStartup_ReinitDatabase))
        writer.WriteElementString("GO2xCodePageSource", CStr(uiGO2xCodepageSource))
        writer.WriteElementString("GO2xCodePageTarget", CStr(uiGO2xCodepageTarget))
        writer.WriteElementString("StandardCodePage", CStr(uiStandardCodepage))
        writer.WriteElementString("AllowStartupWithoutPatient", CStr(boolAllowStartWithoutPatient))
        writer.WriteEndElement()

        'Minetia
        writer.WriteStartElement("Minetia")
        writer.WriteElementString("EmailSender", sMinetiaEmailSender)
        writer.WriteElementString("Active", CStr(boolMinetiaAktiv))
        writer.WriteElementString("CustomerNumber", sMinetiaKundenNummer)
        writer.WriteElementString("OpenExportFolder", CStr(boolMinetiaOpenExportFolder))
        writer.WriteElementString("URL", sMinetiaURL)
        writer.WriteElementString("ExportFolder", sMinetiaExportFolder)
        writer.WriteElementString("AnonymizeData", CStr(boolMinetiaAnonymizeData))

        ' The Designator element is written only when the name differs from the built-in default,
        ' so the default is never stored.
        If sMinetiaName <> "Minetia" Then
            writer.WriteElementString("Designator", sMinetiaName)
        End If
        writer.WriteEndElement()

        ' Close the configuration.
        writer.WriteEndElement()

        ' Close the document.
        writer.WriteEndDocument()
        writer.Flush()
        writer.Close()


        ' Restores the normal cursor that was set to the wait cursor at the start. This line is
        ' only reached when every write above succeeds.
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Returns the text after "Provider=" in the first part of the connection string that contains
    ''' it, or "" when no part does.
    ''' </summary>
    Public Function getProvider(ByVal iDatabaseIndex As Integer) As String
        Dim aTextArray As String()
        Dim i As Integer
        Dim ii As Integer
        Dim sProvider As String

        sProvider = ""
        ' For example, "Provider=X;Data Source=y" splits into "Provider=X" and "Data Source=y".
        ' InStr finds the marker at 1, and Mid from position 10 returns "X".
        aTextArray = Split(getConnectionString(iDatabaseIndex), ";")
        For i = 0 To aTextArray.Length - 1
            If aTextArray(i) <> "" Then
                ii = InStr(aTextArray(i), "Provider=")
                If ii > 0 Then
                    ' Nine is the length of "Provider=", so the value starts right after it. Any
                    ' text before the marker in that part is dropped.
                    sProvider = Mid(aTextArray(i), ii + 9)
                    Exit For
                End If
            End If
        Next i
        getProvider = sProvider
    End Function

    Public Function isMDBVariant(ByVal iDatabaseIndex As Integer) As Boolean
        ' This is also true for an entry whose own connection string is empty, because
        ' getConnectionString then builds a Jet 4.0 string from the database file.
        Return InStr(getConnectionString(iDatabaseIndex), "Provider=Microsoft.Jet.OLEDB.4.0") > 0
    End Function

    'Construct the connectionstring.
    Public Function getConnectionString(ByVal iDatabaseIndex As Integer) As String
        ' Returns the stored connection string of entry iDatabaseIndex. When that string is empty,
        ' it builds one for the Jet 4.0 OLE DB provider from sDataBaseFile.
        Dim temp As String = ""
        Static boolProtected As Boolean = False

        ' An index above MAX_DB_COUNT returns "" without touching OcuDB. getProvider and
        ' isMDBVariant then return "" and False.
        If iDatabaseIndex > MAX_DB_COUNT Then
            Return ""
        End If

        temp = OcuDB(iDatabaseIndex).sConnectionString
        If temp = "" Then
            temp = "Provider=Microsoft.Jet.OLEDB.4.0;data source=" + OcuDB(iDatabaseIndex).sDataBaseFile
        Else
            If boolProtected = False Then
                boolProtected = True
            End If
        End If

        getConnectionString = temp
    End Function

    ''' <summary>
    ''' Sums the main window's layout values into one UInt32 that WriteIniFile_MainWindowSize uses
    ''' as a change marker.
    ''' </summary>
    Private Function CalcHash_GoRes() As UInt32
        Dim i As Integer
        Dim iSum As UInt32
        iSum = 0
        Try
            'Hash calculation
            iSum = 0
            ' Each Integer is converted to UInt32 as it is added, so a value that does not fit,
            ' such as a negative window position, throws and ends in the handler below.
            iSum += iMainWindowState
            iSum += iMainWindowLeft
            iSum += iMainWindowTop
            iSum += iMainWindowWidth
            iSum += iMainWindowHeight
            ' The split ratio is scaled by 100 before it is added, so a change from 0.40 to 0.41
            ' still changes the sum by 1.
            iSum = CUInt(iSum + dMainSplitRatio * 100)
            'PAT & EXAM ViewItems
            iSum += iPatientFilterIndex
            For i = 1 To 10
                If myPatientViewItems(i).boolVisible Then
                    iSum += 1
                End If
                iSum += myPatientViewItems(i).iWidth
            Next i
            For i = 0 To 8
                If myExaminationViewItems(i).boolVisible Then
                    iSum += 1
                End If
                iSum += myExaminationViewItems(i).iWidth
            Next i
        Catch ex As Exception
            Call PatientDataManagement.ExceptionMessage(ex, "GO_Res.xml: Error calculating Hash", False)
            ' A failed calculation yields 0, which the caller treats as "do not write go_res.xml".
            iSum = 0
        End Try
        Return iSum
    End Function


End Class
