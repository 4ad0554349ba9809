Imports WMPLib

''' <summary>
''' Previews a result inside the program, in the main window's preview bar: its label shows the
''' state and its button stops the preview. The bar is shown only while a preview runs.
''' </summary>
Public Class ItemChanges
    Private ReadOnly _bar As Control
    Private ReadOnly _statusLabel As Label
    Private _player As WindowsMediaPlayer
    Private _source As UrlSource
    Private _urlOperation As FunctionOperation(Of String)

    Public Sub New(ByVal bar As Control, ByVal statusLabel As Label, ByVal stopButton As Button)
        Me._bar = bar
        Me._statusLabel = statusLabel
        AddHandler stopButton.Click, Sub(sender, e) Me.StopPreview()
    End Sub

    Public Sub Enqueue(ByVal source As UrlSource)
        Me.StopPreview()
        Me._source = source
        Me.ShowStatus(StringResources.PreviewStatusLoading())
        Me._bar.Visible = True
        ' Resolving may ask the site again, so it runs off the UI thread.
        Me._urlOperation = New FunctionOperation(Of String)(Function(op) StreamingProxy.ResolveStreamUrl(source.Name, source.ResolveUrl()))
        Me._urlOperation.AddCompleted(AddressOf Me.OnUrlResolved)
        Me._urlOperation.StartOnCurrentContext()
    End Sub

    Private Sub OnUrlResolved(ByVal operation As BackgroundOperation)
        ' A stopped or replaced preview ignores its late lookup.
        If operation IsNot Me._urlOperation OrElse operation.IsFailed() Then
            Return
        End If
        If Not operation.IsSucceeded() Then
            Me.ShowStatus(StringResources.PreviewNotAvailable())
            Return
        End If
        ' Created here, on the UI thread, so its events are raised on it.
        If Me._player Is Nothing Then
            Me._player = New WindowsMediaPlayer()
            AddHandler Me._player.PlayStateChange, AddressOf Me.Player_PlayStateChange
            AddHandler Me._player.MediaError, AddressOf Me.Player_MediaError
        End If
        Me._player.URL = Me._urlOperation.GetResult()
        Me._player.controls.play()
    End Sub

    Private Sub Player_PlayStateChange(ByVal newState As Integer)
        Select Case CType(newState, WMPPlayState)
            Case WMPPlayState.wmppsBuffering
                Me.ShowStatus(StringResources.PreviewStatusBuffering())
            Case WMPPlayState.wmppsPlaying
                Me.ShowStatus(StringResources.PreviewStatusPlaying())
            Case WMPPlayState.wmppsMediaEnded
                Me._bar.Visible = False
        End Select
    End Sub

    Private Sub Player_MediaError(ByVal pMediaObject As Object)
        Me._player.Error.clearErrorQueue()
        Me.ShowStatus(StringResources.PreviewError())
    End Sub

    Private Sub ShowStatus(ByVal status As String)
        Me._statusLabel.Text = Me._source.Name & " - " & status
    End Sub

    Public Sub StopPreview()
        If Me._urlOperation IsNot Nothing Then
            Me._urlOperation.Cancel()
            Me._urlOperation = Nothing
        End If
        If Me._player IsNot Nothing Then
            Me._player.controls.stop()
        End If
        Me._bar.Visible = False
    End Sub
End Class
