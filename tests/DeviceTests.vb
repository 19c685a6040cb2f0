Imports System.IO
Imports Xunit

''' <summary>Devices and the programs that call this one.</summary>
Public Class DeviceTests

    ''' <summary>go.xml with device 3 ("Topo") run by the device stand-in in dev/, and more
    ''' settings.</summary>
    Friend Shared Sub SetDevice(run As ProgramRun, Optional sMore As String = "")
        ' The device program is copied into a dev folder inside the run's own folder, so each test
        ' starts its own copy and keeps its hand-over files apart from other runs.
        Dim sDev As String = run.FilePath("dev")
        Directory.CreateDirectory(sDev)
        File.Copy(Path.Combine(ProgramRun.BuildFolder, "Device.exe"), Path.Combine(sDev, "Device.exe"))
        ' sMore is appended after the Device3 element, so callers add further sections
        ' (ImportExport, Interfaces, a second device) beside it. The text DEVICE=3 in the
        ' command-line parameter is what other tests replace to change the device type.
        PatientTests.WriteSettings(run, "<Device3><Enabled>True</Enabled><ProgramFile>" & sDev & "/Device.exe</ProgramFile><DataPath>" & sDev &
            "</DataPath><CommandlineParameter>DEVICE=3</CommandlineParameter></Device3>" & sMore)
    End Sub

    ''' <summary>Rows of a table in catalog.mdb (an SQLite file here).</summary>
    Friend Shared Function Count(run As ProgramRun, sTable As String) As Integer
        ' The table name is put into the SQL text unquoted, so it must be a plain identifier.
        ' sqlite3 runs in the run's folder, which is where the relative name catalog.mdb is found.
        Dim info As New ProcessStartInfo("sqlite3", "catalog.mdb ""SELECT COUNT(*) FROM " & sTable & """") With {
            .WorkingDirectory = run.Folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            ' sqlite3 prints the count followed by a line break; Trim removes the break so CInt
            ' can parse the number. If the query fails, standard output is empty and CInt throws.
            Return CInt(p.StandardOutput.ReadToEnd().Trim())
        End Using
    End Function

    <Fact>
    Public Sub DeviceRunMergesItsNewExaminationIntoFileTableAndList()
        Using run As New ProgramRun
            SetDevice(run)
            run.Start("StartDeviceThreeWays")
            ' The count is read from the database file itself, not from the program's list. The
            ' audit log must record both the patient and the examination being viewed.
            Assert.Equal(3, Count(run, "tblExamination"))
            Assert.Contains("patient viewed", run.AuditLog())
            Assert.Contains("examination viewed", run.AuditLog())
            ' The hand-over file temp_pat.dat must no longer be in the device's data folder after
            ' the run, and the second line of GO_CALL.NFO must hold the device number 3 from
            ' go.xml.
            Assert.False(File.Exists(run.FilePath("dev/temp_pat.dat")))
            Assert.Equal("3", File.ReadAllLines(run.FilePath("dev/GO_CALL.NFO"))(1))
            ' The device program's third recorded argument is expected to end in .BMP.
            Assert.EndsWith(".BMP", File.ReadAllLines(run.FilePath("dev/args.txt"))(2))
        End Using
    End Sub

    <Fact>
    Public Sub AutoExportTakesTheNewExaminationWithItsPicture()
        Using run As New ProgramRun
            SetDevice(run, "<ImportExport><AutoExportEnabled>True</AutoExportEnabled><AutoExportFolder>" & run.FilePath("auto") & "</AutoExportFolder></ImportExport>")
            ' Only the command-line parameter changes from DEVICE=3 to DEVICE=24; the Enabled flag
            ' and both paths written by SetDevice stay the same.
            File.WriteAllText(run.FilePath("go.xml"), File.ReadAllText(run.FilePath("go.xml")).Replace("DEVICE=3", "DEVICE=24"))
            run.Start("StartDeviceOnce")
            ' The auto-export folder must hold exactly one bitmap and exactly one DAT file of 1024
            ' + 256 bytes. Single fails if there are no such files or several.
            Assert.Single(Directory.GetFiles(run.FilePath("auto/TOPO.BMP")))
            Assert.Equal(1024 + 256, New FileInfo(Directory.GetFiles(run.FilePath("auto/TOPO.DAT")).Single()).Length)
        End Using
    End Sub

    <Fact>
    Public Sub CallAllStopsAfterThePatientRunningWhenQuitIsPressed()
        Using run As New ProgramRun
            SetDevice(run)
            run.Start("CallAllCancelled")
            ' Exactly one "examinations created" entry may appear in the audit log, which shows
            ' that the call-all run ended after the patient in progress.
            Assert.Single(Text.RegularExpressions.Regex.Matches(run.AuditLog(), "examinations created"))
        End Using
    End Sub

    <Fact>
    Public Sub GdtOrderSelectsOrCreatesThePatientAndStartsTheDevice()
        Using run As New ProgramRun
            Directory.CreateDirectory(run.FilePath("gdt"))
            SetDevice(run, "<Interfaces><GDTinputPath>" & run.FilePath("gdt") & "</GDTinputPath><GDTenabled>True</GDTenabled></Interfaces>")
            run.Start("GdtInbox")
            ' The GDT input folder is created before the run starts. Two patient rows and two
            ' "examinations created" entries are expected after the inbox has been processed.
            Assert.Equal(2, Count(run, "tblPatient"))
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(run.AuditLog(), "examinations created").Count)
        End Using
    End Sub

    <Fact>
    Public Sub Hl7OrderCreatesThePatientAndIsAnswered()
        Using run As New ProgramRun
            Directory.CreateDirectory(run.FilePath("hl7in"))
            Directory.CreateDirectory(run.FilePath("hl7out"))
            SetDevice(run, "<Interfaces><HL7inputPath>" & run.FilePath("hl7in") & "</HL7inputPath><HL7outputPath>" & run.FilePath("hl7out") &
                      "</HL7outputPath><HL7enabled>True</HL7enabled></Interfaces>")
            run.Start("Hl7Inbox")
            Assert.Equal(2, Count(run, "tblPatient"))
            ' All replies in the HL7 output folder are joined before the check, so the ORU^R01
            ' segment with control id CTRL2 may be in either of the two files.
            Dim replies As String() = Directory.GetFiles(run.FilePath("hl7out"))
            Assert.Equal(2, replies.Length)
            Assert.Contains("|ORU^R01|CTRL2|P|2.3|", String.Concat(replies.Select(AddressOf File.ReadAllText)))
        End Using
    End Sub

    ''' <summary>Runs the program where it ends itself inside Load (default.pat naming a device,
    ''' :DOBACKUP, :RESTORE). Mono's Application.Run then shows the form that Application.Exit has
    ''' disposed (ObjectDisposedException); the program's work is done by then.</summary>
    Private Shared Sub RunEndingInLoad(run As ProgramRun, sScenario As String, ParamArray args() As String)
        ' Record.Exception returns the exception instead of failing the test. Only an
        ' ObjectDisposedException is tolerated, and a run that throws nothing also passes.
        Dim ex As Exception = Record.Exception(Sub() run.Start(sScenario, args))
        If ex IsNot Nothing Then Assert.Contains("ObjectDisposedException", ex.Message)
    End Sub

    ''' <summary>default.pat for Default, Dora beside the exe, a start, and the answer in return.pat.</summary>
    Private Shared Function DefaultPat(run As ProgramRun, iDevice As Integer, Optional sCommand As String = "", Optional sArgs As String = "",
                                       Optional sDOB As String = "05061955", Optional sScenario As String = "Nothing_") As String
        File.WriteAllText(run.FilePath("default.pat"), String.Join(vbCrLf, {"Default", "Dora", sDOB, "ID55", iDevice.ToString, "", "", "", "", "", "", "F", "", sCommand, sArgs}) & vbCrLf)
        ' return.pat is deleted first so the text read at the end can only come from this run. The
        ' program must also consume default.pat, which is checked to be gone.
        File.Delete(run.FilePath("return.pat"))
        RunEndingInLoad(run, sScenario)
        Assert.False(File.Exists(run.FilePath("default.pat")))
        Return File.ReadAllText(run.FilePath("return.pat"))
    End Function

    <Fact>
    Public Sub DefaultPatStartsTheDeviceAndItsCommandsAnswerInReturnPat()
        Using run As New ProgramRun
            SetDevice(run)
            ' return.pat is split on LF only, so each line may keep a trailing CR. That is why the
            ' first line gets TrimEnd and the second is checked with Contains.
            Dim sLines As String() = DefaultPat(run, 3).Split({vbLf}, StringSplitOptions.None)
            Assert.Equal("Lastname=Default, Firstname=Dora, ID=ID55, DOB=05.06.1955", sLines(0).TrimEnd())
            Assert.Contains(" Device=003 ", sLines(1))
            ' The examination's identifier is the first space-separated word of the second line.
            ' The slot argument is "x", then that identifier with underscores turned into spaces,
            ' then three spaces; for example, 123_45 becomes "x123 45   ".
            Dim sExam As String = sLines(1).Split(" "c)(0)
            Dim sSlot As String = "x" & sExam.Replace("_", " ") & "   "
            Assert.Contains("Result[SYNC]=OK", DefaultPat(run, 0, "SYNC"))
            ' The output path follows the "=" in the EXPORT_U12 command, and the slot selects the
            ' examination. The answer must name the same examination identifier.
            Assert.Contains("Result[EXPORT_U12]=OK, " & sExam, DefaultPat(run, 3, "EXPORT_U12=" & run.FilePath("out.U12"), sSlot))
            ' The U12 text here is compared with CRLF line ends: a count line of 1, then the
            ' TOPO.DAT folder entry.
            Assert.StartsWith("1" & vbCrLf & "TOPO.DAT\", File.ReadAllText(run.FilePath("out.U12")))
            Assert.Contains("Result[DELETE_EXAMS]=OK; 1 EXAMS DELETED", DefaultPat(run, 3, "DELETE_EXAMS", sSlot))
            Assert.Contains("Result[DELETE_PAT]=OK", DefaultPat(run, 3, "DELETE_PAT"))
            ' After DELETE_PAT the patient table must be empty.
            Assert.Equal(0, Count(run, "tblPatient"))
            ' A two-digit year 00 is proposed as 2000, and the proposal is taken.
            Assert.StartsWith("Lastname=Default, Firstname=Dora, ID=ID55, DOB=15.06.2000", DefaultPat(run, 3, sDOB:="150600", sScenario:="ProposedCentury"))
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineScansDevicesBacksUpAndRestores()
        Using run As New ProgramRun, restored As New ProgramRun
            ' Device4 points at Missing.exe, which is never created, and has no Enabled element.
            ' The backup folder is named here but does not exist yet.
            SetDevice(run, "<Device4><ProgramFile>" & run.FilePath("dev") & "/Missing.exe</ProgramFile><DataPath>" & run.FilePath("dev") &
                      "</DataPath></Device4><ImportExport><BackupFolder>" & run.FilePath("backup") & "</BackupFolder></ImportExport>")
            ' Every Enabled True in go.xml is turned to False before the scan, so only the scan
            ' can set the flags. Device3, whose program exists, must come back True and Device4
            ' False.
            File.WriteAllText(run.FilePath("go.xml"), File.ReadAllText(run.FilePath("go.xml")).Replace("<Enabled>True", "<Enabled>False"))
            run.Start("Nothing_", ":SCAN_DEVICES")
            Dim sSettings As String = File.ReadAllText(run.FilePath("go.xml"))
            Assert.Matches("<Device3>\s*<Enabled>True<", sSettings)
            Assert.Matches("<Device4>\s*<Enabled>False<", sSettings)

            run.Start("NewPatient")
            ' The backup folder is created only now, after the scan and just before :DOBACKUP
            ' writes the patient file into it.
            Directory.CreateDirectory(run.FilePath("backup"))
            RunEndingInLoad(run, "Nothing_", ":DOBACKUP")
            Assert.True(File.Exists(run.FilePath("backup/TOPO.DAT/MUSTERMA.UDM")))

            ' The restore runs in a second, separate ProgramRun that reads the first run's backup
            ' folder, so its single patient row can only come from the restore.
            RunEndingInLoad(restored, "ImportOnStart", ":RESTORE", run.FilePath("backup"))
            Assert.Equal(1, Count(restored, "tblPatient"))
        End Using
    End Sub

End Class
