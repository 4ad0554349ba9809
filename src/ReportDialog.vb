Imports System.Collections.Specialized

''' <summary>
''' Shows an error to the user, who may add a comment and send it as an Error report (the
''' exception as ExceptionFormatter's XML) to the program's service, or just continue. A fatal
''' error ends the program when the dialog closes.
''' </summary>
Public Class ReportDialog

    Private ReadOnly _app As ApplicationInfo
    Private ReadOnly _exception As Exception
    Private ReadOnly _fatal As Boolean

    Public Sub New(ByVal reporter As ErrorReporter, ByVal text As String, ByVal app As ApplicationInfo, ByVal ex As Exception, ByVal fatal As Boolean)
        InitializeComponent()
        _app = app
        _exception = ex
        _fatal = fatal
        Me.Text = app.ApplicationName
        ErrorTextLabel.Text = text
        ContinueButton.Text = UpdateStrings.ErrorBoxContinue
    End Sub

    Private Sub SendButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SendButton.Click
        Dim values As New NameValueCollection From {{"Text", ErrorTextLabel.Text}, {"Comments", CommentBox.Text}}
        ' A message report (ShowMessageReport) has no exception: its text is the whole report.
        If _exception IsNot Nothing Then values.Add("Report", ExceptionFormatter.ToXmlString(_exception))
        If _app.SendReport("Error", values, Me) Then Close()
    End Sub

    Private Sub ReportDialog_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Environment.Exit, not Application.Exit: after a fatal error nothing of the program may go
        ' on, on any thread. Exit code 5 as in ErrorReporter.ShowFatalError.
        If _fatal Then Environment.Exit(5)
    End Sub

End Class
