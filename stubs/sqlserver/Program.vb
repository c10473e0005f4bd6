' Stand-in for Microsoft SQL Server, for trying SqlSvConfi where no SQL Server can be had: it
' speaks enough TDS 7.4 for System.Data.SqlClient (one SQL login, sa; no TLS) and hands the SQL
' work to SQLite files, one per database, answering the few T-SQL statements SqlSvConfi sends.
' Usage: SqlServerStub --port 14330 --data <folder> --password <sa password> [--script <file.sql>]
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Function Main(ByVal args() As String) As Integer
        CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture

        Dim options As New Dictionary(Of String, String)
        For i As Integer = 0 To args.Length - 2 Step 2
            options(args(i).TrimStart("-"c).ToLowerInvariant()) = args(i + 1)
        Next
        If Not options.ContainsKey("port") OrElse Not options.ContainsKey("data") OrElse Not options.ContainsKey("password") Then
            Console.Error.WriteLine("usage: SqlServerStub --port N --data FOLDER --password PW [--script FILE]")
            Return 2
        End If

        Dim engine As New SqlEngine(options("data"), options("password"))
        If options.ContainsKey("script") Then
            engine.RunScript(IO.File.ReadAllText(options("script")))
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, CInt(options("port")))
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1," & options("port"))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New TdsSession(client, engine)
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Function

End Module
