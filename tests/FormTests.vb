Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' Moving addresses, choosing attachments, cancel and close, the editing keys.
Public Class FormTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts with mail.ini and mail.tmp
    ''' deleted, and RunningProgram then has to answer the start-up message with OK.
    ''' </summary>
    Public Sub New()
        RunningProgram.RemoveFiles()
    End Sub

    <Fact>
    Public Sub AddressButtonsMoveTheTextBetweenToCcAndBcc()
        Using program As New RunningProgram()
            program.SetCell(0, 3, "a@example.com")
            ' holds(row) is true once column 0 of rows 3, 4 and 5 has the address in the given row
            ' and empty text in the other two; Eventually polls it for up to five seconds.
            Dim holds = Function(row As Integer) program.Eventually(Function() {3, 4, 5}.All(Function(r) program.Cell(0, r) = If(r = row, "a@example.com", "")))

            ' Column 2 moves the text one row down and column 1 moves it one row up, so the
            ' address goes from row 3 to 5 and back to 3.
            program.ClickCell(2, 3)                                     'To: down
            Assert.True(holds(4))
            program.ClickCell(2, 4)                                     'Cc: down
            Assert.True(holds(5))
            program.ClickCell(1, 5)                                     'Bcc: up
            Assert.True(holds(4))
            program.ClickCell(1, 4)                                     'Cc: up
            Assert.True(holds(3))
        End Using
    End Sub

    ' The file dialog's own form, once it shows and Mono's file view has made its thumbnails: closing the
    ' dialog while that thread still runs deadlocks Mono, so the files stand in a folder of their own.
    Private Shared Function FileDialog() As Form
        FileDialog = RunningProgram.WaitFor(Function() RunningProgram.OpenForms().FirstOrDefault(Function(f) f.GetType().Name = "DialogForm" AndAlso f.Visible))
        Threading.Thread.Sleep(500)
    End Function

    Private Shared Sub Press(dialog As Form, button As String)
        ' The button is clicked with the real mouse through xdotool, and First throws if the
        ' dialog has no button with that caption.
        RunningProgram.Click(dialog.Controls.OfType(Of Button).First(Function(b) b.Text = button))
    End Sub

    <Fact>
    Public Sub AttachmentButtonPutsTheChosenFileIntoItsRowAndCancelLeavesIt()
        ' Each run gets a folder with a random name, so the dialog lists only these two empty
        ' files.
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim first = Path.Combine(folder, "first.txt")
        Dim chosen = Path.Combine(folder, "chosen.txt")
        File.WriteAllText(first, "")
        File.WriteAllText(chosen, "")

        Using program As New RunningProgram()
            ' The row already holds a path, so the dialog should open with that file's name filled
            ' in, as checked below.
            program.SetCell(0, 11, first)
            program.ClickCell(1, 11)
            Dim dialog = FileDialog()
            ' The file-name box is the dialog's only combo box that takes typed text; it is read
            ' and set through Invoke because it belongs to the program's UI thread.
            Dim name = dialog.Controls.OfType(Of ComboBox).First(Function(box) box.DropDownStyle = ComboBoxStyle.DropDown)
            Assert.Equal(Path.GetFileName(first), dialog.Invoke(Function() name.Text))
            dialog.Invoke(Sub() name.Text = chosen)
            Press(dialog, "Open")
            ' Both conditions go into one Eventually, so the cell and the dialog are checked
            ' together until both hold.
            Assert.True(program.Eventually(Function() program.Cell(0, 11) = chosen AndAlso Not dialog.Visible))

            program.ClickCell(1, 11)
            dialog = FileDialog()
            ' Cancel has to close the dialog and leave the path chosen before in the cell.
            Press(dialog, "Cancel")
            Assert.True(program.Eventually(Function() Not dialog.Visible))
            Assert.Equal(chosen, program.Cell(0, 11))
        End Using
    End Sub

    <Fact>
    Public Sub CancelWithNothingChangedEndsTheProgramWithoutAsking()
        Using program As New RunningProgram()
            ' Press uses BeginInvoke, so it returns at once; with nothing changed there is no
            ' question to answer, and Ended waits up to five seconds for the UI thread to finish.
            program.Press("BtnEsc1")
            Assert.True(program.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub CancelAfterTheBodyChangedAsksAndNoKeepsTheWindow()
        Using program As New RunningProgram()
            ' Setting the body on the UI thread is the change that makes cancelling ask first.
            program.OnUi(Sub() program.Find("BodyTextBox").Text = "本文")

            program.Press("BtnEsc1")
            Assert.Equal("データが変更されていますが、このまま終了してよろしいですか？", program.Answer("No"))
            ' After No, the UI thread still runs after one second, and the form is still visible.
            Assert.False(program.Ended(1000))
            Assert.True(program.OnUi(Function() program.Form.Visible))

            program.Press("BtnEsc1")
            program.Answer("Yes")
            Assert.True(program.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub CloseAfterACellWasEditedAsks()
        Using program As New RunningProgram()
            ' Typing starts editing the active cell, and Return commits it, so the sheet now holds
            ' a change.
            program.Keys("abc", type:=True)
            program.Keys("Return")

            ' BeginInvoke, not Invoke: Close blocks on its question, and only this thread can
            ' answer it.
            program.Form.BeginInvoke(Sub() program.Form.Close())
            Assert.Equal("データが変更されていますが、このまま終了してよろしいですか？", program.Answer("Yes"))
            Assert.True(program.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub BodySelectsAllOnFocusAndF2TogglesToTheEnd()
        Using program As New RunningProgram()
            Dim body = CType(program.Find("BodyTextBox"), TextBox)
            ' The text has four characters, so select-all on focus gives start 0 and length 4.
            program.OnUi(Sub() body.Text = "本文です")
            program.OnUi(Sub() body.Focus())
            Assert.True(program.Eventually(Function() body.SelectionStart = 0 AndAlso body.SelectionLength = 4))
            program.Keys("F2")
            Assert.True(program.Eventually(Function() body.SelectionStart = 4 AndAlso body.SelectionLength = 0))
            program.Keys("F2")
            Assert.True(program.Eventually(Function() body.SelectionStart = 0 AndAlso body.SelectionLength = 4))
        End Using
    End Sub

    <Fact>
    Public Sub SheetKeysMoveInTheEditedTextAndItsShortcutsMoveTheActiveCell()
        Using program As New RunningProgram()
            ' ActiveCell reads the editor and the text again on each call, so the checks below see
            ' the live state.
            Dim cell = program.Sheet.ActiveCell
            program.OnUi(Sub() program.Sheet.Focus())
            program.Keys("xyz", type:=True)                              'the To cell is being edited
            ' Each tuple holds a key, the expected selection start and the expected length, traced
            ' over "xyz": F2 first gives (0,3), then the caret at the end (3,0); Home gives (0,0);
            ' shift+End gives (0,3); End gives (3,0); shift+Home selects back to (0,3).
            For Each key In {("F2", 0, 3), ("F2", 3, 0), ("Home", 0, 0), ("shift+End", 0, 3), ("End", 3, 0), ("shift+Home", 0, 3)}
                program.Keys(key.Item1)
                ' The key name is the assert message, so a failure shows which key it was.
                Assert.True(program.Eventually(Function() cell.Editor.SelectionStart = key.Item2 AndAlso cell.Editor.SelectionLength = key.Item3), key.Item1)
            Next
            program.Keys("Escape")
            Assert.True(program.Eventually(Function() cell.Text = ""))

            ' Expected positions are (column, row); ctrl+End gives (2, 26), so the sheet has 3
            ' columns and 27 rows, and each ctrl+arrow moves only one coordinate to its edge.
            For Each key In {("ctrl+End", 2, 26), ("ctrl+Home", 0, 0), ("ctrl+Down", 0, 26), ("ctrl+Right", 2, 26), ("ctrl+Up", 2, 0), ("ctrl+Left", 0, 0)}
                program.Keys(key.Item1)
                Assert.True(program.Eventually(Function() program.Active().Equals(Tuple.Create(key.Item2, key.Item3))), key.Item1)
            Next

            ' The editing keys on a cell that holds no text box (a button) do nothing, and fail nowhere.
            program.OnUi(Sub() program.Sheet.ActivePosition = New GrapeCity.Win.ElTabelle.Position(2, 3))
            ' xdotool takes several key names in one call, separated by spaces.
            program.Keys("F2 Home shift+End")
            ' A single open form means no error box appeared.
            Assert.Single(RunningProgram.OpenForms())
            Assert.Equal(Tuple.Create(2, 3), program.Active())
        End Using
    End Sub
End Class
