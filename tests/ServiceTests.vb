Imports System.IO
Imports Xunit

''' <summary>Examinations, databases and service functions.</summary>
Public Class ServiceTests

    <Fact>
    Public Sub DeleteExaminationAndColumnsKept()
        ' Both starts share one run and therefore one set of files, so ColumnsKept sees what
        ' DeleteExamAndColumns left behind; the Using block disposes the run at the end.
        Using run = PatientTests.Made()
            run.Start("DeleteExamAndColumns")
            Assert.Contains("Delete the marked examination?", run.Messages())
            ' The audit log has to record a successful deletion, not only the question being
            ' asked.
            Assert.Contains("| examinations deleted | SUCCESS", run.AuditLog())
            run.Start("ColumnsKept")
        End Using
    End Sub

    ''' <summary>Settings of a second database, empty, in db2/.</summary>
    Private Shared Function SecondDatabase(run As ProgramRun) As String
        Dim sDb2 As String = run.FilePath("db2")
        Directory.CreateDirectory(Path.Combine(sDb2, "DATA"))
        ' The empty catalog is copied from the run's files; the BMP folder named in the settings
        ' below is not created.
        File.Copy(run.FilePath("empty.mdb"), Path.Combine(sDb2, "catalog.mdb"))
        ' The returned fragment fills the settings fields with suffix 1, the second database slot,
        ' enabled and pointing into db2.
        Return "<Data><DatabaseName1>Second</DatabaseName1><DatabaseEnabled1>True</DatabaseEnabled1>" &
            "<MainDataFolder1>" & sDb2 & "/DATA</MainDataFolder1><MainBitmapFolder1>" & sDb2 & "/BMP</MainBitmapFolder1>" &
            "<DatabaseFolder1>" & sDb2 & "</DatabaseFolder1></Data>"
    End Function

    <Fact>
    Public Sub DatabasesSwitchedAndWatched()
        Using run = PatientTests.Made()
            Dim sSecond As String = SecondDatabase(run)
            PatientTests.WriteSettings(run, sSecond)
            run.Start("SwitchDatabase")
            ' Switching databases leaves exactly one file in the second database's data folder.
            Assert.Single(Directory.GetFiles(run.FilePath("db2/DATA")))

            ' Master mode: Klein's file is gone before the start. The data folder is named as a
            ' plain path: the default one, made from the exe folder, holds a backslash, which
            ' Mono's folder watcher takes literally.
            Dim sKlein As String = Directory.GetFiles(run.Folder, "*", SearchOption.AllDirectories).Single(
                Function(f) Path.GetDirectoryName(f).EndsWith(".DAT") AndAlso File.ReadAllText(f, Text.Encoding.ASCII).Contains("Klein"))
            ' Deleted before the next start, with master mode on and the data folder set to the
            ' folder that held the file.
            File.Delete(sKlein)
            PatientTests.WriteSettings(run, "<Misc><Mastermode>True</Mastermode></Misc><Data><MainDataFolder>" &
                Path.GetDirectoryName(sKlein) & "</MainDataFolder></Data>")
            run.Start("MasterWatcher")
        End Using
    End Sub

    <Fact>
    Public Sub OrphanedDeviceDataGoesToTheChosenDatabase()
        Using run = PatientTests.Made()
            ' The second database's settings are passed along with the device settings.
            DeviceTests.SetDevice(run, SecondDatabase(run))
            run.Start("OrphanedData")
            ' The orphaned device data ends up as exactly one file in db2/DATA, the second
            ' database's data folder.
            Assert.Single(Directory.GetFiles(run.FilePath("db2/DATA")))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceFunctionsAfterLUS()
        Using run = PatientTests.Made()
            run.Start("ServiceKeys")
            ' Both messages have to appear among the texts the program showed during ServiceKeys.
            Assert.Contains("FileName = ", run.Messages())
            Assert.Contains("Clear IDs of all patients?", run.Messages())
        End Using
    End Sub

    <Fact>
    Public Sub DuplicatesMergedAndListRebuilt()
        Using run = PatientTests.Made()
            run.Start("MergeAndRebuild")
            ' The rebuild question and the "Finished" message both have to appear among the texts
            ' shown during MergeAndRebuild.
            Assert.Contains("Rebuild database?", run.Messages())
            Assert.Contains("Finished", run.Messages())
        End Using
    End Sub

End Class
