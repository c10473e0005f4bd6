Imports Microsoft.Win32
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms

''' <summary>
''' システム関連の初期処理やエラーメッセージの表示など
''' システムに関連する処理を記述するクラスです。
''' </summary>
''' <remarks></remarks>
Public Class SqlSvConfi_Class

  ''' <summary>
  ''' エラーメッセージ用のMessageBoxを表示します。
  ''' </summary>
  ''' <param name="owner">メッセージボックスのオーナー</param>
  ''' <param name="text">エラーメッセージ</param>
  ''' <param name="ex">発生したSqlException</param>
  ''' <remarks>発生したエラーを、わかりやすいエラーメッセージにして表示する為に用います</remarks>
  Public Sub ErrorMessageBox(ByVal owner As Form, ByVal text As String, ByVal ex As SqlException)
    ' The layout is: the text, a blank line, the additional-information heading, then the server
    ' message with every line indented four spaces (each CRLF gets the indent after it), and
    ' finally the error number. The owner's Text is used as the caption, so owner must not be
    ' Nothing.
    MessageBox.Show(owner, _
                    String.Concat(text, vbCrLf, vbCrLf, "追加情報：", vbCrLf, _
                                  "    ", ex.Message.Replace(vbCrLf, vbCrLf + "    "), _
                                  "（Microsoft SQL Server、エラー: ", ex.Number, "）"), _
                    owner.Text, _
                    MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
  End Sub

  ''' <summary>
  ''' テーブルのフィールド情報の取得SQLを返します。
  ''' </summary>
  ''' <param name="SqlCn">SQL実行クラス</param>
  ''' <param name="TableName">テーブル名</param>
  ''' <remarks></remarks>
  Public Function GetColumnDataSQL( _
                  ByVal SqlCn As SqlConnect, _
                  ByVal TableName As String) As String

    Dim Sql As New SqlString

    ' "スキーマ名.テーブル名" から両方を取り出す（同名のテーブルが別のスキーマにあっても混ざらないように）
    Dim SchemaName As String = TableName.Substring(0, TableName.IndexOf(".") + 1).TrimEnd("."c)
    TableName = TableName.Substring(TableName.IndexOf(".") + 1)

    ' Each evaluation of Is2000 sends its probe query over this connection.
    If SqlCn.Is2000 Then

      ' PrimaryKey is 1 for key columns and 2 otherwise. DataType is returned as an empty string,
      ' and the type parts come back separately as TypeName, Length, Int, Dec and Digit, matching
      ' GetDataType's parameters.
      Sql.Sps("SELECT CASE WHEN TT_PrimaryKey.TABLE_NAME IS NULL THEN 2 ELSE 1 END AS PrimaryKey,")
      Sql.Add("       TT_Columns.name AS ColumnName, '' AS DataType,")
      ' syscolumns.isnullable is an integer, so it is turned into the text 'False' or 'True'; the
      ' other branch returns sys.columns.is_nullable as is.
      Sql.Add("       CASE WHEN TT_Columns.isnullable = 0 THEN 'False' ELSE 'True' END AS Nullable,")
      Sql.Add("       ISNULL(TT_Comments.value, '') AS Comment,")
      Sql.Add("       TT_ColumnsSub.DATA_TYPE AS TypeName, TT_ColumnsSub.DOMAIN_NAME AS UserTypeName,")
      Sql.Add("       ISNULL(TT_ColumnsSub.CHARACTER_MAXIMUM_LENGTH, 0) AS Length,")
      Sql.Add("       ISNULL(TT_ColumnsSub.NUMERIC_PRECISION, 0) AS Int, ISNULL(TT_ColumnsSub.NUMERIC_SCALE, 0) AS Dec,")
      Sql.Add("       ISNULL(TT_ColumnsSub.DATETIME_PRECISION, 0) AS Digit")

      Sql.Add("  FROM sysobjects AS TT_Tables")

      Sql.Add(" INNER JOIN syscolumns AS TT_Columns")
      Sql.Add("    ON TT_Tables.id = TT_Columns.id")

      Sql.Add(" INNER JOIN INFORMATION_SCHEMA.COLUMNS AS TT_ColumnsSub")
      Sql.Add("    ON TT_Tables.name  = TT_ColumnsSub.TABLE_NAME")
      Sql.Add("   AND USER_NAME(TT_Tables.uid) = TT_ColumnsSub.TABLE_SCHEMA")
      Sql.Add("   AND TT_Columns.name = TT_ColumnsSub.COLUMN_NAME")

      Sql.Add("  LEFT JOIN sysproperties AS TT_Comments")
      Sql.Add("    ON TT_Tables.id  = TT_Comments.id")
      ' In this catalog, column descriptions are sysproperties rows of type 4 whose smallid is the
      ' column id.
      Sql.Add("   AND TT_Columns.colid = TT_Comments.smallid")
      Sql.Add("   AND TT_Comments.type = 4 AND TT_Comments.name = 'MS_Description'")

      Sql.Add("  LEFT JOIN (SELECT INFORMATION_SCHEMA.KEY_COLUMN_USAGE.TABLE_SCHEMA, INFORMATION_SCHEMA.KEY_COLUMN_USAGE.TABLE_NAME,")
      Sql.Add("                    INFORMATION_SCHEMA.KEY_COLUMN_USAGE.COLUMN_NAME")
      Sql.Add("               FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE")
      ' A column counts as a key column only when its constraint name begins with "PK_".
      Sql.Add("              WHERE LEFT(INFORMATION_SCHEMA.KEY_COLUMN_USAGE.CONSTRAINT_NAME, 3) = 'PK_') AS TT_PrimaryKey")
      Sql.Add("    ON TT_Tables.name  = TT_PrimaryKey.TABLE_NAME")
      Sql.Add("   AND USER_NAME(TT_Tables.uid) = TT_PrimaryKey.TABLE_SCHEMA")
      Sql.Add("   AND TT_Columns.name = TT_PrimaryKey.COLUMN_NAME")

      ' Names are embedded as literals with single quotes doubled, so O'Neil becomes 'O''Neil'.
      Sql.Add(" WHERE TT_Tables.name = '" + TableName.Replace("'", "''") + "'")
      Sql.Add("   AND USER_NAME(TT_Tables.uid) = '" + SchemaName.Replace("'", "''") + "'")

      Sql.Add(" ORDER BY TT_Columns.colid")

    Else

      ' Returns the same result columns as above, taken from the sys catalog views.
      Sql.Sps("SELECT CASE WHEN TT_PrimaryKey.TABLE_NAME IS NULL THEN 2 ELSE 1 END AS PrimaryKey,")
      Sql.Add("       TT_Columns.name AS ColumnName, '' AS DataType,")
      Sql.Add("       TT_Columns.is_nullable AS Nullable, ISNULL(TT_Comments.value, '') AS Comment,")
      Sql.Add("       TT_ColumnsSub.DATA_TYPE AS TypeName, TT_ColumnsSub.DOMAIN_NAME AS UserTypeName,")
      Sql.Add("       ISNULL(TT_ColumnsSub.CHARACTER_MAXIMUM_LENGTH, 0) AS Length,")
      Sql.Add("       ISNULL(TT_ColumnsSub.NUMERIC_PRECISION, 0) AS Int, ISNULL(TT_ColumnsSub.NUMERIC_SCALE, 0) AS Dec,")
      Sql.Add("       ISNULL(TT_ColumnsSub.DATETIME_PRECISION, 0) AS Digit")

      Sql.Add("  FROM sys.tables AS TT_Tables")

      Sql.Add(" INNER JOIN sys.columns AS TT_Columns")
      Sql.Add("    ON TT_Tables.object_id = TT_Columns.object_id")

      Sql.Add(" INNER JOIN INFORMATION_SCHEMA.COLUMNS AS TT_ColumnsSub")
      Sql.Add("    ON TT_Tables.name  = TT_ColumnsSub.TABLE_NAME")
      Sql.Add("   AND SCHEMA_NAME(TT_Tables.schema_id) = TT_ColumnsSub.TABLE_SCHEMA")
      Sql.Add("   AND TT_Columns.name = TT_ColumnsSub.COLUMN_NAME")

      Sql.Add("  LEFT JOIN sys.extended_properties AS TT_Comments")
      Sql.Add("    ON TT_Tables.object_id  = TT_Comments.major_id")
      Sql.Add("   AND TT_Columns.column_id = TT_Comments.minor_id")
      ' class 1 marks object and column properties, with minor_id holding the column id.
      Sql.Add("   AND TT_Comments.class = 1 AND TT_Comments.name = 'MS_Description'")

      Sql.Add("  LEFT JOIN (SELECT INFORMATION_SCHEMA.KEY_COLUMN_USAGE.TABLE_SCHEMA, INFORMATION_SCHEMA.KEY_COLUMN_USAGE.TABLE_NAME,")
      Sql.Add("                    INFORMATION_SCHEMA.KEY_COLUMN_USAGE.COLUMN_NAME")
      Sql.Add("               FROM INFORMATION_SCHEMA.KEY_COLUMN_USAGE")
      Sql.Add("              WHERE LEFT(INFORMATION_SCHEMA.KEY_COLUMN_USAGE.CONSTRAINT_NAME, 3) = 'PK_') AS TT_PrimaryKey")
      Sql.Add("    ON TT_Tables.name  = TT_PrimaryKey.TABLE_NAME")
      Sql.Add("   AND SCHEMA_NAME(TT_Tables.schema_id) = TT_PrimaryKey.TABLE_SCHEMA")
      Sql.Add("   AND TT_Columns.name = TT_PrimaryKey.COLUMN_NAME")

      Sql.Add(" WHERE TT_Tables.name = '" + TableName.Replace("'", "''") + "'")
      Sql.Add("   AND SCHEMA_NAME(TT_Tables.schema_id) = '" + SchemaName.Replace("'", "''") + "'")

      Sql.Add(" ORDER BY TT_Columns.column_id")

    End If

    Return Sql.GetSql

  End Function

  ''' <summary>
  ''' SQLサーバーのフィールド情報からSQL文で使用できるデータタイプを返します。
  ''' </summary>
  ''' <param name="TypeName">タイプ名</param>
  ''' <param name="Length">文字列の長さ</param>
  ''' <param name="Int">小数点以上の長さ</param>
  ''' <param name="Dec">小数点以下の長さ</param>
  ''' <param name="Digit">時間の長さ</param>
  ''' <param name="UserTypeName">ユーザータイプ名</param>
  ''' <remarks></remarks>
  Public Function GetDataType( _
                  ByVal TypeName As String, _
                  ByVal Length As Integer, _
                  ByVal Int As Short, ByVal Dec As Short, ByVal Digit As Short, _
                  ByVal UserTypeName As String) As String

    Dim DataType As String = ""

    ' Matching is on the exact type name string; a type not listed leaves DataType empty.
    Select Case TypeName

      Case "bigint", "bit", "date", "datetime", "float", "geography", "geometry", _
           "hierarchyid", "image", "int", "money", "ntext", "real", "smalldatetime", _
           "smallint", "smallmoney", "sql_variant", "text", "timestamp", "tinyint", _
           "uniqueidentifier", "xml"

        DataType = TypeName

      Case "binary", "char", "nchar", "nvarchar", "varbinary", "varchar"
        ' INFORMATION_SCHEMA reports MAX types with a length of -1, so nvarchar with -1 becomes
        ' nvarchar(MAX), while a length of 50 gives nvarchar(50).
        If Length = -1 Then
          DataType = TypeName + "(MAX)"
        Else
          DataType = TypeName + "(" + CStr(Length) + ")"
        End If

      Case "decimal", "numeric"
        ' For example, precision 18 and scale 2 give decimal(18, 2).
        DataType = TypeName + "(" + CStr(Int) + ", " + CStr(Dec) + ")"

      Case "datetime2", "datetimeoffset", "time"
        DataType = TypeName + "(" + CStr(Digit) + ")"

    End Select

    ' A non-blank user type is put in front: for example, MyType with int gives MyType:int.
    ' UserTypeName must not be Nothing, because Trim is called on it.
    If UserTypeName.Trim = "" Then
      Return DataType
    Else
      Return UserTypeName + ":" + DataType
    End If

  End Function

  ''' <summary>
  ''' フレーム上に通知欄を作る為の関数です
  ''' </summary>
  ''' <param name="Label">通知欄を作るLabel</param>
  ''' <param name="Text">表示するテキスト</param>
  ''' <remarks></remarks>
  Public Sub SetNotifyText(ByVal Label As ToolStripLabel, ByVal Text As String)
    Dim left As Integer = 0
    Dim right As Integer = 0
    Dim size As Short = 0

    Label.Text = Text

    ' The target width is 200 for lblComment and 108 for lblDataType; any other name keeps size at
    ' 0, so left goes negative and no padding is added.
    Select Case Label.Name
      Case "lblComment"
        size = 200
      Case "lblDataType"
        size = 108
    End Select

    Dim crr = Label.Padding

    ' Horizontal padding from an earlier call is cleared before the width is measured.
    Label.Padding = New Padding(0, crr.Top, 0, crr.Bottom)

    ' For example, size 200 and width 150 give left 25 and right 25; width 151 gives left
    ' Floor(24.5) = 24 and right 25, so any odd pixel goes on the right.
    left = CInt(Floor((size - Label.Width) / 2))
    right = size - Label.Width - left

    If left > 0 Then
      crr = Label.Padding
      Label.Padding = New Padding(left, crr.Top, right, crr.Bottom)
    End If

  End Sub

  ''' <summary>
  ''' このプログラムを起動出来る状態か検証
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function StartCheck(ByVal owner As Form) As Boolean
    Dim SwError As String = ""

    ' 整合性の為の処理システム

    Dim Syslogin As SystemRegistryClass = SysRegEdit

    ' Values are read from HKEY_LOCAL_MACHINE through SystemRegistryClass; Config holds the
    ' encrypted first-run date as bytes, and it is Nothing when absent.
    Dim bConfig() As Byte = Syslogin.GetValue("System", "Config", Nothing)
    Dim SystemDay As String = ""

    ' 環境の為に整合性を測る

    If bConfig Is Nothing Then

      ' 初回起動時の処理

      Try

        ' On the first run, today's date is stored encrypted as an eight-digit yyyyMMdd string.
        With DateTime.Now
          ' 現在の日付データを取得
          SystemDay = .ToString("yyyyMMdd")
        End With

        ' 日付をエンコードして書き込み
        Syslogin.SetValue("System", "Config", Encrypt.EncryptString(SystemDay))

      Catch ex As System.Exception
        ' Any failure while writing is reported as missing administrator rights, since writing
        ' under HKEY_LOCAL_MACHINE normally needs them.
        MessageBox.Show(owner, _
                        "現在ログイン中のユーザーは管理者権限を持っていません。" + _
                          vbCrLf + vbCrLf + _
                          "ソフトの初回起動時には管理者権限のあるユーザーで" + _
                          "起動してください。", _
                        owner.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
      End Try

    Else

      ' 二回目起動時の処理

      Try
        ' デコード処理
        SystemDay = Encrypt.DecryptString(bConfig)
      Catch ex As Exception

        ' A Config value that fails to decrypt is treated as tampering, and startup is refused.
        SwError = "Remodel"

        MessageBox.Show(owner, _
                        "システム情報が不正に改造されました。" + _
                          vbCrLf + vbCrLf + _
                          "ソフトを起動することができません。" + _
                          vbCrLf + _
                          "お使いのパソコンを再インストールするか、" + _
                          "開発元に問い合わせてください。", _
                        owner.Text, _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)

        Return False

      End Try

    End If

    ' The number of subkeys directly under the product key decides the branch: one or none (for
    ' example only System) counts as unregistered, and more (for example System plus UserInfo)
    ' counts as registered.
    Dim SubKeys() As String = Syslogin.GetSubKeyNames("")

    If SubKeys.Length <= 1 Then

      ' シェアウェア未登録の処理

      Dim dtm As TimeSpan = Date.Now.Subtract( _
                                    Date.Parse( _
                                      Val(SystemDay).ToString("0000/00/00")))

      ' dtm is the time since the stored date: Val and the 0000/00/00 number format insert slashes
      ' into the eight digits for Date.Parse. More than 14 whole days ends the trial; at exactly
      ' 14 days the program still starts, after the reminder.
      If dtm.Days > 14 Then

        MessageBox.Show(owner, _
                        "ソフトの使用期限は2週間です。" + _
                          vbCrLf + vbCrLf + _
                          "ご使用開始日より、2週間を経過していますので、" + _
                          "ソフトを使用できません。" + _
                          vbCrLf + _
                          "引き続きご使用いただける場合は、" + _
                          "シェアウェア登録をお願いいたします。", _
                         owner.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Whatever the dialog returns, this run ends with False, and a completed registration only
        ' takes effect on the next start.
        Dim frm As New frmUserRegist

        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
          MessageBox.Show(owner, _
                          "登録情報は、次回ソフト起動時に有効となります。" + _
                          vbCrLf + _
                          "ソフトを再度起動してください。" + _
                          vbCrLf + vbCrLf + _
                          "ご登録ありがとうございました。", _
                          owner.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        frm.Dispose()

        Return False

      Else
        ' Inside the trial period, this reminder is shown and execution falls through to return
        ' True.
        MessageBox.Show(owner, _
                       "ソフトの使用期限は2週間です。" + _
                         vbCrLf + vbCrLf + _
                         "2週間を過ぎるとソフトを使用できなくなりますので、" + _
                         vbCrLf + _
                         "引き続きご使用いただける場合は、" + _
                         "シェアウェア登録をお願いいたします。", _
                       owner.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

      End If

    Else

      ' シェアウェア登録済みの処理

      Try

        Dim sKey As String
        ' The expected key is the stored UserID encrypted, written by BitConverter.ToString as
        ' dash-separated hex and cut to 29 characters, which is 10 bytes (20 hex digits plus 9
        ' dashes). A UserID shorter than 8 UTF-8 bytes encrypts to a single 8-byte block, so
        ' Substring throws and the catch refuses startup.
        sKey = BitConverter.ToString( _
                  Encrypt.EncryptString( _
                     CType(Syslogin.GetValue("UserInfo", "UserID", ""), String))).Substring(0, 29)

        ' A mismatch is thrown into the catch, so it shares the tampering message with read and
        ' encryption failures.
        If sKey <> Syslogin.GetValue("UserInfo", "LicenseKey", "") Then
          Throw New Exception
        End If

      Catch ex As Exception

        MessageBox.Show(owner, _
                        "システム情報が不正に改造されました。" + _
                            vbCrLf + vbCrLf + _
                            "ソフトを起動することができません。" + _
                            vbCrLf + _
                            "お使いのパソコンを再インストールするか、" + _
                            "開発元に問い合わせてください。", _
                            owner.Text, _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        Return False

      End Try

    End If

    Syslogin = Nothing

    Return True

  End Function

End Class
