Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports GrapeCity.Win.ElTabelle
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' MailSender started by its own Sub Main on a thread of its own, and used as a person uses it:
''' keys and clicks through the X server (xdotool), its dialogs answered by pressing their buttons.
''' </summary>
Friend Class RunningProgram
    Implements IDisposable

    Friend Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(MailSenderForm).Assembly.Location)
    Friend Shared ReadOnly IniFile As String = Path.Combine(Folder, "mail.ini")
    Friend Shared ReadOnly TmpFile As String = Path.Combine(Folder, "mail.tmp")

    Private ReadOnly UiThread As Thread
    Friend ReadOnly Form As Form
    Friend ReadOnly Sheet As Sheet
    Friend ReadOnly StartMessage As String

    ''' <summary>Starts the program; without mail.tmp its start-up message is answered with OK and kept.</summary>
    Friend Sub New()
        Dim importing = File.Exists(TmpFile)
        UiThread = New Thread(Sub() GetType(MailSenderForm).Assembly.EntryPoint.Invoke(Nothing, Nothing))
        UiThread.Start()
        Try
            If Not importing Then StartMessage = Answer("OK")
            Form = WaitFor(Function() OpenForms().OfType(Of MailSenderForm).FirstOrDefault(Function(f) f.Text <> ""))
            Sheet = CType(Find("AddressSheet"), Sheet)
            Run("xdotool", "windowfocus --sync " & OnUi(Function() Form.Handle.ToInt64()))
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Friend Shared Sub RemoveFiles()
        File.Delete(IniFile)
        File.Delete(TmpFile)
    End Sub

    Friend Function Find(name As String) As Control
        Return Form.Controls.Find(name, True)(0)
    End Function

    Friend Function OnUi(Of T)(read As Func(Of T)) As T
        Return CType(Form.Invoke(read), T)
    End Function

    Friend Sub OnUi(action As Action)
        Form.Invoke(action)
    End Sub

    Friend Function Cell(column As Integer, row As Integer) As String
        Return OnUi(Function()
                        Sheet.CellPosition = New Position(column, row)
                        Return Sheet.CellText
                    End Function)
    End Function

    Friend Sub SetCell(column As Integer, row As Integer, text As String)
        OnUi(Sub()
                 Sheet.CellPosition = New Position(column, row)
                 Sheet.CellText = text
             End Sub)
    End Sub

    Friend Function Active() As Tuple(Of Integer, Integer)
        Return OnUi(Function() Tuple.Create(Sheet.ActivePosition.Column, Sheet.ActivePosition.Row))
    End Function

    ''' <summary>Presses a form button; the click runs on, so that its dialogs can be answered.</summary>
    Friend Sub Press(button As String)
        Form.BeginInvoke(Sub() CType(Find(button), Button).PerformClick())
    End Sub

    ''' <summary>Clicks a cell of the sheet with the mouse.</summary>
    Friend Sub ClickCell(column As Integer, row As Integer)
        Click(OnUi(Function()
                       Dim bounds = Sheet.GetCellDisplayRectangle(column, row, False)
                       Return Sheet.PointToScreen(New Drawing.Point(bounds.X + bounds.Width \ 2, bounds.Y + bounds.Height \ 2))
                   End Function))
    End Sub

    ''' <summary>Clicks the middle of a control, of the program or of one of its dialogs, with the mouse.</summary>
    Friend Shared Sub Click(control As Control)
        Click(CType(control.Invoke(Function() control.PointToScreen(New Drawing.Point(control.Width \ 2, control.Height \ 2))), Drawing.Point))
    End Sub

    Private Shared Sub Click(point As Drawing.Point)
        Run("xdotool", $"mousemove 0 0 mousemove --sync {point.X} {point.Y} click 1")
    End Sub

    ''' <summary>Types on the keyboard: xdotool key names ("F2", "shift+End"), or text with type:=True.</summary>
    Friend Sub Keys(keys As String, Optional type As Boolean = False)
        Run("xdotool", If(type, "type ", "key --clearmodifiers ") & keys)
        Thread.Sleep(300)
    End Sub

    ''' <summary>Waits for the next message box, presses its button and returns its text.</summary>
    Friend Function Answer(button As String) As String
        Dim box = WaitFor(AddressOf MessageBox)
        Dim text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        box.Invoke(Sub() box.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick())
        WaitFor(Function() If(box.Visible, Nothing, box))
        Return text
    End Function

    Friend Shared Function MessageBox() As Form
        Return OpenForms().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
    End Function

    Friend Shared Function OpenForms() As Form()
        Do
            Try
                Return Application.OpenForms.Cast(Of Form).ToArray()
            Catch ex As InvalidOperationException                       'the program opened or closed a form meanwhile
            End Try
        Loop
    End Function

    Friend Function Ended(Optional milliseconds As Integer = 5000) As Boolean
        Return UiThread.Join(milliseconds)
    End Function

    ''' <summary>True once the condition holds, False when it still does not after five seconds.</summary>
    Friend Function Eventually(condition As Func(Of Boolean)) As Boolean
        Return WaitFor(Function() If(OnUi(condition), "", Nothing), throws:=False) IsNot Nothing
    End Function

    Friend Shared Function WaitFor(Of T As Class)(find As Func(Of T), Optional throws As Boolean = True) As T
        For i = 1 To 100
            Dim found = find()
            If found IsNot Nothing Then Return found
            Thread.Sleep(50)
        Next
        If throws Then Throw New TimeoutException()
        Return Nothing
    End Function

    Friend Shared Sub Run(program As String, arguments As String)
        Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>Ends the program if a test left it running, answering its questions with their first button.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If UiThread.Join(0) Then Return
        OpenForms().OfType(Of MailSenderForm).FirstOrDefault()?.BeginInvoke(Sub() Application.Exit())
        For i = 1 To 50
            If UiThread.Join(100) Then Return
            Dim box = MessageBox()
            If box IsNot Nothing Then box.Invoke(Sub() box.Controls.OfType(Of Button).First().PerformClick())
        Next
    End Sub
End Class
