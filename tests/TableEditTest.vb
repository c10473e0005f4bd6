Imports System.Reflection
Imports SqlSvConfi

''' <summary>Editing a table from frmTableContents opened for editing.</summary>
Partial Public Class SqlSvConfiTest

    Private Function OpenEditWindow() As DataGridViewEx
        Dim main As frmMain = OpenMainWindow()
        Dim contents As frmTableContents = DirectCast(OpenTableWindow(main, "dbo.Customers", main.mnuEdit), frmTableContents)
        Ui.Messages.Clear()
        Return contents.dgvContensData
    End Function

    Private Function ReadValue(ByVal sql As String) As Object
        Dim cn As New SqlConnect(Server.DataSource, 1, "sa", SqlServerStandIn.Password)
        cn.Open(Nothing)
        cn.ChangeCatalog("SampleDB")
        Dim rs As RecordSet = cn.OpenRecordSet(sql)
        Dim value As Object = If(rs.EOF, Nothing, rs.Item(0))
        cn.Close()
        Return value
    End Function

    Private Shared Sub TypeInto(ByVal grid As DataGridView, ByVal cell As DataGridViewCell, ByVal text As String)
        grid.CurrentCell = cell
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
    End Sub

    ''' <summary>Moves to another row; a refused move leaves the current cell where it is.</summary>
    Private Shared Sub LeaveRow(ByVal grid As DataGridView, ByVal rowIndex As Integer)
        Try
            grid.CurrentCell = grid.Rows(rowIndex).Cells(1)
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Shared Function RowOf(ByVal grid As DataGridView, ByVal customerId As Integer) As DataGridViewRow
        Return grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) Not r.IsNewRow AndAlso CInt(r.Cells("CustomerID").Value) = customerId)
    End Function

    Private Shared Sub PressKey(ByVal grid As DataGridViewEx, ByVal method As String, ByVal key As Keys)
        Dim m As MethodInfo = grid.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance)
        If method = "OnPreviewKeyDown" Then m.Invoke(grid, {New PreviewKeyDownEventArgs(key)}) Else m.Invoke(grid, {key})
    End Sub

    <Fact>
    Public Sub ChangedRowIsCommittedWhenLeft()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim cell As DataGridViewCell = RowOf(grid, 2).Cells("Name")
        TypeInto(grid, cell, "佐藤 次郎")
        grid.CurrentCell = cell.OwningRow.Cells("Kana")
        Assert.Contains("変更", cell.ErrorText)

        LeaveRow(grid, RowOf(grid, 1).Index)
        Assert.Equal("佐藤 次郎", ReadValue("SELECT Name FROM dbo.Customers WHERE CustomerID = 2"))
        Assert.Equal("", cell.ErrorText)
    End Sub

    <Fact>
    Public Sub DuplicateKeyIsReportedAndRowStaysUncommitted()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim row As DataGridViewRow = RowOf(grid, 3)
        TypeInto(grid, row.Cells("CustomerID"), "1")

        LeaveRow(grid, RowOf(grid, 1).Index)
        Assert.Contains(Ui.Messages, Function(m) m.Contains("コミットされませんでした") AndAlso m.Contains("PRIMARY KEY"))
        Assert.Equal(row.Index, grid.CurrentCell.RowIndex)
        Assert.Equal(1L, ReadValue("SELECT COUNT(*) FROM dbo.Customers WHERE CustomerID = 3"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesSelectedRowsAfterConfirmation()
        Dim cn As New SqlConnect(Server.DataSource, 1, "sa", SqlServerStandIn.Password)
        cn.Open(Nothing)
        cn.ChangeCatalog("SampleDB")
        cn.Execute("INSERT INTO dbo.Customers (CustomerID, Name, Active) VALUES (50, N'削除用', 1)")
        cn.Close()
        Dim grid As DataGridViewEx = OpenEditWindow()

        Ui.Answer = DialogResult.Yes
        grid.ClearSelection()
        RowOf(grid, 50).Selected = True
        PressKey(grid, "OnPreviewKeyDown", Keys.Delete)
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("1 行を削除"))
        Assert.Equal(0L, ReadValue("SELECT COUNT(*) FROM dbo.Customers WHERE CustomerID = 50"))
    End Sub

    <Fact>
    Public Sub CtrlZeroSetsNullAndEscapeRestoresRow()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim row As DataGridViewRow = RowOf(grid, 1)
        grid.CurrentCell = row.Cells("Kana")
        grid.BeginEdit(True)

        PressKey(grid, "ProcessDialogKey", Keys.Control Or Keys.D0)
        Assert.True(IsDBNull(row.Cells("Kana").Value))
        Assert.True(grid.IsCurrentRowDirty)

        PressKey(grid, "ProcessDialogKey", Keys.Escape)
        Assert.Equal("ヤマダ タロウ", row.Cells("Kana").Value)
    End Sub

    <Fact>
    Public Sub NewRowIsInsertedWhenFilledAndLeft()
        Dim grid As DataGridViewEx = OpenEditWindow()
        grid.CurrentCell = grid.Rows(grid.NewRowIndex).Cells("CustomerID")
        Assert.Empty(Ui.Messages)
        Dim row As DataGridViewRow = grid.CurrentRow
        TypeInto(grid, row.Cells("CustomerID"), "60")
        TypeInto(grid, row.Cells("Name"), "高橋 三郎")
        grid.CurrentCell = row.Cells("Active")
        row.Cells("Active").Value = True

        LeaveRow(grid, RowOf(grid, 1).Index)
        Assert.Empty(Ui.Messages)
        Assert.Equal("高橋 三郎", ReadValue("SELECT Name FROM dbo.Customers WHERE CustomerID = 60"))
        Assert.Equal(60, grid.Rows(grid.NewRowIndex - 1).Cells("CustomerID").Value)
    End Sub

    <Fact>
    Public Sub CtrlZeroOnValueIsCommittedAsNull()
        Dim grid As DataGridViewEx = OpenEditWindow()
        grid.CurrentCell = RowOf(grid, 1).Cells("Registered")
        PressKey(grid, "ProcessDialogKey", Keys.Control Or Keys.D0)

        LeaveRow(grid, RowOf(grid, 2).Index)
        Assert.Empty(Ui.Messages)
        Assert.True(IsDBNull(ReadValue("SELECT Registered FROM dbo.Customers WHERE CustomerID = 1")))
    End Sub

    <Fact>
    Public Sub NullCellLeftUnchangedShowsNothing()
        Dim grid As DataGridViewEx = OpenEditWindow()
        Dim row As DataGridViewRow = RowOf(grid, 3)
        grid.CurrentCell = row.Cells("Balance")
        grid.CurrentCell = row.Cells("Name")

        Assert.Empty(Ui.Messages)
        Assert.True(IsDBNull(row.Cells("Balance").Value))
    End Sub

    <Fact>
    Public Sub EscapeAfterAnotherRowWasCommittedRestoresOwnValues()
        Dim grid As DataGridViewEx = OpenEditWindow()
        TypeInto(grid, RowOf(grid, 3).Cells("Rank"), "C")
        Dim row As DataGridViewRow = RowOf(grid, 2)
        LeaveRow(grid, row.Index)
        Dim name As Object = row.Cells("Name").Value
        TypeInto(grid, row.Cells("Name"), "変更")
        grid.CurrentCell = row.Cells("Kana")
        PressKey(grid, "ProcessDialogKey", Keys.Escape)

        Assert.Equal(2, row.Cells("CustomerID").Value)
        Assert.Equal(name, row.Cells("Name").Value)
        LeaveRow(grid, RowOf(grid, 1).Index)
        Assert.Empty(Ui.Messages)
    End Sub

End Class
