Imports System.Threading

''' <summary>
''' Test helper for windows of another process on the test display, driven with xdotool.
''' </summary>
Public Module UiHelper

    ''' <summary>
    ''' Runs xdotool with the given arguments and returns its exit code; standard output is read to
    ''' the end before waiting, so a full pipe cannot block the child process.
    ''' </summary>
    Private Function Xdotool(ByVal args As String) As Integer
        Dim info As New ProcessStartInfo("xdotool", args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Using p As Process = Process.Start(info)
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Retries every 300 ms until xdotool finds and focuses a window whose name matches title,
    ''' shown by exit code 0, or until timeout milliseconds pass.
    ''' </summary>
    Public Function WaitForWindow(ByVal title As String, ByVal timeout As Integer) As Boolean
        Dim until As DateTime = DateTime.Now.AddMilliseconds(timeout)
        Do While DateTime.Now < until
            If Xdotool("search --name """ & title & """ windowfocus --sync") = 0 Then
                Return True
            End If
            Thread.Sleep(300)
        Loop
        Return False
    End Function

    Public Sub PressKey(ByVal key As String)
        Xdotool("key " & key)
    End Sub

End Module
