' Runs a subclass's Execute once, either on the calling thread through Invoke or on a thread-pool
' thread through StartWithContext, and tracks the run as Ready, then Running, then Completed; both
' starters throw unless the state is Ready. On the started path, change and value notifications
' are sent synchronously to the captured SynchronizationContext. When the run ends, the done event
' is set before Completed is posted to that context. Cancel only sets a flag, so Execute has to
' poll it.
Imports System.Threading

Public MustInherit Class BackgroundOperation
    Public Event Completed As OperationCompletedHandler
    Public Event Changed As ChangeHandler
    Public Event ValueChanged As ValueChangedHandler
    ''' <summary>
    ''' Set by Cancel and read through IsCancellationRequested; nothing here interrupts a running
    ''' Execute.
    ''' </summary>
    Private _cancellationRequested As Boolean = False
    Private _context As SynchronizationContext
    Protected _state As OperationState = OperationState.Ready
    Protected _result As ResultState = ResultState.None
    Private _worker As Action
    Protected _doneEvent As New ManualResetEvent(False)
    ''' <summary>
    ''' False after Invoke, so the raise methods call handlers directly on the calling thread.
    ''' </summary>
    Private _useContext As Boolean
    Private _completedRaised As Boolean = False

    ''' <summary>Override to actually perform the desired action.</summary>
    Protected MustOverride Sub Execute()

    Public Function GetContext() As SynchronizationContext
        Return _context
    End Function

    ''' <summary>
    ''' Blocks until Execute returns; an exception from Execute propagates and leaves the state
    ''' Running.
    ''' </summary>
    Public Sub Invoke()
        If _state <> OperationState.Ready Then
            Throw New InvalidOperationException("BackgroundOperation is not ready.")
        End If
        _state = OperationState.Running
        _useContext = False
        Execute()
        _state = OperationState.Completed
    End Sub

    Public Sub StartOnCurrentContext()
        StartWithContext(SynchronizationContext.Current)
    End Sub

    Public Sub StartWithContext(context As SynchronizationContext)
        If _state <> OperationState.Ready Then
            Throw New InvalidOperationException("BackgroundOperation is not ready.")
        End If
        If context Is Nothing Then
            Throw New Exception("SynchronizationContext is null.")
        End If
        ' The state changes before the worker is queued, so a second start throws even if the
        ' first run has not begun.
        _state = OperationState.Running
        _context = context
        _useContext = True
        ' Kept in a field because EndInvoke must be called on the same delegate instance that
        ' began the call.
        _worker = AddressOf Execute
        _worker.BeginInvoke(AddressOf OnWorkerFinished, Nothing)
    End Sub

    Private Sub OnWorkerFinished(asyncResult As IAsyncResult)
        ' EndInvoke rethrows an exception from Execute. The run then completes all the same, with
        ' no result (neither succeeded nor failed), so waiters and Completed are not left hanging.
        Try
            _worker.EndInvoke(asyncResult)
        Catch ex As Exception
        End Try
        If IsCompleted() Then Return
        ' The state is set before the event is signalled, so a released waiter sees IsCompleted as
        ' true; Completed is posted rather than sent, so the worker thread does not wait for its
        ' handlers.
        _state = OperationState.Completed
        _doneEvent.Set()
        _context.Post(AddressOf RaiseCompleted, Nothing)
    End Sub

    Public Overridable Sub Cancel()
        _cancellationRequested = True
    End Sub

    Public Function IsCancellationRequested() As Boolean
        Return _cancellationRequested
    End Function

    Protected Function GetState() As OperationState
        Return _state
    End Function

    Protected Function GetResultState() As ResultState
        Return _result
    End Function

    Public Function IsSucceeded() As Boolean
        If _state <> OperationState.Completed OrElse _result <> ResultState.Succeeded Then
            Return False
        End If
        Return True
    End Function

    Public Function IsFailed() As Boolean
        If _state <> OperationState.Completed OrElse _result <> ResultState.Failed Then
            Return False
        End If
        Return True
    End Function

    Public Function IsCompleted() As Boolean
        Return _state = OperationState.Completed
    End Function

    ''' <summary>
    ''' Send blocks the worker until handlers finish on the context, so they read the value a setter
    ''' stored just before, not a later one.
    ''' </summary>
    Protected Sub RaiseChange(kind As ChangeKind)
        If _useContext Then
            _context.Send(Sub() RaiseEvent Changed(kind), Nothing)
        Else
            RaiseEvent Changed(kind)
        End If
    End Sub

    Public Sub RaiseValueChanged(value As Object)
        If _useContext Then
            _context.Send(Sub() RaiseEvent ValueChanged(value), Nothing)
        Else
            RaiseEvent ValueChanged(value)
        End If
    End Sub

    ''' <summary>
    ''' Guarded so Completed fires at most once per instance.
    ''' </summary>
    Protected Sub RaiseCompleted()
        If _completedRaised Then Return
        _completedRaised = True
        RaiseEvent Completed(Me)
    End Sub

    Protected Enum OperationState As Integer
        Ready = 0
        Running = 1
        Completed = 2
    End Enum

    Public Enum ChangeKind As Integer
        ActiveChanged = 1
        ProgressChanged = 2
        TextChanged = 3
        SpeedChanged = 4
        EnabledChanged = 5
    End Enum

    Public Delegate Sub ValueChangedHandler(value As Object)
    Public Delegate Sub OperationCompletedHandler(sender As BackgroundOperation)
    Public Delegate Sub ChangeHandler(kind As ChangeKind)

    Protected Enum ResultState As Integer
        None = 0
        Succeeded = 1
        Failed = 2
        Cancelled = 3
    End Enum
End Class
