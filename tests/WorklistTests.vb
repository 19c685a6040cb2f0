Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Xunit

''' <summary>Worklist, against Debian's dcmtk (wlmscpfs as the worklist server, findscu).</summary>
Public Class WorklistTests

    Private Shared Sub Tool(sFile As String, sArguments As String, Optional sFolder As String = Nothing)
        Using p As Process = Process.Start(New ProcessStartInfo(sFile, sArguments) With {.UseShellExecute = False, .WorkingDirectory = sFolder})
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>The worklist entries of Worklist/*.dump for today, made by dump2dcm, served by
    ''' wlmscpfs on 127.0.0.1 (called AE title MWL_SERVER) for at most 2 minutes; returns its port.</summary>
    Private Shared Function StartServer(run As ProgramRun, ByRef server As Process) As Integer
        Dim sWorklist As String = run.FilePath("wl/MWL_SERVER")
        Directory.CreateDirectory(sWorklist)
        File.WriteAllText(Path.Combine(sWorklist, "lockfile"), "")
        Dim latin1 As Encoding = Encoding.GetEncoding(28591)
        For Each sDump In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Worklist"), "*.dump")
            Dim sText As String = run.FilePath(Path.GetFileName(sDump) & ".txt")
            File.WriteAllText(sText, File.ReadAllText(sDump, latin1).Replace("YYYYMMDD", Date.Now.ToString("yyyyMMdd")), latin1)
            Tool("dump2dcm", sText & " " & Path.Combine(sWorklist, Path.GetFileNameWithoutExtension(sDump) & ".wl"))
        Next
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim iPort As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        server = Process.Start(New ProcessStartInfo("timeout", "120 wlmscpfs -s -csk -dfp " & run.FilePath("wl") & " " & iPort) With {.UseShellExecute = False})
        For i = 1 To 50
            Try
                Using c As New TcpClient("127.0.0.1", iPort)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return iPort
    End Function

    ''' <summary>The dcmtk folder beside the exe leads to Debian's findscu (the program asks for
    ''' both DCMTK and dcmtk); go.xml: device 3 (DeviceTests.SetDevice) for station AE title TOPO,
    ''' its ProgramFile given again with a backslash so that the program finds its folder, started
    ''' by the worklist, and the query at 127.0.0.1.</summary>
    Private Shared Sub SetWorklist(run As ProgramRun, iPort As Integer)
        Directory.CreateDirectory(run.FilePath("dcmtk"))
        Tool("ln", "-s /usr/bin/findscu findscu.exe", run.FilePath("dcmtk"))
        Tool("ln", "-s dcmtk DCMTK", run.Folder)
        DeviceTests.SetDevice(run, "<Device3><ProgramFile>" & run.FilePath("dev") & "\Device.exe</ProgramFile><AETitle>TOPO</AETitle></Device3>" &
            "<Interfaces><MWLstartScheduledAETitle>True</MWLstartScheduledAETitle></Interfaces><DCMTK><MWLenabled>True</MWLenabled>" &
            "<findscuArguments>-W 127.0.0.1 " & iPort & " -aec MWL_SERVER -aet PDM -k ScheduledProcedureStepSequence[0].Modality=OT " &
            "-k ScheduledProcedureStepSequence[0].ScheduledStationAETitle=TOPO -k SpecificCharacterSet -k PatientsBirthDate -k PatientsSex " &
            "-k ScheduledProcedureStepSequence</findscuArguments></DCMTK>")
    End Sub

    <Fact>
    Public Sub WorklistEntryBecomesThePatientAndItsDeviceStarts()
        Using run As New ProgramRun
            Dim server As Process = Nothing
            Try
                SetWorklist(run, StartServer(run, server))
                run.Start("WorklistEntryTakenTwice")
            Finally
                If server IsNot Nothing Then Tool("kill", CStr(server.Id))
            End Try
            Assert.Equal(1, DeviceTests.Count(run, "tblPatient"))
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(run.AuditLog(), "examinations created \| SUCCESS \| patient: Berger, Anna, MWL1001, 1970-05-12").Count)
            Assert.Contains("""(0008,0050)=ACC1001""", File.ReadAllText(run.FilePath("dev/MWLDCM.nfo")))
        End Using
    End Sub

End Class
