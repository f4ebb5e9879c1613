<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main_ServerSelect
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.tbxMessage = New System.Windows.Forms.TextBox()
        Me.CmbServer = New System.Windows.Forms.ComboBox()
        Me.TbxServerName = New System.Windows.Forms.TextBox()
        Me.BtnGetServer = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.Location = New System.Drawing.Point(149, 57)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(143, 38)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "接続確認"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(50, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(226, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "接続するサーバーを選択してください。"
        '
        'Button2
        '
        Me.Button2.Enabled = False
        Me.Button2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button2.Location = New System.Drawing.Point(149, 166)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(143, 38)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "設定完了"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'tbxMessage
        '
        Me.tbxMessage.BackColor = System.Drawing.Color.LightSkyBlue
        Me.tbxMessage.Enabled = False
        Me.tbxMessage.Font = New System.Drawing.Font("MS UI Gothic", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tbxMessage.Location = New System.Drawing.Point(25, 101)
        Me.tbxMessage.Multiline = True
        Me.tbxMessage.Name = "tbxMessage"
        Me.tbxMessage.Size = New System.Drawing.Size(390, 59)
        Me.tbxMessage.TabIndex = 5
        Me.tbxMessage.Text = "ServerName = AAAAAA" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "サーバーとの接続に成功しました。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.tbxMessage.Visible = False
        '
        'CmbServer
        '
        Me.CmbServer.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmbServer.FormattingEnabled = True
        Me.CmbServer.Location = New System.Drawing.Point(25, 32)
        Me.CmbServer.Name = "CmbServer"
        Me.CmbServer.Size = New System.Drawing.Size(308, 24)
        Me.CmbServer.TabIndex = 6
        Me.CmbServer.Visible = False
        '
        'TbxServerName
        '
        Me.TbxServerName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TbxServerName.Location = New System.Drawing.Point(25, 32)
        Me.TbxServerName.Name = "TbxServerName"
        Me.TbxServerName.Size = New System.Drawing.Size(308, 23)
        Me.TbxServerName.TabIndex = 7
        '
        'BtnGetServer
        '
        Me.BtnGetServer.Location = New System.Drawing.Point(339, 32)
        Me.BtnGetServer.Name = "BtnGetServer"
        Me.BtnGetServer.Size = New System.Drawing.Size(75, 24)
        Me.BtnGetServer.TabIndex = 8
        Me.BtnGetServer.Text = "一覧取得"
        Me.BtnGetServer.UseVisualStyleBackColor = True
        '
        'Main_ServerSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(441, 213)
        Me.Controls.Add(Me.BtnGetServer)
        Me.Controls.Add(Me.TbxServerName)
        Me.Controls.Add(Me.CmbServer)
        Me.Controls.Add(Me.tbxMessage)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Main_ServerSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "サーバー選択"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Button1 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents tbxMessage As TextBox
    Friend WithEvents CmbServer As ComboBox
    Friend WithEvents TbxServerName As TextBox
    Friend WithEvents BtnGetServer As Button
End Class
