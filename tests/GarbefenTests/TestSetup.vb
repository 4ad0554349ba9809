''' <summary>
''' Starts the program's settings and context once, as the start does, for the tests that need
''' them. test.sh runs the tests with their own HOME (so a fresh registry) and http_proxy pointing
''' at the local web replacement of stubs/.
''' </summary>
Public Module TestSetup
    Private _started As Boolean

    Public Sub StartProgram()
        SyncLock GetType(TestSetup)
            If _started Then Return
            Bootstrap.InitializeSettings()
            Bootstrap.Context.AnonymousReportingManager = New ErrorReporter(Bootstrap.Context)
            _started = True
        End SyncLock
    End Sub

    Private _ui As Windows.Forms.Control

    ''' <summary>
    ''' Runs an action, without waiting for it, on the one UI thread the tests share: Mono's Windows
    ''' Forms serves no windows on a second thread once a first one has ended.
    ''' </summary>
    Public Sub RunOnUiThread(action As Action)
        SyncLock GetType(TestSetup)
            If _ui Is Nothing Then
                Dim ready As New Threading.ManualResetEvent(False)
                Dim ui As New Threading.Thread(Sub()
                                                   _ui = New Windows.Forms.Control()
                                                   Dim handle = _ui.Handle
                                                   ready.Set()
                                                   Windows.Forms.Application.Run()
                                               End Sub) With {.IsBackground = True}
                ui.SetApartmentState(Threading.ApartmentState.STA)
                ui.Start()
                ready.WaitOne()
            End If
        End SyncLock
        _ui.BeginInvoke(action)
    End Sub

    ''' <summary>Runs an operation on the pool, as the program does, and waits for its Completed.</summary>
    Public Sub RunToCompletion(operation As AsyncOperationBase, Optional onValue As Action(Of Object) = Nothing)
        Dim done As New Threading.ManualResetEvent(False)
        operation.AddCompleted(Sub(o) done.Set())
        If onValue IsNot Nothing Then operation.AddValueChanged(Sub(v) onValue(v))
        operation.StartWithContext(New InOrderContext())
        Assert.True(done.WaitOne(120000), "operation did not complete")
    End Sub

    ''' <summary>
    ''' Runs what is posted at once and one at a time, so Completed comes after every ValueChanged
    ''' as on the program's UI thread (the plain context queues each on the pool, in no order).
    ''' </summary>
    Private Class InOrderContext
        Inherits Threading.SynchronizationContext

        Public Overrides Sub Post(d As Threading.SendOrPostCallback, state As Object)
            SyncLock Me
                d(state)
            End SyncLock
        End Sub
    End Class
End Module
