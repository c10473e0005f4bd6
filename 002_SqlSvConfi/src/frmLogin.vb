''' <summary>
''' A login dialog for choosing a SQL Server, an authentication type and a login, with choices
''' remembered in the registry under "Names", one subkey per server and one per SQL login beneath
''' it. On load, the saved servers and the last one used fill the server combo, and its TextChanged
''' handler restores that server's saved authentication type. Changing the authentication type
''' rebuilds the user list, and choosing a login reloads its saved password. Connect builds a
''' SqlConnect and starts a background check. CheckedEnd then either saves the settings and closes
''' with OK, or shows the error and resets the form through the Cancel handler.
''' </summary>
Public Class frmLogin

    ''' <summary>
    ''' Replaced on each Connect click; the caller reads it through SqlCn once the dialog returns
    ''' OK.
    ''' </summary>
    Private _SqlCn As SqlConnect

    Public ReadOnly Property SqlCn() As SqlConnect
        Get
            Return _SqlCn
        End Get
    End Property

    ''' <summary>
    ''' Registry key for the current server: backslashes become vbBack because "\" separates
    ''' registry keys, and uppercasing maps case variants to one key, e.g. "host\sql1" becomes
    ''' "Names\HOST" &amp; vbBack &amp; "SQL1".
    ''' </summary>
    Private ReadOnly Property GetRegSvName() As String
        Get
            Return "Names\" & cboDataSource.Text.Replace("\", vbBack).ToUpper
        End Get
    End Property

    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'サーバ一覧をレジストリより取得しコンボボックスに設定
        Dim Nam As String
        cboDataSource.Items.Clear()
        ' Reverses the encoding used by GetRegSvName, so names show with their backslashes.
        For Each Nam In RegEdit.GetSubKeyNames("Names")
            cboDataSource.Items.Add(Nam.Replace(vbBack, "\"))
        Next
        ' The browse entry must stay last: cboDataSource_TextChanged detects it at index Count - 1
        ' and inserts new servers just before it.
        cboDataSource.Items.Add("<参照...>")

        ' Only the browse entry means no saved servers; setting index 0 raises
        ' cboSecurity_SelectedIndexChanged, which fills in the Windows user.
        If cboDataSource.Items.Count = 1 Then
            '<参照...>しかない場合
            cboSecurity.SelectedIndex = 0

        Else
            '最後に接続したサーバを取得し設定
            cboDataSource.Text = RegEdit.GetValue("Names", "LastConnect", cboDataSource.Text).ToString.Replace(vbBack, "\")
        End If
    End Sub


    Private Sub cboDataSource_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDataSource.TextChanged
        ' The handler itself sets Text and SelectedIndex, which raise TextChanged again; this flag
        ' makes those nested calls return at once.
        Static SvDialogShow As Boolean
        If SvDialogShow Then Exit Sub
        SvDialogShow = True

        Dim selStr As String        'コンボボックスの設定値
        Dim cbIndex As Integer      'リストのインデックス
        Dim i As Integer            'ループカウンタ
        Dim DialogReturn As Boolean = False 'サーバ参照でサーバを設定された場合True

        With cboDataSource
            '7/6現在で改行・復帰が入るなどの不具合があるので破棄
            If Not .Tag Is Nothing Then
                ' Tag carries text that an earlier pass wanted shown, set below to "" or to a
                ' newly added server.
                .Text = .Tag
                .Tag = Nothing
            End If

            ' Only the browse item selected from the list opens the dialog; typed text that merely
            ' matches it does not.
            If .Text = "<参照...>" AndAlso .SelectedIndex = .Items.Count - 1 Then
                'サーバを参照する
                Dim Ref As frmServerFind = New frmServerFind
                If Ref.ShowDialog = Windows.Forms.DialogResult.OK Then
                    'サーバにて参照の設定（リストにない場合は追加）
                    .Text = Ref.SelectedDataSource
                    DialogReturn = True
                Else
                    'サーバを選択しなかったとき（選択サーバを消す）
                    .Tag = ""
                    .SelectedIndex = -1
                End If
            End If

            ' Case-insensitive search, matching the uppercased registry keys.
            cbIndex = -1
            For i = 0 To .Items.Count - 1
                If .Items(i).ToString.ToUpper = .Text.ToUpper Then
                    cbIndex = i
                    Exit For
                End If
            Next

            If cbIndex = -1 Then
                ' Typed text not in the list: the selection is dropped but the typed text and
                ' caret position are kept.
                If DialogReturn = False OrElse .Text = "" Then
                    If .SelectedIndex >= 0 Then
                        selStr = .Text
                        .SelectedIndex = -1
                        .Text = selStr
                        .SelectionStart = .Text.Length
                    End If
                Else
                    ' Inserted before the browse entry so it stays last; Count - 2 is then the new
                    ' item.
                    .Items.Insert(.Items.Count - 1, .Text)
                    .Tag = .Text
                    .SelectedIndex = .Items.Count - 2
                End If
            Else
                .SelectedIndex = cbIndex
                .SelectAll()
            End If

            '最後に使用された認証の種類を読込み
            Dim SecIndex As Short = RegEdit.GetValue(Me.GetRegSvName, "Security", 0)
            ' Setting the other index first makes SelectedIndexChanged fire even when the index is
            ' already the target, so the user list reloads for the new server.
            If SecIndex = 0 Then
                '認証がWindows認証の場合（保険）
                cboSecurity.SelectedIndex = 1
                cboSecurity.SelectedIndex = 0
            Else
                'SQLサーバー認証に対しての処置
                cboSecurity.SelectedIndex = 0
                cboSecurity.SelectedIndex = 1
            End If
        End With

        SvDialogShow = False
    End Sub

    Private Sub cboSecurity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSecurity.SelectedIndexChanged
        Dim Nam As String
        Dim stat As Boolean

        cboUserID.Items.Clear()
        txtPassword.Text = ""
        chkPwdSave.Checked = False

        ' Index 0 is Windows authentication, offering only the current account with the credential
        ' fields disabled; index 1 lists the SQL logins saved under the server key.
        If cboSecurity.SelectedIndex = 0 Then
            lblUserID.Text = "ユーザー名(&U):"
            cboUserID.Items.Add(System.Environment.UserDomainName & "\" & System.Environment.UserName)
            cboUserID.SelectedIndex = 0
            stat = False

        Else
            lblUserID.Text = "ログイン(&L):"
            For Each Nam In RegEdit.GetSubKeyNames(GetRegSvName)
                cboUserID.Items.Add(Nam)
            Next
            If cboUserID.Items.Count > 0 Then
                cboUserID.SelectedIndex = 0
            End If
            stat = True
        End If

        lblUserID.Enabled = stat
        lblPassword.Enabled = stat
        cboUserID.Enabled = stat
        txtPassword.Enabled = stat
        chkPwdSave.Enabled = stat
    End Sub


    Private Sub cboUserID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUserID.TextChanged
        'パスワードの取得
        If cboSecurity.SelectedIndex = 1 Then
            With RegEdit
                ' Missing values default to False and to an encrypted empty string.
                chkPwdSave.Checked = .GetValue(Me.GetRegSvName & "\" & cboUserID.Text, "PwdSave", False)
                If chkPwdSave.Checked Then
                    txtPassword.Text = Encrypt.DecryptString(.GetValue(Me.GetRegSvName & "\" & cboUserID.Text, "Password", Encrypt.EncryptString("")))
                Else
                    txtPassword.Text = ""
                End If
            End With
        End If
    End Sub


    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        ' A disabled Connect button marks a check in progress; btnCancel_Click tests it to choose
        ' its branch.
        btnConnect.Enabled = False
        prgBar.ProgStart()
        _SqlCn = New SqlConnect(cboDataSource.Text, cboSecurity.SelectedIndex, cboUserID.Text, txtPassword.Text)
        ' The result arrives later in ConnectCheck1_CheckedEnd.
        ConnectCheck1.CheckStart(_SqlCn)
        ' The buttons carry no DialogResult (under Mono setting one closes a modal form at once, even
        ' if reset afterwards): the dialog stays open until the background check reports success.
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' During a check, Cancel stops it and keeps the dialog open; otherwise it closes the form.
        If Not btnConnect.Enabled Then
            ConnectCheck1.Cancel()
            prgBar.ProgEnd()
            btnConnect.Enabled = True
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub ConnectCheck1_CheckedEnd(ByVal sender As Object, ByVal e As ConnectCheck.CheckedEndEventArgs) Handles ConnectCheck1.CheckedEnd
        ' Settings are saved only after the connection is confirmed.
        If e.Connected Then
            With RegEdit
                .SetValue(GetRegSvName, "Security", cboSecurity.SelectedIndex)
                If cboSecurity.SelectedIndex = 1 Then
                    .SetValue(GetRegSvName & "\" & cboUserID.Text, "PwdSave", chkPwdSave.Checked)
                    If chkPwdSave.Checked Then
                        .SetValue(GetRegSvName & "\" & cboUserID.Text, "Password", Encrypt.EncryptString(txtPassword.Text))
                    Else
                        ' Overwrites any previously saved password when saving is turned off.
                        .SetValue(GetRegSvName & "\" & cboUserID.Text, "Password", Encrypt.EncryptString("DummyPass"))
                    End If

                End If
                ' Stored in the same encoded, uppercased form that frmLogin_Load reads back.
                .SetValue("Names", "LastConnect", cboDataSource.Text.Replace("\", vbBack).ToUpper)
            End With

            Me.DialogResult = Windows.Forms.DialogResult.OK

        Else
            If e.ex Is Nothing Then
                ' An error other than a SqlException has no SQL Server error number.
                MessageBox.Show(Me, cboDataSource.Text & " に接続できません。" & vbCrLf & vbCrLf & e.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                SysClass.ErrorMessageBox(Me, cboDataSource.Text & " に接続できません。", e.ex)
            End If
            ' Connect is still disabled here, so this takes the cancel branch: it stops the check,
            ' ends the progress bar, re-enables Connect and keeps the dialog open.
            btnCancel_Click(btnCancel, New EventArgs)
        End If
    End Sub


End Class
