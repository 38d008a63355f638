<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MailSenderForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MailSenderForm))
        Me.BtnEnt1 = New System.Windows.Forms.Button()
        Me.BtnEsc1 = New System.Windows.Forms.Button()
        Me.AddressSheet = New GrapeCity.Win.ElTabelle.Sheet()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.AttachmentDialog = New System.Windows.Forms.OpenFileDialog()
        Me.LblMsg1 = New System.Windows.Forms.Label()
        Me.BodyLabel = New System.Windows.Forms.Label()
        Me.SettingsLabel = New System.Windows.Forms.Label()
        Me.BodyTextBox = New System.Windows.Forms.TextBox()
        CType(Me.AddressSheet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnEnt1
        '
        Me.BtnEnt1.Location = New System.Drawing.Point(120, 8)
        Me.BtnEnt1.Name = "BtnEnt1"
        Me.BtnEnt1.Size = New System.Drawing.Size(104, 32)
        Me.BtnEnt1.TabIndex = 4
        Me.BtnEnt1.Text = "送信(&S)"
        Me.BtnEnt1.UseVisualStyleBackColor = True
        '
        'BtnEsc1
        '
        Me.BtnEsc1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnEsc1.Location = New System.Drawing.Point(248, 8)
        Me.BtnEsc1.Name = "BtnEsc1"
        Me.BtnEsc1.Size = New System.Drawing.Size(104, 32)
        Me.BtnEsc1.TabIndex = 5
        Me.BtnEsc1.Text = "取消(&C)"
        Me.BtnEsc1.UseVisualStyleBackColor = True
        '
        'AddressSheet
        '
        Me.AddressSheet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddressSheet.Data = CType(resources.GetObject("AddressSheet.Data"), GrapeCity.Win.ElTabelle.SheetData)
        Me.AddressSheet.Location = New System.Drawing.Point(8, 64)
        Me.AddressSheet.Name = "AddressSheet"
        Me.AddressSheet.Size = New System.Drawing.Size(888, 300)
        Me.AddressSheet.TabIndex = 1
        '
        'NoteLabel
        '
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.NoteLabel.ForeColor = System.Drawing.Color.Maroon
        Me.NoteLabel.Location = New System.Drawing.Point(384, 24)
        Me.NoteLabel.Name = "NoteLabel"
        Me.NoteLabel.Size = New System.Drawing.Size(265, 15)
        Me.NoteLabel.TabIndex = 6
        Me.NoteLabel.Text = "標準的な設定・テキスト形式でメール送信します。"
        '
        'LblMsg1
        '
        Me.LblMsg1.AutoSize = True
        Me.LblMsg1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.LblMsg1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblMsg1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblMsg1.ForeColor = System.Drawing.Color.Black
        Me.LblMsg1.Location = New System.Drawing.Point(696, 16)
        Me.LblMsg1.Name = "LblMsg1"
        Me.LblMsg1.Size = New System.Drawing.Size(156, 18)
        Me.LblMsg1.TabIndex = 7
        Me.LblMsg1.Text = " メール送信中です・・・ "
        Me.LblMsg1.Visible = False
        '
        'BodyLabel
        '
        Me.BodyLabel.AutoSize = True
        Me.BodyLabel.Location = New System.Drawing.Point(8, 376)
        Me.BodyLabel.Name = "BodyLabel"
        Me.BodyLabel.Size = New System.Drawing.Size(56, 13)
        Me.BodyLabel.TabIndex = 2
        Me.BodyLabel.Text = "本文(&B)："
        '
        'SettingsLabel
        '
        Me.SettingsLabel.AutoSize = True
        Me.SettingsLabel.Location = New System.Drawing.Point(16, 48)
        Me.SettingsLabel.Name = "SettingsLabel"
        Me.SettingsLabel.Size = New System.Drawing.Size(89, 13)
        Me.SettingsLabel.TabIndex = 0
        Me.SettingsLabel.Text = "メール設定(&M)："
        '
        'BodyTextBox
        '
        Me.BodyTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BodyTextBox.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BodyTextBox.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.BodyTextBox.Location = New System.Drawing.Point(8, 392)
        Me.BodyTextBox.MaxLength = 0
        Me.BodyTextBox.Multiline = True
        Me.BodyTextBox.Name = "BodyTextBox"
        Me.BodyTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.BodyTextBox.Size = New System.Drawing.Size(888, 264)
        Me.BodyTextBox.TabIndex = 3
        Me.BodyTextBox.WordWrap = False
        '
        'MailSenderForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(905, 663)
        Me.Controls.Add(Me.BodyTextBox)
        Me.Controls.Add(Me.SettingsLabel)
        Me.Controls.Add(Me.BodyLabel)
        Me.Controls.Add(Me.LblMsg1)
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.AddressSheet)
        Me.Controls.Add(Me.BtnEsc1)
        Me.Controls.Add(Me.BtnEnt1)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MailSenderForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.AddressSheet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnEnt1 As System.Windows.Forms.Button
    Friend WithEvents BtnEsc1 As System.Windows.Forms.Button
    Friend WithEvents AddressSheet As GrapeCity.Win.ElTabelle.Sheet
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents AttachmentDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents LblMsg1 As System.Windows.Forms.Label
    Friend WithEvents BodyLabel As System.Windows.Forms.Label
    Friend WithEvents SettingsLabel As System.Windows.Forms.Label
    Friend WithEvents BodyTextBox As System.Windows.Forms.TextBox

End Class
