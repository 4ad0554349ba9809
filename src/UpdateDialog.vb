''' <summary>
''' Tells of a new version with the service's short and long texts. Download and install (shown
''' only when the service gave an address) answers OK; closing answers Cancel.
''' </summary>
Public Class UpdateDialog

    Public Sub New(ByVal name As String, ByVal shortText As String, ByVal longText As String, ByVal hasUrl As Boolean)
        InitializeComponent()
        Text = name & " - " & UpdateStrings.UpdateAvailableWindowTitle
        ShortTextLabel.Text = shortText
        LongTextBox.Text = longText
        InstallButton.Visible = hasUrl
    End Sub

End Class
