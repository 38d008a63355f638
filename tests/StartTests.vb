Imports System.IO
Imports Xunit

' The start, the saved settings of mail.ini and the Bcc addresses of mail.tmp.
Public Class StartTests
    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test starts with neither mail.ini nor
    ''' mail.tmp on disk.
    ''' </summary>
    Public Sub New()
        RunningProgram.RemoveFiles()
    End Sub

    <Fact>
    Public Sub StartShowsTheSheetWithItsCaptionsAndTheToCellActive()
        Using program As New RunningProgram()
            Assert.Equal("■ メール送信 ■", program.OnUi(Function() program.Form.Text))
            ' Reads the header captions of rows 0 to 26 on the UI thread. Only rows 0 to 12, 20,
            ' 25 and 26 are checked below.
            Dim captions = program.OnUi(Function() Enumerable.Range(0, 27).Select(Function(row) program.Sheet.RowHeaders(0, row).Caption).ToArray())
            ' Rows 2 and 9 carry empty captions, so the rows are grouped: server and port, the
            ' address block, then the attachments.
            Assert.Equal({"ＳＭＴＰサーバ", "ＳＭＴＰポート番号", "", "宛先", "Ｃｃ", "Ｂｃｃ", "差出人", "差出人名", "タイトル", "",
                          "添付ファイル１", "添付ファイル２", "添付ファイル３"}, captions.Take(13))
            Assert.Equal({"Ｂｃｃ分割送信数", "認証用ユーザ名（アカウント名）", "認証用パスワード"}, {captions(20), captions(25), captions(26)})
            Assert.Equal(Tuple.Create(0, 3), program.Active())

            ' Without mail.ini the sheet stays empty and nothing is said; without mail.tmp the import's error comes with its number.
            Assert.All({0, 1, 3, 6, 7, 25, 26}, Sub(row) Assert.Equal("", program.Cell(0, row)))
            Assert.Equal("メーラ設定時にエラーが発生しましたので、メールアドレスを取得できませんでした。(53)", program.StartMessage)
        End Using
    End Sub

    <Fact>
    Public Sub StartFillsTheSheetFromMailIniWithThePasswordDecrypted()
        File.WriteAllLines(RunningProgram.IniFile, {"smtp.example.com", "to@example.com", "from@example.com", "差出人", "587", "2", "user", "trk655ZdqEI="})

        Using program As New RunningProgram()
            Assert.Equal({"smtp.example.com", "587", "to@example.com", "from@example.com", "差出人", "user", "secret"},
                         {0, 1, 3, 6, 7, 25, 26}.Select(Function(row) program.Cell(0, row)))
            Assert.Equal(2, program.OnUi(Function()
                                             ' Row 20 is read by moving the cell position to it
                                             ' and taking CellValue.
                                             program.Sheet.CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 20)
                                             Return program.Sheet.CellValue
                                         End Function))
            Assert.Equal(Tuple.Create(0, 3), program.Active())          'filling the sheet leaves the active cell on To
        End Using
    End Sub

    <Fact>
    Public Sub StartPutsMailTmpIntoTheBccRowAndDeletesIt()
        ' Both addresses are written as one comma-separated line.
        File.WriteAllText(RunningProgram.TmpFile, "bcc1@example.com,bcc2@example.com")

        Using program As New RunningProgram()
            ' The whole text goes into the Bcc row unchanged, without being split.
            Assert.Equal("bcc1@example.com,bcc2@example.com", program.Cell(0, 5))
            Assert.False(File.Exists(RunningProgram.TmpFile))
            ' A successful import leaves no message box behind.
            Assert.Null(RunningProgram.MessageBox())
        End Using
    End Sub
End Class
