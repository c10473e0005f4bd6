' Shows an endless wait animation. Two stretched copies of one image, each the size of the panel,
' slide right together 4 pixels per tick, so each fills the gap the other leaves. A background
' worker only sleeps ScrollTick milliseconds and reports progress, and the movement happens in
' ProgressChanged. ProgStart resets the positions and starts the worker. ProgEnd asks the worker
' to stop and blocks until the loop clears the running flag. Dispose stops a running animation
' first.
Imports System.Threading.Thread
Imports System.ComponentModel

Public Class WaitProgressBar
    Inherits Panel

    Private picBar1 As New PictureBox, picBar2 As New PictureBox
    Private WithEvents _bgwProg As New BackgroundWorker
    Private _ScrollTick As Integer = 10
    ''' <summary>
    ''' True from ProgStart until the DoWork loop ends; ProgEnd waits on it.
    ''' </summary>
    Private _IsStartProgress As Boolean = False

    ''' <summary>
    ''' 取得・設定
    ''' プログレスバーの更新速度
    ''' </summary>
    Public Property ScrollTick() As Integer
        Get
            Return _ScrollTick
        End Get
        Set(ByVal NewValue As Integer)
            _ScrollTick = NewValue
        End Set
    End Property

    Public Sub New()

        picBar1.BackgroundImage = My.Resources.ProgressBar
        picBar1.BackgroundImageLayout = ImageLayout.Stretch

        picBar2.BackgroundImage = My.Resources.ProgressBar
        picBar2.BackgroundImageLayout = ImageLayout.Stretch

        Me.Controls.Add(picBar1)
        Me.Controls.Add(picBar2)

        _bgwProg.WorkerReportsProgress = True
        _bgwProg.WorkerSupportsCancellation = True

    End Sub

    ''' <summary>
    ''' イベント. 継承時はOverrideする.
    ''' コントロールのサイズ変更時のイベント
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        picBar1.Size = Me.Size
        picBar2.Size = Me.Size

        ProgPointClear()
        MyBase.OnSizeChanged(e)
    End Sub

    Private Sub ProgPointClear()
        picBar1.Location = New System.Drawing.Point(0, 0)
        ' picBar2 starts one full width to the left of picBar1, just outside the visible area.
        picBar2.Location = New System.Drawing.Point(Me.Size.Width * -1, 0)
    End Sub

    ''' <summary>
    ''' プログレスバーの始動
    ''' </summary>
    Public Overridable Sub ProgStart()
        '既に始動中なら無視
        If _IsStartProgress Then Exit Sub


        ProgPointClear()
        _IsStartProgress = True
        ' ProgEnd waits only for the loop to end: the worker stays busy until its completion has
        ' been posted back, so a start right after ProgEnd runs on a new worker.
        If _bgwProg.IsBusy Then
            _bgwProg = New BackgroundWorker
            _bgwProg.WorkerReportsProgress = True
            _bgwProg.WorkerSupportsCancellation = True
        End If
        _bgwProg.RunWorkerAsync()

    End Sub

    ''' <summary>
    ''' プログレスバーの停止
    ''' </summary>
    Public Overridable Sub ProgEnd()
        _bgwProg.CancelAsync()
        '停止するまで待つ
        Do While _IsStartProgress
            Sleep(10)
        Loop
    End Sub

    Private Sub _bgwProg_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _bgwProg.DoWork

        Do While Not _bgwProg.CancellationPending

            Sleep(_ScrollTick)
            _bgwProg.ReportProgress(0)

        Loop

        ' The flag is cleared last, so ProgEnd returns only after the loop has stopped.
        e.Cancel = True
        _IsStartProgress = False

    End Sub

    Private Sub _bgwProg_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _bgwProg.ProgressChanged

        ' With a width of 200, at X 196 the next step would reach 200, so picBar1 wraps to 0 and
        ' picBar2 then sits at -200.
        If picBar1.Location.X + 4 > Me.Size.Width Then
            picBar1.Location = New System.Drawing.Point(0, picBar1.Location.Y)
        Else
            picBar1.Location = New System.Drawing.Point(picBar1.Location.X + 4, picBar1.Location.Y)
        End If

        ' picBar2 trails picBar1 by exactly one width, so together they always cover the panel.
        picBar2.Location = New System.Drawing.Point(picBar1.Location.X - picBar1.Size.Width, picBar1.Location.Y)

    End Sub

    ''' <summary>
    ''' プログレスバー表示中に破棄された場合のケア
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If _IsStartProgress Then
            ProgEnd()
        End If

        _bgwProg.Dispose()
        MyBase.Dispose(disposing)

    End Sub

End Class
