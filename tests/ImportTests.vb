Imports System.IO
Imports Xunit

Public Class ImportTests

    <Fact>
    Public Sub FolderImportFillsPatientFilesTablesAndList()
        Using run As New ProgramRun
            Dim sSource As String = run.FilePath("SOURCE")
            WriteTwoPatients(sSource)
            WriteSettings(run, DataSettings(run).Concat({"ImportExport/ImportExportFolder", sSource, "ImportExport/ExportFormat", "0"}).ToArray())
            run.Start("ImportFolder")
            Assert.Equal("2", Sql(run, "SELECT COUNT(*) FROM tblPatient"))
            Assert.Equal("3", Sql(run, "SELECT COUNT(*) FROM tblExamination"))
            Assert.Equal(2, Directory.GetFiles(run.FilePath("DATA")).Length)
        End Using
    End Sub

End Class
