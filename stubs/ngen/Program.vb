' Stand-in for ngen.exe, the .NET Framework's native image generator, which is a Windows host
' tool not to be had here. "install <folder>" lists the .exe and .dll files it would compile and
' appends the command and that list to ngen.log in the temp folder; nothing is compiled.
Imports System.IO

Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 OrElse args(0) <> "install" Then
            Console.Error.WriteLine("usage: ngen install <folder>")
            Return 1
        End If

        Dim folder As String = args(1)
        If Not Directory.Exists(folder) Then
            Console.Error.WriteLine("folder not found: " & folder)
            Return 1
        End If

        Dim log As New List(Of String)
        log.Add("install " & folder)
        For Each file As String In Directory.GetFiles(folder)
            Select Case Path.GetExtension(file).ToLowerInvariant()
                Case ".exe", ".dll"
                    log.Add("  " & Path.GetFileName(file))
            End Select
        Next

        File.AppendAllLines(Path.Combine(Path.GetTempPath(), "ngen.log"), log)
        Console.WriteLine(String.Join(Environment.NewLine, log))
        Return 0
    End Function

End Module
