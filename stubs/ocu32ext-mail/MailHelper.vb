' Stand-in for the mail helper program ocu32ext.exe, which the export runs beside the program's exe
' as "ocu32ext.exe -sendmail -CfgFile=<ini>" to hand a mail to the Windows mail client (MAPI).
' It reads the [Email] section the program writes (Subject, BodyFile, AttachmentFile) and puts the
' message into the folder "outbox" in its working folder (the program's folder, which it inherits):
' one folder per message holding message.txt (subject line, empty line, body) and a copy of the
' attachment. Exit code 0 when it is there.
Imports System.IO

Module MailHelper

    Function Main(args() As String) As Integer
        Dim sCfg As String = args.FirstOrDefault(Function(a) a.StartsWith("-CfgFile=")).Substring(9).Trim(""""c)
        Dim values As New Dictionary(Of String, String)
        For Each sLine In File.ReadAllLines(sCfg)
            Dim i As Integer = sLine.IndexOf("="c)
            If i > 0 Then values(sLine.Substring(0, i)) = sLine.Substring(i + 1)
        Next

        Dim sOutbox As String = Path.Combine(Environment.CurrentDirectory, "outbox", Date.Now.ToString("yyyyMMdd_HHmmss_fff"))
        Directory.CreateDirectory(sOutbox)
        File.WriteAllText(Path.Combine(sOutbox, "message.txt"),
                          "Subject: " & values("Subject") & vbCrLf & vbCrLf & File.ReadAllText(values("BodyFile")))
        ' The program writes Windows paths, so the name is what follows the last backslash.
        Dim sAttachment As String = values("AttachmentFile")
        File.Copy(sAttachment, Path.Combine(sOutbox, sAttachment.Substring(sAttachment.LastIndexOfAny({"\"c, "/"c}) + 1)))
        Console.WriteLine("ocu32ext: mail put into " & sOutbox)
        Return 0
    End Function

End Module
