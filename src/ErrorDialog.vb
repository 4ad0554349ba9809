Imports System.Collections.Specialized
Imports System.Text.RegularExpressions

''' <summary>The kinds of feedback, in the order of ErrorDialog's kind chooser.</summary>
Public Enum ErrorDialogKind
    Comment
    Suggestion
    BugReport
    Question
    Uninstall
End Enum

''' <summary>
''' The feedback dialog: the user picks a kind, types a text and may give an e-mail address; it
''' goes to the program's service as a Feedback report with the caller's details. As the uninstall
''' survey it also lists the uninstall reasons to choose from.
''' </summary>
Public Class ErrorDialog

    Private ReadOnly _app As ApplicationInfo
    Private ReadOnly _details As String
    Private ReadOnly _textPrompt As String
    Private _kind As ErrorDialogKind
    Private _reason As UninstallReason
    Private _sent As Boolean

    Public Sub New(ByVal kind As ErrorDialogKind, ByVal app As ApplicationInfo, ByVal details As String)
        InitializeComponent()
        _app = app
        _details = details
        _textPrompt = FeedbackTextLabel.Text
        ' Checking the kind's button shows its help text through KindRadio_CheckedChanged.
        KindRadios()(kind).Checked = True
    End Sub

    ''' <summary>The uninstall survey: the Uninstall kind with a choice among the reasons.</summary>
    Public Sub New(ByVal app As ApplicationInfo, ByVal reasons As UninstallReasonList)
        Me.New(ErrorDialogKind.Uninstall, app, Nothing)
        For Each reason In reasons
            Dim radio As New RadioButton With {.Text = reason.Text, .Tag = reason, .AutoSize = True}
            AddHandler radio.CheckedChanged, AddressOf ReasonRadio_CheckedChanged
            ReasonPanel.Controls.Add(radio)
        Next
        ReasonPanel.Visible = True
        Height += ReasonPanel.PreferredSize.Height
        ' The uninstall goes on either way: the buttons read Continue and Don't send.
        SendButton.Text = UpdateStrings.FeedbackContinue
        CloseButton.Text = UpdateStrings.FeedbackIgnore
        ' The survey runs alone, with no window to center on.
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>The kind buttons, in the order of ErrorDialogKind.</summary>
    Private Function KindRadios() As RadioButton()
        Return {CommentRadio, SuggestionRadio, BugReportRadio, QuestionRadio, UninstallRadio}
    End Function

    Private Sub KindRadio_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CommentRadio.CheckedChanged, SuggestionRadio.CheckedChanged, BugReportRadio.CheckedChanged, QuestionRadio.CheckedChanged, UninstallRadio.CheckedChanged
        If Not DirectCast(sender, RadioButton).Checked Then Return
        _kind = CType(Array.IndexOf(KindRadios(), sender), ErrorDialogKind)
        HelpLabel.Text = {UpdateStrings.FeedbackHelpComments, UpdateStrings.FeedbackHelpSuggestion, UpdateStrings.FeedbackHelpBugReport, UpdateStrings.FeedbackHelpQuestion, UpdateStrings.FeedbackHelpUninstall}(_kind)
        ReasonPanel.Visible = _kind = ErrorDialogKind.Uninstall AndAlso ReasonPanel.Controls.Count > 0
    End Sub

    Private Sub ReasonRadio_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim radio = DirectCast(sender, RadioButton)
        If Not radio.Checked Then Return
        _reason = DirectCast(radio.Tag, UninstallReason)
        ' A reason may come with its own prompt for the comments.
        FeedbackTextLabel.Text = If(_reason.Comments, _textPrompt)
    End Sub

    Private Sub SendButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SendButton.Click
        Dim email = EmailBox.Text.Trim()
        If email <> "" AndAlso Not Regex.IsMatch(email, "^[^@\s]+@[^@\s]+\.[^@\s]+$") Then
            MessageBox.Show(Me, UpdateStrings.FeedbackEmailNotValid, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            EmailBox.Focus()
            Return
        End If
        Dim survey = _kind = ErrorDialogKind.Uninstall
        If FeedbackTextBox.Text.Trim() = "" Then
            ' The survey needs no text: a chosen reason is sent alone, and with no reason either
            ' there is nothing to send.
            If survey AndAlso _reason Is Nothing Then
                Close()
                Return
            ElseIf Not survey Then
                MessageBox.Show(Me, UpdateStrings.FeedbackEmptyText, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                FeedbackTextBox.Focus()
                Return
            End If
        End If
        If _kind = ErrorDialogKind.Question AndAlso email = "" AndAlso MessageBox.Show(Me, UpdateStrings.FeedbackQuestionNoEmail, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            EmailBox.Focus()
            Return
        End If

        Dim values As New NameValueCollection From {{"Kind", _kind.ToString()}, {"Email", email}, {"Text", FeedbackTextBox.Text}, {"Details", _details}}
        If survey AndAlso _reason IsNot Nothing Then values.Add("Reason", _reason.ID)
        If Not _app.SendReport("Feedback", values, Me) Then Return
        _sent = True
        Close()
    End Sub

    Private Sub ErrorDialog_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not _sent AndAlso FeedbackTextBox.Text.Trim() <> "" AndAlso MessageBox.Show(Me, UpdateStrings.FeedbackTextNotSent, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            e.Cancel = True
        End If
    End Sub

End Class
