Imports System.Security.Cryptography
Imports System.Text
Imports System.IO

'** メール送信 m20150426

Partial Public Class MailSenderForm

    '---------------------------------------------------------------------------------------
    '   定数＆変数定義
    '---------------------------------------------------------------------------------------
    '定数定義（ユーザー定数）
    Public Const z0Gap As Integer = 1                                       'ギャップ
    ''' <summary>
    ''' Both EncryptPassword and q_PwdDec derive their DES key and IV from this text's UTF-8 bytes
    ''' through byt_ResizeAryA. Changing it means passwords already saved in the INI file no longer
    ''' decrypt to the text that was entered.
    ''' </summary>
    Public Const z0PwdKey As String = "<PASSWORD_KEY>"                      'パスワード暗号キー

    '定数定義
    Private Const z2AddS As Integer = 3                                     '添付ファイル数
    ''' <summary>
    ''' Used to build the 「■ name ■」 caption that the window title and every message box share, so
    ''' all dialogs carry the same title.
    ''' </summary>
    Private Const z2Nme As String = "メール送信"                            'プログラム名称
    ''' <summary>
    ''' Settings file name, joined to the application folder that q_AppPth(True) returns. bMlx1_IniI
    ''' reads it at load, and bMlx1_Send rewrites it completely before each send as eight lines in a
    ''' fixed order.
    ''' </summary>
    Private Const z2FilIni As String = "mail.ini"                           '【d】 メールＩＮＩファイル
    ''' <summary>
    ''' Import file looked for in the application folder at load. Its lines are joined into the Bcc
    ''' row, and the file is deleted only after a successful read.
    ''' </summary>
    Private Const z2FilTmp As String = "mail.tmp"                           '【d】 一時Ｉｍｐｏｒｔ用ファイル

    '変数定義
    Private b2Chg As Boolean                                                'データ変更フラグ
    ''' <summary>
    ''' b2Evt gates AddressSheet_ValueChanged. It is False while Load fills the sheet, so values
    ''' written by code do not set b2Chg, and True afterwards, so edits made by the user do.
    ''' </summary>
    Private b2Evt As Boolean                                                'イベント有効フラグ

    '---------------------------------------------------------------------------------------
    '   フォーム／コントロールイベント
    '---------------------------------------------------------------------------------------
    ' フォームクロース時処理
    Private Sub MailSenderForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The question is asked only when b2Chg is set; otherwise the close goes ahead without a
        ' prompt. Both buttons end in Application.Exit, which raises FormClosing, so both pass
        ' through this check.
        Const qMsgQ As String = "データが変更されていますが、このまま終了してよろしいですか？"
        Const qMsgNme As String = "■ " & z2Nme & " ■"
        Dim nRet As Integer

        ' An unchanged form falls through with e.Cancel left False, so the close proceeds.
        If b2Chg = False Then                                               'データが変更されていない場合

        Else                                                                'データが変更されている場合
            nRet = MessageBox.Show(qMsgQ,                                   '終了してもよろしいかを問い合わせ
                                   qMsgNme,
                                   MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Question)
            Select Case nRet
                ' nRet holds the DialogResult as an Integer; only No is acted on, and Yes or any
                ' other result lets the close continue.
                Case System.Windows.Forms.DialogResult.No
                    ' Cancelling keeps the form open. When the close came from Application.Exit,
                    ' it also keeps the application running with the user's data intact.
                    e.Cancel = True
                Case Else
                    '処理なし
            End Select
        End If
    End Sub

    ' フォームロード時処理
    Private Sub MailSenderForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i0 As Integer

        ' The order matters. Events are disabled first, then the sheet is styled and labelled, the
        ' cursor placed and the saved settings loaded, and only then are events re-enabled.
        ' Nothing done during load therefore counts as a user change.
        b2Evt = False                                                       'イベントの無効化
        ' i0 is only the loop counter for labelling the attachment rows.
        i0 = 0                                                              '個数

        ' The form starts unchanged, so closing right after load asks nothing.
        b2Chg = False                                                       'データ変更フラグ

        '●スプレッドの初期設定
        a_XtaEdtIni(AddressSheet)                                           'スプレッドの初期設定

        '<<スプレッドの初期設定>>

        With AddressSheet
            '▼行見出しのセット
            .RowHeaders(0, 0).Caption = "ＳＭＴＰサーバ"
            ' Row headers use 0-based indexes, one lower than the 1-based row numbers the helper
            ' methods take. For example, header row 3 (宛先) is row 4 for q_XtaTxtGet, a_XtaAct and
            ' b_XtaBtn. The maroon rows are the server and authentication settings.
            .RowHeaders(0, 0).ForeColor = Color.Maroon

            .RowHeaders(0, 1).Caption = "ＳＭＴＰポート番号"
            .RowHeaders(0, 1).ForeColor = Color.Maroon

            ' Header rows 3, 4 and 5 (To, Cc, Bcc) are the three address rows; buttons in the
            ' sheet move text between them through aMlx1_MovTxt.
            .RowHeaders(0, 3).Caption = "宛先"

            .RowHeaders(0, 4).Caption = "Ｃｃ"                                  'm20150422

            .RowHeaders(0, 5).Caption = "Ｂｃｃ"                                'm20150422

            .RowHeaders(0, 6).Caption = "差出人"

            .RowHeaders(0, 7).Caption = "差出人名"

            .RowHeaders(0, 8).Caption = "タイトル"

            For i0 = 1 To z2AddS
                ' With z2AddS = 3 this labels header rows 10, 11 and 12 as attachments 1 to 3,
                ' using full-width digits from StrConv. bMlx1_Send reads the same three rows, and
                ' CellNotify treats 1-based rows 11 to 13 as these rows.
                .RowHeaders(0, 10 + i0 - 1).Caption = "添付ファイル" & StrConv(CStr(i0), VbStrConv.Wide)
            Next i0

            ' Header row 20 holds the Bcc split setting read by bMlx1_Send. A value of 0 sends
            ' every Bcc address at once, 2 and 3 select batches of 50 and 100, and any other value
            ' gives batches of 25.
            .RowHeaders(0, 20).Caption = "Ｂｃｃ分割送信数"

            ' Header rows 25 and 26 hold the SMTP user name and the plain-text password. The
            ' password is encrypted only when it is written to the INI file.
            .RowHeaders(0, 25).Caption = "認証用ユーザ名（アカウント名）"
            .RowHeaders(0, 25).ForeColor = Color.Maroon

            .RowHeaders(0, 26).Caption = "認証用パスワード"
            .RowHeaders(0, 26).ForeColor = Color.Maroon
        End With

        '●カーソル位置を所定のセルに設定
        a_XtaAct(AddressSheet, 1, 4)                                        'カーソル位置を所定のセルに設定

        '●メール設定ＩＮＩファイルの取得
        aMlx1_SetCon()                                                      'メール設定ＩＮＩファイルの取得

        ' Same 「■ name ■」 caption text as the message boxes, built from z2Nme.
        Me.Text = "■ " & z2Nme & " ■"                                      'タイトルのセット

        ' Re-enabled last, after aMlx1_SetCon has written the INI and import values into the
        ' sheet, so the form starts with b2Chg still False.
        b2Evt = True                                                        'イベントの有効化
    End Sub

    ' 送信ボタンクリック時処理
    Private Sub BtnEnt1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEnt1.Click
        ' The flow is: validate the required fields, confirm with the user, send, then clear the
        ' change flag and quit. A failed check, a No answer or a failed send each returns early,
        ' leaving the form open with its data.
        Const qMsgNme As String = "■ " & z2Nme & " ■"
        Dim nRet As Integer                                                 'ＭｓｇＢｏｘの戻り値
        Dim qMsgQ As String                                                 '問い合わせ文字列
        Dim nRetCnt As Integer
        Dim qRetErr As String

        ' qMsgQ is rebuilt below with vbCr breaks; this only clears it before validation.
        qMsgQ = ""

        '●入力データのチェック
        If bMlx1_Chk() = False Then Exit Sub                                '入力データのチェック

        '●メール送信します。
        qMsgQ = "メール送信します。" & vbCr & _
                "（常時接続以外の場合、ネット接続してください）" & vbCr & _
                "" & vbCr & _
                "よろしいですか？"
        ' MsgBox returns vbYes or vbNo here. Only vbNo aborts, so every other result goes on to
        ' the send.
        nRet = MsgBox(qMsgQ, vbQuestion + vbYesNo, qMsgNme)                 '問い合わせ
        Select Case nRet
            Case vbNo                                                       '「いいえ」を選択
                Exit Sub
            Case Else                                                       '上記以外（「はい」を選択）

        End Select

        ' nRetCnt and qRetErr receive bMlx1_Send's error number and text. bMlx1_Send already shows
        ' its own success or error message, so nothing more is shown here, and after a failure the
        ' form stays open for another attempt.
        nRetCnt = 0
        qRetErr = ""

        '●メール送信
        If bMlx1_Send(nRetCnt, qRetErr) = False Then Exit Sub

        '変更フラグのOFF
        b2Chg = False

        '■終了する
        Application.Exit()                                                  '■終了する
    End Sub

    ' 取消ボタンクリック時処理
    Private Sub BtnEsc1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEsc1.Click

        '■終了
        Application.Exit()                                                  '■終了
    End Sub

    ' 本文テキストのフォーカス取得時処理
    Private Sub BodyTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles BodyTextBox.GotFocus

        '●テキストの反転
        a_Txt_Rev(BodyTextBox)                                              'テキストの反転
    End Sub

    ' 本文テキストのキーが押された時の処理
    Private Sub BodyTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles BodyTextBox.KeyDown

        '●Ｆ２キー処理
        If e.KeyCode = Keys.F2 Then                                             'F2キー
            ' F2 toggles the body selection through a_Txt_F02: with text selected the selection
            ' collapses to a caret at the end, otherwise everything is selected.
            a_Txt_F02(BodyTextBox)                                              'テキストボックスのＦ２キー処理
        End If
    End Sub

    ' 本文テキスト変更時処理
    Private Sub BodyTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BodyTextBox.TextChanged

        '変更フラグのON
        b2Chg = True
    End Sub

    ' スプレッドのボタン押され時処理
    Private Sub AddressSheet_CellNotify(ByVal sender As Object, ByVal e As GrapeCity.Win.ElTabelle.CellNotifyEventArgs) Handles AddressSheet.CellNotify
        ' b_XtaBtn returns True only for a button click, with 1-based coordinates. Rows 4, 5 and 6
        ' therefore correspond to header rows 3, 4 and 5, which Load labels 宛先, Ｃｃ and Ｂｃｃ.
        Dim nCol As Integer                                                 'カレントのコラム
        Dim nRow As Integer                                                 'カレントの行
        Dim b2Pro As Boolean                                                '処理フラグ

        '[初期設定]
        nCol = 0                                                            '列
        ' Both coordinates stay 0 unless b_XtaBtn reports a click, and then the Select below
        ' matches nothing.
        nRow = 0                                                            '行

        '[ボタン押下]
        b2Pro = b_XtaBtn(AddressSheet, e, nCol, nRow)                       'ボタン押下を返す

        If b2Pro = True Then
            ' Column 3 buttons move the row's address text one row down, and column 2 buttons move
            ' it one row up, through aMlx1_MovTxt. For example, a column 2 click on row 5 moves
            ' its text to row 4. The top row has only a down move and the bottom row only an up
            ' move, so the text never leaves rows 4 to 6.
            Select Case nRow
                Case 4                                                      'Ｃｃ（４行目）
                    Select Case nCol
                        Case 3                                              '３列目
                            aMlx1_MovTxt(nRow, nRow + 1)                    'データを移動する
                    End Select

                Case 5                                                      'Ｂｃｃ（５行目）
                    Select Case nCol
                        Case 2                                              '２列目
                            aMlx1_MovTxt(nRow, nRow - 1)                    'データを移動する
                        Case 3                                              '３列目
                            aMlx1_MovTxt(nRow, nRow + 1)                    'データを移動する
                    End Select

                Case 6                                                      '差出人（６行目）
                    Select Case nCol
                        Case 2                                              '２列目
                            aMlx1_MovTxt(nRow, nRow - 1)                    'データを移動する
                    End Select

                ' Rows 11 to 13 are the three attachment rows (header rows 10 to 12). A button
                ' there opens the file dialog for that row, whatever its column.
                Case 11, 12, 13                                             '添付ファイル（１１,１２,１３行目）
                    aMlx1_Ref(nRow)                                         '指定ボタン押下時処理
            End Select
        End If
    End Sub

    ' スプレッドのキー押された時処理
    Private Sub AddressSheet_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AddressSheet.KeyDown

        '●スプレッド編集でのキー押下処理
        Select Case e.KeyCode
            ' Only F2, Home and End are routed to a_Xta_EdtKey. e.Handled is passed ByRef, so VB
            ' copies the True set there back into the event args, marking the key as handled.
            Case Keys.F2, Keys.Home, Keys.End                               'Target Keys (Mappable Key Actions)
                a_Xta_EdtKey(AddressSheet, e.Shift, e.KeyCode, e.Handled)   'スプレッド編集でのキー押下処理
        End Select
    End Sub

    ' スプレッドの値変更時処理
    Private Sub AddressSheet_ValueChanged(ByVal sender As Object, ByVal e As GrapeCity.Win.ElTabelle.ValueChangedEventArgs) Handles AddressSheet.ValueChanged

        ' Values written while b2Evt is False, which happens during Load, are ignored, so loading
        ' the settings does not count as an edit.
        If b2Evt = False Then                                               'イベントの無効中
            Exit Sub
        End If

        '変更フラグのON
        b2Chg = True
    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：a_Txt_F02
    '   機能             ：テキストＢＯＸのＦ２キー処理
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Sub a_Txt_F02(ByRef oTxt As TextBox)

        'テキストボックスのキー押下処理
        With oTxt
            ' Toggle rule: a non-empty selection is replaced by a caret at the end of the text,
            ' and no selection selects everything. Pressing F2 repeatedly alternates between these
            ' two states.
            Select Case .SelectionLength
                Case Is > 0
                    ' Placing the start at TextLength leaves no characters after it, so the
                    ' selection collapses to a caret after the last character.
                    .SelectionStart = .TextLength

                Case Else
                    .SelectAll()
            End Select
        End With
    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：a_Txt_Rev
    '   機能             ：テキストの反転
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Sub a_Txt_Rev(ByRef oTxt As TextBox)

        ' Selects the whole body each time it gains focus, so typing replaces the existing text
        ' unless the caret is moved first.
        With oTxt
            '●行の反転
            .SelectAll()                                                    '行の反転
        End With
    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：a_Xta_EdtKey
    '   機能             ：スプレッド編集でのキー押下処理
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Sub a_Xta_EdtKey(ByRef oXta As GrapeCity.Win.ElTabelle.Sheet,
                             ByVal bSft As Boolean,
                             ByVal nCod As Integer,
                             ByRef bHan As Boolean)
        Dim nCur As Integer                                                 'カーソル位置

        ' CType requires the active cell's editor to be a TextEditor. A cell with another editor
        ' type, such as a button cell, makes the cast throw instead.
        Dim oTxtEdt As GrapeCity.Win.ElTabelle.Editors.TextEditor

        '[初期設定]
        nCur = 0                                                            'カーソル位置

        '[テキストボックスのセット]
        oTxtEdt = CType(oXta.ActiveCell.Editor, GrapeCity.Win.ElTabelle.Editors.TextEditor)

        '//
        '// スプレッド編集でのキー押下処理
        '//
        Select Case nCod
            ' Mirrors a_Txt_F02 inside a sheet cell. With no selection, the whole cell text is
            ' selected. With a selection, it is replaced by a caret at the end of the text.
            Case Keys.F2                                                    'Target Keys (Mappable Key Actions)
                With oTxtEdt
                    If .SelectionLength = 0 Then
                        .SelectionStart = 0
                        .SelectionLength = oXta.ActiveCell.Text.Length
                    Else
                        .SelectionStart = oXta.ActiveCell.Text.Length
                    End If
                End With

                '[テキストボックスの再セット]
                oXta.ActiveCell.Editor = oTxtEdt

            Case Keys.Home
                If bSft = True Then
                    With oTxtEdt
                        ' Shift+Home selects from the start of the text up to the caret: a caret
                        ' at 5 gives SelectionStart 0 and SelectionLength 5. Plain Home moves the
                        ' caret to 0 with nothing selected.
                        nCur = .CursorPosition
                        .SelectionStart = 0
                        .SelectionLength = nCur
                    End With
                Else
                    With oTxtEdt
                        .SelectionStart = 0
                        .SelectionLength = 0
                    End With
                End If

                '[テキストボックスの再セット]
                oXta.ActiveCell.Editor = oTxtEdt

            Case Keys.End
                If bSft = True Then
                    With oTxtEdt
                        ' Shift+End extends the selection from its current start to the end of the
                        ' text: with 10 characters and a start of 3, the length becomes 7. Plain
                        ' End puts the caret after the last character.
                        .SelectionLength = oXta.ActiveCell.Text.Length - .SelectionStart
                    End With
                Else
                    With oTxtEdt
                        .SelectionStart = oXta.ActiveCell.Text.Length
                        .SelectionLength = 0
                    End With
                End If

                '[テキストボックスの再セット]
                oXta.ActiveCell.Editor = oTxtEdt
        End Select

        ' Set on every call. Through the ByRef argument this marks the key event as handled, so
        ' the sheet does not also apply its own action to the same key.
        bHan = True                                                         '処理済
    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：a_XtaAct
    '   機能             ：カーソル位置を所定のセルに設定
    '   返り値           ：nCol                                             [i ]：列
    '                      nRow                                             [i ]：行
    '   機能説明         ：スプレッドのカーソル位置を設定
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Sub a_XtaAct(ByRef oXta As GrapeCity.Win.ElTabelle.Sheet,
                         ByVal nCol As Integer,
                         ByVal nRow As Integer)

        ' Callers pass a 1-based column and row, and subtracting z0Gap (1) gives the 0-based
        ' Position. For example, a_XtaAct(sheet, 1, 4) activates column 0, row 3.
        oXta.ActivePosition = New GrapeCity.Win.ElTabelle.Position(nCol - z0Gap,
                                                                   nRow - z0Gap)
    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：a_XtaEdtIni
    '   機能             ：スプレッドの初期設定
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Sub a_XtaEdtIni(ByRef oXta As GrapeCity.Win.ElTabelle.Sheet)

        '[初期設定]

        '[列][行ヘッダーの設定]

        '┌────────────────────┐
        '│[ 列ヘッダーの設定 ]　│
        '└────────────────────┘
        With oXta.ColumnHeaders
            ' Called once from Load, before any data or labels are written. The column and row
            ' header bands share the same WhiteSmoke-to-DarkGray gradient.
            .Style = GrapeCity.Win.ElTabelle.HeaderStyle.Office2007           'コラムヘッダーのスキン変更（Office2007形式）
            .GradientStyle = GrapeCity.Win.ElTabelle.GradientStyle.Vertical
            .GradientColors = New Color() {Color.WhiteSmoke, Color.DarkGray}
            .GradientDirection = GrapeCity.Win.ElTabelle.GradientDirection.Horizontal
        End With

        '┌──────────────────┐
        '│[ 行ヘッダーの設定 ]│
        '└──────────────────┘
        With oXta.RowHeaders
            .Style = GrapeCity.Win.ElTabelle.HeaderStyle.Office2007           '行ヘッダーのスキン変更（Office2007形式）
            .GradientStyle = GrapeCity.Win.ElTabelle.GradientStyle.Horizontal
            .GradientColors = New Color() {Color.WhiteSmoke, Color.DarkGray}
            .GradientDirection = GrapeCity.Win.ElTabelle.GradientDirection.Horizontal
        End With

        With oXta
            ' A dotted silver border marks the active cell; this setting is purely visual.
            .ActiveBorder = New GrapeCity.Win.ElTabelle.BorderLine(Color.Silver, GrapeCity.Win.ElTabelle.BorderLineStyle.Dotted)
            .AllowClipboard = True
            .ClipMode = GrapeCity.Win.ElTabelle.DataTransferMode.External
            ' Users cannot reorder columns or resize either header band, so the fixed cell
            ' positions that the other methods address keep their places.
            .AllowUserToOrderColumns = False
            ' Formula calculation and formula syncing are off, because the cells hold plain text
            ' such as addresses, paths and numbers.
            .AutoCalculate = False
            .SyncFormula = False

            .ColumnHeaders.AllowResize = False
            .RowHeaders.AllowResize = False

            .ExitOnArrows = True

            .Font = New Font("MS UI Gothic", 10, FontStyle.Regular)

            .HighlightEditText = True
            .KeepHighlighted = False
            .ProcessTabKey = False

            ' Only one cell can be selected, and only inside the data area, so ActivePosition and
            ' ActiveCell, which b_XtaBtn and a_Xta_EdtKey read, always name a single data cell.
            .SelectionType = GrapeCity.Win.ElTabelle.SelectionType.Single
            .SelectableArea = GrapeCity.Win.ElTabelle.SelectableArea.DataArea
            .ViewMode = GrapeCity.Win.ElTabelle.ViewMode.Normal
            .EditType = GrapeCity.Win.ElTabelle.EditType.InPlace               'Grid Edit Type
            .CornerHeaders.Style = GrapeCity.Win.ElTabelle.HeaderStyle.Flat    'Built-In HeaderStyle
            .CrossCursor = Cursors.Default


            'ショートカットキーの再設定
            .ShortCuts.Clear()
            ' Clearing first removes every default shortcut, so only the seven bindings added here
            ' remain. Control is combined by addition, which equals a bitwise Or because the key
            ' codes do not contain the modifier bit.
            .ShortCuts.Add(New GrapeCity.Win.ElTabelle.ShortCut(Keys.Escape, GrapeCity.Win.ElTabelle.KeyAction.CancelEdit))                          'Escape
            .ShortCuts.Add(New GrapeCity.Win.ElTabelle.ShortCut(CType(Keys.Home + Keys.Control, Keys), GrapeCity.Win.ElTabelle.KeyAction.FirstCell))   'Ctrl + Home
            .ShortCuts.Add(New GrapeCity.Win.ElTabelle.ShortCut(CType(Keys.End + Keys.Control, Keys), GrapeCity.Win.ElTabelle.KeyAction.LastCell))     'Ctrl + End
            .ShortCuts.Add(New GrapeCity.Win.ElTabelle.ShortCut(CType(Keys.Up + Keys.Control, Keys), GrapeCity.Win.ElTabelle.KeyAction.FirstRow))      'Ctrl + Up
            .ShortCuts.Add(New GrapeCity.Win.ElTabelle.ShortCut(CType(Keys.Down + Keys.Control, Keys), GrapeCity.Win.ElTabelle.KeyAction.LastRow))     'Ctrl + Down
            .ShortCuts.Add(New GrapeCity.Win.ElTabelle.ShortCut(CType(Keys.Left + Keys.Control, Keys), GrapeCity.Win.ElTabelle.KeyAction.FirstColumn)) 'Ctrl + Left
            .ShortCuts.Add(New GrapeCity.Win.ElTabelle.ShortCut(CType(Keys.Right + Keys.Control, Keys), GrapeCity.Win.ElTabelle.KeyAction.LastColumn)) 'Ctrl + Right

        End With

    End Sub

    '-------------------------------------------------------------------------------
    '   関数名           ：a_XtaTxtSet
    '   機能             ：スプレッドのデータセット（テキスト）
    '   返り値           ：oXta                                             [i ]：スプレッド
    '                      nCol                                             [i ]：Ｘ軸（列）
    '                      nRow                                             [i ]：Ｙ軸（行）
    '                      qTxt                                             [i ]：文字列
    '   機能説明         ：
    '   備考             ：
    '-------------------------------------------------------------------------------
    Private Sub a_XtaTxtSet(ByRef oXta As GrapeCity.Win.ElTabelle.Sheet,
                            ByVal nCol As Integer,
                            ByVal nRow As Integer,
                            ByVal qTxt As String)

        With oXta
            ' CellPosition only chooses which cell the CellText and CellValue properties address.
            ' It is converted from 1-based arguments by subtracting z0Gap, as in a_XtaAct.
            .CellPosition = New GrapeCity.Win.ElTabelle.Position(nCol - z0Gap,
                                                                 nRow - z0Gap)
            .CellText = qTxt
        End With
    End Sub

    '-------------------------------------------------------------------------------
    '   関数名           ：a_XtaValSet
    '   機能             ：スプレッドのデータセット（値）
    '   返り値           ：oXta                                             [i ]：スプレッド
    '                      nCol                                             [i ]：Ｘ軸（列）
    '                      nRow                                             [i ]：Ｙ軸（行）
    '                      qVal                                             [i ]：値
    '   機能説明         ：
    '   備考             ：
    '-------------------------------------------------------------------------------
    Private Sub a_XtaValSet(ByRef oXta As GrapeCity.Win.ElTabelle.Sheet,
                            ByVal nCol As Integer,
                            ByVal nRow As Integer,
                            ByVal qVal As String)

        With oXta
            .CellPosition = New GrapeCity.Win.ElTabelle.Position(nCol - z0Gap,
                                                                 nRow - z0Gap)
            ' Writes CellValue rather than CellText. aMlx1_SetCon uses it for the Bcc split row,
            ' and bMlx1_Send later reads that row back through CellValue.
            .CellValue = qVal
        End With
    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：b_FilTxtI
    '   機能             ：ファイル行入力
    '   返り値           ：qRetTxt                                          [ o]：取得した行の文字列
    '                      qRetErr                                          [ o]：エラー　　　
    '                      nRetErr                                          [ o]：エラー　　　
    '                      ByVal nRetErr As Integer =　０　　デフォルトは必ず定数のみにする。
    '                      VB.NET での Optional 引数の扱い方
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function b_FilTxtI(ByVal qFil As String,
                               ByRef qRetTxt As String,
                               Optional ByRef nRetErr As Integer = 0,
                               Optional ByRef qRetErr As String = "") As Boolean
        ' Reads the whole file into one string, adding vbCrLf after every line read, so a two-line
        ' file gives a, vbCrLf, b, vbCrLf. On any exception the Err number and description go to
        ' the ByRef outputs and False is returned. qRetTxt is assigned only on success.
        Dim b2Ret As Boolean                                                'リターン値

        Dim nFil As Integer                                                 'ファイル番号

        Dim qTxt As String                                                  'テキスト

        '[初期設定]
        b2Ret = True                                                        '正常

        '[編集]
        nFil = FreeFile()                                                   'ファイルＮｏ.取得

        '■行の取得（文字列）
        qTxt = ""                                                           'テキスト
        Try
            ' FreeFile gives the next unused VB file number, and that same number must be used to
            ' open, read and close the file.
            FileOpen(nFil, qFil, OpenMode.Input)                            'ファイルオープン

            Do Until EOF(nFil)
                qTxt &= LineInput(nFil) & vbCrLf                            'テキストフィールドを読み込む
            Loop

            FileClose(nFil)                                                 'ファイルクローズ

            '[返り値のセット]
            qRetTxt = qTxt                                                  'テキストのセット
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            b2Ret = False
        End Try

        Return b2Ret
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：b_FilTxtO
    '   機能             ：ファイル行出力
    '   返り値           ：qRetErr                                          [ o]：エラー　　　
    '                      nRetErr                                          [ o]：エラー　　　
    '                      ByVal nRetErr As Integer =　０　　デフォルトは必ず定数のみにする。
    '                      VB.NET での Optional 引数の扱い方
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function b_FilTxtO(ByVal qFil As String,
                               ByVal qTxt As String,
                               Optional ByRef nRetErr As Integer = 0,
                               Optional ByRef qRetErr As String = "") As Boolean
        ' OpenMode.Output creates the file or empties an existing one, so each call replaces the
        ' whole file. PrintLine then writes qTxt followed by a line break. bMlx1_Send passes the
        ' complete INI text in one call, with its own vbCrLf separators between values.
        Dim b2Ret As Boolean                                                'リターン値

        Dim nFil As Integer                                                 'ファイル番号

        '[初期設定]
        b2Ret = True                                                        '正常

        '[編集]
        nFil = FreeFile()                                                   'ファイルＮｏ.取得

        Try
            FileOpen(nFil, qFil, OpenMode.Output)                           'ファイルオープン

            PrintLine(nFil, qTxt)                                           '１行の追加

            FileClose(nFil)                                                 'ファイルクローズ
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            ' The Err number and description are returned through the optional ByRef arguments.
            ' bMlx1_Send passes neither, so it receives only the Boolean.
            b2Ret = False
        End Try

        Return b2Ret
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：b_XtaBtn
    '   機能             ：スプレッドのボタン押下
    '   返り値           ：True      押下された
    '                      False     押下されない
    '                      nRetCol                                          [ o]：戻り値（列）
    '                      nRetRow                                          [ o]：戻り値（行）
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function b_XtaBtn(ByRef oXta As GrapeCity.Win.ElTabelle.Sheet,
                              ByVal e As GrapeCity.Win.ElTabelle.CellNotifyEventArgs,
                              ByRef nRetCol As Integer,
                              ByRef nRetRow As Integer) As Boolean
        ' CellPosition is moved to e.Position first, so that CellEditor refers to the cell that
        ' raised the notification. True is returned only when that cell uses a ButtonEditor and
        ' the notification is ButtonClicked. The output coordinates come from ActivePosition plus
        ' z0Gap, 1-based like the other helpers, and they are left untouched when False is
        ' returned.
        Dim b2Ret As Boolean                                                '関数戻り値

        '[初期設定]
        b2Ret = False                                                       '初期値

        With oXta
            .CellPosition = e.Position                                      'カーソル移動（セル選択）

            '「.CellEditor is」で調べる
            If TypeOf .CellEditor Is GrapeCity.Win.ElTabelle.Editors.ButtonEditor Then
                If e.Name = GrapeCity.Win.ElTabelle.CellNotifyEvents.ButtonClicked Then       'ボタン押下
                    '■戻り値のセット
                    nRetCol = .ActivePosition.Column + z0Gap                'Ｘ座標のセット
                    nRetRow = .ActivePosition.Row + z0Gap                   'Ｙ座標のセット

                    b2Ret = True
                End If
            End If
        End With

        Return b2Ret
    End Function

    ' 数値変換
    Private Function n_Cchg(ByVal qNum As String) As Integer
        ' An empty string maps to 0. Any other text goes through CInt, so "25" gives 25 and "2.6"
        ' gives 3, while non-numeric text throws. Both callers wrap the call in their own Try
        ' blocks.
        Dim nRet As Integer

        '[初期設定]

        nRet = 0                                                            '初期値

        '■数値の編集

        Select Case qNum
            ' Only an exactly empty string takes this branch; a string of spaces reaches CInt.
            Case ""
                '処理なし（初期値が返る）
            Case Else
                nRet = CInt(qNum)                                           '数値変換
        End Select

        Return nRet
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：n_Ubound1
    '   機能             ：ｑAsをＵＢｏｕｎｄする
    '   返り値           ：qRetErr                                          [ o]：エラー　　　
    '                      nRetErr                                          [ o]：エラー　　　
    '                      ByVal nRetErr As Integer =　０　　デフォルトは必ず定数のみにする。
    '                      VB.NET での Optional 引数の扱い方
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function n_Ubound1(ByVal qAry() As String,
                               Optional ByRef nRetErr As Integer = 0,
                               Optional ByRef qRetErr As String = "") As Integer
        ' Returns the highest index of qAry, or -1 when UBound throws, with the Err details placed
        ' in the outputs. Callers either add 1 to get a count or loop from 0 to the result, so -1
        ' means zero items.
        Dim nRet As Integer

        '[初期設定]
        nRet = 0                                                            '初期値

        '■ｑAsをＵＢｏｕｎｄする
        Try
            nRet = UBound(qAry)
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With

            nRet = -1
        End Try

        Return nRet
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：q_AddYen
    '   機能             ：フォルダ書類に円マーク（\）を追加
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function q_AddYen(ByVal qBas As String) As String
        ' Appends a backslash unless the text already ends with one: "C:\App" becomes "C:\App\",
        ' and "C:\App\" is returned unchanged. Blank or all-space input is also returned
        ' unchanged, which keeps Substring from running on an empty string.
        Dim qRet As String

        qRet = qBas                                                         '初期設定
        With qRet
            If RTrim(qRet) = "" Then
            Else
                If .Substring(.Length - 1) = "\" Then
                Else
                    qRet &= "\"                                             '円マーク（\）を追加
                End If
            End If
        End With

        Return qRet
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：q_AppPth
    '   機能             ：アプリケーションフォルダ取得
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function q_AppPth(ByVal bAddYen As Boolean) As String

        ' Uses the folder of the executing assembly, not the process working directory, so the INI
        ' and import files are found next to the program however it was started.
        Dim qRet As String

        '[初期設定]
        qRet = ""

        '■アプリケーションのカレントディレクトリの取得
        qRet = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        '■末尾に"\"を追加する
        If bAddYen = True Then
            ' With the backslash added, callers can append a bare file name such as z2FilIni
            ' directly.
            qRet = q_AddYen(qRet)                                           '円マーク（\）を追加
        End If

        Return qRet
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：q_XtaTxtGet
    '   機能             ：スプレッドのデータ取得（テキスト）
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function q_XtaTxtGet(ByRef oXta As GrapeCity.Win.ElTabelle.Sheet,
                                 ByVal nCol As Integer,
                                 ByVal nRow As Integer,
                                 Optional ByVal nKnd As Integer = 1) As String
        ' nKnd 2 returns the cell's value cast to String. Any other value, including the default
        ' 1, returns the displayed text. Every call in this class uses the default.
        Dim qRet As String

        '[初期設定]
        qRet = ""

        With oXta
            .CellPosition = New GrapeCity.Win.ElTabelle.Position(nCol - z0Gap,
                                                                 nRow - z0Gap)
            Select Case nKnd
                Case 2
                    qRet = CType(.CellValue, String)
                Case Else
                    qRet = .CellText
            End Select
        End With

        Return qRet
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：aMlx1_MovTxt
    '   機能             ：データを移動する
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Sub aMlx1_MovTxt(ByVal nRowCur As Integer,
                            ByVal nRowMov As Integer)
        ' Moves the column 0 text rather than copying it: the source cell is emptied and the
        ' target is overwritten, so whatever the target held is lost. Rows are 1-based, so (5, 4)
        ' moves the text of header row 4 into header row 3.
        Dim qDat As String                                                  '現在のデータ

        '[初期設定]
        qDat = ""                                                           '現在のデータ

        With AddressSheet
            '■データの取得と削除
            .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, nRowCur - z0Gap)
            qDat = .CellText                                                '現在のデータの取得
            ' The source is cleared before the target is written, so a call with the same row for
            ' both would end with that row holding its original text.
            .CellText = ""                                                  'データの削除

            '■データの設定
            .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, nRowMov - z0Gap)
            .CellText = qDat                                                '現在のデータの設定
        End With
    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：aMlx1_Ref
    '   機能             ：指定ボタン押下時処理
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Sub aMlx1_Ref(ByVal nRow As Integer)
        ' The dialog opens with the row's current path as its file name. Only an OK result with a
        ' non-empty name is written back, so cancelling leaves the cell as it was.
        Dim qRet As String                                                  '取得項目

        '[初期設定]
        qRet = ""

        With AttachmentDialog
            .FileName = q_XtaTxtGet(AddressSheet, 1, nRow)                  '最初に設定されるファイル名
            .Title = "■ " & "添付ファイル指定" & " ■"
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then    'ファイル選択OK
                qRet = .FileName                                            'カレントのファイル
            End If
        End With

        If qRet = "" Then

        Else
            ' Stores the full path chosen in the dialog. bMlx1_Send later opens it as an
            ' attachment, and that fails if the file has been moved since.
            Call a_XtaTxtSet(AddressSheet, 1, nRow, qRet)                   '添付ファイル
        End If

    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：aMlx1_SetCon
    '   機能             ：メール設定ＩＮＩファイルの取得
    '   返り値           ：
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Sub aMlx1_SetCon()
        ' Fills the sheet from two independent sources. Values from the settings INI are written
        ' only if the whole file was read without error. The text of the import file goes into the
        ' Bcc row. A missing INI is ignored without a message, while a failed import shows an
        ' error. Called only from Load, while b2Evt is False.
        Const qMsgNme As String = "■ " & z2Nme & " ■"
        Dim nCboDiv As Integer

        Dim qSmtp As String                                                 'ＳＭＴＰサーバ
        Dim qAdrTo As String                                                '宛先
        Dim qAdrFrom As String                                              '差出人
        Dim qNmeFrom As String                                              '差出人名
        Dim qPrt As String                                                  'ポート番号
        Dim qCreUsr As String                                               '認証用ＩＤ
        Dim qCrePwd As String                                               '認証用ＰＷ
        Dim nErr As Integer                                                 'エラー番号

        Dim qPthApp As String                                               'アプリケーションのカレントパス
        Dim qFilTmp As String                                               'テンポラリ－ファイル
        Dim qFilIni As String                                               'ＩＮＩファイル

        Dim qTxt As String                                                  'テキスト
        Dim qMsg As String                                                  'メッセージ

        '[初期設定]
        nCboDiv = 0
        nErr = 0
        qSmtp = ""
        qAdrTo = ""
        qAdrFrom = ""
        qNmeFrom = ""
        qPrt = ""

        qCreUsr = ""
        qCrePwd = ""

        qTxt = ""
        qMsg = ""

        '■アプリケーションパスの取得
        qPthApp = q_AppPth(True)
        ' Both file names are built from the application folder, which q_AppPth(True) returns with
        ' a trailing backslash.
        qFilTmp = qPthApp & z2FilTmp                                        'テンポラリ－ファイル
        qFilIni = qPthApp & z2FilIni                                        'ＩＮＩファイル

        '■ＩＮＩファイルの取得

        If bMlx1_IniI(qFilIni, qSmtp, qPrt, qAdrTo, qAdrFrom, qNmeFrom,
                      nCboDiv, qCreUsr, qCrePwd) = True Then

            ' INI values are written using 1-based rows that match the labels set in Load: SMTP 1,
            ' port 2, To 4, sender 7, sender name 8, Bcc split 21, user 26 and password 27.
            Call a_XtaTxtSet(AddressSheet, 1, 1, qSmtp)
            Call a_XtaTxtSet(AddressSheet, 1, 2, qPrt)
            Call a_XtaTxtSet(AddressSheet, 1, 4, qAdrTo)
            Call a_XtaTxtSet(AddressSheet, 1, 7, qAdrFrom)
            Call a_XtaTxtSet(AddressSheet, 1, 8, qNmeFrom)
            ' The split count goes through a_XtaValSet, so the row receives a value rather than
            ' display text. A missing INI line leaves it at 0, which means sending all Bcc
            ' addresses at once.
            Call a_XtaValSet(AddressSheet, 1, 21, nCboDiv.ToString)
            Call a_XtaTxtSet(AddressSheet, 1, 26, qCreUsr)
            ' The stored password is Base64 DES text. q_PwdDec turns it back into the plain text
            ' that was entered, or into an empty string if it cannot be decrypted.
            Call a_XtaTxtSet(AddressSheet, 1, 27, q_PwdDec(qCrePwd, False))
        End If

        '■メール設定ＩＮＩファイルの値の取得
        If bMlx1_Import(qFilTmp, qTxt, nErr) = False Then
            ' nErr is the VB Err number captured by bMlx1_Import. A missing import file also makes
            ' FileOpen throw, so it takes this path at every start.
            qMsg = "メーラ設定時にエラーが発生しましたので、メールアドレスを取得できませんでした。" & "(" & nErr & ")"
            MsgBox(qMsg, vbCritical, qMsgNme)
        Else
            ' Row 6 is header row 5, labelled Ｂｃｃ, so the imported address text replaces whatever
            ' the Bcc row held.
            Call a_XtaTxtSet(AddressSheet, 1, 6, qTxt)                      'アドレス

            'テンポラリー削除
            Try
                ' The import file is deleted only after a successful read. A failed delete is
                ' ignored, which leaves the file in place to be read again at the next start.
                My.Computer.FileSystem.DeleteFile(qFilTmp)
            Catch ex As Exception

            End Try
        End If
    End Sub

    '---------------------------------------------------------------------------------------
    '   関数名           ：bMlx1_Chk
    '   機能             ：入力データのチェック
    '   返り値           ：True      正常
    '                      False     エラー
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function bMlx1_Chk() As Boolean
        ' Only the SMTP server and To rows are required. The first missing one is reported, focus
        ' returns to the sheet and the cursor moves to that row, so the user fixes one field per
        ' attempt. Values are passed through RTrim, so text made only of spaces counts as empty.
        Dim b2Ret As Boolean                                                'リターン値

        Dim qMsg As String                                                  'ＭｓｇＢｯｸ
        Dim qMsgNme As String                                               'ＭｓｇＢｯｸタイトル

        '[初期設定]
        b2Ret = False                                                       '初期値
        qMsg = ""                                                           'ＭｓｇＢｯｸ
        qMsgNme = "■ " & z2Nme & " ■"                                      'ＭｓｇＢｯｸタイトル

        '■入力データのチェック
        If RTrim(q_XtaTxtGet(AddressSheet, 1, 1)) = "" Then                 'ＳＭＴＰサーバのデータ取得
            qMsg = "ＳＭＴＰサーバのデータがありません。" & vbCr & vbCr & _
                   "ＳＭＴＰサーバは必ず入力する必要がありますので、入力してください。"
            MsgBox(qMsg, vbExclamation, qMsgNme)                            'メッセージの表示
            AddressSheet.Focus()                                            'スプレッドへフォーカス
            ' The same 1-based row as checked, row 1, so the cursor lands on the SMTP server cell
            ' the message names.
            a_XtaAct(AddressSheet, 1, 1)                                    'カーソル位置を所定のセルに設定
        Else
            If RTrim(q_XtaTxtGet(AddressSheet, 1, 4)) = "" Then             '宛先のデータ取得
                qMsg = "宛先のデータがありません。" & vbCr & vbCr & _
                       "宛先は必ず入力する必要がありますので、入力してください。"
                MsgBox(qMsg, vbExclamation, qMsgNme)                        'メッセージの表示
                AddressSheet.Focus()                                        'スプレッドへフォーカス
                a_XtaAct(AddressSheet, 1, 4)                                'カーソル位置を所定のセルに設定
            Else
                ' Other rows are not checked here, so an empty sender or a bad address only shows
                ' up as an error during the send.
                b2Ret = True
            End If
        End If

        Return b2Ret
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：bMlx1_Import
    '   機能             ：メール設定ＩＮＩファイルの値の取得
    '   返り値           ：qRetTxt                                          [ o]：取得した行の文字列
    '                      qRetErr                                          [ o]：エラー　　　
    '                      nRetErr                                          [ o]：エラー　　　
    '                      ByVal nRetErr As Integer =　０　　デフォルトは必ず定数のみにする。
    '                      VB.NET での Optional 引数の扱い方
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function bMlx1_Import(ByVal qFil As String,
                                  ByRef qRetTxt As String,
                                  Optional ByRef nRetErr As Integer = 0,
                                  Optional ByRef qRetErr As String = "") As Boolean
        ' Unlike b_FilTxtI, lines are joined with no separator. A file with the lines "a@x," and
        ' "b@y" gives "a@x,b@y", so each line has to end with its own comma to keep the addresses
        ' apart when the text is later split on commas.
        Dim b2Ret As Boolean                                                'リターン値

        Dim nFil As Integer                                                 'ファイル番号

        Dim qTxt As String                                                  'テキスト

        '[初期設定]
        b2Ret = True                                                        '正常

        '[編集]
        nFil = FreeFile()                                                   'ファイルＮｏ.取得

        '■行の取得（文字列）
        qTxt = ""                                                           'テキスト
        Try
            FileOpen(nFil, qFil, OpenMode.Input)                            'ファイルオープン

            Do Until EOF(nFil)
                qTxt &= LineInput(nFil)                                     'テキストフィールドを読み込む
            Loop

            ' qRetTxt is set only after the file has been closed. On an exception it keeps the
            ' caller's value, which aMlx1_SetCon does not use on failure.
            FileClose(nFil)                                                 'ファイルクローズ

            '[返り値のセット]
            qRetTxt = qTxt                                                  'テキストのセット
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            b2Ret = False
        End Try

        Return b2Ret
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：bMlx1_IniI
    '   機能             ：メール設定ＩＮＩファイル読込
    '   返り値           ：qRetErr                                          [ o]：エラー　　　
    '                      nRetErr                                          [ o]：エラー　　　
    '                      ByVal nRetErr As Integer =　０　　デフォルトは必ず定数のみにする。
    '                      VB.NET での Optional 引数の扱い方
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function bMlx1_IniI(ByVal qFil As String,
                                ByRef qRetSmtp As String,
                                ByRef qRetPort As String,
                                ByRef qRetAdrTo As String,
                                ByRef qRetAdrFrom As String,
                                ByRef qRetNmeFrom As String,
                                ByRef nRetCboDiv As Integer,
                                ByRef qRetCreUsr As String,
                                ByRef qRetCrePwd As String,
                                Optional ByRef nRetErr As Integer = 0,
                                Optional ByRef qRetErr As String = "") As Boolean
        ' Reads up to eight lines, placing each in its own ByRef output by position: 1 SMTP, 2 To,
        ' 3 sender, 4 sender name, 5 port, 6 Bcc split, 7 user, 8 encrypted password. This order
        ' must match the qIniDat text built in bMlx1_Send. A shorter file leaves the remaining
        ' outputs as the caller initialised them.
        Dim b2Ret As Boolean                                                'リターン値

        Dim nCnt As Integer                                                 'カウンター
        Dim nFil As Integer                                                 'ファイル番号

        Dim qTxt As String                                                  'テキスト

        '[初期設定]
        b2Ret = True                                                        '正常

        '[編集]
        nCnt = 0                                                            'カウンター
        nFil = FreeFile()                                                   'ファイルＮｏ.取得

        '■行入力（文字列）
        qTxt = ""

        Try
            FileOpen(nFil, qFil, OpenMode.Input)                            'ファイルオープン

            Do Until EOF(nFil)
                ' The counter is raised before the Select, so the ninth pass reaches Case Is >= 9
                ' and leaves the loop without reading, and any later lines are ignored.
                nCnt += 1

                Select Case nCnt
                    Case 1
                        qRetSmtp = LineInput(nFil)                          'ＳＭＴＰのデータを読み込む

                    Case 2
                        qRetAdrTo = LineInput(nFil)                         '宛先のデータを読み込む

                    Case 3                                                  'm20150422
                        qRetAdrFrom = LineInput(nFil)                       '差出人のデータを読み込む

                    Case 4                                                  'm20150422
                        qRetNmeFrom = LineInput(nFil)                       '差出人名のデータを読み込む

                    Case 5
                        qRetPort = LineInput(nFil)                          'ポート番号のデータを読み込む

                    Case 6                                                  'm20150422
                        ' n_Cchg turns an empty line into 0. Non-numeric text throws, which makes
                        ' the whole read return False, so aMlx1_SetCon then writes none of the INI
                        ' values.
                        nRetCboDiv = n_Cchg(LineInput(nFil))                'Ｂｃｃ分割送信数の読み込み

                    Case 7
                        qRetCreUsr = LineInput(nFil)                        '認証ＩＤのデータを読み込む

                    Case 8
                        qRetCrePwd = LineInput(nFil)                        'ＰＷのデータを読み込む

                    Case Is >= 9
                        Exit Do
                End Select
            Loop

            FileClose(nFil)                                                 'ファイルクローズ

        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            ' Outputs already filled from earlier lines keep their values, but the caller sees
            ' only False and ignores them all.
            b2Ret = False
        End Try

        Return b2Ret
    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：bMlx1_Send
    '   機能             ：メール送信
    '   返り値           ：True      正常
    '                      False     エラー
    '                      nRetErr                                          [ o]：エラー　　　
    '                      qRetErr                                          [ o]：エラー　　　
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function bMlx1_Send(Optional ByRef nRetErr As Integer = 0,
                                Optional ByRef qRetErr As String = "") As Boolean
        ' Collects every field from the sheet and the body, saves the settings INI, then sends one
        ' message, or several when Bcc is split into batches, through bMlx1_SendExe. A failure in
        ' SendExe leaves via Exit Try before b2Ret is set, so the final message reports the error
        ' text and number that SendExe filled in. The result is shown to the user here as well as
        ' returned.
        Dim b2Ret As Boolean                                                'リターン値
        Dim b2Run As Boolean                                                '実行フラグ

        Dim nCntTot As Integer                                              '対象者の合計
        Dim nBccCnt As Integer                                              '１回のＢｃｃ送信数
        Dim i0 As Integer                                                   'カウンター
        Dim nBccSuu As Integer                                              'Ｂｃｃ分割送信数
        Dim nBccStt As Integer                                              'Ｂｃｃ開始No.
        Dim nBccEnd As Integer                                              'Ｂｃｃ終了No.

        Dim qTxt As String                                                  'テキスト
        Dim qMsgNme As String                                               '表示メッセージタイトル

        Dim qAdrTo As String                                                '宛先
        Dim qAdrCc As String                                                'Ｃｃ　　　                                 'm20150422
        Dim qAdrBcc As String                                               'Ｂｃｃ　　　                               'm20150422
        Dim qAdrFrom As String                                              '差出人
        Dim qNmeFrom As String                                              '差出人名
        Dim qSubject As String                                              'タイトル
        Dim qBody As String                                                 '本文

        Dim qFilAdd() As String                                             '添付ファイル
        Dim qFilIni As String                                               'ＩＮＩファイル
        Dim qBccA() As String                                               'Ｂｃｃ配列
        Dim qBccTmp() As String                                             'Ｂｃｃ分割

        Dim qSmtp As String                                                 'ＳＭＴＰサーバ
        Dim qPrt As String                                                  'ポート番号
        Dim qCreUsr As String                                               '認証用ＩＤ
        Dim qCrePwd As String                                               '認証用ＰＷ

        Dim qIniDat As String                                               'ＩＮＩ出力データ

        '[初期設定]
        b2Ret = False                                                       '初期値
        b2Run = False                                                       '実行フラグ
        nCntTot = 0                                                         '対象者の合計
        ' Bcc addresses are stored in qBccA from index 1 (z0Gap), so the first batch starts at 1.
        nBccStt = z0Gap                                                     'Ｂｃｃ開始No.
        nBccEnd = 0                                                         'Ｂｃｃ終了No.
        nBccCnt = 0                                                         '１回のＢｃｃ送信数
        nBccSuu = 0                                                         'Ｂｃｃ分割数

        'm20151023
        qTxt = ""
        qAdrTo = ""
        qAdrCc = ""
        qAdrBcc = ""
        qAdrFrom = ""
        qNmeFrom = ""
        qSubject = ""
        qBody = ""
        qSmtp = ""
        qPrt = ""
        qCreUsr = ""                                                        '認証用ＩＤ
        qCrePwd = ""                                                        '認証用ＰＷ
        qIniDat = ""
        ' The same INI path that aMlx1_SetCon reads, so the next start shows the settings that
        ' were used for this send.
        qFilIni = q_AppPth(True) & z2FilIni
        qMsgNme = "■ " & z2Nme & " ■"

        ' Three slots, indexes 0 to 2, one for each attachment row. This bound must follow z2AddS,
        ' because both the read loop below and bMlx1_SendExe loop up to it.
        ReDim qFilAdd(2)
        ReDim qBccA(0)

        '[開始処理]
        With LblMsg1
            ' Shown and repainted at once, because the send runs on the UI thread and the form
            ' cannot repaint until it returns.
            .Visible = True
            .Refresh()
        End With

        Try
            With AddressSheet
                '■スプレッドより値を取得
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 0)      'ＳＭＴＰサーバ
                ' Positions here are 0-based and set directly rather than through the 1-based
                ' helpers: row 0 SMTP, 1 port, 3 To, 4 Cc, 5 Bcc, 6 sender, 7 sender name, 8
                ' subject, 10 to 12 attachments, 20 Bcc split, 25 user and 26 password.
                qSmtp = .CellText                                               'データの取得
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 1)      'ポート番号
                qPrt = .CellText                                                'データの取得
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 3)      '宛先
                qAdrTo = .CellText                                              'データの取得
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 4)      'Ｃｃ
                qAdrCc = .CellText                                              'データの取得
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 5)
                qAdrBcc = .CellText                                             'データの取得
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 6)
                qAdrFrom = .CellText                                            'データの取得
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 7)
                qNmeFrom = .CellText                                            'データの取得
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 8)
                qSubject = .CellText                                            'データの取得

                For i0 = 1 To z2AddS
                    .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 10 + i0 - 1)
                    ' Empty attachment rows are stored as empty strings, which bMlx1_SendExe
                    ' skips.
                    qFilAdd(i0 - 1) = .CellText
                Next i0

                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 20)
                ' The split setting is read from CellValue, where a_XtaValSet wrote it. An empty
                ' value gives 0 through n_Cchg.
                nBccSuu = n_Cchg(.CellValue.ToString)                           'Ｂｃｃ分割送信数
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 25)
                qCreUsr = .CellText                                             '認証用ユーザ名
                .CellPosition = New GrapeCity.Win.ElTabelle.Position(0, 26)
                qCrePwd = .CellText                                             'パスワード
            End With

            '本文
            qBody = BodyTextBox.Text

            'ini書き込み
            qIniDat = qSmtp & vbCrLf & qAdrTo & vbCrLf & qAdrFrom & vbCrLf & qNmeFrom & vbCrLf &
                    qPrt & vbCrLf & nBccSuu.ToString & vbCrLf & qCreUsr & vbCrLf & EncryptPassword(qCrePwd, False)      'm20150422
            ' The INI is rewritten before any mail is sent, in the line order bMlx1_IniI reads,
            ' with the password stored as Base64 DES text. The entered settings are therefore kept
            ' whether or not the send succeeds.
            b2Run = b_FilTxtO(qFilIni, qIniDat)                                 'ファイル出力

            '<<Ｂｃｃ　分割送信数>>
            If qAdrBcc <> "" Then
                ' Bcc is split on commas into a 1-based array: for "a,b,c", nCntTot is 3 and qBccA
                ' holds a, b and c at indexes 1 to 3.
                qBccTmp = qAdrBcc.Split(CChar(","))                             'Ｂｃｃを配列へ
                nCntTot = n_Ubound1(qBccTmp) + 1                                'アドレス総数の取得
                ' An upper bound of nCntTot + 1 gives indexes 0 to nCntTot + 1. Index 0 and the
                ' last slot stay unused, because batches only ever cover indexes 1 to nCntTot.
                ReDim qBccA(nCntTot + z0Gap)

                For i0 = 1 To nCntTot
                    qBccA(i0) = qBccTmp(i0 - 1)
                Next i0

            End If

            ' With no Bcc, a single message is sent with a count of 0, which makes bMlx1_SendExe
            ' add no Bcc recipients.
            Select Case nCntTot
                Case 0
                    If bMlx1_SendExe(qSmtp, qPrt, qAdrTo, qAdrCc, qAdrBcc, qAdrFrom, qNmeFrom, qSubject, qBody, qFilAdd,
                                     0, 0, 0,
                                     qBccA,
                                     qCreUsr, qCrePwd,
                                     nRetErr, qRetErr) = False Then
                        Exit Try
                    End If

                Case Else
                    Select Case nBccSuu
                        Case 0                                                                      '全てのBccを一度に送信

                            ' A split setting of 0 puts every Bcc address, indexes 1 to nCntTot,
                            ' into one message.
                            nBccEnd = nCntTot
                            If bMlx1_SendExe(qSmtp, qPrt, qAdrTo, qAdrCc, qAdrBcc, qAdrFrom, qNmeFrom, qSubject, qBody, qFilAdd,
                                             nCntTot, nBccStt, nBccEnd,
                                             qBccA,
                                             qCreUsr, qCrePwd,
                                             nRetErr, qRetErr) = False Then
                                Exit Try
                            End If

                        Case Else
                            ' Sets the batch size for each message from the split setting: 2 gives
                            ' 50, 3 gives 100, and 1 or any other non-zero value gives 25.
                            Select Case nBccSuu
                                Case 2
                                    nBccCnt = 50
                                Case 3
                                    nBccCnt = 100
                                Case Else
                                    nBccCnt = 25
                            End Select

                            Do                                                                      '<<繰り返し処理>>
                                ' Each pass sends Bcc indexes nBccStt to nBccEnd, with the end
                                ' clipped to the total. For 120 addresses in batches of 50, the
                                ' passes are 1-50, 51-100 and 101-120. That makes three messages,
                                ' all with the same To, Cc, subject, body and attachments.
                                nBccEnd = nBccStt + nBccCnt - z0Gap
                                If nBccEnd > nCntTot Then                                           '対象者数を超えた場合
                                    nBccEnd = nCntTot
                                End If

                                If bMlx1_SendExe(qSmtp, qPrt, qAdrTo, qAdrCc, qAdrBcc, qAdrFrom, qNmeFrom, qSubject, qBody, qFilAdd,
                                                 nCntTot, nBccStt, nBccEnd,
                                                 qBccA,
                                                 qCreUsr, qCrePwd,
                                                 nRetErr, qRetErr) = False Then
                                    Exit Try
                                End If

                                ' The loop stops once the clipped end reaches the total. If a
                                ' batch fails, the earlier batches have already gone out, and Exit
                                ' Try skips the rest.
                                nBccStt = nBccStt + nBccCnt

                            Loop Until nBccEnd >= nCntTot                                           '<<終了条件：対象者分終了>>

                    End Select
            End Select

            '[正常終了]
            b2Ret = True
        Catch ex As Exception
            ' Exceptions raised in this method itself, such as while reading the sheet or
            ' converting the split count, end up here. Only the Err number is captured, so the
            ' message shows whatever text qRetErr already held.
            With Err()
                nRetErr = .Number
            End With

            Exit Try
        End Try

        '[終了処理]
        LblMsg1.Visible = False
        ' The progress label is hidden before the result box appears, so it is not left showing
        ' behind the message on either path.
        Select Case b2Ret                                                   'リターン値
            Case True
                qTxt = "メール送信しました。"
                MsgBox(qTxt, vbInformation, qMsgNme)                        '「＜処理の終了＞」
            Case Else
                ' qRetErr and nRetErr are the values filled by bMlx1_SendExe, or by the Catch
                ' above, and they are returned to BtnEnt1_Click as well.
                qTxt = "メール送信時にエラーが発生しました。" & vbCrLf & vbCrLf & _
                       "＜" & qRetErr & "(" & nRetErr & ")＞"
                MsgBox(qTxt, vbCritical, qMsgNme)
        End Select

        '[戻り値のセット]
        bMlx1_Send = b2Ret

    End Function

    '---------------------------------------------------------------------------------------
    '   関数名           ：bMlx1_SendExe
    '   機能             ：メール送信実行<<通常はここを編集>>
    '   返り値           ：True      正常
    '                      False     エラー
    '                      nRetErr                                          [ o]：エラー　　　
    '                      qRetErr                                          [ o]：エラー　　　
    '                      ByVal nRetErr As Integer =　０　　デフォルトは必ず定数のみにする。
    '                      VB.NET での Optional 引数の扱い方
    '   機能説明         ：
    '   備考             ：
    '---------------------------------------------------------------------------------------
    Private Function bMlx1_SendExe(ByVal qSmtp As String,
                                    ByVal qPrt As String,
                                    ByVal qAdrTo As String,
                                    ByVal qAdrCc As String,
                                    ByVal qAdrBcc As String,
                                    ByVal qAdrFrom As String,
                                    ByVal qNmeFrom As String,
                                    ByVal qSubject As String,
                                    ByVal qBody As String,
                                    ByVal qFilAddA() As String,
                                    ByVal nBccS As Integer,
                                    ByVal nBccStt As Integer,
                                    ByVal nBccEnd As Integer,
                                    ByVal qBccA() As String,
                                    ByVal qCreUsr As String,
                                    ByVal qCrePwd As String,
                                    Optional ByRef nRetErr As Integer = 0,
                                    Optional ByRef qRetErr As String = "") As Boolean
        ' Builds one plain-text UTF-8 message and sends it through a new SmtpClient. Returns True
        ' only when Send completes, and the message and client are disposed on both the success
        ' and the failure path.
        Dim b2Ret As Boolean                                                'リターン値

        Dim mailMsg As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage()
        Dim mailSmtp As System.Net.Mail.SmtpClient
        Dim qAdrToA() As String                                             '宛先
        Dim qAdrCcA() As String                                             'Ｃｃ                                        'm20150422
        Dim i0 As Integer                                                   'カウンタ
        Dim ii As Integer                                                   'カウンタ
        Dim iCc As Integer                                                  'カウンタ　　　　　　　　　　　　　'm20150422
        Dim iBcc As Integer                                                 'カウンタ

        '[初期設定]
        b2Ret = False                                                       '初期値

        Try
            '宛先
            With mailMsg
                .BodyEncoding = System.Text.Encoding.GetEncoding("UTF-8")
                .IsBodyHtml = False                                         'テキストメール

                If qAdrTo <> "" Then
                    ' To and Cc are split on commas, and each part must be a valid address for
                    ' MailAddress. An empty part, such as one left by a trailing comma in "a@x,",
                    ' makes the constructor throw and fails the whole send, with the error message
                    ' in qRetErr.
                    qAdrToA = qAdrTo.Split(CChar(","))                      '宛先を配列へ
                    For i0 = 0 To n_Ubound1(qAdrToA)
                        .To.Add(New System.Net.Mail.MailAddress(qAdrToA(i0)))
                    Next
                End If

                '差出人
                .From = New System.Net.Mail.MailAddress(qAdrFrom, qNmeFrom)

                '【ＣＣ】
                If qAdrCc <> "" Then                                        'Ｃｃがある場合
                    qAdrCcA = qAdrCc.Split(CChar(","))                      'Ｃｃを配列へ
                    For iCc = 0 To n_Ubound1(qAdrCcA)
                        .CC.Add(New System.Net.Mail.MailAddress(qAdrCcA(iCc)))
                    Next
                End If

                '【Ｂｃｃ】
                If nBccS > 0 Then
                    ' Only Bcc indexes nBccStt to nBccEnd of the 1-based qBccA are added, so each
                    ' batch from bMlx1_Send becomes its own message. When nBccS is 0, no Bcc is
                    ' added.
                    For iBcc = nBccStt To nBccEnd
                        .Bcc.Add(New System.Net.Mail.MailAddress(qBccA(iBcc)))
                    Next
                End If

                'タイトル、本文
                .Subject = qSubject
                .Body = qBody

                '添付ファイル
                For ii = 1 To z2AddS
                    ' Empty slots are skipped. Each filled slot is a file path opened by
                    ' Attachment, so a missing or unreadable file throws here and fails the send.
                    If qFilAddA(ii - 1) <> "" Then
                        .Attachments.Add(New System.Net.Mail.Attachment(qFilAddA(ii - 1)))
                    End If
                Next ii

            End With

            'SMTPサーバ設定
            mailSmtp = New System.Net.Mail.SmtpClient()
            With mailSmtp
                .Host = qSmtp
                Select Case qPrt
                    Case "", "0"
                        ' An empty port or "0" falls back to 25, the standard SMTP port. Any other
                        ' text is converted with CInt, which throws on non-numeric input.
                        .Port = 25
                    Case Else
                        .Port = CInt(qPrt)
                End Select
                ' Timeout is in milliseconds, so the client gives up after 100 seconds.
                .Timeout = 100000

                '***ユーザ認証
                If qCreUsr.TrimEnd <> "" Then
                    ' Credentials, and SSL with them, are used only when a user name is entered.
                    ' Without one, the mail is sent without authentication and with EnableSsl left
                    ' at its default of False.
                    .Credentials = New System.Net.NetworkCredential(qCreUsr, qCrePwd)
                    .EnableSsl = True                                       '認証情報はSTARTTLSの後に送る

                End If

                .Send(mailMsg)                                              '送信
            End With
        Catch ex As Exception
            With Err()
                nRetErr = .Number
                qRetErr = .Description
            End With
            mailMsg.Dispose()                                               '添付ファイルの解放
            ' mailSmtp is still Nothing when the failure happened while the message was being
            ' built, before the client was created.
            If mailSmtp IsNot Nothing Then mailSmtp.Dispose()

            ' Leaving here returns b2Ret, which is still False.
            Exit Function
        End Try

        '--送信完了--
        mailMsg.Dispose()
        ' On the success path both objects are released only after Send has returned.
        mailSmtp.Dispose()

        '[正常終了]
        b2Ret = True

        Return b2Ret
    End Function

    ' パスワード復号
    Public Function q_PwdDec(ByVal qDec As String, ByRef bRetErr As Boolean) As String
        ' Reverses EncryptPassword. The text is Base64-decoded, decrypted with DES using the same
        ' key and IV derived from z0PwdKey, and read back as UTF-8. Any failure, such as text that
        ' is not Base64 or that does not decrypt with this key, returns an empty string and sets
        ' bRetErr.
        Dim qRet As String

        qRet = ""
        bRetErr = False

        Try
            Dim stream As CryptoStream
            Dim trans As ICryptoTransform
            Dim des As DESCryptoServiceProvider
            Dim bytEnc() As Byte
            Dim bytKey() As Byte
            Dim mem As MemoryStream
            Dim sr As StreamReader

            des = New DESCryptoServiceProvider()                                        'インスタンス作成

            bytKey = System.Text.Encoding.UTF8.GetBytes(z0PwdKey)                       '暗号／復号キーのセット
            With des
                ' Key and IV are both cut or folded from the same key bytes to the provider's
                ' default sizes, 8 bytes each for DES. Both must match the values EncryptPassword
                ' uses, or decryption fails or returns different text.
                .Key = byt_ResizeAryA(.Key.Length, bytKey)
                .IV = byt_ResizeAryA(.IV.Length, bytKey)
            End With

            ' Throws for text that is not valid Base64, which the Catch turns into an empty result
            ' with bRetErr set.
            bytEnc = System.Convert.FromBase64String(qDec)                              'デコード

            mem = New MemoryStream(bytEnc)
            trans = des.CreateDecryptor()
            stream = New CryptoStream(mem, trans, CryptoStreamMode.Read)                'CryptoStreamオブジェクト作成

            sr = New StreamReader(stream, System.Text.Encoding.UTF8)
            ' ReadToEnd drives the decryption through the CryptoStream, which strips the padding
            ' added by EncryptPassword.
            qRet = sr.ReadToEnd()                                                       '復号データ取得

            sr.Close()
            stream.Close()
            mem.Close()
        Catch ex As Exception
            bRetErr = True
        End Try
        Return qRet
    End Function

    ' パスワード暗号
    Public Function EncryptPassword(ByVal qEnc As String, ByRef bRetErr As Boolean) As String
        ' The UTF-8 bytes of the text are DES-encrypted with the same key and IV that q_PwdDec
        ' uses. The ciphertext is returned as Base64, so it fits on one INI line with no line
        ' breaks. On failure the result is an empty string and bRetErr is set.
        Dim qRet As String

        qRet = ""
        bRetErr = False

        Try
            Dim bytEnc() As Byte
            Dim stream As CryptoStream
            Dim des As DESCryptoServiceProvider
            Dim trans As ICryptoTransform
            Dim bytKey() As Byte
            Dim mem As MemoryStream
            Dim bytRet() As Byte

            bytEnc = System.Text.Encoding.UTF8.GetBytes(qEnc)                           'パスワードをバイト配列に変換

            des = New DESCryptoServiceProvider()                                        'インスタンス作成

            bytKey = System.Text.Encoding.UTF8.GetBytes(z0PwdKey)                       '暗号／復号キーのセット
            With des
                .Key = byt_ResizeAryA(.Key.Length, bytKey)
                .IV = byt_ResizeAryA(.IV.Length, bytKey)
            End With

            mem = New MemoryStream()
            trans = des.CreateEncryptor()
            stream = New CryptoStream(mem, trans, CryptoStreamMode.Write)               '作成

            With stream
                .Write(bytEnc, 0, bytEnc.Length)                                        '書き込み
                ' FlushFinalBlock writes the padded last block. Reading mem before this would give
                ' incomplete ciphertext, and an empty password still produces one full padded
                ' block.
                .FlushFinalBlock()
            End With

            ' The ciphertext is taken from mem after the final block has been flushed and before
            ' the streams are closed.
            bytRet = mem.ToArray()                                                      'byte[]にしてリターン
            stream.Close()
            mem.Close()

            qRet = System.Convert.ToBase64String(bytRet)                                'エンコード
        Catch ex As Exception
            bRetErr = True
        End Try
        Return qRet
    End Function

    ' バイト配列に関する処理
    Private Function byt_ResizeAryA(ByVal nSiz As Integer, ByVal bytAryA() As Byte) As Byte()
        ' Fits a byte array to exactly nSiz bytes. A shorter or equal-length input is copied to
        ' the front and the rest stays zero. A longer input is folded by XORing byte i into
        ' position i mod nSiz. With nSiz 8 and 10 input bytes, bytes 0 to 7 fill positions 0 to 7,
        ' and bytes 8 and 9 are XORed into positions 0 and 1.
        Dim bytRet() As Byte

        Dim c As Integer
        Dim i As Integer

        c = 0                                                               '添字
        i = 0                                                               'カウンタ
        ' ReDim with nSiz - 1 gives exactly nSiz elements, all zero, which is what both the padded
        ' copy and the XOR fold start from.
        ReDim bytRet(nSiz - 1)                                              '配列のリサイズ

        If bytAryA.Length <= nSiz Then
            '-- A.サイズがリサイズ後以下
            'そのままコピー
            For i = 0 To bytAryA.Length - 1
                bytRet(i) = bytAryA(i)
            Next i
        Else
            'サイズがリサイズ後より大きい＝＞XORをとる
            For i = 0 To bytAryA.Length - 1
                ' XOR into a zero byte simply copies it, so the first nSiz input bytes are placed
                ' as they are and only later bytes change earlier positions.
                bytRet(c) = bytRet(c) Xor bytAryA(i)

                c = c + 1
                ' c wraps back to 0 at the end of the result, which produces the modulo pattern.
                If c >= bytRet.Length Then
                    c = 0
                End If
            Next i
        End If

        Return bytRet
    End Function

End Class
