Imports System.IO
Imports System.Text
Imports Xunit

''' <summary>Export dialog, e-mail, Minetia export.</summary>
Public Class ExportTests

    ''' <summary>
    ''' Makes the patient Muster through the program and gives it one topography examination with
    ''' its bitmap, as a device program leaves them in the patient file and the bitmap folder.
    ''' </summary>
    Private Shared Sub MakePatientWithExam(run As ProgramRun, Optional bitmap() As Byte = Nothing)
        ' The NewPatient scenario must leave exactly one .UDM file anywhere under the run's
        ' folder; Single fails if there is none or more than one.
        run.Start("NewPatient")
        Dim sFile As String = Directory.GetFiles(run.Folder, "*.UDM", SearchOption.AllDirectories).Single()
        ' A 256-byte examination record is appended to the patient file, with unset bytes left at
        ' zero. The date is stored as day, month and the two-digit year 24, the time as three
        ' bytes, and the bitmap name's length goes in byte 31. The 12 ASCII characters of
        ' TOPO0001.BMP then fill bytes 32 to 43.
        Dim exam(255) As Byte
        exam(6) = 1            ' pages
        exam(9) = 10           ' device: topography
        exam(10) = 1           ' eye
        exam(11) = 14 : exam(12) = 3 : exam(13) = 24   ' 14.03.2024
        exam(28) = 10 : exam(29) = 20 : exam(30) = 30  ' 10:20:30
        Dim sBmp As String = "TOPO0001.BMP"
        exam(31) = CByte(sBmp.Length)
        Encoding.ASCII.GetBytes(sBmp).CopyTo(exam, 32)
        Using fs As New FileStream(sFile, FileMode.Append)
            fs.Write(exam, 0, exam.Length)
        End Using
        ' The bitmap folder is the patient file's folder with its extension changed to .BMP; for
        ' example, a folder ending in TOPO.DAT gives one ending in TOPO.BMP.
        Dim sBmpFolder As String = Path.ChangeExtension(Path.GetDirectoryName(sFile), ".BMP")
        ' Without a bitmap argument the file holds a short ASCII text, which the U12 assertions
        ' then search for.
        File.WriteAllBytes(Path.Combine(sBmpFolder, sBmp), If(bitmap, Encoding.ASCII.GetBytes("BM bitmap of the examination")))
    End Sub

    <Fact>
    Public Sub ExportToFolderAnonymousAndToOneU12File()
        Using run As New ProgramRun
            MakePatientWithExam(run)
            run.Start("ExportFolderAndOneFile")
            Dim sExport As String = run.FilePath("export")
            ' The folder export must be anonymous: the DAT text holds the placeholder patient and
            ' not the real last name. The one.U12 file, by contrast, keeps the name and carries
            ' the bitmap's bytes.
            Dim sDat As String = Directory.GetFiles(Path.Combine(sExport, "TOPO.DAT")).Single()
            Dim sText As String = Encoding.ASCII.GetString(File.ReadAllBytes(sDat))
            Assert.Contains("000000_Patient", sText)
            Assert.Contains("Anonymous", sText)
            Assert.DoesNotContain("Muster", sText)
            Assert.Single(Directory.GetFiles(Path.Combine(sExport, "TOPO.BMP")))
            Dim sU12 As String = Encoding.ASCII.GetString(File.ReadAllBytes(Path.Combine(sExport, "one.U12")))
            ' Carriage returns are removed before the check, so the header (count 2, then
            ' TOPO.DAT\) matches whether lines end in CRLF or LF.
            Assert.StartsWith("2" & vbLf & "TOPO.DAT\", sU12.Replace(vbCr, ""))
            Assert.Contains("Muster", sU12)
            Assert.Contains("BM bitmap of the examination", sU12)
        End Using
    End Sub

    <Fact>
    Public Sub PeriDataAndGdtStartTheDeviceProgramWithThePatient()
        Using run As New ProgramRun
            MakePatientWithExam(run)
            ' The device program records its arguments and the hand-over file it was given.
            Dim sDev As String = run.FilePath("dev")
            Directory.CreateDirectory(sDev)
            ' The script appends its arguments to runs.txt. It also copies temp_pat.dat from the
            ' folder given as its third argument to mode<tenth argument>.dat, so runs with tenth
            ' arguments 1 and 3 leave mode1.dat and mode3.dat.
            File.WriteAllText(Path.Combine(sDev, "record.sh"), "#!/bin/sh" & vbLf & "echo ""$*"" >> runs.txt; cp ""$3/temp_pat.dat"" ""mode${10}.dat""" & vbLf)
            ' chmod makes the script executable so it can be started as the device program.
            Process.Start("chmod", "+x " & Path.Combine(sDev, "record.sh")).WaitForExit()
            PatientTests.WriteSettings(run, "<Device3><Enabled>True</Enabled><ProgramFile>" & sDev & "\record.sh</ProgramFile><DataPath>" & sDev & "</DataPath></Device3>")
            run.Start("ExportPeriDataAndGdt")
            Assert.Equal(2, File.ReadAllLines(Path.Combine(sDev, "runs.txt")).Length)
            For Each sMode In {"1", "3"}
                Assert.Contains("Muster", Encoding.ASCII.GetString(File.ReadAllBytes(Path.Combine(sDev, "mode" & sMode & ".dat"))))
            Next
            ' Even though the script copied temp_pat.dat away, the file itself must be removed
            ' after both runs.
            Assert.False(File.Exists(Path.Combine(sDev, "temp_pat.dat")))
        End Using
    End Sub

    <Fact>
    Public Sub UnitExportCreatesThePatientOnTheUnitAndSendsItsExamination()
        ' The bitmap laid out as the import from the unit writes it: names and birth date, the print
        ' buffer, then the unit's seven blocks, its examination line at 16. The import leaves 0 in
        ' print-buffer byte 7, the flag the export needs to send an examination; the test sets it to 1.
        Dim bitmap(64 + 256 + 7 * 256 - 1) As Byte
        ' The layout is 64 + 256 + 7 × 256 = 2112 bytes. Byte 71 is print-buffer byte 7, and the
        ' examination line starts at 64 + 256 + 16 = 336, offset 16 of the first block.
        bitmap(64 + 7) = 1
        Encoding.ASCII.GetBytes("E;2024-03-14 10:20:30;1;1").CopyTo(bitmap, 64 + 256 + 16)
        Using run As New ProgramRun
            MakePatientWithExam(run, bitmap)
            Dim sUnit As String = run.FilePath("unit.txt")
            ' The unit numbers a new patient as the highest number plus one, so the exported
            ' patient becomes 384. Its low byte, 384 Mod 256 = 128, is the case the second start
            ' covers.
            File.WriteAllLines(sUnit, {"P;383;Kurz;Karl;1955-04-03"})
            PatientTests.WriteSettings(run, "<Communication><SerialPort>USB PARK</SerialPort></Communication>")
            ' PDM_USBUNIT in the run's environment makes the emulated unit read and write this
            ' file; without it, no unit is found.
            run.Variables("PDM_USBUNIT") = sUnit
            run.Start("ExportToUnit")
            ' Sent again, the patient and its examination are found on the unit and not added twice,
            ' also where the low byte of its number is 128 or more.
            run.Start("ExportToUnit")
            ' No message may have been shown. The unit file must hold exactly three lines after
            ' both exports, with the examination line right after its patient and nothing added a
            ' second time.
            Assert.Equal("", run.Messages())
            Assert.Equal({"P;383;Kurz;Karl;1955-04-03", "P;384;Muster;Max;1961-02-03", "E;2024-03-14 10:20:30;1;1"}, File.ReadAllLines(sUnit))
        End Using
    End Sub

    <Fact>
    Public Sub SerialUnitExportSendsBothPatientsWithTheirExaminations()
        Using run As New ProgramRun
            WriteTwoPatients(run.FilePath("SOURCE"))
            ' DataSettings is extended with setting-path and value pairs: the source folder for
            ' import and export, export format 0, and a serial port path inside the run's folder.
            WriteSettings(run, DataSettings(run).Concat({"ImportExport/ImportExportFolder", run.FilePath("SOURCE"), "ImportExport/ExportFormat", "0", "Communication/SerialPort", run.FilePath("ttyS0")}).ToArray())
            run.Start("ImportFolder")
            ' The unit file is written after the import and holds only patient 4. In the expected
            ' file the two patients sent become 5 and 6, each followed by its examination lines.
            File.WriteAllLines(run.FilePath("unit.txt"), {"P;4;Kurz;Karl;1955-04-03"})
            RunWithSerialUnit(run, run.FilePath("ttyS0"), "ExportAllToSerialUnit")
            Assert.Equal({"P;4;Kurz;Karl;1955-04-03", "P;5;Berg;Bernd;1972-07-01", "E;2024-05-01 10:01:00;1",
                          "P;6;Adler;Anna;1961-03-02", "E;2024-05-01 10:01:00;1", "E;2024-05-02 10:02:00;0"}, File.ReadAllLines(run.FilePath("unit.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub MailFromTheExportAndCtrlClickStopAtTheLicenceAndSendByMapiAndSmtp()
        Using run As New ProgramRun
            MakePatientWithExam(run)
            File.Copy(Path.Combine(ProgramRun.BuildFolder, "ocu32ext.exe"), run.FilePath("ocu32ext.exe"))
            ' The SMTP server runs from the build folder and stores mails in the run's mails
            ' folder. Its first output line must say it is listening before the program starts.
            Dim server As Process = Process.Start(New ProcessStartInfo("mono", "SmtpServer.exe """ & run.FilePath("mails") & """ 90 pdm secret") With {
                .WorkingDirectory = ProgramRun.BuildFolder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True})
            Assert.StartsWith("SmtpServer: listening", server.StandardOutput.ReadLine())
            Try
                run.Start("ExportByMail")
            Finally
                ' The server is stopped in Finally by writing stop to its input, so it ends even
                ' when the scenario throws; if it has not exited after 10 seconds, it is killed.
                server.StandardInput.WriteLine("stop")
                If Not server.WaitForExit(10000) Then server.Kill()
            End Try
            Dim sU12 As String = Directory.GetFiles(run.FilePath("tmp_file"), "*.U12").Single()
            ' The mail helper names each outbox folder by a timestamp down to milliseconds, so
            ' sorting by name gives the order the mails were made. The first mail carries the
            ' patient's name and the second the file list with the U12 path.
            Dim sOutboxes() As String = Directory.GetDirectories(run.FilePath("outbox")).OrderBy(Function(s) s).ToArray()
            Assert.Equal(2, sOutboxes.Length)
            Assert.Contains("Muster, Max", File.ReadAllText(Path.Combine(sOutboxes(0), "message.txt")))
            Assert.Contains("following files:" & vbCrLf & vbCrLf & sU12, File.ReadAllText(Path.Combine(sOutboxes(1), "message.txt")))
            For Each sOutbox In sOutboxes
                ' Every outbox must hold a byte-identical copy of the U12 file, saved under the
                ' same file name.
                Assert.Equal(File.ReadAllBytes(sU12), File.ReadAllBytes(Path.Combine(sOutbox, Path.GetFileName(sU12))))
            Next
            ' Exactly one .eml file must have arrived over SMTP. It must be addressed to a local
            ' recipient, name the patient and attach the U12 under its file name.
            Dim sMail As String = File.ReadAllText(Directory.GetFiles(run.FilePath("mails"), "*.eml").Single())
            Assert.Contains("To: doctor@localhost", sMail)
            Assert.Contains("Muster, Max", sMail)
            Assert.Contains("filename=" & Path.GetFileName(sU12), sMail)
        End Using
    End Sub

    <Fact>
    Public Sub MinetiaExportWritesAnonymousU12AndStopsAtTheLicence()
        Using run As New ProgramRun
            MakePatientWithExam(run)
            run.Start("ExportMinetia")
            ' Exactly one U12 file must be written to the minetia folder, with count 2 in its
            ' header, the placeholder patient and no real last name.
            Dim sU12 As String = Encoding.ASCII.GetString(File.ReadAllBytes(Directory.GetFiles(run.FilePath("minetia"), "*.U12").Single()))
            Assert.StartsWith("2" & vbLf & "TOPO.DAT\", sU12.Replace(vbCr, ""))
            Assert.Contains("000000_Patient", sU12)
            Assert.DoesNotContain("Muster", sU12)
        End Using
    End Sub

End Class
