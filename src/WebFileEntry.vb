Public Class WebFileEntry
    Inherits SearchResult

    Private url As String

    Public Sub New(ByVal url As String)
        Me.url = url
        Me.Name = url.Replace("http://", String.Empty)
    End Sub

    Public Overrides Function GetToolTip() As String
        Return Me.RawURL
    End Function

    Public Overrides ReadOnly Property RawURL As String
        Get
            Return url
        End Get
    End Property

    Public Overrides ReadOnly Property CanPreview As Boolean
        Get
            Return True
        End Get
    End Property


    Public Overrides Sub Preview(owner As System.Windows.Forms.IWin32Window)
        Dim file As String = Nothing
        Dim result As Integer = SaveDialogHelper.ShowSaveDialog(Me.Name, file, "File|*.*", 1, owner)
        ' Logged before the cancel check, so a cancelled dialog is logged too.
        Bootstrap.WriteLog("Download: " & Me.Name & " from " & Me.RawURL)
        ' A result of 0 means no file was chosen, so nothing is downloaded.
        If result = 0 Then Return
        Dim downloader As New FileDownloader(Me.RawURL, file)
        Dim queued As New DownloadHandle(downloader, Nothing)
    End Sub

    Protected Overrides Sub ConfigureListItem(ByVal li As System.Windows.Forms.ListViewItem)
        Throw New NotSupportedException
    End Sub

    Public Overrides ReadOnly Property CanPlay() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property CanCopyURL() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Returns the stored URL without prompting, whatever the owner is.
    ''' </summary>
    Public Overrides Function ResolveUrl(owner As System.Windows.Forms.IWin32Window) As String
        Return url
    End Function

    Public Overrides Sub Play(owner As System.Windows.Forms.IWin32Window)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Sub Enqueue(changes As ItemChanges)
        Throw New NotSupportedException()
    End Sub
End Class
