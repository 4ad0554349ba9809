Public Class ProgressDialog

    Private _reporter As ProgressReporter

    ''' <summary>
    ''' Private. Callers go through ShowProgress.
    ''' </summary>
    Private Sub New(Text As String, Progress As AsyncOperationBase)
        InitializeComponent()
        lblTitle.Text = Text
        Me.Text = Text
        _reporter = New ProgressReporter(Progress)
        _reporter.AddControl(btnCancel)
        _reporter.AddControl(prgProgressBar)
        _reporter.AddControl(Me)
        ' Completion ends the modal ShowDialog loop (HideDialog).
        AddHandler Progress.Completed, AddressOf HideDialog
    End Sub

    Public Shared Sub ShowProgress(Text As String, Progress As AsyncOperationBase, Owner As IWin32Window)
        Using pb As New ProgressDialog(Text, Progress)
            ' The reporter starts only once the form is shown, after its controls exist.
            AddHandler pb.Shown, AddressOf pb._reporter.Start
            ' Start before ShowDialog, which blocks until the dialog is hidden.
            Progress.StartOnCurrentContext()
            pb.ShowDialog(Owner)
            RemoveHandler Progress.Completed, AddressOf pb.HideDialog
        End Using
    End Sub

    Public Sub HideDialog(sender As BackgroundOperation)
        ' Setting the result closes the modal dialog and enables its owner again; under Mono, Hide
        ' ends the loop but leaves the owner disabled.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
