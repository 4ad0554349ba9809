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

    ''' <summary>Runs an operation on the pool, as the program does, and waits for its Completed.</summary>
    Public Sub RunToCompletion(operation As AsyncOperationBase, Optional onValue As Action(Of Object) = Nothing)
        Dim done As New Threading.ManualResetEvent(False)
        operation.AddCompleted(Sub(o) done.Set())
        If onValue IsNot Nothing Then operation.AddValueChanged(Sub(v) onValue(v))
        operation.StartWithContext(New Threading.SynchronizationContext())
        Assert.True(done.WaitOne(120000), "operation did not complete")
    End Sub
End Module
