''' <summary>
''' Handles the shareware registration dialog. On load it reads the saved user ID and license key
''' through SysRegEdit and locks the form if an ID is already stored. On OK, DataCheck first
''' requires both fields. The expected key is then derived from the uppercased user ID and compared
''' with the typed key. Only a match is saved back under UserInfo.
''' </summary>
Public Class frmUserRegist

    ''' <summary>
    ''' シェアウェア登録画面のロード
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmUserRegist_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With SysRegEdit
            txtUserID.Text = .GetValue("UserInfo", "UserID", "")
            txtLicenseKey.Text = .GetValue("UserInfo", "LicenseKey", "")
        End With

        ' A whitespace-only stored ID counts as unregistered, so the fields stay editable.
        If txtUserID.Text.Trim <> "" Then
            lblInfo2.Text = "ユーザー登録は完了しております。今後とも弊社をよろしくお願い致します。"
            txtUserID.ReadOnly = True
            txtLicenseKey.ReadOnly = True
            btnOK.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' OKボタン押下
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If DataCheck() = False Then
            ' Keeps the dialog open so the user can fill in the flagged fields.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        ' BitConverter.ToString writes each byte as two uppercase hex digits joined by dashes, so
        ' 29 characters cover 10 bytes (10×2 + 9 dashes), for example "0A-1B-…". EncryptString
        ' must return at least 10 bytes.
        Dim licenseKey As String = BitConverter.ToString(Encrypt.EncryptString(txtUserID.Text.ToUpper)).Substring(0, 29)
        ' Uppercasing the entered key makes the match case-insensitive, but its dashes must sit
        ' where the generated key has them.
        If licenseKey = txtLicenseKey.Text.ToUpper Then
            Try
                With SysRegEdit
                    .SetValue("UserInfo", "UserID", txtUserID.Text.ToUpper)
                    .SetValue("UserInfo", "LicenseKey", txtLicenseKey.Text.ToUpper)
                End With
            Catch ex As System.Exception
                ' Any exception from the write is reported as missing administrator rights, and
                ' the dialog closes with Cancel.
                MessageBox.Show("現在ログイン中のユーザーは管理者権限を持っていません。" & vbNewLine & vbNewLine & _
                          "管理者権限のあるユーザーでソフトを起動して、シェアウェア登録を行ってください。", _
                          Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End Try
            MessageBox.Show("登録が完了しました。" & vbNewLine & "弊社ツールをご評価いただき、ありがとうございます。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            MessageBox.Show("入力されたユーザーID、またはライセンスキーが不正です。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If

    End Sub

    ''' <summary>
    ''' フォーカスがきたら選択
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InputControl_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserID.GotFocus, txtLicenseKey.GotFocus

        ' The call on sender is late-bound, so it works because both handled controls are text
        ' boxes.
        sender.SelectAll()

    End Sub

    ''' <summary>
    ''' チェック処理
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DataCheck() As Boolean

        Dim ret As Boolean = True
        ' Clear removes icons from an earlier check, so only the current failures are shown.
        ErrProv.Clear()

        If txtUserID.Text.Trim = "" Then
            ErrProv.SetIconPadding(txtUserID, 2)
            ErrProv.SetError(txtUserID, "ユーザーIDを入力してください。")
            ret = False
        End If

        ' Dashes are removed first, so a key of only dashes counts as empty.
        If txtLicenseKey.Text.Replace("-", "").Trim = "" Then
            ErrProv.SetIconPadding(txtLicenseKey, 2)
            ErrProv.SetError(txtLicenseKey, "ライセンスキーを入力してください。")
            ret = False
        End If

        If ret = False Then
            MessageBox.Show("ユーザーID、またはライセンスキーが未入力です。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Return ret

    End Function

End Class
