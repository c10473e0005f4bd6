Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System

''' <summary>
''' DBに接続しデータセットを操作するクラスです。
''' </summary>
''' <remarks></remarks>
Public Class SqlConnect

  Private _Datasource As String

  Private _UserID As String
  ''' <summary>
  ''' True selects Windows integrated security; the constructor sets it when its Security argument
  ''' is 0.
  ''' </summary>
  Private _Security As Boolean
  Private _Password As String
  Private _InitialCatalog As String

  Private _SqlCn As SqlConnection
  ''' <summary>
  ''' Each Execute, OpenRecordSet and OpenDataSource call reuses this one command, overwriting its
  ''' text, transaction and timeout, so those calls must not overlap.
  ''' </summary>
  Private _SqlCmd As SqlCommand

  ''' <summary>
  ''' Stays Nothing until BeginTrans; every command copies the current value, so once BeginTrans is
  ''' called, later commands run inside that transaction.
  ''' </summary>
  Private _SqlTrans As SqlTransaction

  ''' <summary>
  ''' 接続先サーバー名
  ''' </summary>
  ''' <value>文字列</value>
  ''' <remarks></remarks>
  Public ReadOnly Property Datasource() As String
    Get
      Return _Datasource
    End Get
  End Property

  ''' <summary>
  ''' ユーザーID
  ''' </summary>
  ''' <value>文字列</value>
  ''' <remarks></remarks>
  Public ReadOnly Property UserID() As String
    Get
      Return _UserID
    End Get
  End Property

  ''' <summary>
  ''' パスワード
  ''' </summary>
  ''' <value>文字列</value>
  ''' <remarks></remarks>
  Public ReadOnly Property Password() As String
    Get
      Return _Password
    End Get
  End Property

  ''' <summary>
  ''' 接続先データベース
  ''' </summary>
  ''' <value>文字列</value>
  ''' <remarks></remarks>
  Public ReadOnly Property InitialCatalog() As String
    Get
      Return _InitialCatalog
    End Get
  End Property

  ''' <summary>
  ''' Runs a query against sysproperties, a SQL Server 2000 system table, and maps any exception to
  ''' False, including the failure raised when Open has not yet created _SqlCmd. Each read sends the
  ''' probe to the server again.
  ''' </summary>
  Public ReadOnly Property Is2000() As Boolean
    Get
      Try
        Execute("SELECT TOP 1 id FROM sysproperties")
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Get
  End Property

  Public Sub New(ByVal Datasource As String, ByVal Security As Short, _
                 ByVal UserID As String, ByVal Password As String)

    _Datasource = Datasource

    ' A Security of 0 discards the given credentials for integrated security; any other value logs
    ' in with the user ID and password.
    If Security = 0 Then
      _Security = True
      _UserID = ""
      _Password = ""
    Else
      _Security = False
      _UserID = UserID
      _Password = Password
    End If

  End Sub

  ''' <summary>
  ''' Built anew on each read, and the catalog is always master; ChangeCatalog switches databases
  ''' after Open.
  ''' </summary>
  Public ReadOnly Property ConnectionString() As String
    Get
      Dim sb As New SqlConnectionStringBuilder
      sb.DataSource = _Datasource
      sb.IntegratedSecurity = _Security
      sb.InitialCatalog = "master"
      sb.UserID = _UserID
      sb.Password = _Password
      Return sb.ConnectionString
    End Get
  End Property

  Dim _CnString As String = ""

  ''' <summary>
  ''' DBに接続します。
  ''' </summary>
  ''' <remarks></remarks>
  Public Function Open(ByVal owner As Form) As Boolean
    Try
      ' Open must run before any other command method, because it creates the connection and the
      ' shared command.
      _SqlCn = New SqlConnection(ConnectionString)
      _SqlCmd = New SqlCommand

      _SqlCmd.Connection = _SqlCn
      _SqlCn.Open()

      Return True
    Catch ex As SqlException
      ' Without an owner the SqlException propagates; with an owner it is shown and False is
      ' returned. Other exception types propagate in both cases.
      If owner Is Nothing Then
        Throw ex
      End If
      SysClass.ErrorMessageBox(owner, ex.Server + " に接続できません。", ex)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' 使用するデータベースを変更します。
  ''' </summary>
  ''' <param name="Catalog">データベース名</param>
  ''' <remarks></remarks>
  Public Sub ChangeCatalog(ByVal Catalog As String)
    ' Closing brackets are doubled so the name stays one bracketed identifier; for example, a]b
    ' becomes [a]]b].
    Execute("USE [" + Catalog.Replace("]", "]]") + "]")
  End Sub
  ''' <summary>
  ''' DBを閉じます。
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub Close()
    _SqlCn.Close()
    _SqlCmd.Dispose()
    _SqlCn.Dispose()
    ' ClearAllPools empties every connection pool in the process, so the next Open makes a fresh
    ' physical connection.
    SqlConnection.ClearAllPools()
  End Sub

  Dim _SQL As String = ""

  ''' <summary>
  ''' SQLを実行します。
  ''' </summary>
  ''' <param name="SQL">実行するSQL文</param>
  ''' <remarks>データの変更を行いますので、SELECT文は使用できません。</remarks>
  Public Sub Execute(ByVal SQL As String)
    Execute(SQL, 30)
  End Sub
  ''' <summary>
  ''' タイムアウト時間を設定してSQLを実行します。
  ''' </summary>
  ''' <param name="SQL">実行するSQL文</param>
  ''' <param name="Timeout">タイムアウト時間（秒数）</param>
  ''' <remarks>データの変更を行いますので、SELECT文は使用できません。</remarks>
  Public Sub Execute(ByVal SQL As String, ByVal Timeout As Integer)
    _SqlCmd.CommandText = SQL
    ' The command is given the connection's pending transaction on every call, because SqlClient
    ' rejects a command on a connection with an open transaction unless the command carries that
    ' transaction.
    _SqlCmd.Transaction = _SqlTrans
    _SqlCmd.CommandTimeout = Timeout

    _SqlCmd.ExecuteNonQuery()
  End Sub

  ''' <summary>
  ''' SELECT文を実行してデータセットを返します。
  ''' </summary>
  ''' <param name="SQL">実行するSQL文</param>
  ''' <returns>Transact-SQL</returns>
  ''' <remarks>SELECT文以外は使用できません。</remarks>
  Public Function OpenRecordSet(ByVal SQL As String) As RecordSet
    Return OpenRecordSet(SQL, 30)
  End Function
  ''' <summary>
  ''' タイムアウト時間を設定して、SELECT文を実行してデータセットを返します。
  ''' </summary>
  ''' <param name="SQL">実行するSQL文</param>
  ''' <param name="Timeout">タイムアウト時間（秒数）</param>
  ''' <returns>Transact-SQL</returns>
  ''' <remarks>SELECT文以外は使用できません。</remarks>
  Public Function OpenRecordSet(ByVal SQL As String, ByVal Timeout As Integer) As RecordSet
    _SqlCmd.CommandText = SQL
    _SqlCmd.Transaction = _SqlTrans
    _SqlCmd.CommandTimeout = Timeout

    ' The adapter uses the shared command as its select command, and the connection is already
    ' open when Fill runs.
    Dim da As New SqlDataAdapter(_SqlCmd)
    Dim ds As New RecordSet("Transact-SQL")

    ' The table name matches the name passed to the RecordSet constructor, which is how the cursor
    ' properties find the filled table.
    da.Fill(ds, "Transact-SQL")

    da.Dispose()

    Return ds

  End Function

  ''' <summary>
  ''' SELECT文を実行してデータセットを返します。
  ''' </summary>
  ''' <param name="SQL">実行するSQL文</param>
  ''' <param name="TableName">データセット名</param>
  ''' <returns>データセット</returns>
  ''' <remarks>SELECT文以外は使用できません。</remarks>
  Public Function OpenDataSource(ByVal SQL As String, ByVal TableName As String) As DataSet
    Return OpenDataSource(SQL, TableName, 30)
  End Function
  ''' <summary>
  ''' タイムアウト時間を設定して、SELECT文を実行してデータセットを返します。
  ''' </summary>
  ''' <param name="SQL">実行するSQL文</param>
  ''' <param name="TableName">データセット名</param>
  ''' <param name="Timeout">タイムアウト時間（秒数）</param>
  ''' <returns>データセット</returns>
  ''' <remarks>SELECT文以外は使用できません。</remarks>
  Public Function OpenDataSource(ByVal SQL As String, ByVal TableName As String, ByVal Timeout As Integer) As DataSet
    _SqlCmd.CommandText = SQL
    _SqlCmd.Transaction = _SqlTrans
    _SqlCmd.CommandTimeout = Timeout

    Dim da As New SqlDataAdapter(_SqlCmd)
    Dim ds As New DataSet(TableName)

    ' Here the data set and its single table share the caller's TableName.
    da.Fill(ds, TableName)

    da.Dispose()

    Return ds

  End Function

  Public Sub BeginTrans()
    ' Requires an open connection, so it must come after Open.
    _SqlTrans = _SqlCn.BeginTransaction
  End Sub
  Public Sub CommitTrans()
    _SqlTrans.Commit()
  End Sub
  Public Sub RollbackTrans()
    _SqlTrans.Rollback()
  End Sub

End Class
