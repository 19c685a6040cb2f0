Imports System.IO
Imports Xunit

''' <summary>Settings dialog, go.xml, languages, layout and exit.</summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingsOfEveryTabComeBackAfterRestartAndCancelLeavesGoXml()
        ' Sets up a DCMTK folder with an empty findscu.exe and Device.exe copied as dev3/run.exe
        ' before every tab is saved.
        Using run As New ProgramRun
            Directory.CreateDirectory(run.FilePath("DCMTK"))
            File.WriteAllText(run.FilePath("DCMTK/findscu.exe"), "")
            Directory.CreateDirectory(run.FilePath("dev3"))
            File.Copy(Path.Combine(ProgramRun.BuildFolder, "Device.exe"), run.FilePath("dev3/run.exe"))
            run.Start("SettingsSaveAllTabs")
            Dim sGoXml As String = File.ReadAllText(run.FilePath("go.xml"))
            Assert.Contains("<SMTPPwd>", sGoXml)
            ' The SMTPPwd element must be written, yet the password text must not appear verbatim
            ' anywhere in go.xml.
            Assert.DoesNotContain("Geheim-42!-zwei-Bloecke-lang", sGoXml)
            Assert.True(File.Exists(run.FilePath("clinic/catalog.mdb")))
            ' Cancel must leave go.xml identical, character for character, to the text the first
            ' run saved.
            Check(run, "SettingsReadBackThenCancel")
            Assert.Equal(sGoXml, File.ReadAllText(run.FilePath("go.xml")))
        End Using
    End Sub

    ''' <summary>Runs a checking scenario and makes sure it got to its end (Scenarios.Done).</summary>
    Private Shared Sub Check(run As ProgramRun, sScenario As String)
        ' Each scenario's name is expected in done.txt, so a scenario that stops early makes the
        ' assertion fail.
        run.Start(sScenario)
        Assert.Contains(sScenario, File.ReadAllText(run.FilePath("done.txt")))
    End Sub

    ''' <summary>
    ''' Wraps sBody in an XML declaration, a CRLF and a configuration root; GoXml("&lt;Main/&gt;")
    ''' gives the declaration line followed by
    ''' &lt;configuration&gt;&lt;Main/&gt;&lt;/configuration&gt;.
    ''' </summary>
    Private Shared Function GoXml(sBody As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<configuration>" & sBody & "</configuration>"
    End Function

    <Fact>
    Public Sub SaveKeepsGoXmlBakAndABrokenGoXmlIsRestoredFromIt()
        Using run As New ProgramRun
            Dim sBefore As String = GoXml("<Main><PatientViewOptionItem1>Before</PatientViewOptionItem1></Main>")
            File.WriteAllText(run.FilePath("go.xml"), sBefore)
            run.Start("SettingsSaveComment")
            ' The backup equals go.xml as it was before the save.
            Assert.Equal(sBefore, File.ReadAllText(run.FilePath("go.xml.bak")))
            Assert.Contains("<PatientViewOptionItem1>After<", File.ReadAllText(run.FilePath("go.xml")))
            ' New Byte(99) is 100 zero bytes, which is not readable XML; the next start must fall
            ' back to go.xml.bak and write its content back.
            File.WriteAllBytes(run.FilePath("go.xml"), New Byte(99) {})
            Check(run, "CommentIsBefore")
            Assert.Equal(sBefore, File.ReadAllText(run.FilePath("go.xml")))
            ' Well-formed but without the expected structure: this case must also be repaired from
            ' the backup, with the corrupt-file message shown.
            File.WriteAllText(run.FilePath("go.xml"), "<x/>")
            Check(run, "CommentIsBefore")
            Assert.Contains("Config-File is corrupt. Repairing.", run.Messages())
            Assert.Equal(sBefore, File.ReadAllText(run.FilePath("go.xml")))
        End Using
    End Sub

    <Fact>
    Public Sub TempFolderEqualToADatabaseFolderIsRefusedAtStart()
        Using run As New ProgramRun
            ' The same path serves as temporary folder and as enabled database folder 1, which the
            ' start must reject.
            Dim sShared As String = run.FilePath("shared") & "\TMP_FILE"
            File.WriteAllText(run.FilePath("go.xml"), GoXml("<Data><TempFolder>" & sShared & "</TempFolder><DatabaseFolder1>" & sShared &
                              "</DatabaseFolder1><DatabaseEnabled1>True</DatabaseEnabled1></Data>"))
            run.Start("Nothing_")
            Assert.Contains("Temporary-folder is invalid!", run.Messages())
        End Using
    End Sub

    <Fact>
    Public Sub LanguageFileIsOfferedAndChangesTheWindowTexts()
        Using run As New ProgramRun
            File.Copy(Path.Combine(ProgramRun.BuildFolder, "go.net.l07"), run.FilePath("go.net.l07"))
            run.Start("SettingsChooseLanguage7")
            Check(run, "EndButtonSaysFino")
        End Using
    End Sub

    <Fact>
    Public Sub EndKeepsLayoutAndSettingsAndAuditsTheClose()
        Using run As New ProgramRun
            File.WriteAllText(run.FilePath("go.xml"), GoXml("<Main><PatientViewOptionItem1>Before</PatientViewOptionItem1></Main>"))
            ' Ending after a layout change must audit the close and write go_res.xml and
            ' go_import.xml; two further starts confirm layout and comment survived.
            run.Start("LayoutChangedThenEnd")
            Assert.Contains("PDM closed", run.AuditLog())
            Assert.True(File.Exists(run.FilePath("go_res.xml")))
            Assert.True(File.Exists(run.FilePath("go_import.xml")))
            Check(run, "LayoutIsBack")
            Check(run, "CommentIsBefore")
        End Using
    End Sub

End Class
