''' <summary>
''' Shows DBNull and new-row cells as italic NULL, moves across cells with Tab and Shift+Tab, sets
''' DBNull with Ctrl+0 and restores a row with Escape.
''' </summary>
Public Class DataGridViewEx
    Inherits DataGridView

    Private _BeforeEditRow As DataGridViewRow '入力前のデータを保持
    Private _GridTextBox As DataGridViewTextBoxEditingControl = Nothing

    ''' <summary>
    ''' 入力エリアにフォーカスされたタイミングの入力行データ
    ''' </summary>
    Public ReadOnly Property BeforeEditRow() As DataGridViewRow
        Get
            Return _BeforeEditRow
        End Get
    End Property

    Private _RowEdited As Boolean = False '現在の行で値が変更されたか
    Private _NewRowEditEnded As Boolean = False '新しい行のセルの編集が終了したか
    Private _RowCancelling As Boolean = False '追加中の行を取り消しているか
    Private _NullFont As Font = Nothing 'NULL表示用のフォント（書式設定のたびに作らない）

    ''' <summary>
    ''' 現在の行に未コミットの変更があるか
    ''' </summary>
    ''' <remarks>
    ''' Mono's grid never reports the cell being typed into; that text, and a value changed in the
    ''' current row since it was entered, count here, until another row becomes current.
    ''' </remarks>
    Public Shadows ReadOnly Property IsCurrentRowDirty() As Boolean
        Get
            Return _RowEdited OrElse MyBase.IsCurrentRowDirty OrElse (_GridTextBox IsNot Nothing AndAlso _GridTextBox.EditingControlValueChanged)
        End Get
    End Property

    Protected Overrides Sub OnCellValueChanged(ByVal e As DataGridViewCellEventArgs)
        If CurrentCell IsNot Nothing AndAlso e.RowIndex = CurrentCell.RowIndex Then _RowEdited = True
        MyBase.OnCellValueChanged(e)
    End Sub

    ''' <summary>
    ''' 行を移動する前に行の検証(RowValidating)を行う
    ''' </summary>
    ''' <remarks>Mono's grid never raises RowValidating; a cancelled validation keeps the row.</remarks>
    Protected Overrides Function SetCurrentCellAddressCore(ByVal columnIndex As Integer, ByVal rowIndex As Integer, ByVal setAnchorCellAddress As Boolean, ByVal validateCurrentCell As Boolean, ByVal throughMouseClick As Boolean) As Boolean
        ' While a row being added is cancelled, Mono's grid moves the current cell as its rows change.
        If _RowCancelling Then Return False
        Dim RowChanged As Boolean = CurrentCell Is Nothing OrElse rowIndex <> CurrentCell.RowIndex
        ' Mono's EndEdit in the new row moves on to another new row at once, which would commit the
        ' row after its first cell; the row stays current and is committed when it is left.
        If _NewRowEditEnded Then
            _NewRowEditEnded = False
            Return False
        End If
        If CurrentCell IsNot Nothing AndAlso (RowChanged OrElse columnIndex <> CurrentCell.ColumnIndex) Then CancelUnchangedEdit()
        If CurrentCell IsNot Nothing AndAlso RowChanged Then
            ' As in .NET, the cell's edit ends before the row is validated.
            If IsCurrentCellInEditMode AndAlso Not EndEdit() Then Return False
            Dim e As New DataGridViewCellCancelEventArgs(CurrentCell.ColumnIndex, CurrentCell.RowIndex)
            OnRowValidating(e)
            ' A new row committed by the binding source gets a second, unbound row in Mono's grid.
            Dim Extra As Integer = NewRowIndex - 1
            If DataSource IsNot Nothing AndAlso Extra > CurrentCell.RowIndex AndAlso Rows(Extra).DataBoundItem Is Nothing Then Rows.RemoveAt(Extra)
            If e.Cancel Then Return False
        End If
        ' The row left has been validated: the row entered starts clean, so OnRowEnter takes its copy.
        If RowChanged Then _RowEdited = False
        If Not MyBase.SetCurrentCellAddressCore(columnIndex, rowIndex, setAnchorCellAddress, validateCurrentCell, throughMouseClick) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' 値が変更されていないセルの編集を、コミットせずに終了する
    ''' </summary>
    ''' <remarks>
    ''' Mono's EndEdit parses and commits the editing text even when it was not changed (.NET commits
    ''' only a changed cell), so an unchanged NULL cell would fail to parse. A cell of the new row
    ''' left untouched leaves the row being added untouched, and that row is cancelled.
    ''' </remarks>
    Private Sub CancelUnchangedEdit(Optional ByVal KeepNewRow As Boolean = False)
        If _GridTextBox Is Nothing OrElse _GridTextBox.EditingControlValueChanged Then Exit Sub
        ' EndEdit (Ctrl+0) ends the edit of the new row's cell without cancelling the row.
        If KeepNewRow AndAlso CurrentRow.IsNewRow Then Exit Sub
        CancelEdit()
    End Sub

    ''' <summary>
    ''' セルの編集を取り消す(新しい行では追加中の行を取り消す)
    ''' </summary>
    ''' <remarks>
    ''' In the new row Mono's CancelEdit cancels the row being added and moves the current cell while
    ''' the rows change; those moves are refused, and the next move leaves the cancelled row.
    ''' </remarks>
    Public Shadows Function CancelEdit() As Boolean
        If _GridTextBox IsNot Nothing Then RemoveHandler _GridTextBox.TextChanged, AddressOf DataGridViewTextBox_TextChanged
        _GridTextBox = Nothing
        _RowCancelling = CurrentRow.IsNewRow
        CancelEdit = MyBase.CancelEdit()
        _RowCancelling = False
    End Function

    ''' <summary>
    ''' セルの編集を終了する(値が変更されていないセルはコミットしない)
    ''' </summary>
    Public Shadows Function EndEdit() As Boolean
        CancelUnchangedEdit(True)
        Return MyBase.EndEdit()
    End Function

    ''' <summary>
    ''' 新しい行に入った時、行をバインド先に追加する
    ''' </summary>
    ''' <remarks>
    ''' Mono's grid replaces the new row's placeholder, the current cell, with the row added to the
    ''' binding; unless the current cell has left the placeholder by then, the grid cancels that row at
    ''' once (and adds another). The current cell waits on the row above.
    ''' </remarks>
    Protected Overrides Sub OnUserAddedRow(ByVal e As DataGridViewRowEventArgs)
        If e.Row.Index > 0 Then CurrentCell = Rows(e.Row.Index - 1).Cells(CurrentCell.ColumnIndex) Else CurrentCell = Nothing
        MyBase.OnUserAddedRow(e)
    End Sub

    Protected Overrides Sub OnCellLeave(ByVal e As DataGridViewCellEventArgs)
        ' The current cell of a cancelled row being added is no longer in the grid (ColumnIndex -1).
        If e.ColumnIndex >= 0 Then MyBase.OnCellLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        CancelUnchangedEdit()
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' DBNULL表示用のイベント(継承時はOverrideする)
    ''' </summary>
    Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)

        MyBase.OnCellFormatting(e)
        ' A value already formatted by the base class or a handler is left alone.
        If e.FormattingApplied Then Exit Sub

        If e.Value Is DBNull.Value Then
            If _NullFont Is Nothing Then _NullFont = New Font(e.CellStyle.Font, FontStyle.Italic)
            e.CellStyle.Font = _NullFont
            e.Value = "NULL"
            e.FormattingApplied = True
        ElseIf Rows(e.RowIndex).IsNewRow Then
            If _NullFont Is Nothing Then _NullFont = New Font(e.CellStyle.Font, FontStyle.Italic)
            e.CellStyle.Font = _NullFont
            e.Value = "NULL"
            e.FormattingApplied = True
        End If

    End Sub

    Protected Overrides Sub OnEditingControlShowing(ByVal e As DataGridViewEditingControlShowingEventArgs)

        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then

            _GridTextBox = DirectCast(e.Control, DataGridViewTextBoxEditingControl)
            ' Removed in OnCellEndEdit, so each edit session adds exactly one handler.
            AddHandler _GridTextBox.TextChanged, AddressOf DataGridViewTextBox_TextChanged

        End If

        MyBase.OnEditingControlShowing(e)

    End Sub

    Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)

        If _GridTextBox IsNot Nothing Then
            RemoveHandler _GridTextBox.TextChanged, AddressOf DataGridViewTextBox_TextChanged
            ' An emptied text box stores "" in the cell.
            If _GridTextBox.Text = "" Then
                Me.CurrentCell.Value = ""
            End If
            _GridTextBox = Nothing
        End If


        _NewRowEditEnded = Rows(e.RowIndex).IsNewRow
        MyBase.OnCellEndEdit(e)

    End Sub

    ''' <summary>
    ''' テキストボックス内にデータがある場合、通常の文字で表示する.
    ''' </summary>
    Private Sub DataGridViewTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged

        ' Once there is non-blank text, the italic NULL style gives way to the regular font.
        If _GridTextBox.Text.Trim() <> "" Then
            _GridTextBox.Font = New Font(DefaultCellStyle.Font, FontStyle.Regular)
        End If

    End Sub

    ''' <summary>
    ''' カスタムキーアサイン
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean

        Select Case keyData
            Case Keys.Shift Or Keys.Tab

                With Me
                    ' Only with a single cell selected and no whole rows; otherwise default
                    ' handling applies.
                    If .SelectedRows.Count = 0 Then
                        If .SelectedCells.Count = 1 Then
                            Dim Pos As Point = .CurrentCellAddress

                            ' From column 0 it goes to the last column of the previous row, and
                            ' from the first row it wraps to the last row.
                            If Pos.X - 1 < 0 Then
                                Pos.X = .ColumnCount - 1
                                If Pos.Y - 1 < 0 Then
                                    Pos.Y = .Rows.Count - 1
                                Else
                                    Pos.Y = Pos.Y - 1
                                End If
                            Else
                                Pos.X = Pos.X - 1
                            End If

                            ' A refused move is swallowed; BeginEdit then applies to whichever
                            ' cell stayed current.
                            Try
                                .CurrentCell = .Rows(Pos.Y).Cells(Pos.X)
                            Catch ex As Exception
                            End Try

                            .BeginEdit(True)

                        Else
                            Return MyBase.ProcessDialogKey(keyData)
                        End If
                    Else
                        Return MyBase.ProcessDialogKey(keyData)
                    End If
                End With

            Case Keys.Tab

                With Me
                    If .SelectedRows.Count = 0 Then
                        If .SelectedCells.Count = 1 Then
                            Dim Pos As Point = .CurrentCellAddress

                            If Pos.X + 1 <= .ColumnCount - 1 Then
                                Pos.X = Pos.X + 1
                            Else
                                Pos.X = 0
                                If Pos.Y + 1 <= .Rows.Count - 1 Then
                                    Pos.Y = Pos.Y + 1
                                Else
                                    Pos.Y = 0
                                End If
                            End If

                            Try
                                .CurrentCell = .Rows(Pos.Y).Cells(Pos.X)
                            Catch ex As Exception
                            End Try

                            .BeginEdit(True)
                        Else
                            Return MyBase.ProcessDialogKey(keyData)
                        End If
                    Else
                        Return MyBase.ProcessDialogKey(keyData)
                    End If
                End With

            ' Ctrl+0, on the top row or the keypad.
            Case Keys.D0 Or Keys.Control, Keys.NumPad0 Or Keys.Control

                ' The edit is committed first so the editing control does not write its text over
                ' the new value.
                EndEdit()
                CurrentCell.Value = DBNull.Value
                ' If the cell did not keep DBNull, Nothing is stored instead.
                If CurrentCell.Value IsNot DBNull.Value Then CurrentCell.Value = Nothing
                BeginEdit(True)

            Case Keys.Escape

                ' Escape acts only on a row with uncommitted changes, and returns True either way,
                ' so base Escape handling never runs.
                If IsCurrentRowDirty Then

                    '新規行なら行を削除
                    If _BeforeEditRow.Tag = True Then
                        ' The row's item goes from the binding (Mono's Rows.RemoveAt removes only the
                        ' grid row); in the new row Mono's CancelEdit cancels it. The current cell then
                        ' goes to the new row.
                        Dim Column As Integer = CurrentCell.ColumnIndex
                        _RowEdited = False
                        Dim NewRow As Boolean = CurrentRow.IsNewRow
                        CancelEdit()
                        If Not NewRow Then
                            _RowCancelling = True
                            BindingContext(DataSource, DataMember).RemoveAt(CurrentRow.Index)
                            _RowCancelling = False
                        End If
                        CurrentCell = Rows(NewRowIndex).Cells(Column)
                    Else
                        ' The cell being typed into gets its value back too.
                        CancelEdit()

                        ' Cells are restored by index from the snapshot, which assumes the same
                        ' column count as when the row was entered; error texts are cleared.
                        For ii As Short = 0 To CurrentRow.Cells.Count - 1
                            With CurrentRow.Cells(ii)
                                If _BeforeEditRow.Cells(ii).Value Is DBNull.Value Then
                                    .Value = DBNull.Value
                                    If .Value IsNot DBNull.Value Then .Value = Nothing
                                Else
                                    .Value = _BeforeEditRow.Cells(ii).Value
                                End If
                                .ErrorText = ""
                            End With
                        Next
                    End If
                    BeginEdit(True)
                End If

            Case Else

                Return MyBase.ProcessDialogKey(keyData)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' 行に入った時イベント(継承時はOverrideする)
    ''' 現在の行データをバックアップ
    ''' </summary>
    Protected Overrides Sub OnRowEnter(ByVal e As DataGridViewCellEventArgs)

        '入力エリア移動時にロールバックデータを作成
        If Me.IsCurrentRowDirty = False Then

            ' The snapshot is taken only while the row is not dirty, so re-entering a row under
            ' edit keeps its pre-edit values.
            _BeforeEditRow = New DataGridViewRow
            With Rows(e.RowIndex).Cells
                For ii As Short = 0 To .Count - 1
                    _BeforeEditRow.Cells.Add(DirectCast(.Item(ii).Clone, DataGridViewCell))
                    _BeforeEditRow.Cells(ii).Value = .Item(ii).Value
                Next
            End With

            ' Records whether the row was the new-row placeholder; read by Escape.
            _BeforeEditRow.Tag = Rows(e.RowIndex).IsNewRow

        End If

        MyBase.OnRowEnter(e)

    End Sub

End Class
