Imports System.IO
Imports Xunit

''' <summary>Patients and examinations: each starts from three typed-in patients.</summary>
Public Class PatientTests

    ''' <summary>go.xml with these sections.</summary>
    Friend Shared Sub WriteSettings(run As ProgramRun, sSections As String)
        ' sSections goes in unescaped, so it must be well-formed XML. Unlike
        ' ImportData.WriteSettings, no data folders are set here.
        File.WriteAllText(run.FilePath("go.xml"), "<configuration>" & sSections & "</configuration>")
    End Sub

    ''' <summary>A program folder where the three patients of MakePatients were typed in.</summary>
    Friend Shared Function Made() As ProgramRun
        ' The caller owns the returned run and must dispose it, which deletes the folder.
        Dim run As New ProgramRun
        ' The Clear button shows only when starting without a patient is allowed.
        WriteSettings(run, "<Misc><AllowStartupWithoutPatient>True</AllowStartupWithoutPatient></Misc>")
        ' Later Start calls reuse this folder, so the catalog, audit log and messages of
        ' MakePatients carry over into them.
        run.Start("MakePatients")
        Return run
    End Function

    Private Shared Function Count(sLog As String, sEntry As String) As Integer
        ' Counts only successful entries of that kind. Splitting on LF leaves any CR at the line
        ' end, which Contains ignores; three created patients give 3.
        Return sLog.Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("| " & sEntry & " | SUCCESS"))
    End Function

    <Fact>
    Public Sub NewPatientsAreSavedAndAudited()
        Using run = Made()
            Assert.Equal(3, Count(run.AuditLog(), "patient created"))
            Assert.Contains("patient read examination list", run.AuditLog())
            run.Start("RefusedPatients")
            Assert.Contains("Fields should not be empty.", run.Messages())
            Assert.Contains("Date:", run.Messages())
            ' The count is still 3 after RefusedPatients, so none of the refused input was saved.
            Assert.Equal(3, Count(run.AuditLog(), "patient created"))
        End Using
    End Sub

    <Fact>
    Public Sub RenameKeepsTheExaminationsAndDeleteRemovesThePatient()
        Using run = Made()
            run.Start("RenameAndClear")
            Assert.Contains("| patient renamed | SUCCESS | from: Berg, Anna", run.AuditLog())
            ' No examination rows are left without their patient (Berg's old InternalID).
            Const sOrphans As String = "SELECT COUNT(*) FROM tblExamination WHERE InternalID NOT IN (SELECT InternalID FROM tblPatient)"
            Assert.Equal("0", ImportData.Sql(run, sOrphans))
            run.Start("DeletePatient")
            ' Bergmann is the name RenameAndClear gave Berg; the orphan check repeats after the
            ' delete.
            Assert.Contains("| patient deleted | SUCCESS | patient: Bergmann, Anna", run.AuditLog())
            Assert.Equal("0", ImportData.Sql(run, sOrphans))
        End Using
    End Sub

    <Fact>
    Public Sub SearchFindsThePatientsByTheirExaminations()
        Using run = Made()
            ' There are no assertions here; the scenarios check themselves, and Start throws if
            ' either run ends with a nonzero exit code.
            run.Start("LiveSearch")
            run.Start("ExtendedSearch")
        End Using
    End Sub

    <Fact>
    Public Sub ExamDateFilterOfTheList()
        Using run = Made()
            run.Start("ExamFilter")
        End Using
    End Sub

End Class
