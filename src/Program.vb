' プログラムの開始
Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ' Run blocks until this form closes; then Main returns and the program ends.
        Application.Run(New MailSenderForm())
    End Sub
End Module
