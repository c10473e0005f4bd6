Imports System.IO

''' <summary>
''' Runs NgenInst.exe under mono with TMPDIR pointed at a fresh folder holding a copy of ngen.exe,
''' then judges the run by the ngen.log found in that folder. Given a folder, the log must name an
''' install of it and each DLL in it. Given no argument, an error box must keep the program open
''' until answered, and no log may appear.
''' </summary>
Public Class NgenInstTest

    Private Shared Function RunNgenInst(ByVal tempFolder As String, ByVal ParamArray args() As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppContext.BaseDirectory, "NgenInst.exe") & """ " & String.Join(" ", args))
        info.UseShellExecute = False
        ' Each test copies ngen.exe into this folder and reads ngen.log from it, so pointing
        ' TMPDIR here keeps runs apart.
        info.EnvironmentVariables("TMPDIR") = tempFolder
        Return Process.Start(info)
    End Function

    <Fact>
    Public Sub OptimisesFolderThroughNgen()
        Dim root As String = Path.Combine(Path.GetTempPath(), "ngeninst-" & Guid.NewGuid().ToString("N"))
        Dim temp As String = Path.Combine(root, "tmp")
        Dim app As String = Path.Combine(root, "app folder")
        Directory.CreateDirectory(temp)
        Directory.CreateDirectory(app)
        File.Copy(Path.Combine(AppContext.BaseDirectory, "ngen.exe"), Path.Combine(temp, "ngen.exe"))
        File.WriteAllText(Path.Combine(app, "One.dll"), "")
        File.WriteAllText(Path.Combine(app, "Two.dll"), "")

        ' The folder name holds a space, so it is quoted to reach the program as one argument.
        Dim p As Process = RunNgenInst(temp, """" & app & """")
        Assert.True(p.WaitForExit(60000), "NgenInst did not end by itself")

        Dim log() As String = File.ReadAllLines(Path.Combine(temp, "ngen.log"))
        Assert.Equal("install " & app, log(0))
        Assert.Contains("  One.dll", log)
        Assert.Contains("  Two.dll", log)
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub WithoutArgumentShowsErrorAndRunsNoNgen()
        Dim temp As String = Path.Combine(Path.GetTempPath(), "ngeninst-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(temp)
        File.Copy(Path.Combine(AppContext.BaseDirectory, "ngen.exe"), Path.Combine(temp, "ngen.exe"))

        Dim p As Process = RunNgenInst(temp)
        ' The message box keeps the program open until it is closed.
        Assert.False(p.WaitForExit(5000), "NgenInst ended without showing the error")
        ' The box is found by its title, then Return closes it, after which the program has 20
        ' seconds to end.
        Assert.True(UiHelper.WaitForWindow("System Error Message", 20000), "the error message box did not show")
        UiHelper.PressKey("Return")
        Assert.True(p.WaitForExit(20000), "NgenInst did not end after the message box")
        ' With no argument ngen.exe must never have run, which shows as no log in the folder.
        Assert.False(File.Exists(Path.Combine(temp, "ngen.log")))
        Directory.Delete(temp, True)
    End Sub

End Class
