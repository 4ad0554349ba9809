''' <summary>
''' One answer of the uninstall survey: the ID sent to the service, the text shown, and the prompt
''' shown over the comment box when it is chosen (Nothing for none).
''' </summary>
Public Class UninstallReason
    Public ReadOnly ID As String
    Public ReadOnly Text As String
    Public ReadOnly Comments As String

    Public Sub New(ByVal id As String, ByVal text As String)
        Me.New(id, text, Nothing)
    End Sub

    Public Sub New(ByVal id As String, ByVal text As String, ByVal comments As String)
        Me.ID = id
        Me.Text = text
        Me.Comments = comments
    End Sub
End Class
