<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogin))
        Me.btnConnect = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cboDataSource = New System.Windows.Forms.ComboBox
        Me.cboSecurity = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cboUserID = New System.Windows.Forms.ComboBox
        Me.chkPwdSave = New System.Windows.Forms.CheckBox
        Me.lblUserID = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.lblCorp = New System.Windows.Forms.Label
        Me.ConnectCheck1 = New SqlSvConfi.ConnectCheck
        Me.prgBar = New SqlSvConfi.WaitProgressBar
        Me.txtPassword = New SqlSvConfi.PasswordTextBox
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(244, 236)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(75, 23)
        Me.btnConnect.TabIndex = 11
        Me.btnConnect.Text = "接続(&C)"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(324, 236)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cboDataSource
        '
        Me.cboDataSource.FormattingEnabled = True
        Me.cboDataSource.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.cboDataSource.Items.AddRange(New Object() {"<参照...>"})
        Me.cboDataSource.Location = New System.Drawing.Point(148, 80)
        Me.cboDataSource.Name = "cboDataSource"
        Me.cboDataSource.Size = New System.Drawing.Size(252, 20)
        Me.cboDataSource.TabIndex = 1
        '
        'cboSecurity
        '
        Me.cboSecurity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSecurity.FormattingEnabled = True
        Me.cboSecurity.Items.AddRange(New Object() {"Windows 認証", "SQL Server 認証"})
        Me.cboSecurity.Location = New System.Drawing.Point(148, 104)
        Me.cboSecurity.Name = "cboSecurity"
        Me.cboSecurity.Size = New System.Drawing.Size(252, 20)
        Me.cboSecurity.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "サーバー名(&S):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 108)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "認証(&A):"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(12, 224)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(388, 4)
        Me.Panel1.TabIndex = 10
        '
        'cboUserID
        '
        Me.cboUserID.FormattingEnabled = True
        Me.cboUserID.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.cboUserID.Location = New System.Drawing.Point(160, 128)
        Me.cboUserID.Name = "cboUserID"
        Me.cboUserID.Size = New System.Drawing.Size(240, 20)
        Me.cboUserID.TabIndex = 5
        '
        'chkPwdSave
        '
        Me.chkPwdSave.AutoSize = True
        Me.chkPwdSave.Location = New System.Drawing.Point(160, 180)
        Me.chkPwdSave.Name = "chkPwdSave"
        Me.chkPwdSave.Size = New System.Drawing.Size(140, 16)
        Me.chkPwdSave.TabIndex = 8
        Me.chkPwdSave.Text = "パスワードを保存する(&M)"
        Me.chkPwdSave.UseVisualStyleBackColor = True
        '
        'lblUserID
        '
        Me.lblUserID.AutoSize = True
        Me.lblUserID.Location = New System.Drawing.Point(28, 132)
        Me.lblUserID.Name = "lblUserID"
        Me.lblUserID.Size = New System.Drawing.Size(57, 12)
        Me.lblUserID.TabIndex = 4
        Me.lblUserID.Text = "ログイン(&L):"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(28, 156)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(69, 12)
        Me.lblPassword.TabIndex = 6
        Me.lblPassword.Text = "パスワード(&P):"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Location = New System.Drawing.Point(0, 68)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(410, 4)
        Me.Panel2.TabIndex = 13
        '
        'PictureBox3
        '
        Me.PictureBox3.BackgroundImage = CType(resources.GetObject("PictureBox3.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(410, 68)
        Me.PictureBox3.TabIndex = 15
        Me.PictureBox3.TabStop = False
        '
        'lblCorp
        '
        Me.lblCorp.AutoSize = True
        Me.lblCorp.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblCorp.Location = New System.Drawing.Point(12, 208)
        Me.lblCorp.Name = "lblCorp"
        Me.lblCorp.Size = New System.Drawing.Size(260, 12)
        Me.lblCorp.TabIndex = 9
        Me.lblCorp.Text = "(C) 2009 Mideren Corporation. All rights reserved."
        '
        'ConnectCheck1
        '
        Me.ConnectCheck1.Location = New System.Drawing.Point(304, 200)
        Me.ConnectCheck1.Name = "ConnectCheck1"
        Me.ConnectCheck1.Size = New System.Drawing.Size(8, 8)
        Me.ConnectCheck1.TabIndex = 17
        '
        'prgBar
        '
        Me.prgBar.Location = New System.Drawing.Point(0, 68)
        Me.prgBar.Name = "prgBar"
        Me.prgBar.ScrollTick = 10
        Me.prgBar.Size = New System.Drawing.Size(408, 4)
        Me.prgBar.TabIndex = 16
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(160, 152)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(240, 19)
        Me.txtPassword.TabIndex = 7
        '
        'frmLogin
        '
        Me.AcceptButton = Me.btnConnect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(409, 269)
        Me.Controls.Add(Me.ConnectCheck1)
        Me.Controls.Add(Me.prgBar)
        Me.Controls.Add(Me.lblCorp)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUserID)
        Me.Controls.Add(Me.chkPwdSave)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.cboUserID)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboSecurity)
        Me.Controls.Add(Me.cboDataSource)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.PictureBox3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "サーバーへの接続"
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cboDataSource As System.Windows.Forms.ComboBox
    Friend WithEvents cboSecurity As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cboUserID As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassword As SqlSvConfi.PasswordTextBox
    Friend WithEvents chkPwdSave As System.Windows.Forms.CheckBox
    Friend WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents lblCorp As System.Windows.Forms.Label
    Friend WithEvents prgBar As SqlSvConfi.WaitProgressBar
    Friend WithEvents ConnectCheck1 As SqlSvConfi.ConnectCheck
End Class
