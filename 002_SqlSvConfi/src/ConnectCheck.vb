' Runs connection tests on background workers and passes each result to the owner through one
' event. CheckStart wraps the given SqlConnect in a new CheckObject, subscribes to its completion
' and starts its worker. The worker opens and closes the connection. On completion the checker
' raises CheckedEnd unless it was cancelled, and the panel raises it again with itself as sender.
' All checkers stay in one growing array: Cancel reads its last entry and Dispose walks all of
' them.
Imports System.ComponentModel
Imports System.Data.SqlClient

''' <summary>
''' Hidden panel that tests connections in the background; each call to CheckStart adds a checker whose
''' result is raised again as CheckedEnd.
''' </summary>
Public Class ConnectCheck
    Inherits Panel

    ''' <summary>
    ''' Grows by one on each CheckStart and is never shrunk, so finished checkers stay here until
    ''' the panel is disposed.
    ''' </summary>
    Private _ChkObj() As CheckObject = {}

    Public Sub New()
        MyBase.New()
        Me.Visible = False
    End Sub

    Public Sub CheckStart(ByVal SqlCn As SqlConnect)

        ' ReDim Preserve to the current length adds one slot; for example, 2 checkers become 3 and
        ' the new checker takes index 2.
        ReDim Preserve _ChkObj(_ChkObj.Length)
        _ChkObj(_ChkObj.Length - 1) = New CheckObject(SqlCn)
        ' Every checker's completion goes through _ChkObj_CheckedEnd, which raises it again from
        ' this panel.
        AddHandler _ChkObj(_ChkObj.Length - 1).CheckedEnd, AddressOf _ChkObj_CheckedEnd
        _ChkObj(_ChkObj.Length - 1).CheckStart()

    End Sub

    Public Sub Cancel()

        ' Requires CheckStart to have been called at least once; only the latest check is cancelled,
        ' earlier ones still report.
        _ChkObj(_ChkObj.Length - 1).CheckCancel()

    End Sub

    Public Event CheckedEnd(ByVal sender As Object, ByVal e As CheckedEndEventArgs)
    Protected Overridable Sub OnCheckedEnd(ByVal e As CheckedEndEventArgs)
        RaiseEvent CheckedEnd(Me, e)
    End Sub

    Private Sub _ChkObj_CheckedEnd(ByVal sender As Object, ByVal e As CheckedEndEventArgs)

        OnCheckedEnd(e)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        For ii As Integer = 0 To _ChkObj.Length - 1
            _ChkObj(ii).Dispose()
        Next

        MyBase.Dispose(disposing)

    End Sub

    Public Class CheckedEndEventArgs
        Inherits EventArgs
        Private _Connected As Boolean
        Private _ex As SqlException
        Private _Error As Exception

        Public ReadOnly Property Connected() As Boolean
            Get
                Return _Connected
            End Get
        End Property

        Public ReadOnly Property ex() As SqlException
            Get
                Return _ex
            End Get
        End Property

        ''' <summary>
        ''' The error of a failed check that is not a SqlException (ex is then Nothing).
        ''' </summary>
        Public ReadOnly Property [Error]() As Exception
            Get
                Return _Error
            End Get
        End Property

        Public Sub New(ByVal Connected As Boolean, ByVal ex As SqlException, Optional ByVal [Error] As Exception = Nothing)
            _Connected = Connected
            _ex = ex
            _Error = [Error]
        End Sub
    End Class

    Public Class CheckObject
        ''' <summary>
        ''' Set by CheckCancel; once True, the completion handler raises nothing, even when the
        ''' connection attempt finished.
        ''' </summary>
        Private _Cancel As Boolean = False
        Private WithEvents _bgwConnect As New BackgroundWorker
        Private _ex As SqlException = Nothing
        Private _SqlCn As SqlConnect = Nothing


        Public Sub New(ByVal SqlCn As SqlConnect)
            MyBase.New()
            _SqlCn = SqlCn
            _bgwConnect.WorkerReportsProgress = True
            _bgwConnect.WorkerSupportsCancellation = True
        End Sub

        Public ReadOnly Property Worker() As BackgroundWorker
            Get
                Return _bgwConnect
            End Get
        End Property


        Public Event CheckedEnd(ByVal sender As Object, ByVal e As CheckedEndEventArgs)
        Protected Overridable Sub OnCheckedEnd(ByVal e As CheckedEndEventArgs)
            RaiseEvent CheckedEnd(Me, e)
        End Sub

        Public ReadOnly Property ex() As SqlException
            Get
                Return _ex
            End Get
        End Property

        Public Sub CheckStart()
            ' RunWorkerAsync throws while the worker is still busy, so each CheckObject runs one
            ' check at a time.
            _bgwConnect.RunWorkerAsync()
        End Sub

        Public Sub CheckCancel()
            _Cancel = True
            ' CancelAsync only sets CancellationPending, which DoWork never reads; the open
            ' attempt runs to its end and only _Cancel suppresses the result.
            _bgwConnect.CancelAsync()
        End Sub

        Public Sub Dispose()
            _bgwConnect.Dispose()
        End Sub

        Private Sub _bgwConnect_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _bgwConnect.DoWork
            ' Cleared so that an error from a previous run does not carry into this one.
            _ex = Nothing

            Try
                _SqlCn.Open(Nothing)
                _SqlCn.Close()
            Catch ex As SqlException
                ' A SQL error is stored rather than rethrown, so the worker completes normally
                ' with e.Error Nothing.
                _ex = ex
            Catch ex As Exception
                ' Any other exception is rethrown as a plain Exception with the same message;
                ' BackgroundWorker hands it to RunWorkerCompleted as e.Error, without the original
                ' type or stack.
                Throw New Exception(ex.Message)
            End Try

        End Sub

        Private Sub _bgwConnect_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _bgwConnect.RunWorkerCompleted

            If _Cancel = False Then
                If _ex Is Nothing AndAlso e.Error Is Nothing Then
                    ' Connected is True only when Open and Close raised no exception.
                    OnCheckedEnd(New CheckedEndEventArgs(True, _ex))
                Else
                    ' On failure, either ex holds the SQL error and Error is Nothing, or ex is
                    ' Nothing and Error holds the rethrown exception.
                    OnCheckedEnd(New CheckedEndEventArgs(False, _ex, e.Error))
                End If
            End If

        End Sub

    End Class
End Class
