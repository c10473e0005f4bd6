Imports System.Reflection
Imports SqlSvConfi

''' <summary>Editing a table from frmTableContents opened for editing.</summary>
Partial Public Class SqlSvConfiTest

    ''' <summary>
    ''' Opens dbo.Customers through the edit menu item and clears the messages raised while opening,
    ''' so the tests see only what their edits produce.
    ''' </summary>
    Private Function OpenEditWindow() As DataGridViewEx
        Dim main As frmMain = OpenMainWindow()
        Dim contents As frmTableContents = DirectCast(OpenTableWindow(main, "dbo.Customers", main.mnuEdit), frmTableContents)
        Ui.Messages.Clear()
        Return contents.dgvContensData
    End Function

    ''' <summary>
    ''' Reads the first column of the first row on its own connection, or Nothing when the query
    ''' returns no rows, so assertions check what the database holds rather than what the grid
    ''' shows.
    ''' </summary>
    Private Function ReadValue(ByVal sql As String) As Object
        Dim cn As New SqlConnect(Server.DataSource, 1, "sa", SqlServerStandIn.Password)
        cn.Open(Nothing)
        cn.ChangeCatalog("SampleDB")
        Dim rs As RecordSet = cn.OpenRecordSet(sql)
        Dim value As Object = If(rs.EOF, Nothing, rs.Item(0))
        cn.Close()
        Return value
    End Function

    ''' <summary>
    ''' Leaves the cell in edit with its text typed but not committed; BeginEdit(True) selects the
    ''' old text first, and the value reaches the cell only when the edit ends, for example when the
    ''' current cell moves.
    ''' </summary>
    Private Shared Sub TypeInto(ByVal grid As DataGridView, ByVal cell As DataGridViewCell, ByVal text As String)
        grid.CurrentCell = cell
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
    End Sub

    ''' <summary>Moves to another row; a refused move leaves the current cell where it is.</summary>
    Private Shared Sub LeaveRow(ByVal grid As DataGridView, ByVal rowIndex As Integer)
        Try
            ' Setting CurrentCell throws InvalidOperationException when validation cancels the
            ' move; the catch turns that into staying put, which tests then assert.
            grid.CurrentCell = grid.Rows(rowIndex).Cells(1)
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Shared Function RowOf(ByVal grid As DataGridView, ByVal customerId As Integer) As DataGridViewRow
        ' The new row is skipped because its CustomerID is empty and CInt would fail on it; First
        ' throws if no row has the ID.
        Return grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) Not r.IsNewRow AndAlso CInt(r.Cells("CustomerID").Value) = customerId)
    End Function

    Private Shared Sub PressKey(ByVal grid As DataGridViewEx, ByVal method As String, ByVal key As Keys)
        ' The key handlers are protected, so they are reached through reflection; OnPreviewKeyDown
        ' takes PreviewKeyDownEventArgs while ProcessDialogKey takes the Keys value itself. Inside
        ' the class this PressKey is used rather than UiHelper.PressKey.
        Dim m As MethodInfo = grid.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance)
        If method = "OnPreviewKeyDown" Then m.Invoke(grid, {New PreviewKeyDownEventArgs(key)}) Else m.Invoke(grid, {key})
    End Sub

    ''' <summary>Clicks a cell as the mouse does: the grid ends or cancels the edit, then moves.</summary>
    Private Shared Sub ClickCell(ByVal grid As DataGridViewEx, ByVal cell As DataGridViewCell)
        ' GetCellDisplayRectangle gives an empty rectangle for a cell that is not on screen, so
        ' the cell must be displayed for the click at its centre to land on it.
        Dim r As System.Drawing.Rectangle = grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, False)
        grid.GetType().GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0)})
    End Sub

    <Fact>
    Public Sub ChangedRowIsCommittedWhenLeft()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim cell As DataGridViewCell = RowOf(grid, 2).Cells("Name")
        ' Typing and then moving within the same row commits the cell but not the row; the error
        ' text marks the row as changed and not yet written.
        TypeInto(grid, cell, "佐藤 次郎")
        grid.CurrentCell = cell.OwningRow.Cells("Kana")
        Assert.Contains("変更", cell.ErrorText)

        ' Leaving the row sends the change; the database value and the cleared error text show it
        ' was written.
        LeaveRow(grid, RowOf(grid, 1).Index)
        Assert.Equal("佐藤 次郎", ReadValue("SELECT Name FROM dbo.Customers WHERE CustomerID = 2"))
        Assert.Equal("", cell.ErrorText)
    End Sub

    <Fact>
    Public Sub DuplicateKeyIsReportedAndRowStaysUncommitted()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim row As DataGridViewRow = RowOf(grid, 3)
        ' CustomerID 1 already exists, so writing row 3 must break the primary key.
        TypeInto(grid, row.Cells("CustomerID"), "1")

        LeaveRow(grid, RowOf(grid, 1).Index)
        ' The move is refused, so the current cell stays on the edited row and customer 3 is
        ' unchanged in the database.
        Assert.Contains(Ui.Messages, Function(m) m.Contains("コミットされませんでした") AndAlso m.Contains("PRIMARY KEY"))
        Assert.Equal(row.Index, grid.CurrentCell.RowIndex)
        Assert.Equal(1L, ReadValue("SELECT COUNT(*) FROM dbo.Customers WHERE CustomerID = 3"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesSelectedRowsAfterConfirmation()
        ' A row no other table references, so the delete can succeed.
        ExecuteSql("INSERT INTO dbo.Customers (CustomerID, Name, Active) VALUES (50, N'削除用', 1)")
        Dim grid As DataGridViewEx = OpenEditWindow()

        Ui.Answer = DialogResult.Yes
        ' Only this one row is selected, so the message starts with the count 1.
        grid.ClearSelection()
        RowOf(grid, 50).Selected = True
        ' Delete is handled in OnPreviewKeyDown, ahead of the grid's own key processing.
        PressKey(grid, "OnPreviewKeyDown", Keys.Delete)
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("1 行を削除"))
        Assert.Equal(0L, ReadValue("SELECT COUNT(*) FROM dbo.Customers WHERE CustomerID = 50"))
    End Sub

    <Fact>
    Public Sub RefusedDeleteIsReportedAndRowStays()
        ' An order referencing customer 1 makes deleting that customer violate the foreign key.
        ExecuteSql("CREATE TABLE dbo.Orders (OrderID int NOT NULL, CustomerID int NOT NULL, CONSTRAINT PK_Orders PRIMARY KEY (OrderID)," &
                   " CONSTRAINT FK_Orders_Customers FOREIGN KEY (CustomerID) REFERENCES dbo.Customers (CustomerID))",
                   "INSERT INTO dbo.Orders (OrderID, CustomerID) VALUES (1, 1)")
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim rows As Integer = grid.Rows.Count

        Ui.Answer = DialogResult.Yes
        ' As in the program: the grid has been left with the first row's cell in edit (Mono then
        ' commits it, and the row counts as edited), and a click on the row header selects the row.
        grid.CurrentCell = RowOf(grid, 1).Cells("CustomerID")
        grid.BeginEdit(True)
        ' OnLeave is raised directly to reproduce the grid losing focus with a cell still in edit.
        grid.GetType().GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {EventArgs.Empty})
        grid.ClearSelection()
        RowOf(grid, 1).Selected = True
        PressKey(grid, "OnPreviewKeyDown", Keys.Delete)
        ' 547 is SQL Server's error number for a statement that conflicts with a constraint, here
        ' the foreign key.
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("行を削除できません") AndAlso m.Contains("547"))
        ' The grid keeps every row, no edit survives the rows being bound again, and customer 1 is
        ' unchanged in the grid and in the database.
        Assert.Equal(rows, grid.Rows.Count)
        Assert.False(grid.IsCurrentCellInEditMode, "an edit begun while the rows were rebound was kept")
        Assert.Equal("山田 太郎", RowOf(grid, 1).Cells("Name").Value)
        Assert.Equal(1L, ReadValue("SELECT COUNT(*) FROM dbo.Customers WHERE CustomerID = 1"))

        ' The refused delete is not pending: leaving a row sends nothing.
        Ui.Messages.Clear()
        ' Each of these moves would send any pending change, so neither may produce a message.
        LeaveRow(grid, RowOf(grid, 2).Index)
        LeaveRow(grid, RowOf(grid, 3).Index)
        Assert.Empty(Ui.Messages)
    End Sub

    <Fact>
    Public Sub CtrlZeroSetsNullAndEscapeRestoresRow()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim row As DataGridViewRow = RowOf(grid, 1)
        grid.CurrentCell = row.Cells("Kana")
        grid.BeginEdit(True)

        ' Ctrl+0 goes through ProcessDialogKey; the cell must take DBNull and the row count as
        ' dirty even while the cell is in edit.
        PressKey(grid, "ProcessDialogKey", Keys.Control Or Keys.D0)
        Assert.True(IsDBNull(row.Cells("Kana").Value))
        Assert.True(grid.IsCurrentRowDirty)

        ' Escape restores the row's values from before the edit, undoing the DBNull.
        PressKey(grid, "ProcessDialogKey", Keys.Escape)
        Assert.Equal("ヤマダ タロウ", row.Cells("Kana").Value)
    End Sub

    <Fact>
    Public Sub NewRowIsInsertedWhenFilledAndLeft()
        Dim grid As DataGridViewEx = OpenEditWindow()
        ' Entering the new row must show no message by itself.
        grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells("CustomerID")
        Assert.Empty(Ui.Messages)
        Dim row As DataGridViewRow = grid.CurrentRow
        TypeInto(grid, row.Cells("CustomerID"), "60")
        TypeInto(grid, row.Cells("Name"), "高橋 三郎")
        grid.CurrentCell = row.Cells("Active")
        row.Cells("Active").Value = True

        ' With CustomerID, Name and Active filled, leaving the row inserts it without any message.
        LeaveRow(grid, RowOf(grid, 1).Index)
        Assert.Empty(Ui.Messages)
        Assert.Equal("高橋 三郎", ReadValue("SELECT Name FROM dbo.Customers WHERE CustomerID = 60"))
        ' The inserted row sits just above the new row, its CustomerID read back as the Integer
        ' 60.
        Assert.Equal(60, grid.Rows(grid.NewRowIndex - 1).Cells("CustomerID").Value)
    End Sub

    <Fact>
    Public Sub CtrlZeroOnValueIsCommittedAsNull()
        Dim grid As DataGridViewEx = OpenEditWindow()
        grid.CurrentCell = RowOf(grid, 1).Cells("Registered")
        ' Ctrl+0 works on a current cell that is not in edit; the NULL is written when the row is
        ' left.
        PressKey(grid, "ProcessDialogKey", Keys.Control Or Keys.D0)

        LeaveRow(grid, RowOf(grid, 2).Index)
        Assert.Empty(Ui.Messages)
        Assert.True(IsDBNull(ReadValue("SELECT Registered FROM dbo.Customers WHERE CustomerID = 1")))
    End Sub

    <Fact>
    Public Sub NullCellLeftUnchangedShowsNothing()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim row As DataGridViewRow = RowOf(grid, 3)
        ' Moving onto a NULL cell and away without typing must not count as a change.
        grid.CurrentCell = row.Cells("Balance")
        grid.CurrentCell = row.Cells("Name")

        Assert.Empty(Ui.Messages)
        Assert.True(IsDBNull(row.Cells("Balance").Value))
    End Sub

    <Fact>
    Public Sub EscapeAfterAnotherRowWasCommittedRestoresOwnValues()
        Dim grid As DataGridViewEx = OpenEditWindow()
        ' Row 3 is changed, and the move to row 2 commits it, so the Escape below comes after
        ' another row's commit.
        TypeInto(grid, RowOf(grid, 3).Cells("Rank"), "C")
        Dim row As DataGridViewRow = RowOf(grid, 2)
        LeaveRow(grid, row.Index)
        Dim name As Object = row.Cells("Name").Value
        TypeInto(grid, row.Cells("Name"), "変更")
        grid.CurrentCell = row.Cells("Kana")
        ' Escape after the cell was committed must restore row 2's own values, not those of the
        ' row committed before it.
        PressKey(grid, "ProcessDialogKey", Keys.Escape)

        Assert.Equal(2, row.Cells("CustomerID").Value)
        Assert.Equal(name, row.Cells("Name").Value)
        ' No message on leaving shows nothing is pending for row 2.
        LeaveRow(grid, RowOf(grid, 1).Index)
        Assert.Empty(Ui.Messages)
    End Sub

    <Fact>
    Public Sub EscapeCancelsTheTextBeingTyped()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim row As DataGridViewRow = RowOf(grid, 2)
        Dim name As Object = row.Cells("Name").Value
        ' The click puts the cell into edit, so EditingControl is there to type into.
        ClickCell(grid, row.Cells("Name"))
        grid.EditingControl.Text = "入力中"
        ' Escape drops the typed text; the click to another row then writes nothing.
        PressKey(grid, "ProcessDialogKey", Keys.Escape)
        ClickCell(grid, RowOf(grid, 1).Cells("Name"))
        Assert.Empty(Ui.Messages)
        Assert.Equal(name, ReadValue("SELECT Name FROM dbo.Customers WHERE CustomerID = 2"))

        ' A value refused by the DataError box is cancelled with Esc, as the box says.
        ClickCell(grid, row.Cells("Balance"))
        ' abc is not a valid Balance, so clicking away brings up the DataError message once.
        grid.EditingControl.Text = "abc"
        ClickCell(grid, RowOf(grid, 1).Cells("Balance"))
        Assert.Single(Ui.Messages, Function(m) m.StartsWith("セルの値が無効です"))
        ' After Escape the refused value is gone and the move to row 3 succeeds without another
        ' message, while the database keeps Balance 0.
        PressKey(grid, "ProcessDialogKey", Keys.Escape)
        ClickCell(grid, RowOf(grid, 3).Cells("Balance"))
        Assert.Single(Ui.Messages)
        Assert.Equal(3, grid.CurrentCell.OwningRow.Cells("CustomerID").Value)
        Assert.Equal(0D, CDec(ReadValue("SELECT Balance FROM dbo.Customers WHERE CustomerID = 2")))
    End Sub

    <Fact>
    Public Sub NewRowLeftUntouchedShowsNothingAndWritesNothing()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim count As Object = ReadValue("SELECT COUNT(*) FROM dbo.Customers")
        Dim rows As Integer = grid.Rows.Count
        ' Entered from the last row, then from its own cells.
        ClickCell(grid, grid.Rows(grid.NewRowIndex - 1).Cells("Name"))
        ClickCell(grid, grid.Rows(grid.NewRowIndex).Cells("CustomerID"))
        ClickCell(grid, grid.Rows(grid.NewRowIndex).Cells("Name"))
        ClickCell(grid, RowOf(grid, 1).Cells("Name"))

        Assert.Empty(Ui.Messages)
        Assert.Equal(rows, grid.Rows.Count)
        Assert.True(grid.Rows(rows - 1).IsNewRow)
        Assert.Equal(count, ReadValue("SELECT COUNT(*) FROM dbo.Customers"))
    End Sub

    <Fact>
    Public Sub EscapeRemovesRowBeingAdded()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim count As Object = ReadValue("SELECT COUNT(*) FROM dbo.Customers")
        Dim rows As Integer = grid.Rows.Count
        ' The index of the new row before any edit; the row being added keeps it while it is
        ' edited.
        Dim added As Integer = grid.NewRowIndex
        ' Esc in its first cell, and after a cell of it was committed.
        ClickCell(grid, grid.Rows(added).Cells("CustomerID"))
        grid.EditingControl.Text = "70"
        ' First case: Escape while only the first cell is being typed.
        PressKey(grid, "ProcessDialogKey", Keys.Escape)
        ClickCell(grid, grid.Rows(added).Cells("CustomerID"))
        grid.EditingControl.Text = "71"
        ' Second case: clicking Name commits the CustomerID cell, then Escape removes the whole
        ' row.
        ClickCell(grid, grid.Rows(added).Cells("Name"))
        grid.EditingControl.Text = "小林"
        PressKey(grid, "ProcessDialogKey", Keys.Escape)
        ClickCell(grid, RowOf(grid, 1).Cells("Name"))
        Assert.Empty(Ui.Messages)
        ' Both cases leave the row count as it was.
        Assert.Equal(rows, grid.Rows.Count)

        ' Esc after the row was refused.
        ClickCell(grid, grid.Rows(added).Cells("Name"))
        ' A row with a Name but no CustomerID is refused when left, which shows the not-committed
        ' message once.
        grid.EditingControl.Text = "野田"
        ClickCell(grid, RowOf(grid, 1).Cells("Name"))
        Assert.Single(Ui.Messages, Function(m) m.Contains("コミットされませんでした"))
        ' Escape on the refused row removes it without a second message.
        PressKey(grid, "ProcessDialogKey", Keys.Escape)
        Assert.Single(Ui.Messages)

        ' An ordinary edit afterwards is written as usual, so nothing from the removed row is
        ' still pending: one message in all, the same row count and no inserted customer.
        ClickCell(grid, RowOf(grid, 2).Cells("Kana"))
        grid.EditingControl.Text = "サトウ"
        ClickCell(grid, RowOf(grid, 1).Cells("Kana"))
        Assert.Single(Ui.Messages)
        Assert.Equal(rows, grid.Rows.Count)
        Assert.Equal("サトウ", ReadValue("SELECT Kana FROM dbo.Customers WHERE CustomerID = 2"))
        Assert.Equal(count, ReadValue("SELECT COUNT(*) FROM dbo.Customers"))
    End Sub

End Class
