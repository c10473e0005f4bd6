' Shows the rows of one database table in a grid and, when edit mode is set, writes changed, added
' and deleted rows back to the server. The caller sets Connection, CatalogName, TableName, UseEdit
' and the two status-bar labels before the form loads. Load then calls ContentsDataSet, which
' reads per-column metadata into _ColumnData and fills a DataTable through _DataAdapter, bound to
' the grid via _BindingSource. RowValidating and the Delete key push changes through that same
' adapter. CellEnter reads _ColumnData for the status bar and keeps the navigation buttons and the
' "/n" count label in step, and the toolbar and row-number box move the current cell using that
' label.
Imports SqlSvConfi.SqlSvConfi_Module
Imports System.Data.SqlClient
Imports System.Globalization

Public Class frmTableContents
    ''' <summary>
    ''' Used to open the server connection and read the column metadata; the table data itself goes
    ''' through an adapter built from this object's connection string.
    ''' </summary>
    Private _SqlCn As SqlConnect
    Private _CatalogName As String
    Private _TableName As String
    Private _UseEdit As Boolean

    ''' <summary>
    ''' Sits between the filled DataTable and the grid; edits are flushed and deletions are made
    ''' through it so that the DataTable's row states are what _DataAdapter.Update turns into SQL.
    ''' </summary>
    Private _BindingSource As New BindingSource
    ''' <summary>
    ''' Replaced in ContentsDataSet by an adapter built on the table's SELECT, with a command
    ''' builder attached; until that succeeds it has no commands to run.
    ''' </summary>
    Private _DataAdapter As New SqlDataAdapter
    ''' <summary>
    ''' Holds one metadata row per table column, in a table keyed by _TableName; CellEnter looks
    ''' rows up by the grid's column index, so they are read as being in the grid's column order.
    ''' </summary>
    Private _ColumnData As DataSet

    ''' <summary>
    ''' コネクションを設定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property Connection() As SqlConnect
        Set(ByVal value As SqlConnect)
            ' Needed before Load unless CatalogName is empty, because ContentsDataSet opens it.
            _SqlCn = value
        End Set
    End Property

    ''' <summary>
    ''' データベース名を取得します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CatalogName() As String
        Get
            Return (_CatalogName)
        End Get
        Set(ByVal value As String)
            ' An empty name makes ContentsDataSet stop right after clearing the grid, leaving the
            ' form empty.
            _CatalogName = value
        End Set
    End Property

    ''' <summary>
    ''' テーブル名を取得します。
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TableName() As String
        Get
            Return (_TableName)
        End Get
        Set(ByVal value As String)
            ' Either "schema.table" or a bare table name; also used as the key of the metadata
            ' table in _ColumnData.
            _TableName = value
        End Set
    End Property

    ''' <summary>
    ''' 編集モードにするかを設定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property UseEdit() As Boolean
        Set(ByVal value As Boolean)
            ' Read by Load and by every handler that counts rows, since edit mode adds the grid's
            ' new-row placeholder to Rows.Count.
            _UseEdit = value
        End Set
    End Property


    ''' <summary>
    ''' コメント用のステータスバーラベルを設定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property CommentLabel() As ToolStripStatusLabel
        Set(ByVal value As ToolStripStatusLabel)
            ' Supplied by the caller; the form writes column comments into it and blanks it with a
            ' single space on deactivate and close.
            _lblComment = value
        End Set
    End Property
    Private _lblComment As ToolStripStatusLabel

    ''' <summary>
    ''' データ型格納用のステータスバーラベルを設定します。
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property DataTypeLabel() As ToolStripStatusLabel
        Set(ByVal value As ToolStripStatusLabel)
            _lblDataType = value
        End Set
    End Property
    Private _lblDataType As ToolStripStatusLabel

    ''' <summary>
    ''' 画面が表示される時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmTableContents_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim Renderer As New ToolStripProfessionalRenderer
        Renderer.RoundedEdges = False
        Me.tlsCommand.Renderer = Renderer

        ' In read-only mode there is no new-row placeholder, which is why the row arithmetic
        ' elsewhere subtracts 1 instead of 2.
        If _UseEdit = False Then
            '編集が無効なら、グリッドを読み取り専用にし、以下を非表示、無効にしておく
            dgvContensData.ReadOnly = True
            btnNewRow.Visible = False
            dgvContensData.AllowUserToAddRows = False
        End If

        ContentsDataSet()
    End Sub

    ''' <summary>
    ''' MDIウィンドウに切り替わった時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmTableContents_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Deactivate
        ' Blanks the status labels so another window does not show this grid's column comment and
        ' type.
        SysClass.SetNotifyText(_lblComment, " ")
        SysClass.SetNotifyText(_lblDataType, " ")
    End Sub

    ''' <summary>
    ''' ウィンドウが閉じられた時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmTableContents_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        SysClass.SetNotifyText(_lblComment, " ")
        SysClass.SetNotifyText(_lblDataType, " ")
    End Sub

    ''' <summary>
    ''' セルの編集が終了した時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvContensData_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvContensData.CellEndEdit
        ' The pre-edit value comes from the grid's BeforeEditRow; if none is available, the cell's
        ' error marker is left as it is.
        Dim BeforeValue As Object = Nothing

        'セル編集前の値を取得
        BeforeValue = dgvContensData.BeforeEditRow.Cells(e.ColumnIndex).Value
        'セル編集前の値が取得できない場合、ここで処理を中断する
        If BeforeValue Is Nothing Then
            Return
        End If

        'セル編集前の値をテキストにする
        Dim ToText As String = ""
        ' DBNull is shown as the text NULL in the message.
        If BeforeValue Is System.DBNull.Value Then
            ToText = "NULL"
        Else
            ToText = BeforeValue.ToString
        End If

        '編集したセルをDataGridViewCellオブジェクトにする（処理内部でコードが短くなるため）
        Dim CurrentCell As DataGridViewCell = dgvContensData.Rows(e.RowIndex).Cells(e.ColumnIndex)

        '－－－－－－－－－－－－－－－－
        '編集後の値をDBNull対策をして比較
        If BeforeValue Is System.DBNull.Value OrElse CurrentCell.Value Is System.DBNull.Value Then
            '比較対象どちらかがDBNullだった場合
            If BeforeValue Is CurrentCell.Value Then
                'また、比較用の値どちらもDBNullだった場合
                'エラーなしとする
                CurrentCell.ErrorText = ""
            Else
                CurrentCell.ErrorText = "このセルは変更しました。" & vbCrLf & _
                                        "変更はデータベースにコミットされていません。" & vbCrLf & _
                                        "元のデータは " & ToText & " です。"
            End If
        Else
            '比較対象どちらもDBNullではなかった場合
            If BeforeValue = CurrentCell.Value Then
                CurrentCell.ErrorText = ""
            Else
                CurrentCell.ErrorText = "このセルは変更しました。" & vbCrLf & _
                                        "変更はデータベースにコミットされていません。" & vbCrLf & _
                                        "元のデータは " & ToText & " です。"
            End If
        End If

        '不要になったCurrentCellを破棄
        CurrentCell = Nothing
    End Sub

    ''' <summary>
    ''' セルが編集用にアクティブ化された時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvContensData_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvContensData.CellEnter

        Dim MaxRowIndex As Int32
        Dim ColDataRow As DataRow

        ' Without metadata for this table, neither the status bar nor the navigation state is
        ' updated.
        If _ColumnData.Tables(_TableName) Is Nothing Then
            Return
        End If

        '列データを取得
        ColDataRow = _ColumnData.Tables(_TableName).Rows(e.ColumnIndex)

        'ステータスバーにコメントを設定
        SysClass.SetNotifyText(_lblComment, ColDataRow.Item("Comment").ToString)

        'ステータスバーにデータ型を設定
        SysClass.SetNotifyText(_lblDataType, ColDataRow.Item("DataType").ToString)

        '不要になったColDataRowを開放
        ColDataRow = Nothing

        '行数
        txtCount.Text = e.RowIndex + 1

        If e.RowIndex = 0 Then
            btnFirst.Enabled = False
            btnPrevious.Enabled = False
        Else
            btnFirst.Enabled = True
            btnPrevious.Enabled = True
        End If

        '最後の行を表す値
        MaxRowIndex = 0

        ' With 10 data rows, read-only gives Rows.Count 10 and last index 9 = 10-1; edit mode
        ' gives Rows.Count 11 (placeholder at index 10) and last index 9 = 11-2. Any index at or
        ' past that disables Next and Last, the placeholder included.
        If _UseEdit = False Then
            'リストが編集不可
            '表示されている行の最後は「-1」が付く
            MaxRowIndex = dgvContensData.Rows.Count - 1
        Else
            'リストが編集可能
            '表示されている行の最後は「-2」が付く
            MaxRowIndex = dgvContensData.Rows.Count - 2
        End If

        If e.RowIndex >= MaxRowIndex Then
            btnNext.Enabled = False
            btnLast.Enabled = False
        Else
            btnNext.Enabled = True
            btnLast.Enabled = True
        End If

        ' In edit mode with Rows.Count 11, data rows show "/10". The placeholder at index 10 shows
        ' "/11" and disables NewRow, so txtCount can also reach the placeholder row.
        If _UseEdit = False Then
            '読み取り専用

            '総数 = 行数
            lblCount.Text = "/" & dgvContensData.Rows.Count
        Else
            '読み取り/書き込み可能

            If e.RowIndex = dgvContensData.Rows.Count - 1 Then
                '新しい行のところでは「新しい行へ移動」ボタンすら無効にする
                btnNewRow.Enabled = False

                '総数 = 行数（行がアクティブではないため+1しない）
                lblCount.Text = "/" & dgvContensData.Rows.Count
            Else
                btnNewRow.Enabled = True

                '総数 = 行数
                lblCount.Text = "/" & dgvContensData.Rows.Count - 1
            End If
        End If


    End Sub

    ''' <summary>
    ''' セルの選択状態が変わった時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvContensData_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvContensData.SelectionChanged
        ' A single selected cell with no whole rows selected opens the editor with its text
        ' selected, so selecting a cell starts editing it. Any wider selection commits the pending
        ' edit.
        With dgvContensData
            '行単位の選択なしで、セルの数が1なら、表示中
            'セルが1だけ選択されて何か編集中の場合、End Editしてしまうため、
            'BeginEditする。
            'この場合はBeginEditしてもセルの値そのものは選択されたままになります。

            If (.SelectedRows.Count = 0 AndAlso
               .SelectedCells.Count = 1) Then
                .BeginEdit(True)
            Else
                .EndEdit()
            End If
        End With
    End Sub

    Private Sub dgvContensData_RowValidating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvContensData.RowValidating
        ' Nothing is committed in read-only mode.
        If _UseEdit = False Then
            Return
        End If

        ' A Static local keeps its value between calls for this form. It makes a RowValidating
        ' raised while this one is still running (by BeginEdit, a message box or the update)
        ' return at once.
        Static Processing As New Boolean
        If Processing = True Then
            Return
        End If
        Processing = True

        ' Only a row with uncommitted changes triggers a database round trip.
        If dgvContensData.IsCurrentRowDirty Then
            '変更された行が有効な場合

            Try
                'RowValidatingイベントの中で、データを即座にコミットするには、
                'データソースの変更をバインドオブジェクトにフィードバックし、
                'データベースにアップデートする。
                '変更がバインドオブジェクト及び、DBアップデートに成功すれば、
                '例外は発生せず、エラーテキストは消えるはずだ。
                'ただし、行が新しい行だった場合
                'ここでRow配下セルのエラーは消去できない。
                'Row配下のエラーは、NewRowの管理状況に則ってDataGridViewが自動的に削除するからだ。
                Dim i As Integer
                ' EndEdit pushes pending cell values into the DataRow. Update then sends every
                ' changed row of the DataTable, not only this one, using the command builder's
                ' commands.
                _BindingSource.EndEdit()
                _DataAdapter.Update(CType(_BindingSource.DataSource, DataTable))
                ' Clears the change markers set by CellEndEdit, since the row's values are now on
                ' the server.
                With dgvContensData.Rows(e.RowIndex)
                    '元データを消す
                    For i = 0 To .Cells.Count - 1
                        .Cells(i).ErrorText = ""
                    Next
                End With

                e.Cancel = False
            Catch ex As SqlClient.SqlException
                MessageBox.Show("変更された行はありません。" + vbCrLf + vbCrLf +
                                "行 " & e.RowIndex + 1 &
                                " のデータはコミットされませんでした。" + vbCrLf +
                                "エラーソース: " & ex.Source + vbCrLf +
                           "エラーメッセージ: " & ex.Message + vbCrLf + vbCrLf +
                                "エラーを修正して再実行するか、" &
                                "または ESC を押してキャンセルしてください。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                dgvContensData.BeginEdit(True)
                e.Cancel = True
            Catch ex As System.Exception
                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                dgvContensData.BeginEdit(True)
                e.Cancel = True
            End Try
        End If

        ' Reached on success and failure alike, as both exception paths are caught, so the next
        ' row validation runs normally.
        Processing = False
    End Sub

    Private Sub dgvContensData_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles dgvContensData.PreviewKeyDown
        ' Deleting rows is only possible in edit mode.
        If _UseEdit = False Then
            Return
        End If

        Select Case e.KeyCode
            Case Keys.Delete
                'Delete キーの処理
                With dgvContensData
                    Dim SelectedRowCount As Int32 = 0

                    '選択された行が用意されていない行だった場合、
                    'その行を削除しても意味がないため、Countの対象外
                    Dim SelectedRow As DataGridViewRow
                    ' The placeholder row is not counted; selecting three rows including it asks
                    ' about 2 rows.
                    For Each SelectedRow In .SelectedRows
                        If Not SelectedRow.IsNewRow Then
                            SelectedRowCount += 1
                        End If
                    Next
                    '用意されていない行を除く、選択された行が1以上なら実行
                    If SelectedRowCount > 0 Then
                        ' The confirmation defaults to the Yes button; rows are removed only when
                        ' Yes is chosen.
                        If MessageBox.Show(SelectedRowCount & " 行を削除しようとしています。" +
                                           vbCrLf + vbCrLf +
                                           "これらの行を永久に削除するには" +
                                           " [はい] をクリックしてください。" +
                                           "これらの変更を元に戻すことはできません。" +
                                           New String(" "c, 7),
                                           My.Application.Info.Title,
                                           MessageBoxButtons.YesNo,
                                           MessageBoxIcon.Exclamation,
                                           MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.Yes Then
                            '選択されている行を削除
                            For Each SelectedRow In .SelectedRows
                                If Not SelectedRow.IsNewRow Then
                                    ' Removing the row's item from the binding source marks its
                                    ' DataRow as deleted (Mono's Rows.Remove leaves the data source
                                    ' as it is), and the Update below turns it into a DELETE.
                                    _BindingSource.Remove(SelectedRow.DataBoundItem)
                                End If
                            Next

                            Try
                                ' Update sends the DELETEs together with any other pending changes
                                ' in the DataTable.
                                _DataAdapter.Update(CType(_BindingSource.DataSource, DataTable))
                            Catch ex As System.Exception
                                ' A refused delete brings its rows back, in the grid too, instead
                                ' of leaving them pending as deleted; an edit begun while the rows
                                ' were rebound is dropped.
                                CType(_BindingSource.DataSource, DataTable).RejectChanges()
                                ' False refreshes the grid's values without rebuilding its
                                ' columns.
                                _BindingSource.ResetBindings(False)
                                If .IsCurrentCellInEditMode Then .CancelEdit()
                                If TypeOf ex Is SqlClient.SqlException Then
                                    SysClass.ErrorMessageBox(Me, "行を削除できません。", DirectCast(ex, SqlClient.SqlException))
                                Else
                                    MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End If
                            End Try
                        End If
                    End If
                End With
            ' Tab is listed but triggers no action.
            Case Keys.Tab
        End Select
    End Sub

    ''' <summary>
    ''' データグリッドコントロールから、入力された値、編集されたが値が無効だった場合の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dgvContensData_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvContensData.DataError
        ' Row and column are shown 1-based. Cancelling keeps the invalid value in the cell so it
        ' can be corrected or abandoned with ESC.
        MessageBox.Show("セルの値が無効です。（" &
                        "行 " & e.RowIndex + 1 & ", " &
                        "列" & e.ColumnIndex + 1 & "）" + vbCrLf + vbCrLf +
                        "このセル内の変更された値は有効な値として認識されませんでした。" +
                        vbCrLf +
                        ".Net Framework データ型: Unknown" +
                        vbCrLf +
                        "エラー メッセージ: " & e.Exception.Message + vbCrLf +
                        vbCrLf +
                        "データ型に対して適切な値を入力するか、または ESC を押して" +
                        "変更をキャンセルしてください。" + New String(" "c, 6),
                        My.Application.Info.Title,
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information)
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' ツールバーボタンがクリックされた時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tlsCommand_Click(sender As System.Object, e As System.EventArgs) Handles _
                 btnNext.Click, btnPrevious.Click, btnFirst.Click, btnLast.Click, btnNewRow.Click
        ' Dispatches on the clicked button's Name and always keeps the current column. The enable
        ' rules in CellEnter keep Previous off at row 0 and Next off at the last data row.
        With dgvContensData
            Select Case (CType(sender, ToolStripButton).Name)
                Case "btnFirst"
                    .CurrentCell = .Rows(0).Cells(.CurrentCell.ColumnIndex)
                Case "btnPrevious"
                    .CurrentCell = .Rows(.CurrentCell.RowIndex - 1).Cells(.CurrentCell.ColumnIndex)
                Case "btnNext"
                    .CurrentCell = .Rows(.CurrentCell.RowIndex + 1).Cells(.CurrentCell.ColumnIndex)
                Case "btnLast"
                    If _UseEdit = False Then
                        .CurrentCell = .Rows(.Rows.Count - 1).Cells(.CurrentCell.ColumnIndex)
                    Else
                        ' In edit mode the last row is the placeholder, so Last stops one row
                        ' earlier.
                        .CurrentCell = .Rows(.Rows.Count - 2).Cells(.CurrentCell.ColumnIndex)
                    End If
                Case "btnNewRow"
                    ' The final row in edit mode is the placeholder, so this starts a new record.
                    .CurrentCell = .Rows(.Rows.Count - 1).Cells(.CurrentCell.ColumnIndex)
            End Select

            ' Opens the editor on the new cell with its text selected, matching what
            ' SelectionChanged does for a single cell.
            .BeginEdit(True)
        End With
    End Sub

    ''' <summary>
    ''' テキストボックスでキーが押された時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtCount_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtCount.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                '総数「/」は邪魔なので削除
                '最後の行数と入力された行数を比較
                '入力された行数の方が大きかったら、総数の方にする
                '入力値が0以下なら、行数は１としておく
                Dim MaxRowIndex As Int32

                ' Reads the total from the "/n" label; Val returns 0 for text that is not a
                ' number.
                MaxRowIndex = Val(lblCount.Text.Replace("/", ""))

                ' Clamps the entered number: with "/10", entering 15 becomes 10 and entering 0 or
                ' -3 becomes 1. Non-numeric text gives 0, which then becomes 1.
                Select Case Val(txtCount.Text)
                    Case Is > MaxRowIndex
                        txtCount.Text = MaxRowIndex
                    Case Is <= 0
                        txtCount.Text = 1
                End Select

                With dgvContensData
                    If .Rows.Count > 0 Then
                        '－１しているのは、１はインデックス０の行を指すため
                        .CurrentCell = .Rows(Val(txtCount.Text) - 1).Cells(.CurrentCell.ColumnIndex)
                        .Focus()
                    End If
                End With
        End Select
    End Sub

    ''' <summary>
    ''' Unbinds the grid and resets the counters, buttons and status labels; runs before every load
    ''' and after a failed one.
    ''' </summary>
    Private Sub DataClear()
        '現在のデータを消す
        dgvContensData.DataSource = Nothing

        txtCount.Text = 0
        lblCount.Text = "/0"

        btnFirst.Enabled = False
        btnPrevious.Enabled = False
        btnNext.Enabled = False
        btnLast.Enabled = False
        btnNewRow.Enabled = False

        SysClass.SetNotifyText(_lblComment, " ")
        SysClass.SetNotifyText(_lblDataType, " ")
    End Sub

    Public Sub ContentsDataSet()
        ' A form named frmTableContentsSpecial gets a prefix in its title; any other form's title
        ' starts empty.
        If Me.Name = "frmTableContentsSpecial" Then
            Me.Text = "スペシャル - "
        Else
            Me.Text = ""
        End If
        DataClear()

        If _CatalogName = "" Then
            '選択されていないデータベースなら、ここで処理を中断する
            Return
        End If

        Me.Text = Me.Text + _CatalogName + " - " + _TableName

        ' If the connection cannot be opened, loading is skipped, but column sorting and the count
        ' label below are still set for the empty grid.
        If _SqlCn.Open(Me) Then

            Try
                ' Metadata is read from the chosen catalog into a table named after _TableName.
                _SqlCn.ChangeCatalog(_CatalogName)
                _ColumnData = _SqlCn.OpenDataSource(SysClass.GetColumnDataSQL(_SqlCn, _TableName), _TableName)
                With _ColumnData.Tables(_TableName)
                    Dim RowIndex As Int32

                    'DataType情報を列データに追加する
                    For RowIndex = 0 To .Rows.Count - 1
                        ' Fills the DataType column from the type name, sizes and user type. CInt
                        ' or CShort of an empty value throws, which lands in the general Catch.
                        .Rows(RowIndex).Item("DataType") = SysClass.GetDataType(.Rows(RowIndex).Item("TypeName").ToString, CInt(.Rows(RowIndex).Item("Length").ToString), CShort(.Rows(RowIndex).Item("Int").ToString), CShort(.Rows(RowIndex).Item("Dec").ToString), CShort(.Rows(RowIndex).Item("Digit").ToString), .Rows(RowIndex).Item("UserTypeName").ToString)
                    Next
                End With

                ' The metadata connection is closed before loading, because the adapter below
                ' opens its own connection.
                _SqlCn.Close()

                ' TableName is "schema.table"; each part is bracketed so that any name is read as
                ' the name of that table.
                Dim SchemaLength As Integer = Me.TableName.IndexOf(".") + 1
                Dim QuotedName As String = "[" & Me.TableName.Substring(SchemaLength).Replace("]", "]]") & "]"
                If SchemaLength > 0 Then QuotedName = "[" & Me.TableName.Substring(0, SchemaLength - 1).Replace("]", "]]") & "]." & QuotedName
                ' Selects every column of the table so the command builder can derive the write
                ' commands from this query.
                SQL.Sps(" SELECT " & QuotedName & ".* " & _
                    "FROM " & QuotedName)

                ' The catalog changes only if the connection string contains "Catalog=master";
                ' otherwise it is used unchanged.
                _DataAdapter = New SqlDataAdapter(SQL.GetSql, _SqlCn.ConnectionString.Replace("Catalog=master", "Catalog=" & _CatalogName))

                ' The builder generates the INSERT, UPDATE and DELETE commands used by Update;
                ' UPDATE and DELETE need a primary key or unique column in the result.
                Dim CommandBuilder As SqlCommandBuilder = New SqlCommandBuilder(_DataAdapter)
                Dim TableContents As New DataTable
                ' Fixes the DataTable's culture so that its string comparisons do not follow the
                ' machine's settings.
                TableContents.Locale = CultureInfo.InvariantCulture
                _DataAdapter.Fill(TableContents)

                '取得情報をバインドオブジェクトにセット
                _BindingSource.DataSource = TableContents

                'データグリッドコントロールのデータソースに指定
                dgvContensData.DataSource = _BindingSource

            Catch ex As SqlClient.SqlException
                ' Either failure closes the connection and empties the grid before reporting.
                _SqlCn.Close()
                DataClear()

                SysClass.ErrorMessageBox(Me, "テーブルの内容を取得できません。", ex)
            Catch ex As System.Exception
                _SqlCn.Close()
                DataClear()

                MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

        '並び替え不要
        Dim ColumnIndex As Int32
        ' Column headers cannot reorder rows, so rows stay in the order they were loaded.
        For ColumnIndex = 0 To dgvContensData.Columns.Count - 1
            dgvContensData.Columns(ColumnIndex).SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        '総数 = 行数
        '編集可能なデータグリッドの場合、
        '行数の総数は「新しい行」分を除かねばならない
        If _UseEdit = False Then
            lblCount.Text = "/" & dgvContensData.Rows.Count
        Else
            ' A load that failed leaves no rows, not even the new row.
            lblCount.Text = "/" & Math.Max(dgvContensData.Rows.Count - 1, 0)
        End If
    End Sub
End Class
