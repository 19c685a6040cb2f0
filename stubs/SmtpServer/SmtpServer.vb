' Stand-in for the mail server the e-mail export sends to (SmtpClient, port 587, STARTTLS).
'   mono SmtpServer.exe <mail folder> <seconds> [user password]
' Listens on 127.0.0.1:587 for the given number of seconds, or until it reads the line "stop". At start it makes a
' self-signed certificate for 127.0.0.1 with openssl and puts it into the user's Mono trust store
' (~/.config/.mono/new-certs/Trust), so that Mono trusts it until the server ends. AUTH
' (LOGIN or PLAIN) is offered only after STARTTLS; with a user and password given, MAIL needs them.
' Each message received is stored as <mail folder>/<time>.eml, its data as the client sent it.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

''' <summary>
''' Main polls for connections on a single thread and hands each stream to Session, so clients are
''' served one at a time and a second client waits until the first session ends. Session runs the
''' SMTP dialogue and swaps its reader and writer onto the TLS stream after STARTTLS. The module
''' fields hold the folder, credentials, certificate and deadline that both routines share. The
''' stopper thread ends the loop only by setting the deadline to the current time.
''' </summary>
Module SmtpServer

    Private m_sFolder As String
    Private m_sUser As String
    Private m_sPassword As String
    Private m_cert As X509Certificate2
    Private m_sTrustFile As String
    Private m_deadline As Date

    Function Main(args() As String) As Integer
        m_sFolder = Path.GetFullPath(args(0))
        Directory.CreateDirectory(m_sFolder)
        m_deadline = Date.Now.AddSeconds(CDbl(args(1)))
        If args.Length > 3 Then m_sUser = args(2) : m_sPassword = args(3)
        m_cert = MakeTrustedCertificate()

        Dim listener As New TcpListener(IPAddress.Loopback, 587)
        listener.Start()
        Console.WriteLine("SmtpServer: listening on 127.0.0.1:587 until " & m_deadline.ToString("HH:mm:ss"))
        Dim stopper As New Threading.Thread(Sub() If Console.ReadLine() = "stop" Then m_deadline = Date.Now)
        stopper.IsBackground = True
        stopper.Start()
        While Date.Now < m_deadline
            If listener.Pending() Then
                Using client As TcpClient = listener.AcceptTcpClient()
                    client.ReceiveTimeout = 20000
                    Try
                        Session(client.GetStream())
                    Catch ex As Exception
                        Console.WriteLine("SmtpServer: session ended: " & ex.ToString())
                    End Try
                End Using
            Else
                Threading.Thread.Sleep(50)
            End If
        End While
        listener.Stop()
        File.Delete(m_sTrustFile)
        Return 0
    End Function

    ' Makes the certificate and puts it into the user's Mono trust store (BTLS: hashed PEM files).
    Private Function MakeTrustedCertificate() As X509Certificate2
        Dim sPem As String = Path.Combine(m_sFolder, "server.pem")
        Dim sKey As String = Path.Combine(m_sFolder, "server.key")
        Dim sPfx As String = Path.Combine(m_sFolder, "server.pfx")
        Run("openssl", "req -x509 -newkey rsa:2048 -nodes -days 1 -subj /CN=127.0.0.1 -addext subjectAltName=IP:127.0.0.1 -keyout """ & sKey & """ -out """ & sPem & """")
        Run("openssl", "pkcs12 -export -passout pass: -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1 -in """ & sPem & """ -inkey """ & sKey & """ -out """ & sPfx & """")
        Dim sTrust As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "new-certs", "Trust")
        Directory.CreateDirectory(sTrust)
        m_sTrustFile = Path.Combine(sTrust, Run("openssl", "x509 -hash -noout -in """ & sPem & """").Trim() & ".0")
        File.Copy(sPem, m_sTrustFile, True)
        Return New X509Certificate2(sPfx, "")
    End Function

    Private Function Run(sProgram As String, sArguments As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo(sProgram, sArguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim sError As Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
        Dim sOutput As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New Exception(sProgram & " failed: " & sError.Result)
        Return sOutput
    End Function

    Private Sub Session(stream As Stream)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim writer As New StreamWriter(stream, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
        Dim boolTls As Boolean = False, boolAuth As Boolean = False
        Dim sFrom As String = Nothing, iRecipients As Integer = 0
        writer.WriteLine("220 127.0.0.1 ESMTP stand-in")
        Do
            Dim sLine As String = reader.ReadLine()
            If sLine Is Nothing Then Exit Sub
            Dim sVerb As String = sLine.Split(" "c)(0).ToUpperInvariant()
            Select Case sVerb
                Case "EHLO"
                    writer.WriteLine("250-127.0.0.1")
                    writer.WriteLine(If(boolTls, "250-AUTH LOGIN PLAIN", "250-STARTTLS"))
                    writer.WriteLine("250 8BITMIME")
                Case "HELO", "NOOP"
                    writer.WriteLine("250 OK")
                Case "STARTTLS"
                    writer.WriteLine("220 Ready to start TLS")
                    Dim ssl As New SslStream(stream)
                    ssl.AuthenticateAsServer(m_cert, False, SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12, False)
                    stream = ssl
                    reader = New StreamReader(ssl, Encoding.ASCII)
                    writer = New StreamWriter(ssl, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                    boolTls = True
                Case "AUTH"
                    Dim parts() As String = sLine.Split(" "c)
                    Dim sUser As String, sPassword As String
                    If Not boolTls Then writer.WriteLine("530 Must issue a STARTTLS command first") : Continue Do
                    If parts(1).ToUpperInvariant() = "PLAIN" Then
                        If parts.Length < 3 Then writer.WriteLine("334 ") : parts = {"", "", reader.ReadLine()}
                        Dim plain() As String = Encoding.UTF8.GetString(Convert.FromBase64String(parts(2))).Split(ChrW(0))
                        sUser = plain(1) : sPassword = plain(2)
                    Else
                        writer.WriteLine("334 " & Convert.ToBase64String(Encoding.ASCII.GetBytes("Username:")))
                        sUser = Encoding.UTF8.GetString(Convert.FromBase64String(reader.ReadLine()))
                        writer.WriteLine("334 " & Convert.ToBase64String(Encoding.ASCII.GetBytes("Password:")))
                        sPassword = Encoding.UTF8.GetString(Convert.FromBase64String(reader.ReadLine()))
                    End If
                    ' When no user and password were given on the command line, any credentials
                    ' pass.
                    boolAuth = m_sUser Is Nothing OrElse (sUser = m_sUser AndAlso sPassword = m_sPassword)
                    writer.WriteLine(If(boolAuth, "235 Authentication successful", "535 Authentication credentials invalid"))
                Case "MAIL"
                    If m_sUser IsNot Nothing AndAlso Not boolAuth Then writer.WriteLine("530 Authentication required") : Continue Do
                    sFrom = sLine.Substring(sLine.IndexOf(":"c) + 1).Trim()
                    iRecipients = 0
                    writer.WriteLine("250 OK")
                Case "RCPT"
                    If sFrom Is Nothing Then writer.WriteLine("503 MAIL first") : Continue Do
                    ' Recipients are only counted, never checked or stored, so the saved file
                    ' holds the DATA text without the envelope.
                    iRecipients += 1
                    writer.WriteLine("250 OK")
                Case "DATA"
                    If iRecipients = 0 Then writer.WriteLine("503 RCPT first") : Continue Do
                    writer.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                    Dim data As New StringBuilder()
                    Do
                        Dim sData As String = reader.ReadLine()
                        If sData = "." Then Exit Do
                        If sData.StartsWith(".") Then sData = sData.Substring(1)
                        data.Append(sData).Append(vbCrLf)
                    Loop
                    Dim sFile As String = Path.Combine(m_sFolder, Date.Now.ToString("yyyyMMdd_HHmmss_fff") & ".eml")
                    File.WriteAllText(sFile, data.ToString(), Encoding.ASCII)
                    Console.WriteLine("SmtpServer: stored " & sFile)
                    sFrom = Nothing
                    writer.WriteLine("250 OK: queued")
                Case "RSET"
                    ' RSET clears only the sender here, and the recipient count stays until the
                    ' next MAIL resets it.
                    sFrom = Nothing
                    writer.WriteLine("250 OK")
                Case "QUIT"
                    writer.WriteLine("221 Bye")
                    Exit Sub
                Case Else
                    writer.WriteLine("502 Command not implemented")
            End Select
        Loop
    End Sub

End Module
