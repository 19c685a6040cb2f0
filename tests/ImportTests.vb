Imports System.IO
Imports Xunit

''' <summary>
''' Each test drives the program through a named scenario in a fresh program folder, then checks the
''' results in catalog.mdb (read through sqlite3) and in the data and source folders.
''' </summary>
Public Class ImportTests

    ''' <summary>
    ''' WriteSettings rewrites go.xml whole on every call, so each call must pass every pair it
    ''' needs again. Earlier pairs, such as a previous import folder, are dropped.
    ''' </summary>
    Private Shared Sub Settings(run As ProgramRun, ParamArray more() As String)
        WriteSettings(run, DataSettings(run).Concat({"ImportExport/ExportFormat", "0"}).Concat(more).ToArray())
    End Sub

    <Fact>
    Public Sub FolderImportFillsPatientFilesTablesAndList()
        Using run As New ProgramRun
            Dim sSource As String = run.FilePath("SOURCE")
            WriteTwoPatients(sSource)
            Settings(run, "ImportExport/ImportExportFolder", sSource)
            run.Start("ImportFolder")
            ' GROUP_CONCAT over the ordered subquery gives the last names in sorted order, so both
            ' patients must have been entered exactly once.
            Assert.Equal("Adler,Berg", Sql(run, "SELECT GROUP_CONCAT(LastName) FROM (SELECT LastName FROM tblPatient ORDER BY 1)"))
            ' WriteTwoPatients gives Adler 2 examinations and Berg 1, so 2 + 1 = 3.
            Assert.Equal("3", Sql(run, "SELECT COUNT(*) FROM tblExamination"))
            Assert.Equal(2, Directory.GetFiles(run.FilePath("DATA")).Length)
            ' A plain folder import leaves the source file in place; only the second scenario
            ' removes it.
            Assert.True(File.Exists(run.FilePath("SOURCE/TOPO.DAT/AAAAAAAA.A61")))

            ' Second import: Adler again with another ID and a third examination, and Cramer; search,
            ' Ignore ID (Adler is merged, not added) and Remove source.
            Directory.Delete(sSource, True)
            ' WritePatient's records depend only on their index, so Adler's first two examinations
            ' match the ones already imported. Only the third is new, which is why Adler must end
            ' with 3 examinations rather than 5.
            WritePatient(Path.Combine(sSource, "TOPO.DAT"), "AAAAAAAA.A61", "Adler", "Anna", #3/2/1961#, 3, "X2")
            WritePatient(Path.Combine(sSource, "TOPO.DAT"), "CCCCCCCC.C80", "Cramer", "Carl", #1/5/1980#, 1)
            run.Start("ImportSearchIgnoreIdRemoveSource")
            ' The three patients are Adler, Berg and Cramer. A fourth row would mean Adler was
            ' added again because of the new ID.
            Assert.Equal("3", Sql(run, "SELECT COUNT(*) FROM tblPatient"))
            Assert.Equal("3", Sql(run, "SELECT COUNT(*) FROM tblExamination e JOIN tblPatient p ON e.InternalID = p.InternalID WHERE p.LastName = 'Adler'"))
            Assert.Empty(Directory.GetFiles(run.FilePath("SOURCE/TOPO.DAT")))

            ' Third import: Adler's new fourth examination alone; the first, changed in the source but
            ' not chosen, stays as it was.
            WritePatient(Path.Combine(sSource, "TOPO.DAT"), "AAAAAAAA.A61", "Adler", "Anna", #3/2/1961#, 4, "X2")
            ' The first examination record starts right after the 1024-byte header. WritePatient
            ' leaves offset 7 of every record at zero, so setting it to 1 changes that examination
            ' in the source.
            Dim bytes As Byte() = File.ReadAllBytes(run.FilePath("SOURCE/TOPO.DAT/AAAAAAAA.A61"))
            bytes(1024 + 7) = 1
            File.WriteAllBytes(run.FilePath("SOURCE/TOPO.DAT/AAAAAAAA.A61"), bytes)
            run.Start("ImportOneExam")
            ' Three examinations were there before, so a count of 4 shows exactly one was added by
            ' ImportOneExam.
            Assert.Equal("4", Sql(run, "SELECT COUNT(*) FROM tblExamination e JOIN tblPatient p ON e.InternalID = p.InternalID WHERE p.LastName = 'Adler'"))
        End Using
    End Sub

    <Fact>
    Public Sub U12AndCsvFilesAreUnpackedAndImported()
        Using run As New ProgramRun
            ' The patients under EXPORT serve only as the content that WriteU12 packs into
            ' SOURCE.U12.
            WriteTwoPatients(run.FilePath("EXPORT"))
            WriteU12(run.FilePath("SOURCE.U12"), run.FilePath("EXPORT"))
            Settings(run)
            run.Start("ImportU12")
            ' The U12's two patients bring 2 + 1 examinations.
            Assert.Equal("3", Sql(run, "SELECT COUNT(*) FROM tblExamination"))
        End Using
        ' A second fresh folder keeps the CSV result apart from the U12 rows.
        Using run As New ProgramRun
            File.WriteAllText(run.FilePath("LIST.CSV"), "Last name;First name;PAT-ID;D.O.Birth;Sex" & vbCrLf &
                              "Dorn;Dana;D1;04/05/1950;female" & vbCrLf & "Eck;Emil;E1;06/07/1960;male" & vbCrLf & "Nobirth;Nina;N1;;female" & vbCrLf)
            Settings(run)
            run.Start("ImportCsv")
            ' Only Dorn and Eck are expected, so the row with an empty birth date is not entered.
            ' The Sex column comes out as 2 for female and 1 for male.
            Assert.Equal("Dorn|D1|2,Eck|E1|1", Sql(run, "SELECT GROUP_CONCAT(x) FROM (SELECT LastName || '|' || ExternalID || '|' || Sex AS x FROM tblPatient ORDER BY 1)"))
        End Using
    End Sub

    <Fact>
    Public Sub ZipSourceStopsAtTheLicenceRefusal()
        Using run As New ProgramRun
            ' There is no assertion after this; Start throws when the program's exit code is not
            ' 0, so the scenario's own checks decide the test.
            File.WriteAllBytes(run.FilePath("SOURCE.ZIP"), {&H50, &H4B, 5, 6})
            Settings(run)
            run.Start("ImportZipRefused")
        End Using
    End Sub

    <Fact>
    Public Sub UsbUnitListsDeletesWithDelAndImports()
        Using run As New ProgramRun
            Dim sUnit As String = run.FilePath("unit.txt")
            ' Each P line opens a patient and the E lines after it are that patient's
            ' examinations: two for Kurz, one for Lang.
            File.WriteAllLines(sUnit, {"P;1;Kurz;Karl;1955-04-03", "E;2024-05-06 07:08:09;1;3", "E;2024-05-07 08:09:10;0;1",
                                       "P;26;Lang;Lisa;1966-11-12", "E;2024-05-08 09:10:11;1;2"})
            Settings(run, "Communication/SerialPort", "USB PARK")
            ' Variables is copied into the environment of every later Start, so the unit stays
            ' visible until it is removed.
            run.Variables("PDM_USBUNIT") = sUnit
            run.Start("ImportUsbUnit")
            ' "2,1" matches the examination counts of Kurz and Lang in unit.txt.
            Assert.Equal("2,1", File.ReadAllText(run.FilePath("listed.txt")))
            ' Lang was deleted from the unit's file with Del before the import, so only Kurz is
            ' imported, with his two examinations.
            Assert.DoesNotContain("Lang", File.ReadAllText(sUnit))
            Assert.Equal("Kurz", Sql(run, "SELECT LastName FROM tblPatient"))
            Assert.Equal("2", Sql(run, "SELECT COUNT(*) FROM tblExamination"))

            ' Without the unit the program says so and lists nothing.
            run.Variables.Remove("PDM_USBUNIT")
            run.Start("ImportUsbUnit")
            Assert.Contains("Be sure that the device is connected to the PC.", run.Messages())
            Assert.Equal("0", File.ReadAllText(run.FilePath("listed.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub BulkImportTakesEverySubfolder()
        Using run As New ProgramRun
            WriteTwoPatients(run.FilePath("BULK/P1"))
            WritePatient(run.FilePath("BULK/P2/TOPO.DAT"), "CCCCCCCC.C80", "Cramer", "Carl", #1/5/1980#, 1)
            Directory.CreateDirectory(run.FilePath("BULK/EMPTY"))
            Settings(run, "ImportExport/ImportExportFolder", run.FilePath("BULK"))
            run.Start("BulkImport")
            ' There is one patient file per patient from P1 and P2; the empty subfolder adds none
            ' and does not fail the run.
            Assert.Equal(3, Directory.GetFiles(run.FilePath("DATA")).Length)
        End Using
    End Sub

    <Fact>
    Public Sub AutomaticImportTakesWaitingDataAndRemovesIt()
        Using run As New ProgramRun
            WriteTwoPatients(run.FilePath("AUTO"))
            Settings(run, "Interfaces/CorvisAutoImportPath", run.FilePath("AUTO"), "Interfaces/CorvisAutoImportEnable", "True",
                     "Interfaces/CorvisAutoImportRemoveSource", "True")
            run.Start("AutoImport")
            Assert.Equal("3", Sql(run, "SELECT COUNT(*) FROM tblExamination"))
            ' Remove source empties the waiting folder once its 2 + 1 examinations are in.
            Assert.Empty(Directory.GetFiles(run.FilePath("AUTO/TOPO.DAT")))
        End Using
    End Sub

    <Fact>
    Public Sub BackupSavesAllAndRestoreBringsItBack()
        Using run As New ProgramRun
            WriteTwoPatients(run.FilePath("SOURCE"))
            Directory.CreateDirectory(run.FilePath("SAVE"))
            Settings(run, "ImportExport/ImportExportFolder", run.FilePath("SOURCE"))
            run.Start("ImportFolder")
            ' The rewrite replaces SOURCE with SAVE as the folder the backup writes to.
            Settings(run, "ImportExport/ImportExportFolder", run.FilePath("SAVE"))
            run.Start("BackupAll")
            Assert.Equal(2, Directory.GetFiles(run.FilePath("SAVE/TOPO.DAT")).Length)

            ' A fresh program folder restores the backup: tables and list.
            Using run2 As New ProgramRun
                ' run2's catalog starts without patients, so all 3 examinations must come back
                ' from SAVE.
                WriteSettings(run2, DataSettings(run2).Concat({"ImportExport/ImportExportFolder", run.FilePath("SAVE")}).ToArray())
                run2.Start("BackupRestore")
                Assert.Equal("3", Sql(run2, "SELECT COUNT(*) FROM tblExamination"))
            End Using
            ' The first patient that the folder lists is in the database with its file gone, so the
            ' restore skips it; the examinations of the one listed after it are still entered.
            Using run2 As New ProgramRun
                ' GetFiles keeps the folder's own order, so sListed(1) is whichever file the
                ' folder lists second, not a sorted choice.
                Dim sListed As String() = New DirectoryInfo(run.FilePath("SAVE/TOPO.DAT")).GetFiles().Select(Function(f) f.Name).ToArray()
                ' The copied catalog still holds both patients, while run2's DATA folder is empty.
                File.Copy(run.FilePath("catalog.mdb"), run2.FilePath("catalog.mdb"))
                Sql(run2, "DELETE FROM tblPatient WHERE FileName = '" & sListed(1) & "'")
                WriteSettings(run2, DataSettings(run2).Concat({"ImportExport/ImportExportFolder", run.FilePath("SAVE")}).ToArray())
                run2.Start("BackupRestore")
                ' The expected count equals the examinations of the patient whose row was deleted:
                ' 2 for Adler, 1 for Berg.
                Assert.Equal(If(sListed(1).StartsWith("ADLER"), "2", "1"), Sql(run2, "SELECT COUNT(*) FROM tblExamination"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SerialHandheldUnitTransfersAllPatients()
        Using run As New ProgramRun
            File.WriteAllLines(run.FilePath("unit.txt"), {"P;1;Kurz;Karl;1955-04-03", "E;2024-05-06 07:08:09;1", "E;2024-05-07 08:09:10;0",
                                                          "P;2;Lang;Lisa;1966-11-12", "E;2024-05-08 09:10:11;1"})
            ' The port path is the socat link that RunWithSerialUnit creates for the program's end
            ' of the pair.
            Settings(run, "Communication/SerialPort", run.FilePath("ttyUSB0"))
            RunWithSerialUnit(run, run.FilePath("ttyUSB0"), "ImportSerialUnit")
            ' Ordering by the built string sorts by birth date, then name, then the ISO
            ' examination time. That gives Kurz's two examinations before Lang's.
            Assert.Equal("1955-04-03 Kurz 2024-05-06 07:08:09,1955-04-03 Kurz 2024-05-07 08:09:10,1966-11-12 Lang 2024-05-08 09:10:11",
                         Sql(run, "SELECT GROUP_CONCAT(x) FROM (SELECT date(p.DateOfBirth) || ' ' || p.LastName || ' ' || e.DateOfExam AS x FROM tblExamination e JOIN tblPatient p ON e.InternalID = p.InternalID ORDER BY 1)"))
        End Using
    End Sub

End Class
