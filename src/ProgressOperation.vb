''' <summary>
''' Adds progress, active, text and enabled values to a base operation, each with its own typed
''' event. A setter stores its value, then calls RaiseChange with a ChangeKind. The base Changed
''' event, subscribed in the protected constructor that the public one also calls, comes back into
''' RaiseChangedEvent, which reads the stored field and raises the matching typed event. Because the
''' field is written first, handlers see the new value, on whatever thread RaiseChange delivers
''' Changed. Subclasses override RaiseChangedEvent to add kinds and call the base to keep these
''' four. GetReporter creates a ProgressReporter on first use and returns that same instance
''' afterwards.
''' </summary>
Public Class ProgressOperation
    Inherits AsyncOperationBase

    Private _reporter As ProgressReporter
    Private _progress As Single
    Public Event ProgressChanged As ProgressChangedHandler
    Private _active As Boolean
    Public Event ActiveChanged As ActiveChangedHandler
    Private _text As String
    Public Event TextChanged As TextChangedHandler
    Private _enabled As Boolean = True
    Public Event EnabledChanged As EnabledChangedHandler

    Public Sub New(work As Action(Of ProgressOperation))
        Me.New()
        DoWorkAction = Sub() RunWork(work)
    End Sub

    Protected Sub New()
        AddHandler Changed, AddressOf RaiseChangedEvent
    End Sub

    Private Sub RunWork(work As Action(Of ProgressOperation))
        work(Me)
    End Sub

    Protected Overridable Sub RaiseChangedEvent(kind As Integer)
        Select Case kind
            Case ChangeKind.ProgressChanged
                RaiseEvent ProgressChanged(_progress)
            Case ChangeKind.ActiveChanged
                RaiseEvent ActiveChanged(_active)
            Case ChangeKind.TextChanged
                RaiseEvent TextChanged(_text)
            Case ChangeKind.EnabledChanged
                RaiseEvent EnabledChanged(_enabled)
        End Select
    End Sub

    Public Function GetReporter() As ProgressReporter
        If _reporter Is Nothing Then
            _reporter = New ProgressReporter(Me)
        End If
        Return _reporter
    End Function

    Public Sub SetProgress(value As Single)
        _progress = value
        RaiseChange(ChangeKind.ProgressChanged)
    End Sub

    Public Function GetProgress() As Single
        Return _progress
    End Function

    Public Sub SetActive(value As Boolean)
        _active = value
        RaiseChange(ChangeKind.ActiveChanged)
    End Sub

    Public Function GetActive() As Boolean
        Return _active
    End Function

    Public Sub SetText(value As String)
        _text = value
        RaiseChange(ChangeKind.TextChanged)
    End Sub

    Public Sub SetEnabled(value As Boolean)
        _enabled = value
        RaiseChange(ChangeKind.EnabledChanged)
    End Sub

    Public Function GetEnabled() As Boolean
        Return _enabled
    End Function

    Public Delegate Sub ProgressChangedHandler(progress As Single)
    Public Delegate Sub ActiveChangedHandler(active As Boolean)
    Public Delegate Sub EnabledChangedHandler(enabled As Boolean)
    Public Delegate Sub TextChangedHandler(text As String)
End Class
