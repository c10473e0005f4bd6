''' <summary>
''' Installs native images with ngen.exe from the user's temp folder, passing "install" and the
''' first command-line argument as its target. Showing the form starts the background worker, which
''' runs the hidden process, waits for it to exit, reports any exception in a message box, and then
''' ends the application.
''' </summary>
Public Class frmMain

    Private Sub frmMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.BackgroundWorker.RunWorkerAsync()
    End Sub

    Private Sub frmMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub BackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker.DoWork
        Try
            Dim arguments() As String = System.Environment.GetCommandLineArgs()
            ' With no argument, arguments(1) throws and the error is shown; quotes are stripped
            ' here and re-added on the next lines, so "C:\My App" is passed as one token.
            Dim foldername As String = arguments(1).Replace("""", "").Trim()
            Dim process As New Process()
            process.StartInfo.FileName = System.IO.Path.GetTempPath + "ngen.exe"
            process.StartInfo.Arguments = "install """ + foldername + """"
            process.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Hidden
            process.Start()
            ' This blocks only the worker thread, so the form stays responsive until End runs.
            process.WaitForExit()
            process.Dispose()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "System Error Message", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        End
    End Sub

End Class
