' Lists the SQL Server instances found on the network in a tree and returns the one the user
' picks. Loading clears the tree and shows a waiting label, and once the form is shown a
' BackgroundWorker fills the shared _ServerList table. The worker then reports progress so the
' tree is filled on the form's thread. Completion shows any caught error and restores the cursors.
Imports System.Data.Sql
Public Class frmServerFind

    ''' <summary>選択されたデータソース名の取得</summary>
    ''' <value>選択されたSQLインスタンス名</value>
    Public ReadOnly Property SelectedDataSource() As String
        Get
            ' Returns the node key set when the tree is filled: the plain server or
            ' server\instance name, without the version text shown to the user.
            Return trvDataSource.SelectedNode.Name

        End Get
    End Property
    ''' <summary>サーバ一覧取得</summary>
    Private _ServerList As DataTable

    ''' <summary>フォロード時処理</summary>
    Private Sub frmServerFind_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.trvDataSource.Nodes.Clear()
        Me.lblMsg.Visible = True
        Me.btnOK.Enabled = False
    End Sub

    ''' <summary>フォーム表示時処理</summary>
    Private Sub frmServerFind_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Started on Shown rather than Load so the dialog and its waiting label are painted before
        ' the search runs. The cursors are set here, on the form's own thread, not in DoWork.
        Cursor.Current = Cursors.WaitCursor
        Me.UseWaitCursor = True
        Me.FindServer.RunWorkerAsync()
    End Sub

    ''' <summary>サーバ一覧選択 場面遷移処理</summary>
    Private Sub trvDataSource_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvDataSource.AfterSelect
        ' Level 0 is the "root" heading node, so only instance nodes beneath it enable OK.
        If e.Node.Level = 0 Then
            btnOK.Enabled = False
        Else
            btnOK.Enabled = True
        End If

    End Sub

    ''' <summary>サーバー一覧取得処理</summary>
    Private Sub FindServer_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles FindServer.DoWork

        Try
            Dim instance As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
            _ServerList = instance.GetDataSources

            ' ReportProgress raises ProgressChanged on the form's thread, which is where the tree
            ' is built from _ServerList.
            FindServer.ReportProgress(100)
        Catch ex As Exception
            ' Shown in RunWorkerCompleted: a message box opened here would touch the form's
            ' controls from the worker thread.
            e.Result = ex
        End Try
    End Sub

    ''' <summary>サーバー一覧取得終了時処理</summary>
    Private Sub FindServer_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles FindServer.RunWorkerCompleted
        ' Result is set only by the Catch in DoWork, so a non-Nothing value is always an
        ' Exception.
        If e.Result IsNot Nothing Then
            MessageBox.Show(CType(e.Result, Exception).Message, "サーバー一覧の取得", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        Me.UseWaitCursor = False

        Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>サーバー一覧をツリービューに追加</summary>
    Private Sub FindServer_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles FindServer.ProgressChanged


        Me.lblMsg.Visible = False
        ' With no rows, not even the root node is added, so the tree stays empty and OK stays
        ' disabled.
        If _ServerList.Rows.Count > 0 Then
            Me.trvDataSource.Nodes.Add("root", "データベース エンジン", "root", "root")

            For rowCnt As Short = 0 To CShort(_ServerList.Rows.Count - 1)
                Dim dataSourceName As String = ""
                Dim nodeText As String = ""

                'インスタンス名称がない(デフォルトインスタンス)の場合はサーバー名、他はサーバー名\インスタンス名
                If _ServerList.Rows(rowCnt).Item("InstanceName").ToString.Trim = "" Then
                    dataSourceName = _ServerList.Rows(rowCnt).Item("ServerName").ToString
                Else
                    dataSourceName = _ServerList.Rows(rowCnt).Item("ServerName").ToString & "\" & _ServerList.Rows(rowCnt).Item("InstanceName").ToString
                End If

                'バージョン情報が取得できていれば、表示用の接続キーをバージョン付きでセット
                If Val(_ServerList.Rows(rowCnt).Item("Version").ToString) = 0 Then
                    nodeText = dataSourceName
                Else
                    ' 10.5 formats as "10.50" and is kept as it is, while 9 formats as "9.00" and
                    ' becomes "9.0".
                    nodeText = dataSourceName + "       (" + Val(_ServerList.Rows(rowCnt).Item("Version").ToString).ToString("0.00").Replace(".00", ".0") + ")"
                End If
                'サーバー名をツリーノードに追加
                Me.trvDataSource.Nodes("root").Nodes.Add(dataSourceName, nodeText, "Database", "Database")

            Next rowCnt
        End If

    End Sub


End Class
