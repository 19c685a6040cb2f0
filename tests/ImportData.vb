Imports System.IO

''' <summary>Input data for the import, backup and control-unit tests, made as the devices make it.</summary>
Friend Module ImportData

    ''' <summary>
    ''' A patient file: the program's own 1024-byte header (TempPat.GeneratePatientFile), then one
    ''' 256-byte one-page record per examination of device 19 (no bitmaps): page count at 6, device
    ''' at 9, eye at 10, day, month and year at 11..13, time at 28..30; at 128 the record of the
    ''' hand-held unit, as the import from it leaves it (eye at 8, date at 22..25, time at 40..42).
    ''' </summary>
    Sub WritePatient(sFolder As String, sFile As String, sLast As String, sFirst As String, dDOB As Date, iExams As Integer, Optional sID As String = "")
        Directory.CreateDirectory(sFolder)
        Dim sPath As String = Path.Combine(sFolder, sFile)
        Global.PatientDataManagement.TempPat.GeneratePatientFile(sPath, 1, sLast, sFirst, sID, "", "", "", "", "", dDOB, 0, 1252)
        Using fs As New FileStream(sPath, FileMode.Append)
            For i = 1 To iExams
                Dim rec(255) As Byte
                rec(6) = 1 : rec(9) = 19 : rec(10) = CByte(i Mod 2 + 1)
                rec(11) = CByte(i) : rec(12) = 5 : rec(13) = 24 : rec(14) = 20
                rec(28) = 10 : rec(29) = CByte(i) : rec(30) = 0
                rec(132) = 1 : rec(136) = CByte(i Mod 2) : rec(150) = CByte(i) : rec(151) = 5 : rec(152) = 2024 Mod 256 : rec(153) = 2024 \ 256
                rec(168) = 10 : rec(169) = CByte(i)
                fs.Write(rec, 0, 256)
            Next
        End Using
    End Sub

    ''' <summary>Two patients (2 and 1 examinations) in sFolder\TOPO.DAT (the case the program writes).</summary>
    Sub WriteTwoPatients(sFolder As String, Optional sPrefix As String = "")
        WritePatient(Path.Combine(sFolder, "TOPO.DAT"), "AAAAAAAA.A61", sPrefix & "Adler", "Anna", #3/2/1961#, 2)
        WritePatient(Path.Combine(sFolder, "TOPO.DAT"), "BBBBBBBB.B72", sPrefix & "Berg", "Bernd", #7/1/1972#, 1)
    End Sub

    ''' <summary>
    ''' Runs the scenario with the serial hand-held unit (stubs/HandheldUnit) on one end of a socat
    ''' pseudo-terminal pair, its records in unit.txt, and the program on the other end, sPort,
    ''' started with the modem-line stand-in (stubs/PtyModemLines).
    ''' </summary>
    Sub RunWithSerialUnit(run As ProgramRun, sPort As String, sScenario As String)
        run.Variables("LD_PRELOAD") = Path.Combine(ProgramRun.BuildFolder, "ptymodemlines.so")
        Using socat = Process.Start("socat", "pty,raw,echo=0,link=" & run.FilePath("unit") & " pty,raw,echo=0,link=" & sPort)
            Dim t0 = Date.Now
            While Not File.Exists(sPort) AndAlso (Date.Now - t0).TotalSeconds < 10
                Threading.Thread.Sleep(50)
            End While
            Using unit = Process.Start("mono", Path.Combine(ProgramRun.BuildFolder, "HandheldUnit.exe") & " " & run.FilePath("unit") & " " & run.FilePath("unit.txt") & " " & run.FilePath("transfer"))
                Try
                    run.Start(sScenario)
                Finally
                    unit.Kill()
                    socat.Kill()
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>A go.xml with the given settings: "Section/Name", value, ...; the rest keeps its default.</summary>
    Sub WriteSettings(run As ProgramRun, ParamArray pairs() As String)
        Dim doc As New XElement("configuration")
        For i = 0 To pairs.Length - 1 Step 2
            Dim parts = pairs(i).Split("/"c)
            Dim section = doc.Element(parts(0))
            If section Is Nothing Then
                section = New XElement(parts(0))
                doc.Add(section)
            End If
            section.Add(New XElement(parts(1), pairs(i + 1)))
        Next
        doc.Save(run.FilePath("go.xml"))
    End Sub

    ''' <summary>The main data folder and bitmap folder the tests name in go.xml.</summary>
    Function DataSettings(run As ProgramRun) As String()
        Return {"Data/MainDataFolder", run.FilePath("DATA"), "Data/MainBitmapFolder", run.FilePath("BMP")}
    End Function

    ''' <summary>One value from catalog.mdb (an SQLite file here), through Debian's sqlite3.</summary>
    Function Sql(run As ProgramRun, sQuery As String) As String
        Dim info As New ProcessStartInfo("sqlite3", run.FilePath("catalog.mdb") & " """ & sQuery & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim s As String = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return s
        End Using
    End Function

    ''' <summary>
    ''' A U12 file as the export writes it: the file count, name and length of each file of
    ''' sFolder\TOPO.DAT, an empty line, the marker line, an empty line, then the files' bytes.
    ''' </summary>
    Sub WriteU12(sFile As String, sFolder As String)
        Dim files() As String = Directory.GetFiles(Path.Combine(sFolder, "TOPO.DAT"))
        Dim head As New Text.StringBuilder(files.Length & vbCrLf)
        For Each f In files
            head.Append("TOPO.DAT\" & Path.GetFileName(f) & vbCrLf & New FileInfo(f).Length & vbCrLf)
        Next
        head.Append(vbCrLf & "Following data is binary:" & vbCrLf & vbCrLf)
        Using fs As New FileStream(sFile, FileMode.Create)
            Dim b() As Byte = Text.Encoding.ASCII.GetBytes(head.ToString())
            fs.Write(b, 0, b.Length)
            For Each f In files
                b = File.ReadAllBytes(f)
                fs.Write(b, 0, b.Length)
            Next
        End Using
    End Sub

End Module
