Imports System.IO
Imports Xunit

' The input check, the send through a real SMTP receiver and the Bcc split.
Public Class SendTests
    ''' <summary>
    ''' Each test starts without mail.ini and mail.tmp, so the start-up message is answered and the
    ''' send check begins from empty rows.
    ''' </summary>
    Public Sub New()
        RunningProgram.RemoveFiles()
    End Sub

    ''' <summary>
    ''' Row 0 gets the server, row 1 the receiver's port, row 3 two comma-separated To addresses and
    ''' row 6 the sender.
    ''' </summary>
    Private Shared Sub Fill(program As RunningProgram, port As Integer)
        program.SetCell(0, 0, "127.0.0.1")
        program.SetCell(0, 1, port.ToString())
        program.SetCell(0, 3, "to1@example.com,to2@example.com")
        program.SetCell(0, 6, "from@example.com")
    End Sub

    <Fact>
    Public Sub SendWarnsOfAnEmptySmtpServerOrToAndSendsNothing()
        Using program As New RunningProgram()
            program.Press("BtnEnt1")
            Assert.StartsWith("ＳＭＴＰサーバのデータがありません。", program.Answer("OK"))
            ' With every row empty, the server check fails first, and the active cell moves to row
            ' 0.
            Assert.True(program.Eventually(Function() program.Sheet.ActivePosition.Row = 0))

            program.SetCell(0, 0, "127.0.0.1")
            program.Press("BtnEnt1")
            Assert.StartsWith("宛先のデータがありません。", program.Answer("OK"))
            ' Once the server is filled, the To check is the next to fail, and the active cell
            ' moves to row 3.
            Assert.True(program.Eventually(Function() program.Sheet.ActivePosition.Row = 3))

            Assert.False(File.Exists(RunningProgram.IniFile))          'bMlx1_Send, which writes it first, was not reached
            ' After a warning the program keeps running.
            Assert.False(program.Ended(500))
        End Using
    End Sub

    <Fact>
    Public Sub SendDeliversOneMessageSavesMailIniAndEnds()
        ' The attachment's file name and its base64 content are looked for in the received mail.
        Dim attachment = Path.GetTempFileName()
        File.WriteAllText(attachment, "attached text")

        ' With a login, the receiver takes mail only after STARTTLS and this login; rows 25 and 26
        ' carry the same login and password.
        Using receiver As New Receiver("user", "secret"), program As New RunningProgram()     'TLS and this login
            Fill(program, receiver.Port)
            program.SetCell(0, 4, "cc@example.com")
            program.SetCell(0, 5, "bcc1@example.com,bcc2@example.com")    'split 0: all in this one message
            program.SetCell(0, 7, "Sender Name")
            program.SetCell(0, 8, "Report")
            program.SetCell(0, 10, attachment)
            program.SetCell(0, 25, "user")
            program.SetCell(0, 26, "secret")
            program.OnUi(Sub() program.Find("BodyTextBox").Text = "本文です" & vbCrLf & "二行目")

            program.Press("BtnEnt1")
            ' The first box asks before sending and takes Yes; the second reports success and
            ' takes OK.
            Assert.StartsWith("メール送信します。", program.Answer("Yes"))
            Assert.Equal("メール送信しました。", program.Answer("OK"))
            Assert.True(program.Ended())

            Dim mail = Assert.Single(receiver.Mails())
            Assert.Contains("To: to1@example.com, to2@example.com" & vbLf, mail)
            Assert.Contains("Cc: cc@example.com" & vbLf, mail)
            ' The Bcc addresses are checked through the envelope recipients, after To and Cc.
            Assert.Equal({"to1@example.com", "to2@example.com", "cc@example.com", "bcc1@example.com", "bcc2@example.com"}, Receiver.Recipients(mail))
            Assert.Contains("From: ""Sender Name"" <from@example.com>" & vbLf, mail)
            Assert.Contains("Subject: Report" & vbLf, mail)
            ' The CRLF between the two body lines comes through unchanged.
            Assert.Equal("本文です" & vbCrLf & "二行目", Receiver.Body(mail))
            Assert.Contains("filename=" & Path.GetFileName(attachment), mail)
            Assert.Contains(Convert.ToBase64String(File.ReadAllBytes(attachment)), mail)

            ' mail.ini holds server, To, From, sender name, port, the split choice, the login and,
            ' last, a fixed string that is not the password as typed.
            Assert.Equal({"127.0.0.1", "to1@example.com,to2@example.com", "from@example.com", "Sender Name", receiver.Port.ToString(), "0", "user", "trk655ZdqEI="},
                         File.ReadAllLines(RunningProgram.IniFile))
        End Using
    End Sub

    <Fact>
    Public Sub SendSplitsTheBccListByTheChosenCount()
        Dim bcc = Enumerable.Range(1, 30).Select(Function(n) $"bcc{n}@example.com").ToArray()

        Using receiver As New Receiver(), program As New RunningProgram()
            Fill(program, receiver.Port)
            program.SetCell(0, 5, String.Join(",", bcc))
            program.OnUi(Sub()
                             program.Sheet.CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 20)
                             ' Row 20 of column 0 is a choice cell, and CellValue sets the index
                             ' of its choice.
                             program.Sheet.CellValue = 1                'one message for each 25 addresses
                         End Sub)

            program.Press("BtnEnt1")
            program.Answer("Yes")
            Assert.Equal("メール送信しました。", program.Answer("OK"))
            Assert.True(program.Ended())

            ' Each mail's Bcc recipients are sorted by group size, so the order of arrival does
            ' not matter: 30 addresses at 25 per message give groups of 25 and 5.
            Dim sent = receiver.Mails().Select(Function(mail) Receiver.Recipients(mail).Where(Function(a) a.StartsWith("bcc")).ToArray()).OrderByDescending(Function(group) group.Length).ToArray()
            Assert.Equal({25, 5}, sent.Select(Function(group) group.Length))
            ' Joining the groups gives back the original list, so no address was lost and the
            ' order was kept.
            Assert.Equal(bcc, sent.SelectMany(Function(group) group))
        End Using
    End Sub

    <Fact>
    Public Sub SendThatFailsShowsTheErrorWithItsNumberAndTheProgramStays()
        Using program As New RunningProgram()
            ' FreePort returns a port that was just released, so the connection is refused.
            Fill(program, Receiver.FreePort())                          'nothing listens there

            program.Press("BtnEnt1")
            program.Answer("Yes")
            ' The pattern requires the error line, a blank line, then full-width brackets around
            ' the error text with a number in parentheses.
            Assert.Matches("^メール送信時にエラーが発生しました。\r\n\r\n＜.+\(\d+\)＞$", program.Answer("OK"))
            Assert.False(program.Ended(1000))
        End Using
    End Sub
End Class
