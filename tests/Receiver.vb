Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>A real SMTP receiver on 127.0.0.1 (Debian's python3-aiosmtpd): each mail lands as a file.</summary>
Friend Class Receiver
    Implements IDisposable

    Private ReadOnly Server As Process
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Friend ReadOnly Port As Integer = FreePort()

    ''' <summary>
    ''' With a login, mail is taken only after STARTTLS and that login (aiosmtpd's command line has no login
    ''' check: the default one, which refuses all, is swapped for one that takes this login alone). This process
    ''' trusts the receiver's certificate until Dispose; the receiver also speaks the old TLS 1.0 of Mono's SmtpClient.
    ''' </summary>
    Friend Sub New(Optional login As String = Nothing, Optional password As String = Nothing)
        Dim command = "-m aiosmtpd"
        Dim options = ""
        Dim start As New ProcessStartInfo("/usr/bin/python3") With {.UseShellExecute = False}
        If login IsNot Nothing Then
            RunningProgram.Run("openssl", $"req -x509 -newkey rsa:2048 -nodes -days 1 -subj /CN=127.0.0.1 -keyout {Folder}.key -out {Folder}.crt")
            Dim certificate As New X509Certificate2(Folder & ".crt")
            ServicePointManager.ServerCertificateValidationCallback = Function(sender, presented, chain, errors) presented.Equals(certificate)
            File.WriteAllText(Folder & ".cnf", String.Join(vbLf, "openssl_conf=o", "[o]", "ssl_conf=s", "[s]", "system_default=d", "[d]", "CipherString=DEFAULT@SECLEVEL=0", ""))
            start.EnvironmentVariables("OPENSSL_CONF") = Folder & ".cnf"
            command = $"-c ""import sys, aiosmtpd.main, aiosmtpd.smtp; aiosmtpd.smtp.login_always_fail = lambda mechanism, user, secret: (user, secret) == (b'{login}', b'{password}'); aiosmtpd.main.main(sys.argv[1:])"""
            options = $"--tlscert {Folder}.crt --tlskey {Folder}.key "
        End If
        start.Arguments = $"{command} -n -l 127.0.0.1:{Port} {options}-c aiosmtpd.handlers.Mailbox {Folder}"
        Server = Process.Start(start)
        RunningProgram.WaitFor(Function() If(Listening(), "", Nothing))
    End Sub

    Friend Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private Function Listening() As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", Port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>The mails received, each with its header lines unfolded and LF line ends.</summary>
    Friend Function Mails() As String()
        Dim arrived = Path.Combine(Folder, "new")
        If Not Directory.Exists(arrived) Then Return {}
        Return Directory.GetFiles(arrived).Select(Function(f) Regex.Replace(File.ReadAllText(f).Replace(vbCrLf, vbLf), "\n[ \t]+", " ")).ToArray()
    End Function

    ''' <summary>The envelope recipients that the receiver noted for a mail (To, Cc and Bcc).</summary>
    Friend Shared Function Recipients(mail As String) As String()
        Dim line = Regex.Match(mail, "^X-RcptTo: (.*)$", RegexOptions.Multiline).Groups(1).Value
        Return line.Split(","c).Select(Function(a) a.Trim()).ToArray()
    End Function

    ''' <summary>The text of the mail's plain-text part, decoded from base64 UTF-8.</summary>
    Friend Shared Function Body(mail As String) As String
        Dim part = mail.Substring(mail.IndexOf("charset=utf-8"))
        Dim encoded = part.Split({vbLf & vbLf}, 3, StringSplitOptions.None)(1)
        Return Encoding.UTF8.GetString(Convert.FromBase64String(encoded)).TrimStart(ChrW(&HFEFF))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Server.WaitForExit()
        ServicePointManager.ServerCertificateValidationCallback = Nothing
    End Sub
End Class
