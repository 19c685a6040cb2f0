Imports System.IO

''' <summary>A fresh program folder, and runs of the program in it through Launcher.</summary>
Public Class ProgramRun
    Implements IDisposable

    ''' <summary>The tests' build folder: the program, the stand-ins and the test data.</summary>
    Public Shared ReadOnly BuildFolder As String = Path.GetDirectoryName(New Uri(GetType(ProgramRun).Assembly.CodeBase).LocalPath)

    Public ReadOnly Folder As String
    ''' <summary>Environment variables of the program's runs (stand-ins' files, the modem-line preload).</summary>
    Public ReadOnly Variables As New Dictionary(Of String, String)

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "pdmtest_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Folder)
        For Each sFile In {"PatientDataManagement.exe", "PatientDataManagement.pdb", "empty.mdb", "PatientDataManagement.Tests.exe", "xunit.assert.dll"}
            File.Copy(Path.Combine(BuildFolder, sFile), Path.Combine(Folder, sFile))
        Next
        ' Mono's WinForms can throw from a form's finalizer after the program has ended (GDI+
        ' InvalidParameter in a layout); the old policy keeps that from failing a finished run.
        File.WriteAllText(FilePath("PatientDataManagement.Tests.exe.config"), "<configuration><runtime><legacyUnhandledExceptionPolicy enabled=""1""/></runtime></configuration>")
    End Sub

    Public Function FilePath(sName As String) As String
        Return Path.Combine(Folder, sName)
    End Function

    Public Function AuditLog() As String
        If Not File.Exists(FilePath("auditlog.txt")) Then Return ""
        Return File.ReadAllText(FilePath("auditlog.txt"))
    End Function

    ''' <summary>The texts of the message boxes the program showed (Launcher answers them).</summary>
    Public Function Messages() As String
        If Not File.Exists(FilePath("messages.txt")) Then Return ""
        Return File.ReadAllText(FilePath("messages.txt"))
    End Function

    ''' <summary>Starts the program with these arguments and runs the scenario in its main window.</summary>
    Public Sub Start(sScenario As String, ParamArray args() As String)
        Dim info As New ProcessStartInfo("mono", "--debug PatientDataManagement.Tests.exe " & String.Join(" ", args)) With {
            .WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardError = True}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("PDM_SCENARIO") = sScenario
        For Each variable In Variables
            info.EnvironmentVariables(variable.Key) = variable.Value
        Next
        Using p As Process = Process.Start(info)
            Dim sError = p.StandardError.ReadToEndAsync()
            If Not p.WaitForExit(120000) Then
                p.Kill()
                Throw New TimeoutException("the program did not end")
            End If
            If p.ExitCode <> 0 Then Throw New Exception(sError.Result)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

End Class
