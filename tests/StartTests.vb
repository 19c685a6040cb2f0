Imports System.IO
Imports Xunit

Public Class StartTests

    <Fact>
    Public Sub FirstStartMakesCatalogAndAuditsOpenAndClose()
        Using run As New ProgramRun
            run.Start("Nothing_")
            ' A first start with no catalog.mdb must create it and audit both opening and closing.
            Assert.True(File.Exists(run.FilePath("catalog.mdb")))
            Assert.Contains("PDM opened", run.AuditLog())
            Assert.Contains("PDM closed", run.AuditLog())
        End Using
    End Sub

    <Fact>
    Public Sub FirstStartRebuildsTheDatabaseFromThePatientFiles()
        Using run As New ProgramRun
            run.Start("NewPatient")
            ' Removing the database after a patient was made lets the next start rebuild it from
            ' the patient files.
            File.Delete(run.FilePath("catalog.mdb"))
            run.Start("ListHasMuster")
        End Using
    End Sub

End Class
