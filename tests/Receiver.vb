Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>A real SMTP receiver on 127.0.0.1 (Debian's python3-aiosmtpd): each mail lands as a file.</summary>
Friend Class Receiver
    Implements IDisposable

    Private ReadOnly Server As Process
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Friend ReadOnly Port As Integer = FreePort()

    Friend Sub New()
        Server = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m aiosmtpd -n -l 127.0.0.1:{Port} -c aiosmtpd.handlers.Mailbox {Folder}") With {.UseShellExecute = False})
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
    End Sub
End Class
