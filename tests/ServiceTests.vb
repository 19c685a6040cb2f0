Imports System.IO
Imports Xunit

''' <summary>Examinations, databases and service functions (J9 to J11).</summary>
Public Class ServiceTests

    Private Shared Function Made() As ProgramRun
        Dim run As New ProgramRun
        PatientTests.WriteSettings(run, "<Misc><AllowStartupWithoutPatient>True</AllowStartupWithoutPatient></Misc>")
        run.Start("MakePatients")
        Return run
    End Function

    <Fact>
    Public Sub DeleteExaminationAndColumnsKept()
        Using run = Made()
            run.Start("DeleteExamAndColumns")
            Assert.Contains("Delete the marked examination?", run.Messages())
            Assert.Contains("| examinations deleted | SUCCESS", run.AuditLog())
            run.Start("ColumnsKept")
        End Using
    End Sub

End Class
