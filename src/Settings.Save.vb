Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Partial Public Class Settings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Two passes: the loop first detects whether any database path differs from its stored
    ''' previous value, then every settings control is copied into its global variable. After that
    ''' the settings are written out and the optional backup folder is created. The form closes, and
    ''' a restart notice follows only if a database path changed. Indices run from 0 to MAX_DB_COUNT
    ''' inclusive, matching how ComboBox_Database lists the OcuDB entries.
    ''' </summary>
    Private Sub btn_Settings_Save_Click(sender As Object, e As EventArgs) Handles btn_Settings_Save.Click
        Dim i As Integer
        Dim boolDatabasePathChanged As Boolean = False

        ' One differing entry is enough to set the flag, and it is never reset inside the loop, so
        ' the restart notice depends on all entries together.
        For i = 0 To MAX_DB_COUNT
            If (OcuDB(i).sDatabasePath <> OcuDB(i).sDatabasePathOld) Then
                boolDatabasePathChanged = True
            End If
        Next

        Dim objItem As Object
        Dim objLanguage As Language.LanguageName

        ' A language must be selected, because a SelectedIndex of -1 makes Items.Item throw before
        ' anything is saved. The item is a Language.LanguageName whose iIndex becomes the stored
        ' language.
        objItem = cb_Sprache.Items.Item(cb_Sprache.SelectedIndex)
        objLanguage = objItem
        iLanguage = objLanguage.iIndex


        boolAutoCase = CheckBox_AutoCase.Checked

        ' Comment slots 1 to 5 are used, so index 0 of sPatientComment and boolMandatoryComment is
        ' not written here.
        sPatientComment(1) = TextBox_Comment1.Text
        sPatientComment(2) = TextBox_Comment2.Text
        sPatientComment(3) = TextBox_Comment3.Text
        sPatientComment(4) = TextBox_Comment4.Text
        sPatientComment(5) = TextBox_Comment5.Text

        boolMandatoryComment(1) = CheckBox_MandatoryComment1.Checked
        boolMandatoryComment(2) = CheckBox_MandatoryComment2.Checked
        boolMandatoryComment(3) = CheckBox_MandatoryComment3.Checked
        boolMandatoryComment(4) = CheckBox_MandatoryComment4.Checked
        boolMandatoryComment(5) = CheckBox_MandatoryComment5.Checked

        sBackupPath = TextBox_BackupPath.Text
        sImportExportPath = TextBox_ImportExportPath.Text

        If (CheckBox_BackupIncludesBitmaps.Checked = True) Then
            boolIncludeBitmaps = True
        Else
            boolIncludeBitmaps = False
        End If

        If (CheckBox_BackupActive.Checked = True) Then
            boolBackupEnabled = True
        Else
            boolBackupEnabled = False
        End If

        sAutoExportPath = TextBox_AutoExportPath.Text

        If CheckBox_AutoExportEnable.Checked = True Then
            boolAutoExportEnabled = True
        Else
            boolAutoExportEnabled = False
        End If

        ' The export format is stored as the combo's zero-based position, so reordering the combo
        ' items changes the meaning of stored values. The serial port is taken from the displayed
        ' text instead.
        bExportFormat = ComboBox_ImportExportFormat.SelectedIndex
        sSerialPort = ComboBox_ImportExportInterface.Text

        ' Email format is 0 for disabled, 1 for MAPI and 2 for SMTP. If none of the three radio
        ' buttons is checked, bEmailFormat keeps its previous value.
        If RadioButton_EmailDisable.Checked Then bEmailFormat = 0
        If RadioButton_EmailMAPI.Checked Then bEmailFormat = 1
        If RadioButton_EmailSMTP.Checked Then bEmailFormat = 2

        sEmailSubject = TextBox_EmailSubject.Text
        sEmailBody = TextBox_EmailBody.Text

        sEmailSMTPServer = TextBox_EmailSMTPServer.Text
        sEmailSMTPUser = TextBox_EMailSMTPUser.Text
        sEmailSMTPPwd = MaskedTextBox_EMailSMTPPwd.Text
        ' The flag is reset first and then set from the checkbox. Later lines in this method use
        ' the same reset-then-set form for their booleans.
        boolEmailSMTPUseCredentials = False
        If CheckBox_EMailSMTPUseCredentials.Checked Then boolEmailSMTPUseCredentials = True

        sEmailSMTPFrom = TextBox_EmailFrom.Text

        sHL7inputPath = TextBox_HL7input.Text
        sHL7outputPath = TextBox_HL7output.Text
        boolHL7enabled = False
        If CheckBox_HL7enable.Checked Then boolHL7enabled = True

        sGDTinputPath = TextBox_GDTinput.Text
        boolGDTenabled = False
        If CheckBox_GDTenable.Checked Then boolGDTenabled = True

        ' The stored flag is the inverse of its checkbox: ticking "ignore PatID" saves
        ' boolDefaultPatUsePatID as False.
        boolDefaultPatUsePatID = True
        If CheckBox_DefaultPat_IgnorePatID.Checked Then boolDefaultPatUsePatID = False
        boolDefaultPatReplacePatID = False
        If CheckBox_DefaultPat_ReplacePatID.Checked Then boolDefaultPatReplacePatID = True
        boolDefaultPatSelectByID = False
        If CheckBox_DefaultPat_SelectPatientByID.Checked Then boolDefaultPatSelectByID = True

        boolMasterMode = False
        If CheckBox_MasterMode.Checked Then boolMasterMode = True
        boolCheckStartOldGO = False
        If CheckBox_CheckStart_OldGO.Checked Then boolCheckStartOldGO = True

        boolCorvisAutoImportEnable = False
        If CheckBox_CorvisAutoimportEnable.Checked Then boolCorvisAutoImportEnable = True
        sCorvisAutoImportPath = TextBox_CorvisAutoImport.Text

        boolAllowStartWithoutPatient = False
        If CheckBox_Misc_AllowStartWithoutPatient.Checked Then boolAllowStartWithoutPatient = True

        sMinetiaEmailSender = TextBox_MinetiaEmailSender.Text
        ' The Minetia fields are copied straight from their controls, with no check for empty text
        ' or URL format.
        boolMinetiaAktiv = CheckBox_Activate_Minetia.Checked
        sMinetiaKundenNummer = TextBox_Minetia_KundenNummer.Text
        boolMinetiaOpenExportFolder = CheckBox_Minetia_OpenExportFolder.Checked
        sMinetiaExportFolder = TextBox_Minetia_ExportFolder.Text
        boolMinetiaAnonymizeData = CheckBox_Minetia_AnonymizeZIP.Checked
        sMinetiaURL = TextBox_Minetia_URL.Text

        boolDICOMenabled = False
        If CheckBox_DICOMenable.Checked Then boolDICOMenabled = True
        sDICOMoutputPath = TextBox_DICOMoutput.Text
        boolDCMTKenabled = False
        If CheckBox_DICOM_MWL.Checked Then boolDCMTKenabled = True
        sDCMTK_MWL_Arguments = TextBox_DICOM_MWL_Parameter.Text
        boolMWLuseNameFromPNonly = False
        If CheckBox_DICOM_MWL_NameOnly.Checked Then boolMWLuseNameFromPNonly = True

        'DICOM is only supported for scheduled station AETitle so this should be true but if it is necessary we could set in INI file to false
        boolMWLstartScheduledAETitle = False
        If CheckBox_DICOM_MWL_ScheduledStationAETitle.Checked Then boolMWLstartScheduledAETitle = True


        ' This call comes only after every global above has been assigned from the controls, so
        ' moving it earlier would persist stale values.
        WriteIniFile()
        Convert2ShortPathName(bool16bitCompatibility)

        If (boolBackupEnabled) Then
            Dim sTopoPath As String
            ' Directory.CreateDirectory also creates missing parent folders, so creating the
            ' TOPO.BMP subfolder also creates sBackupPath itself. For example, with a backup path
            ' of D:\Backup, D:\Backup\TOPO.BMP is created.
            sTopoPath = sBackupPath & "\TOPO.BMP"
            If Not Directory.Exists(sTopoPath) Then
                Try
                    ' A failure here, such as an invalid or inaccessible path, only shows a
                    ' message. The settings are already written and the form still closes.
                    Directory.CreateDirectory(sTopoPath)
                Catch
                    MessageBox.Show("Failed to create BackupFolder")
                End Try
            End If
        End If

        ' The form closes before the restart notice. DefaultDesktopOnly shows that message on the
        ' desktop rather than owned by this form.
        Me.Close()

        If boolDatabasePathChanged Then
            MessageBox.Show(Language.T(3412, "The software needs to be restarted for changes to take effect."), Language.T(3413, "Restart software"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly, False)
            ocu32ext.BringWindowToTop(Handle)
        End If

    End Sub

    Private Sub btn_MaindataPath_Click(sender As Object, e As EventArgs) Handles btn_MaindataPath.Click
        Dim DataPath As String

        ' The dialog result is not checked and the FolderBrowserDialog instance is shared with the
        ' other pickers. With no preset here, the dialog opens at, and on cancel returns, whatever
        ' path was last set on it.
        FolderBrowserDialog.ShowDialog()
        DataPath = FolderBrowserDialog.SelectedPath
        If (DataPath <> "") Then
            ed_MaindataPath.Text = DataPath
        End If


    End Sub

    Private Sub cb_Devices_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Devices.SelectedIndexChanged
        UpdateDeviceWindow()
    End Sub

    ''' <summary>
    ''' Maintains aDeviceRanking, a 1-based list of up to 9 device numbers where 0 marks an empty
    ''' slot. The device is removed, the gaps are closed, and if the box is checked the device is
    ''' appended at the end. Example: with ranking [2,4,7,0,...], re-checking device 4 gives
    ''' [2,7,0,...] and then [2,7,4,0,...].
    ''' </summary>
    Private Sub chk_DeviceActive_CheckedChanged(sender As Object, e As EventArgs) Handles chk_DeviceActive.CheckedChanged
        Dim iDeviceIndexLocal As Integer
        Dim iBubble As Integer
        Dim iBright As Integer
        Dim iShift As Integer
        ' Device numbers are 1-based, so the combo position is shifted by one to address both
        ' aDeviceRanking entries and Devices.aDevices.
        iDeviceIndexLocal = cb_Devices.SelectedIndex + 1
        'Anzeigerangfolge erstellen
        For iBright = 1 To 9
            iBubble = aDeviceRanking(iBright)
            If iBubble = iDeviceIndexLocal Then
                aDeviceRanking(iBright) = 0
            End If
        Next
        'Löcher füllen
        For iBright = 1 To 8
            ' One inner pass can leave a zero behind when two gaps sit side by side, so the pass
            ' is repeated 8 times. Example: [3,0,0,5] becomes [3,0,5,0] after one pass and
            ' [3,5,0,0] after the next. Index iShift+1 reaches at most 9, and slot 9 is cleared
            ' after each shift.
            For iBubble = 1 To 8
                If aDeviceRanking(iBubble) = 0 Then
                    For iShift = iBubble To 8
                        aDeviceRanking(iShift) = aDeviceRanking(iShift + 1)
                    Next
                    aDeviceRanking(9) = 0
                End If
            Next
        Next

        If chk_DeviceActive.Checked = True Then
            ' The device takes the first empty slot. If all 9 slots hold other devices, it is not
            ' ranked, but bEnabled below is still set.
            For iBubble = 1 To 9
                If aDeviceRanking(iBubble) = 0 Then
                    aDeviceRanking(iBubble) = iDeviceIndexLocal
                    Exit For
                End If
            Next
        End If

        ' The enabled flag is written whatever the ranking outcome, so unchecking both removes the
        ' device from the ranking and disables it.
        Devices.aDevices(iDeviceIndexLocal).bEnabled = chk_DeviceActive.Checked
    End Sub

    ''' <summary>
    ''' This handler and the other device handlers below write each change into the selected
    ''' device's entry immediately. Because the change is not held until Save, switching devices in
    ''' cb_Devices keeps edits already made.
    ''' </summary>
    Private Sub ed_DeviceFilename_TextChanged(sender As Object, e As EventArgs) Handles ed_DeviceFilename.TextChanged
        Dim iDeviceIndexLocal As Integer
        iDeviceIndexLocal = cb_Devices.SelectedIndex + 1
        Devices.aDevices(iDeviceIndexLocal).sProgramFile = ed_DeviceFilename.Text

    End Sub

    Private Sub ed_DataPath_TextChanged(sender As Object, e As EventArgs) Handles ed_DataPath.TextChanged

        Dim iDeviceIndexLocal As Integer
        iDeviceIndexLocal = cb_Devices.SelectedIndex + 1
        Devices.aDevices(iDeviceIndexLocal).sDataPath = ed_DataPath.Text
    End Sub

    Private Sub btn_DeviceFilename_Click(sender As Object, e As EventArgs) Handles btn_DeviceFilename.Click
        Dim sDeviceFilename As String
        ' The filter restricts the picker to .exe files, with a localized label.
        OpenFileDialog1.Filter = Language.T(500, "Programfiles") & " (*.exe)|*.exe"
        OpenFileDialog1.ShowDialog()

        ' A cancelled dialog leaves FileName as it was, which is empty on first use, so the text
        ' box is kept unchanged in that case.
        sDeviceFilename = OpenFileDialog1.FileName


        If (sDeviceFilename <> "") Then
            ed_DeviceFilename.Text = sDeviceFilename
        End If


    End Sub

    Private Sub btn_DataPath_Click(sender As Object, e As EventArgs) Handles btn_DataPath.Click
        Dim sDataPath As String

        ' The picker opens at the main data path, not at the current device data path.
        FolderBrowserDialog.SelectedPath = ed_MaindataPath.Text
        FolderBrowserDialog.ShowDialog()
        sDataPath = FolderBrowserDialog.SelectedPath
        If (sDataPath <> "") Then
            ed_DataPath.Text = sDataPath

        End If
    End Sub

    Private Sub chk_WritePermission_CheckedChanged(sender As Object, e As EventArgs) Handles chk_WritePermission.CheckedChanged
        Dim iDeviceIndexLocal As Integer
        iDeviceIndexLocal = cb_Devices.SelectedIndex + 1
        Devices.aDevices(iDeviceIndexLocal).bWritePermission = chk_WritePermission.Checked

    End Sub

    ''' <summary>
    ''' The language is applied at once: the global and Language.iLanguageID are set, the language
    ''' data is reloaded and the form texts are refreshed. The save handler later reads the same
    ''' combo entry again.
    ''' </summary>
    Private Sub cb_Sprache_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_Sprache.SelectedIndexChanged
        Dim objItem As Object
        Dim objLanguage As Language.LanguageName

        objItem = cb_Sprache.Items.Item(cb_Sprache.SelectedIndex)
        objLanguage = objItem
        iLanguage = objLanguage.iIndex
        Language.iLanguageID = iLanguage
        Language.ReadLanguage()
        RefreshTexte()
    End Sub

    Private Sub btn_DatabasePath_Click(sender As Object, e As EventArgs) Handles btn_DatabasePath.Click
        Dim sDatabasePath As String
        Dim sDatabaseFilename As String
        Dim iPos As Integer
        FolderBrowserDialog.SelectedPath = ed_DatabasePath.Text
        FolderBrowserDialog.ShowDialog()
        sDatabasePath = FolderBrowserDialog.SelectedPath
        If (sDatabasePath <> "") Then
            ed_DatabasePath.Text = sDatabasePath
            ' The last path segment is taken as the database name. For C:\Data\Clinic, InStrRev
            ' finds the final backslash and Mid returns "Clinic". The code then looks for
            ' C:\Data\Clinic\Clinic.DAT and C:\Data\Clinic\Clinic.BMP. With no backslash, iPos is
            ' 0 and the whole string is used as the name.
            iPos = InStrRev(sDatabasePath, "\")

            sDatabaseFilename = Mid(sDatabasePath, iPos + 1)
            'Maindatapath suchen
            If Directory.Exists(sDatabasePath & "\" & sDatabaseFilename & ".DAT") Then
                ed_MaindataPath.Text = sDatabasePath & "\" & sDatabaseFilename & ".DAT"

            End If
            'Bilderdatapath suchen 
            If Directory.Exists(sDatabasePath & "\" & sDatabaseFilename & ".BMP") Then
                ed_MainPicturePath.Text = sDatabasePath & "\" & sDatabaseFilename & ".BMP"

            End If

        End If

    End Sub

    Private Sub btn_TempPath_Click(sender As Object, e As EventArgs) Handles btn_TempPath.Click
        Dim TempPath As String

        FolderBrowserDialog.ShowDialog()
        TempPath = FolderBrowserDialog.SelectedPath
        If (TempPath <> "") Then
            ed_TempPath.Text = TempPath
        End If
    End Sub

    Private Sub btn_MainPicturePath_Click(sender As Object, e As EventArgs) Handles btn_MainPicturePath.Click
        Dim MainPicturePath As String

        FolderBrowserDialog.ShowDialog()
        MainPicturePath = FolderBrowserDialog.SelectedPath
        If (MainPicturePath <> "") Then
            ed_MainPicturePath.Text = MainPicturePath
        End If
    End Sub

    Private Sub Button_BackupPath_Click(sender As Object, e As EventArgs) Handles Button_BackupPath.Click
        Dim BackupPath As String

        FolderBrowserDialog.SelectedPath = TextBox_BackupPath.Text
        FolderBrowserDialog.ShowDialog()
        BackupPath = FolderBrowserDialog.SelectedPath
        If (BackupPath <> "") Then
            TextBox_BackupPath.Text = BackupPath
        End If
    End Sub

    Private Sub Button_ImportExportPath_Click(sender As Object, e As EventArgs) Handles Button_ImportExportPath.Click
        Dim ImportExportPath As String

        FolderBrowserDialog.SelectedPath = TextBox_ImportExportPath.Text
        FolderBrowserDialog.ShowDialog()
        ImportExportPath = FolderBrowserDialog.SelectedPath
        If (ImportExportPath <> "") Then
            TextBox_ImportExportPath.Text = ImportExportPath
        End If
    End Sub

    ''' <summary>
    ''' Each character code is flipped across 128: codes below 128 get 128 added and the rest get
    ''' 128 subtracted. For codes 0 to 255 this is its own inverse, so applying it twice gives back
    ''' the text. Example: "A" (65) becomes Chr(193), and Chr(193) becomes "A" again. That is why
    ''' DeCryptString uses the same function to decrypt.
    ''' </summary>
    Private Function SimpleCrypt(sText As String) As String
        ' Simple crypt function for security key (passwort)
        Dim sCrypted As String = ""
        Dim i As Integer
        For i = 1 To Len(sText)
            Dim sChr As String
            If (Asc(Mid(sText, i, 1)) < 128) Then
                sChr = CStr(Asc(Mid(sText, i, 1)) + 128)
            Else
                sChr = CStr(Asc(Mid(sText, i, 1)) - 128)
            End If

            sCrypted = sCrypted & Chr(CInt(sChr))
        Next
        Return sCrypted
    End Function

    Private Function CryptString(sText As String) As String
        ' Our old md5 version is not fipscompliant, new crypt functions are implemented
        ' For simple crypting we use SimpleCrypt
        Dim objMD5 As MD5CryptoServiceProvider


        ' Only whether the MD5 provider can be constructed decides the branch. The two branches
        ' produce different formats, flipped characters versus Base64, so a value written under
        ' one can be read back only under the same one.
        Try
            'first check if fips policy on a system is enabled which is not ok for MD5
            objMD5 = New MD5CryptoServiceProvider
        Catch ex As Exception
            'fips policy is enabled so we can not use MD5 CryptoService Provider, call the new encryption
            Return SimpleCrypt(sText)
        End Try

        Return CryptString_md5(sText)
    End Function

    ''' <summary>
    ''' The output is Base64 of the 16-byte IV followed by the ciphertext. RijndaelManaged defaults
    ''' to 128-bit blocks, CBC mode and PKCS7 padding. Example: a 5-byte UTF-8 password pads to 16
    ''' bytes, plus the 16-byte IV gives 32 bytes, or 44 Base64 characters.
    ''' </summary>
    Private Function CryptString_md5(sText As String) As String
        ' Standard initvector that is XORed against the first block of plaintext
        ' Random initvector for CBC used to ensure systems such as EFS don't 
        ' generate identical ciphertext from identical plaintext.
        ' Store this value to use during setup for decryption
        ' IV is always the same size of the block size 

        Dim sCryptedText As String
        sCryptedText = ""
        Dim objCryptoStream As CryptoStream
        Dim objPlainTextAsByteArray As Byte()
        Dim objRijndaelManaged As RijndaelManaged
        Dim objMD5 As MD5CryptoServiceProvider
        Dim objKeyAsBytes As Byte()
        Dim objIVAsByte As Byte()
        Dim objMemoryStream As MemoryStream
        Dim objCryptedAsByteArray As Byte()

        objRijndaelManaged = New RijndaelManaged
        ' the key string must be kept secret
        objMD5 = New MD5CryptoServiceProvider
        ' MD5 always yields 16 bytes, so the key is 128 bits. Because it comes from a fixed
        ' string, each call derives the same key, and DeCryptString_md5 must use exactly the same
        ' string and encoding.
        objKeyAsBytes = objMD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes("ENCRYPTION_KEY_PLACEHOLDER"))
        objMD5.Clear()
        objRijndaelManaged.Key = objKeyAsBytes
        ' This creates a random IV
        objRijndaelManaged.GenerateIV()
        ' A fresh IV per call makes equal plaintexts encrypt differently. The IV is stored in
        ' front of the ciphertext so decryption can recover it.
        objIVAsByte = objRijndaelManaged.IV

        ' Creates a new MemoryStream object for holding
        ' the encrypted data in memory
        objMemoryStream = New MemoryStream
        ' Write the Initialisation (Random) Vector to the memorystream
        objMemoryStream.Write(objIVAsByte, 0, objIVAsByte.Length)
        ' Creates the embedded CryptoStream object for
        ' holding and encrypting all the plain text

        objCryptoStream = New CryptoStream(objMemoryStream, objRijndaelManaged.CreateEncryptor, CryptoStreamMode.Write)

        ' Converts the plain text string to a byte array
        objPlainTextAsByteArray = System.Text.Encoding.UTF8.GetBytes(sText)
        ' This writes out the plain text defined above
        objCryptoStream.Write(objPlainTextAsByteArray, 0, objPlainTextAsByteArray.Length)
        ' FlushFinalBlock writes the padded last block. Without it, ToArray would miss the final
        ' ciphertext block.
        objCryptoStream.FlushFinalBlock()

        'Get encrypted array of bytes by writing content of memorystream to the array
        objCryptedAsByteArray = objMemoryStream.ToArray()

        'Convert to base 64 encoded string
        sCryptedText = Convert.ToBase64String(objCryptedAsByteArray)

        objCryptoStream.Close()
        objRijndaelManaged.Clear()

        Return sCryptedText

    End Function


    ''' <summary>
    ''' Mirrors CryptString, with the same construction test choosing between SimpleCrypt and the
    ''' AES path, so both must keep the same test.
    ''' </summary>
    Private Function DeCryptString(sCrypted As String) As String
        ' Our old md5 version is not fipscompliant, new crypt functions are implemented
        ' For simple crypting we use SimpleCrypt
        Dim objMD5 As MD5CryptoServiceProvider


        Try
            'first check if fips policy on a system is enabled which is not ok for MD5
            objMD5 = New MD5CryptoServiceProvider
        Catch ex As Exception
            'fips policy is enabled so we can not use MD5 CryptoService Provider, call the new encryption
            Return SimpleCrypt(sCrypted)
        End Try

        Return DeCryptString_md5(sCrypted)
    End Function

    ''' <summary>
    ''' Reverses CryptString_md5: the first 16 bytes are read as the IV and the rest is decrypted
    ''' with the same derived key. Invalid Base64 or a wrong key raises an exception, which is not
    ''' caught here and propagates to the caller.
    ''' </summary>
    Private Function DeCryptString_md5(sCrypted As String) As String
        ' Returns the plaintext 

        Dim objCryptoStream As CryptoStream
        Dim objPlainTextAsByteArray As Byte()
        Dim objMD5 As MD5CryptoServiceProvider
        Dim objKeyAsBytes As Byte()
        Dim objIVAsByte As Byte()
        Dim objMemoryStream As MemoryStream
        Dim objCryptedAsByteArray As Byte()
        Dim sDecryptedText As String
        Dim iByteCount As Integer
        Dim iBlockSize As Integer
        Dim objRijndaelManaged As RijndaelManaged

        sDecryptedText = ""
        objRijndaelManaged = New RijndaelManaged
        ' Blocksize must match the one used for encryption
        iBlockSize = 16
        ' Define parameters used to create the objRijndaelManaged encryption
        objMD5 = New MD5CryptoServiceProvider
        ' This must match the key derivation in CryptString_md5 byte for byte, or decryption fails
        ' on padding.
        objKeyAsBytes = objMD5.ComputeHash(System.Text.Encoding.UTF8.GetBytes("ENCRYPTION_KEY_PLACEHOLDER"))
        objMD5.Clear()

        objCryptedAsByteArray = System.Convert.FromBase64String(sCrypted)
        objMemoryStream = New MemoryStream(objCryptedAsByteArray)
        'Read IV from beginning of stream
        objIVAsByte = New Byte(15) {}
        ' The first block size bytes of the memory stream is read into the array objIVAsByte
        objMemoryStream.Read(objIVAsByte, 0, iBlockSize)
        objRijndaelManaged.IV = objIVAsByte
        objRijndaelManaged.Key = objKeyAsBytes
        'RijndaelManaged.CreateDecryptor() is a synonym for RijndaelManaged.CreateDecryptor(Byte(), Byte())
        objCryptoStream = New CryptoStream(objMemoryStream, objRijndaelManaged.CreateDecryptor, CryptoStreamMode.Read)

        ' Size the plaintext array to the encrypted array, minus the size of blockSize, plus 1
        objPlainTextAsByteArray = New Byte((objMemoryStream.Length - iBlockSize) + 1 - 1) {}
        ' The   decrypted   string is stored in an array
        iByteCount = objCryptoStream.Read(objPlainTextAsByteArray, 0, objPlainTextAsByteArray.Length)
        sDecryptedText = System.Text.Encoding.UTF8.GetString(objPlainTextAsByteArray, 0, iByteCount)

        objCryptoStream.Close()
        objRijndaelManaged.Clear()

        Return sDecryptedText

    End Function


    ''' <summary>
    ''' Once initialisation is complete, any edit marks the subject as no longer the default.
    ''' Changes made before boolInitialisationComplete is set leave the flag alone.
    ''' </summary>
    Private Sub TextBox_EmailSubject_TextChanged(sender As Object, e As EventArgs) Handles TextBox_EmailSubject.TextChanged
        If boolInitialisationComplete Then
            boolSubjectIsDefault = False
        End If
    End Sub

    Private Sub TextBox_EmailBody_TextChanged(sender As Object, e As EventArgs) Handles TextBox_EmailBody.TextChanged
        If boolInitialisationComplete Then
            boolBodyIsDefault = False
        End If
    End Sub

    Private Sub Button_HL7input_Click(sender As Object, e As EventArgs) Handles Button_HL7input.Click
        Dim SelectedPath As String

        FolderBrowserDialog.SelectedPath = TextBox_HL7input.Text
        FolderBrowserDialog.ShowDialog()
        SelectedPath = FolderBrowserDialog.SelectedPath
        If (SelectedPath <> "") Then
            TextBox_HL7input.Text = SelectedPath
        End If
    End Sub

    Private Sub Button_HL7output_Click(sender As Object, e As EventArgs) Handles Button_HL7output.Click
        Dim SelectedPath As String

        FolderBrowserDialog.SelectedPath = TextBox_HL7output.Text
        FolderBrowserDialog.ShowDialog()
        SelectedPath = FolderBrowserDialog.SelectedPath
        If (SelectedPath <> "") Then
            TextBox_HL7output.Text = SelectedPath
        End If
    End Sub

    Private Sub Button_GDTinput_Click(sender As Object, e As EventArgs) Handles Button_GDTinput.Click
        Dim SelectedPath As String

        FolderBrowserDialog.SelectedPath = TextBox_GDTinput.Text
        FolderBrowserDialog.ShowDialog()
        SelectedPath = FolderBrowserDialog.SelectedPath
        If (SelectedPath <> "") Then
            TextBox_GDTinput.Text = SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Clicking these path text boxes opens the same folder picker as their buttons, with the same
    ''' sender and arguments.
    ''' </summary>
    Private Sub TextBox_BackupPath_Click(sender As Object, e As EventArgs) Handles TextBox_BackupPath.Click
        Button_BackupPath_Click(sender, e)
    End Sub

    Private Sub TextBox_GDTinput_Click(sender As Object, e As EventArgs) Handles TextBox_GDTinput.Click
        Button_GDTinput_Click(sender, e)
    End Sub

    Private Sub TextBox_HL7input_Click(sender As Object, e As EventArgs) Handles TextBox_HL7input.Click
        Button_HL7input_Click(sender, e)
    End Sub

    Private Sub TextBox_HL7output_Click(sender As Object, e As EventArgs) Handles TextBox_HL7output.Click
        Button_HL7output_Click(sender, e)
    End Sub

    Private Sub TextBox_ImportExportPath_Click(sender As Object, e As EventArgs) Handles TextBox_ImportExportPath.Click
        Button_ImportExportPath_Click(sender, e)
    End Sub

    ''' <summary>
    ''' The list is rebuilt every time it opens, so names changed through TextUpdate appear. Item
    ''' positions equal OcuDB indices from 0 to MAX_DB_COUNT.
    ''' </summary>
    Private Sub ComboBox_Database_DropDown(sender As Object, e As EventArgs) Handles ComboBox_Database.DropDown
        Dim i As Integer
        ComboBox_Database.Items.Clear()
        For i = 0 To MAX_DB_COUNT
            ComboBox_Database.Items.Add(OcuDB(i).sDatabaseName)
        Next
    End Sub

    Private Sub ComboBox_Database_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_Database.SelectedIndexChanged
        iCurrentDatabaseIndex = ComboBox_Database.SelectedIndex
        UpdateDatabaseWindow()
    End Sub

    Private Sub ComboBox_Database_TextUpdate(sender As Object, e As EventArgs) Handles ComboBox_Database.TextUpdate
        ' Text typed in the combo that matches no item gives SelectedIndex -1, so the previous
        ' database index is kept and the typing renames that entry.
        Dim newIndex As Integer = ComboBox_Database.SelectedIndex

        If Not newIndex = -1 Then iCurrentDatabaseIndex = newIndex

        Dim newName As String = ComboBox_Database.Text
        If iCurrentDatabaseIndex > 0 Then
            OcuDB(iCurrentDatabaseIndex).sDatabaseName = newName
        End If

        ' Entry 0 cannot be renamed: its stored name is put back into the combo text after every
        ' edit.
        If iCurrentDatabaseIndex = 0 Then ComboBox_Database.Text = OcuDB(0).sDatabaseName
    End Sub

    ''' <summary>
    ''' Only enabling a database other than entry 0 checks its folders. One question covers all
    ''' three paths. On Yes, only the missing folders are created, and empty.mdb is copied as
    ''' catalog.mdb if none exists. empty.mdb is a relative path, resolved against the current
    ''' working directory, and a failed copy or directory creation is not caught.
    ''' </summary>
    Private Sub CheckBox_DatabaseEndabled_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_DatabaseEnabled.CheckedChanged
        OcuDB(iCurrentDatabaseIndex).boolEnabled = CheckBox_DatabaseEnabled.Checked

        'query, if database path is not existing to create directory
        If OcuDB(iCurrentDatabaseIndex).boolEnabled AndAlso iCurrentDatabaseIndex > 0 Then
            Dim createDirQuestion As Boolean = False
            If Not Directory.Exists(OcuDB(iCurrentDatabaseIndex).sDatabasePath) Then createDirQuestion = True
            If Not Directory.Exists(OcuDB(iCurrentDatabaseIndex).sMainDataPath) Then createDirQuestion = True
            If Not Directory.Exists(OcuDB(iCurrentDatabaseIndex).sMainBitmapPath) Then createDirQuestion = True

            If createDirQuestion Then
                If MessageBox.Show(Language.T(4026, "Create database?"), Language.T(4025, "Database does not exist."), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    If Not Directory.Exists(OcuDB(iCurrentDatabaseIndex).sDatabasePath) Then Directory.CreateDirectory(OcuDB(iCurrentDatabaseIndex).sDatabasePath)
                    If Not Directory.Exists(OcuDB(iCurrentDatabaseIndex).sMainDataPath) Then Directory.CreateDirectory(OcuDB(iCurrentDatabaseIndex).sMainDataPath)
                    If Not Directory.Exists(OcuDB(iCurrentDatabaseIndex).sMainBitmapPath) Then Directory.CreateDirectory(OcuDB(iCurrentDatabaseIndex).sMainBitmapPath)
                    If Not File.Exists(OcuDB(iCurrentDatabaseIndex).sDatabasePath & "\catalog.mdb") Then File.Copy("empty.mdb", OcuDB(iCurrentDatabaseIndex).sDatabasePath & "\catalog.mdb")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' These path boxes write straight into the currently selected OcuDB entry on every change. The
    ''' save handler compares sDatabasePath against sDatabasePathOld to decide whether to show the
    ''' restart notice.
    ''' </summary>
    Private Sub ed_DatabasePath_TextChanged(sender As Object, e As EventArgs) Handles ed_DatabasePath.TextChanged
        OcuDB(iCurrentDatabaseIndex).sDatabasePath = ed_DatabasePath.Text
    End Sub

    Private Sub ed_MaindataPath_TextChanged(sender As Object, e As EventArgs) Handles ed_MaindataPath.TextChanged
        OcuDB(iCurrentDatabaseIndex).sMainDataPath = ed_MaindataPath.Text
    End Sub

    Private Sub ed_MainPicturePath_TextChanged(sender As Object, e As EventArgs) Handles ed_MainPicturePath.TextChanged, ed_TempPath.TextChanged
        OcuDB(iCurrentDatabaseIndex).sMainBitmapPath = ed_MainPicturePath.Text
    End Sub

    Private Sub ed_TempPath_TextChanged(sender As Object, e As EventArgs) Handles ed_TempPath.TextChanged
        sTempPath = ed_TempPath.Text
    End Sub

    Private Sub ComboBox_DefaultPat_Encoding_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_DefaultPat_Encoding.SelectedIndexChanged
        uiDefaultPatEncodingIndex = ComboBox_DefaultPat_Encoding.SelectedIndex
    End Sub

    ''' <summary>
    ''' Selecting this option makes the database currently shown both the one in use and the one
    ''' used at startup.
    ''' </summary>
    Private Sub RadioButton_DatabaseStartup_Click(sender As Object, e As EventArgs) Handles RadioButton_DatabaseStartup.Click
        iUsedDatabaseIndex = iCurrentDatabaseIndex
        iStartupDatabaseIndex = iUsedDatabaseIndex
    End Sub

    ''' <summary>
    ''' One handler serves all three email radio buttons. The SMTP server, credentials, sender, user
    ''' and password fields are editable only while SMTP is selected.
    ''' </summary>
    Private Sub RadioButton_Email_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_EmailSMTP.CheckedChanged, RadioButton_EmailMAPI.CheckedChanged, RadioButton_EmailDisable.CheckedChanged
        If RadioButton_EmailSMTP.Checked Then
            TextBox_EmailSMTPServer.Enabled = True
            CheckBox_EMailSMTPUseCredentials.Enabled = True
            TextBox_EmailFrom.Enabled = True
            TextBox_EMailSMTPUser.Enabled = True
            MaskedTextBox_EMailSMTPPwd.Enabled = True
        Else
            TextBox_EmailSMTPServer.Enabled = False
            CheckBox_EMailSMTPUseCredentials.Enabled = False
            TextBox_EmailFrom.Enabled = False
            TextBox_EMailSMTPUser.Enabled = False
            MaskedTextBox_EMailSMTPPwd.Enabled = False
        End If
    End Sub

    Private Sub RadioButton_EmailMinetia_CheckedChanged(sender As Object, e As EventArgs)
        TextBox_EmailSMTPServer.Enabled = False
        CheckBox_EMailSMTPUseCredentials.Enabled = False
        TextBox_EmailFrom.Enabled = True
        TextBox_EMailSMTPUser.Enabled = False
        MaskedTextBox_EMailSMTPPwd.Enabled = False
    End Sub

    Private Sub TextBox_DICOMoutput_Click(sender As Object, e As EventArgs) Handles TextBox_DICOMoutput.Click
        Button_DICOMoutput_Click(sender, e)
    End Sub
    Private Sub Button_DICOMoutput_Click(sender As Object, e As EventArgs) Handles Button_DICOMoutput.Click
        Dim SelectedPath As String

        FolderBrowserDialog.SelectedPath = TextBox_DICOMoutput.Text
        FolderBrowserDialog.ShowDialog()
        SelectedPath = FolderBrowserDialog.SelectedPath
        If (SelectedPath <> "") Then
            TextBox_DICOMoutput.Text = SelectedPath
        End If
    End Sub


    ''' <summary>
    ''' Click fires only for user clicks, so setting Checked from code does not update the global,
    ''' unlike the CheckedChanged handler below.
    ''' </summary>
    Private Sub CheckBox_ImportRemoveSource_Click(sender As Object, e As EventArgs) Handles CheckBox_ImportRemoveSource.Click
        boolImportRemoveSource = CheckBox_ImportRemoveSource.Checked
    End Sub

    Private Sub CheckBox_ImportIgnoreID_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_ImportIgnoreID.CheckedChanged
        boolImportIgnoreID = CheckBox_ImportIgnoreID.Checked
    End Sub

    Private Sub Button_CorvisAutoImport_Click(sender As Object, e As EventArgs) Handles Button_CorvisAutoImport.Click
        Dim SelectedPath As String

        FolderBrowserDialog.SelectedPath = TextBox_CorvisAutoImport.Text
        FolderBrowserDialog.ShowDialog()
        SelectedPath = FolderBrowserDialog.SelectedPath
        If (SelectedPath <> "") Then
            TextBox_CorvisAutoImport.Text = SelectedPath
        End If
    End Sub

    Private Sub Button_AutoExportPath_Click(sender As Object, e As EventArgs) Handles Button_AutoExportPath.Click
        Dim SelectedPath As String

        FolderBrowserDialog.SelectedPath = TextBox_AutoExportPath.Text
        FolderBrowserDialog.ShowDialog()
        SelectedPath = FolderBrowserDialog.SelectedPath
        If (SelectedPath <> "") Then
            TextBox_AutoExportPath.Text = SelectedPath
        End If
    End Sub
End Class
