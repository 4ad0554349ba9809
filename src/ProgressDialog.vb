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
        ' Hiding ends the modal ShowDialog loop.
        AddHandler Progress.Completed, AddressOf HideDialog
    End Sub

    Public Shared Sub ShowProgress(Text As String, Progress As AsyncOperationBase, Owner As IWin32Window)
        Dim pb As New ProgressDialog(Text, Progress)
        ' The reporter starts only once the form is shown, after its controls exist.
        AddHandler pb.Shown, AddressOf pb._reporter.Start
        ' Start before ShowDialog, which blocks until the dialog is hidden.
        Progress.StartOnCurrentContext()
        pb.ShowDialog(Owner)
    End Sub

    Public Sub HideDialog()
        ' Close, not Hide: under Mono a modal loop ended by Hide leaves the owner disabled.
        Me.Close()
    End Sub

End Class
