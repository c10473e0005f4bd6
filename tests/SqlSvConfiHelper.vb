Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' Test helper: the SQL Server stand-in (stubs/sqlserver) with its sample data on a free loopback
''' port and a fresh data folder, for the SqlSvConfi tests of one collection.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable

    ''' <summary>
    ''' Handed to the server process as --password, for tests to sign in with.
    ''' </summary>
    Public Const Password As String = "Test-Passw0rd"
    Public ReadOnly Port As Integer
    Private ReadOnly _Process As Process
    ''' <summary>
    ''' Unique per instance, so parallel collections never share data files; Dispose deletes it.
    ''' </summary>
    Private ReadOnly _DataFolder As String = Path.Combine(Path.GetTempPath(), "sqlstub-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Binding port 0 lets the system pick a free loopback port; the listener is stopped so the
        ' server process can bind it.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()

        ' Climbs four folders from the test output to reach the folder that holds stubs.
        Dim root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
        Dim info As New ProcessStartInfo("dotnet", String.Format("""{0}"" --port {1} --data ""{2}"" --password {3} --script ""{4}""",
            Path.Combine(root, "stubs", "sqlserver", "bin", "Debug", "net10.0", "SqlServerStub.dll"), Port, _DataFolder, Password,
            Path.Combine(root, "stubs", "sqlserver", "sample.sql")))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        _Process = Process.Start(info)
        ' Blocks until the server writes its first line. A line starting with "listening" means it
        ' accepts connections; a process that ends first gives Nothing and so the exception.
        Dim line As String = _Process.StandardOutput.ReadLine()
        If line Is Nothing OrElse Not line.StartsWith("listening") Then Throw New InvalidOperationException("the SQL Server stand-in did not start")
    End Sub

    Public ReadOnly Property DataSource() As String
        Get
            ' The "host,port" form that SqlClient takes as Data Source.
            Return "127.0.0.1," & Port
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _Process.HasExited Then _Process.Kill()
        ' The server must be gone before its data folder is deleted, or its open files could block
        ' the delete.
        _Process.WaitForExit()
        Directory.Delete(_DataFolder, True)
    End Sub

End Class

''' <summary>
''' xUnit makes one SqlServerStandIn for all tests in the "SqlSvConfi" collection, before the first
''' and disposed after the last.
''' </summary>
<CollectionDefinition("SqlSvConfi")>
Public Class SqlSvConfiCollection
    Implements ICollectionFixture(Of SqlServerStandIn)
End Class

''' <summary>
''' Test helper: moves SqlSvConfi's registry keys (machine and user) aside for a test and puts them
''' back afterwards, so that each test starts as a first start and leaves the registry as it was.
''' </summary>
Public Class RegistryGuard
    Implements IDisposable

    ''' <summary>
    ''' A saved key as a tree: its values by name and each subkey saved the same way.
    ''' </summary>
    Private Class KeyCopy
        Public Values As New Dictionary(Of String, Object)
        Public SubKeys As New Dictionary(Of String, KeyCopy)
    End Class

    ''' <summary>
    ''' Field initializers run before the constructor body, so both keys are saved before New
    ''' deletes them.
    ''' </summary>
    Private ReadOnly _Path As String = New SqlSvConfi.RegistryClass().DefaultSubKey
    Private ReadOnly _Machine As KeyCopy = Save(Registry.LocalMachine, _Path)
    Private ReadOnly _User As KeyCopy = Save(Registry.CurrentUser, _Path)

    Public Sub New()
        ' False means a key that does not exist is no error.
        Registry.LocalMachine.DeleteSubKeyTree(_Path, False)
        Registry.CurrentUser.DeleteSubKeyTree(_Path, False)
    End Sub

    ''' <summary>
    ''' Nothing when the key is absent, so Dispose can tell a key that never existed from an empty
    ''' one.
    ''' </summary>
    Private Shared Function Save(ByVal root As RegistryKey, ByVal path As String) As KeyCopy
        Using key As RegistryKey = root.OpenSubKey(path)
            If key Is Nothing Then Return Nothing
            Dim copy As New KeyCopy
            For Each name As String In key.GetValueNames()
                copy.Values(name) = key.GetValue(name)
            Next
            For Each name As String In key.GetSubKeyNames()
                copy.SubKeys(name) = Save(key, name)
            Next
            Return copy
        End Using
    End Function

    Private Shared Sub Restore(ByVal root As RegistryKey, ByVal path As String, ByVal copy As KeyCopy)
        ' CreateSubKey opens the key writable, creating it and any missing parents.
        Using key As RegistryKey = root.CreateSubKey(path)
            For Each value As KeyValuePair(Of String, Object) In copy.Values
                key.SetValue(value.Key, value.Value)
            Next
            For Each subKey As KeyValuePair(Of String, KeyCopy) In copy.SubKeys
                Restore(key, subKey.Key, subKey.Value)
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Whatever the test wrote goes first, then the saved copies come back; a key that was
        ' absent at the start stays absent.
        Registry.LocalMachine.DeleteSubKeyTree(_Path, False)
        Registry.CurrentUser.DeleteSubKeyTree(_Path, False)
        If _Machine IsNot Nothing Then Restore(Registry.LocalMachine, _Path, _Machine)
        If _User IsNot Nothing Then Restore(Registry.CurrentUser, _Path, _User)
    End Sub

End Class

''' <summary>
''' Test helper for windows of this process: answers each message box (recording its text) and
''' hands other windows, such as the connect dialog, to the test's own handler, while it pumps.
''' </summary>
Public Class DialogWatcher
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' The button whose DialogResult matches is clicked; without one, the first button of the box
    ''' is.
    ''' </summary>
    Public Answer As DialogResult = DialogResult.OK
    ''' <summary>
    ''' Keyed by the form's exact type; each form is handed over once.
    ''' </summary>
    Public ReadOnly Handlers As New Dictionary(Of Type, Action(Of Form))
    Private ReadOnly _Seen As New HashSet(Of Form)
    Private ReadOnly _OldContext As SynchronizationContext = SynchronizationContext.Current
    ''' <summary>
    ''' A Windows Forms timer ticks only on this thread and only while messages are pumped, by
    ''' WaitFor or by a modal loop such as an open message box.
    ''' </summary>
    Private WithEvents _Timer As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Sub New()
        ' Background workers report back on this thread, as on the program's UI thread.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        _Timer.Start()
    End Sub

    Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' Message boxes are found by class name and read through private fields msgbox_text
            ' and buttons, so any other message box form is not answered.
            If f.GetType().Name = "MessageBoxForm" Then
                ' A box still open at the next tick is skipped, so it is recorded and clicked only
                ' once.
                If Not _Seen.Add(f) Then Continue For
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                Dim buttons() As Button = DirectCast(f.GetType().GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Button())
                Dim target As Button = buttons.FirstOrDefault(Function(b) b IsNot Nothing AndAlso b.DialogResult = Answer)
                If target Is Nothing Then target = buttons.First(Function(b) b IsNot Nothing)
                target.PerformClick()
            ElseIf Handlers.ContainsKey(f.GetType()) AndAlso f.Visible AndAlso _Seen.Add(f) Then
                Handlers(f.GetType())(f)
            End If
        Next
    End Sub

    ''' <summary>Pumps messages until the condition holds; False after the timeout.</summary>
    Public Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal timeout As Integer = 20000) As Boolean
        ' The condition is checked before the clock, so one that holds returns True even after the
        ' timeout; DoEvents lets timer ticks and worker callbacks run between checks.
        Dim until As DateTime = DateTime.Now.AddMilliseconds(timeout)
        Do Until condition()
            If DateTime.Now > until Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Timer.Stop()
        ' Every form still open on this thread is disposed, including any the test left open.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        SynchronizationContext.SetSynchronizationContext(_OldContext)
    End Sub

End Class
