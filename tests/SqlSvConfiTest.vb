Imports Microsoft.Win32
Imports SqlSvConfi
Imports SqlSvConfi.SqlSvConfi_Module

''' <summary>SqlSvConfi's windows against the SQL Server stand-in, each test on a first start.</summary>
<Collection("SqlSvConfi")>
Partial Public Class SqlSvConfiTest
    Implements IDisposable

    ''' <summary>
    ''' Server comes in through the constructor, while _Registry and Ui are created anew with each
    ''' instance, and xUnit makes a new instance for every test.
    ''' </summary>
    Protected ReadOnly Server As SqlServerStandIn
    Private ReadOnly _Registry As New RegistryGuard
    Protected ReadOnly Ui As New DialogWatcher

    Public Sub New(ByVal server As SqlServerStandIn)
        Me.Server = server
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each test, so the fields made for one test are released before the
    ''' next begins, Ui before _Registry.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Ui.Dispose()
        _Registry.Dispose()
    End Sub

    ''' <summary>
    ''' Fills frmLogin as a user would and clicks Connect; f must be a frmLogin or DirectCast
    ''' throws. Security index 1 goes with a user name and password, the same 1 that ExecuteSql and
    ''' ReadValue pass to SqlConnect with sa and this password.
    ''' </summary>
    Protected Sub FillLogin(ByVal f As Form, ByVal password As String)
        Dim login As frmLogin = DirectCast(f, frmLogin)
        login.cboDataSource.Text = Server.DataSource
        login.cboSecurity.SelectedIndex = 1
        login.cboUserID.Text = "sa"
        login.txtPassword.Text = password
        login.btnConnect.PerformClick()
    End Sub

    ''' <summary>Starts the main window, answers the trial notice and connects as sa.</summary>
    Protected Function OpenMainWindow() As frmMain
        ' The handler is registered before the window is shown, because the login dialog comes up
        ' while the main window starts and must find it already in place.
        Ui.Handlers(GetType(frmLogin)) = Sub(f) FillLogin(f, SqlServerStandIn.Password)
        Dim main As New frmMain
        main.Show()
        ' Waits for the tree's first node, the server node that TableNode reads as Nodes(0); the
        ' assertion message names the failure if none appears.
        Assert.True(DialogWatcher.WaitFor(Function() main.trvDatabase.Nodes.Count > 0), "the main window listed no server")
        Return main
    End Function

    ''' <summary>
    ''' Walks from the server node to the database by exact text, then to the table by its
    ''' schema-qualified text such as dbo.Customers; Single throws unless exactly one child matches,
    ''' so a missing or duplicated name fails the test here.
    ''' </summary>
    Protected Shared Function TableNode(ByVal main As frmMain, ByVal database As String, ByVal table As String) As TreeNode
        Dim server As TreeNode = main.trvDatabase.Nodes(0)
        Dim db As TreeNode = server.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = database)
        Return db.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = table)
    End Function

    ''' <summary>Opens a table's window from the main window's menu, as a user does.</summary>
    Protected Shared Function OpenTableWindow(ByVal main As frmMain, ByVal table As String, ByVal item As ToolStripMenuItem) As Form
        ' The menu command acts on the selected tree node, so the node is chosen before the click.
        main.trvDatabase.SelectedNode = TableNode(main, "SampleDB", table)
        item.PerformClick()
        ' MdiChildren(0) is the new window only because each test starts its own main window with
        ' no child open.
        Assert.True(DialogWatcher.WaitFor(Function() main.MdiChildren.Length > 0))
        Return main.MdiChildren(0)
    End Function

    ''' <summary>
    ''' Runs the statements in order on one connection to SampleDB, for setup data a test needs
    ''' before the main window reads the database.
    ''' </summary>
    Protected Sub ExecuteSql(ByVal ParamArray statements() As String)
        Dim cn As New SqlConnect(Server.DataSource, 1, "sa", SqlServerStandIn.Password)
        cn.Open(Nothing)
        cn.ChangeCatalog("SampleDB")
        For Each statement As String In statements
            cn.Execute(statement)
        Next
        cn.Close()
    End Sub

    ''' <summary>
    ''' Shows a new main window and waits until it closes itself or hides, up to 8000; the wait's
    ''' result is ignored, so a start that keeps the window open simply runs to the timeout, and
    ''' callers judge the outcome by Visible.
    ''' </summary>
    Private Shared Function StartMain() As frmMain
        Dim main As New frmMain
        main.Show()
        DialogWatcher.WaitFor(Function() main.IsDisposed OrElse Not main.Visible, 8000)
        Return main
    End Function

    <Fact>
    Public Sub FirstStartRecordsDateAndStarts()
        ' Cancelling the login leaves the main window open without a connection; the test checks
        ' only that it started, the notice and the record.
        Ui.Handlers(GetType(frmLogin)) = Sub(f) DirectCast(f, frmLogin).btnCancel.PerformClick()
        Dim main As frmMain = StartMain()

        Assert.True(main.Visible, "the program did not start")
        Assert.Contains(Ui.Messages, Function(m) m.Contains("2週間を過ぎると"))
        ' The System/Config value holds the encrypted first-start day; decrypted, it must be
        ' today's date as eight digits of year, month and day.
        Dim record() As Byte = DirectCast(SysRegEdit.GetValue("System", "Config", Nothing), Byte())
        Assert.Equal(DateTime.Now.ToString("yyyyMMdd"), Encrypt.DecryptString(record))
    End Sub

    <Fact>
    Public Sub ExpiredOrTamperedRecordRefusesToStart()
        Dim registrationShown As Boolean = False
        ' The flag shows the registration dialog was offered; cancelling it lets the refused start
        ' finish.
        Ui.Handlers(GetType(frmUserRegist)) = Sub(f)
                                                   registrationShown = True
                                                   DirectCast(f, frmUserRegist).btnCancel.PerformClick()
                                               End Sub
        ' A record dated 15 days before today, encrypted the same way as the one written on first
        ' start.
        SysRegEdit.SetValue("System", "Config", Encrypt.EncryptString(DateTime.Now.AddDays(-15).ToString("yyyyMMdd")))
        ' StartMain returns once the window closed or hid, so Visible is False when the start was
        ' refused.
        Assert.False(StartMain().Visible, "an expired trial started")
        Assert.Contains(Ui.Messages, Function(m) m.Contains("2週間を経過"))
        Assert.True(registrationShown, "the registration dialog was not offered")

        ' Eight bytes that are not a record the program wrote, to reach the tampered-record path.
        SysRegEdit.SetValue("System", "Config", New Byte() {1, 2, 3, 4, 5, 6, 7, 8})
        Assert.False(StartMain().Visible, "a tampered record started")
        Assert.Contains(Ui.Messages, Function(m) m.Contains("不正に改造"))
    End Sub

    <Fact>
    Public Sub ConnectCheckReportsConnectionOrLoginError()
        Dim check As New ConnectCheck
        Dim result As ConnectCheck.CheckedEndEventArgs = Nothing
        ' The handler only stores the event arguments; the test polls for them because CheckStart
        ' reports through the CheckedEnd event rather than a return value.
        AddHandler check.CheckedEnd, Sub(s, e) result = e

        check.CheckStart(New SqlConnect(Server.DataSource, 1, "sa", SqlServerStandIn.Password))
        Assert.True(DialogWatcher.WaitFor(Function() result IsNot Nothing))
        Assert.True(result.Connected)

        ' Cleared so the wait below sees the second check's result and not the first one's.
        result = Nothing
        check.CheckStart(New SqlConnect(Server.DataSource, 1, "SA", "wrong"))
        Assert.True(DialogWatcher.WaitFor(Function() result IsNot Nothing))
        Assert.False(result.Connected)
        ' 18456 is SQL Server's login-failed error number, read from the exception carried in ex.
        Assert.Equal(18456, result.ex.Number)

        ' A server name that SqlClient refuses with another exception than SqlException.
        Dim login As New frmLogin
        login.Show()
        login.cboDataSource.Text = "np:localhost"
        login.btnConnect.PerformClick()
        ' Connect is disabled while the attempt runs; the wait ends when it is enabled again or
        ' the dialog accepted the login, and the next assertion rules out the latter.
        Assert.True(DialogWatcher.WaitFor(Function() login.btnConnect.Enabled OrElse login.DialogResult = DialogResult.OK))
        Assert.NotEqual(DialogResult.OK, login.DialogResult)
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("np:localhost に接続できません"))
    End Sub

    <Fact>
    Public Sub ProgressBarStartsAgainRightAfterItStopped()
        ' A set width gives the moving child room to travel; its Left above 0 shows the animation
        ' restarted right after ProgEnd.
        Dim bar As New WaitProgressBar
        bar.Size = New System.Drawing.Size(200, 10)
        bar.ProgStart()
        bar.ProgEnd()
        bar.ProgStart()
        Assert.True(DialogWatcher.WaitFor(Function() bar.Controls(0).Left > 0), "the bar did not move")
        bar.Dispose()
    End Sub

    <Fact>
    Public Sub ServerSearchReportsOnTheFormsThread()
        ' The check that .NET makes under a debugger: controls are touched only from their own thread.
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            Dim find As New frmServerFind
            find.Show()
            ' Mono has no SqlDataSourceEnumerator.GetDataSources: the search ends with its message.
            Assert.True(DialogWatcher.WaitFor(Function() Ui.Messages.Count > 0 AndAlso Not find.UseWaitCursor, 8000))
            ' No server node may be added when the search ends with its message.
            Assert.Equal(0, find.trvDataSource.Nodes.Count)
        Finally
            ' The flag is Shared by all controls, so it is put back even when an assertion fails,
            ' leaving later tests unaffected.
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
    End Sub

    <Fact>
    Public Sub LoginRemembersServerLoginAndSavedPassword()
        Dim login As New frmLogin
        login.Show()
        login.cboDataSource.Text = Server.DataSource
        login.cboSecurity.SelectedIndex = 1
        login.cboUserID.Text = "sa"
        login.txtPassword.Text = SqlServerStandIn.Password
        ' With chkPwdSave checked the password is kept as well as the server, security and user.
        login.chkPwdSave.Checked = True
        login.btnConnect.PerformClick()
        Assert.True(DialogWatcher.WaitFor(Function() login.DialogResult = DialogResult.OK), "the connect did not succeed")
        ' The first dialog is disposed before the second opens, so the second can only show what
        ' was saved.
        login.Dispose()

        Dim again As New frmLogin
        again.Show()
        Assert.Equal(Server.DataSource, again.cboDataSource.Text)
        Assert.Equal(1, again.cboSecurity.SelectedIndex)
        Assert.Equal("sa", again.cboUserID.Text)
        Assert.Equal(SqlServerStandIn.Password, again.txtPassword.Text)
    End Sub

    <Fact>
    Public Sub MainWindowListsDatabasesAndTables()
        Dim main As frmMain = OpenMainWindow()

        ' Database names are the texts of the server node's children.
        Dim databases As List(Of String) = main.trvDatabase.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToList()
        Assert.Contains("master", databases)
        Assert.Contains("SampleDB", databases)
        Assert.NotNull(TableNode(main, "SampleDB", "dbo.Customers"))
        Assert.NotNull(TableNode(main, "SampleDB", "dbo.Products"))
    End Sub

    <Fact>
    Public Sub DesignShowsColumnsTypesNullabilityDescriptionsAndKey()
        Dim main As frmMain = OpenMainWindow()
        Dim design As frmTableDesign = DirectCast(OpenTableWindow(main, "dbo.Customers", main.mnuDesign), frmTableDesign)

        ' Rows come in the column order of dbo.Customers, so rows(1), rows(2) and rows(5) are
        ' Name, Kana and Balance in the list asserted next.
        Dim rows As List(Of DataGridViewRow) = design.dgvColumnData.Rows.Cast(Of DataGridViewRow)().ToList()
        Assert.Equal({"CustomerID", "Name", "Kana", "Rank", "Active", "Balance", "Registered"}, rows.Select(Function(r) CStr(r.Cells("ColumnName").Value)).ToArray())
        Dim name As DataGridViewRow = rows(1)
        Assert.Equal("nvarchar(50)", name.Cells("DataType").Value)
        ' Nullability and key order are shown as text, so they are compared with strings, not
        ' Booleans or numbers.
        Assert.Equal("False", name.Cells("PermissionNull").Value)
        Assert.Equal("氏名", name.Cells("Comment").Value)
        Assert.Equal("True", rows(2).Cells("PermissionNull").Value)
        Assert.Equal("money", rows(5).Cells("DataType").Value)
        Assert.Equal("1", rows(0).Cells("PrimaryKey").Value)
        Assert.Equal("2", name.Cells("PrimaryKey").Value)
    End Sub

    <Fact>
    Public Sub ContentsReadOnlyShowsEveryRowAndCount()
        Dim main As frmMain = OpenMainWindow()
        Dim contents As frmTableContents = DirectCast(OpenTableWindow(main, "dbo.Products", main.mnuContents), frmTableContents)

        Assert.True(contents.dgvContensData.ReadOnly)
        ' Rows.Count would also count an empty row for adding; 4 rows matching the /4 label shows
        ' the read-only grid has none.
        Assert.Equal(4, contents.dgvContensData.Rows.Count)
        Assert.Equal("/4", contents.lblCount.Text)
        Assert.Equal("ボールペン 黒", contents.dgvContensData.Rows(1).Cells("ProductName").Value)

        ' Moving the current cell to Price makes the main window show that column's description
        ' and type in its labels.
        contents.dgvContensData.CurrentCell = contents.dgvContensData.Rows(2).Cells("Price")
        Assert.Equal("単価", main.lblComment.Text)
        Assert.Equal("decimal(10, 2)", main.lblDataType.Text)
    End Sub

    <Fact>
    Public Sub ContentsOfTableNamedWithReservedWord()
        ' Group is a reserved word and must be bracketed in SQL, while the contents window opens
        ' it from the unbracketed tree text dbo.Group.
        ExecuteSql("CREATE TABLE dbo.[Group] (GroupID int NOT NULL, CONSTRAINT PK_Group PRIMARY KEY (GroupID))",
                   "INSERT INTO dbo.[Group] (GroupID) VALUES (1)")
        Dim main As frmMain = OpenMainWindow()
        Dim contents As frmTableContents = DirectCast(OpenTableWindow(main, "dbo.Group", main.mnuContents), frmTableContents)

        ' No error message containing this fragment may appear while the window loads.
        Assert.Empty(Ui.Messages.Where(Function(m) m.Contains("取得できません")))
        Assert.Equal(1, contents.dgvContensData.Rows.Count)
    End Sub

    <Fact>
    Public Sub RegistrationRefusesEmptyFieldsAndWrongKey()
        Dim regist As New frmUserRegist
        regist.Show()
        ' OK with both fields empty must show a message, set an error on txtUserID and keep the
        ' dialog open.
        regist.btnOK.PerformClick()
        Assert.Contains(Ui.Messages, Function(m) m.Contains("未入力"))
        Assert.NotEqual("", regist.ErrProv.GetError(regist.txtUserID))
        Assert.True(regist.Visible, "the dialog closed on empty fields")

        regist.txtUserID.Text = "REGISTERED-USER"
        regist.txtLicenseKey.Text = "00-11-22-33-44-55-66-77-88-99"
        regist.btnOK.PerformClick()
        ' The wrong-key message is the second one, after the empty-field message, so it is read at
        ' index 1.
        Assert.True(DialogWatcher.WaitFor(Function() Ui.Messages.Count = 2))
        Assert.Contains("不正です", Ui.Messages(1))
        Assert.True(regist.Visible, "the dialog closed on a wrong key")
        ' A refused key writes no user ID under UserInfo.
        Assert.Null(SysRegEdit.GetValue("UserInfo", "UserID", Nothing))
    End Sub

End Class
