''' <summary>
''' Runs one work delegate as a BackgroundOperation. An exception from the work is kept and read
''' through HasError/GetError; a cancellation ends the run as IsFailed.
''' </summary>
Public Class AsyncOperationBase
    Inherits BackgroundOperation

    Protected DoWorkAction As Action
    Private _error As Exception

    Protected Sub New()
    End Sub

    Public Sub New(work As Action(Of AsyncOperationBase))
        DoWorkAction = Sub() work(Me)
    End Sub

    Protected Overrides Sub Execute()
        Try
            If Not IsCancellationRequested() Then DoWorkAction()
            _result = If(IsCancellationRequested(), ResultState.Failed, ResultState.Succeeded)
        Catch ex As Exception
            If ex Is CancellationErrors.CanceledError OrElse IsCancellationRequested() Then
                _result = ResultState.Failed
            Else
                _error = ex
                _result = ResultState.None
            End If
        End Try
    End Sub

    ''' <summary>Runs the work on the pool, with its events on the calling thread's context.</summary>
    Public Sub Start()
        StartOnCurrentContext()
    End Sub

    Public Function HasError() As Boolean
        Return _error IsNot Nothing
    End Function

    Public Function GetError() As Exception
        Return _error
    End Function

    ''' <summary>Stops what the operation holds; the base cancels it.</summary>
    Public Overridable Sub ReleaseResources()
        Cancel()
    End Sub

    ''' <summary>Writes the statistics of a run; the base has none.</summary>
    Public Overridable Sub LogSession()
    End Sub

    Public Sub AddCompleted(handler As OperationCompletedHandler)
        AddHandler Completed, handler
    End Sub

    Public Sub AddValueChanged(handler As ValueChangedHandler)
        AddHandler ValueChanged, handler
    End Sub
End Class

Public Interface IResultBox(Of T)
    Function GetResult() As T
End Interface

''' <summary>
''' Shows an operation's progress on the controls it is given: a button cancels it, a progress bar
''' follows it (a marquee while its progress is not enabled), a form's title shows its text.
''' </summary>
Public Class ProgressReporter
    Private ReadOnly _operation As AsyncOperationBase
    Private ReadOnly _controls As New List(Of Control)

    Public Sub New(operation As AsyncOperationBase)
        _operation = operation
    End Sub

    ''' <summary>True where the taskbar shows a window's progress: Windows with the taskbar.</summary>
    Public Shared Function IsTaskbarSupported() As Boolean
        Return ShellTaskbar.IsPlatformSupported AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT
    End Function

    Public Sub AddControl(control As Control)
        _controls.Add(control)
    End Sub

    Public Sub Start(sender As Object, e As EventArgs)
        Dim progress = TryCast(_operation, ProgressOperation)
        For Each c In _controls
            If TypeOf c Is Button Then
                AddHandler DirectCast(c, Button).Click, Sub() _operation.Cancel()
            ElseIf TypeOf c Is ProgressBar Then
                Dim bar = DirectCast(c, ProgressBar)
                If progress Is Nothing Then
                    bar.Style = ProgressBarStyle.Marquee
                Else
                    ShowEnabled(bar, progress.GetEnabled())
                    AddHandler progress.EnabledChanged, Sub(enabled) ShowEnabled(bar, enabled)
                    AddHandler progress.ProgressChanged, Sub(value) bar.Value = CInt(Math.Max(0, Math.Min(1, value)) * bar.Maximum)
                End If
            ElseIf TypeOf c Is Form AndAlso progress IsNot Nothing Then
                Dim title = c.Text
                AddHandler progress.TextChanged, Sub(text) c.Text = If(String.IsNullOrEmpty(text), title, title & " " & text)
            End If
        Next
    End Sub

    Private Shared Sub ShowEnabled(bar As ProgressBar, enabled As Boolean)
        bar.Style = If(enabled, ProgressBarStyle.Continuous, ProgressBarStyle.Marquee)
    End Sub
End Class
