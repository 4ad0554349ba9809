' Shows one album: it fills the title, artist and info text, loads the cover image in the
' background, and builds one row of links for each download location. Each download link keeps its
' target in Tag, and a click resolves that target through a progress dialog before opening it in
' the browser. Password links copy the archive password to the clipboard. The album passed to the
' constructor is kept in currentAlbum, which the click handlers and the Load handler read later.
Imports System.Net

Public Class FullAlbumForm

    Public Sub New(album As Album)
        MyBase.New()
        ' Stored before InitializeComponent so that currentAlbum is already set when any handler
        ' that reads it runs.
        Me.currentAlbum = album

        InitializeComponent()

        Dim imageUrl As String = album.ImageUrl
        If imageUrl IsNot Nothing Then
            ' The request is built here but sent only inside the operation, so the form is not
            ' held up by the download.
            Dim request As WebRequest = Http.CreateRequest(imageUrl, False)
            Dim pending As New FunctionOperation(Of Image)(Function()
                                                               Using response As WebResponse = request.GetResponse()
                                                                   ' The image reads its stream as it is drawn, so it gets a copy that stays open.
                                                                   Dim data As New IO.MemoryStream()
                                                                   response.GetResponseStream().CopyTo(data)
                                                                   Return Image.FromStream(data)
                                                               End Using
                                                           End Function)
            ' Runs once the operation finishes; a failed operation, or any exception while
            ' checking it, leaves the picture box as it was.
            pending.AddCompleted(Sub(operation As FunctionOperation(Of Image))
                                     Try
                                         If Not operation.IsSucceeded() Then Return
                                         Dim cover As Image = pending.GetResult()
                                         ' Covers of exactly 153×45, 160×120 or 198×160 pixels are
                                         ' never shown; any other size replaces the picture box
                                         ' image.
                                         If cover.Width = 153 AndAlso cover.Height = 45 Then Return
                                         If cover.Width = 160 AndAlso cover.Height = 120 Then Return
                                         If cover.Width = 198 AndAlso cover.Height = 160 Then Return
                                         Me.CoverPicture.Image = pending.GetResult()
                                     Catch ex As Exception
                                     End Try
                                 End Sub)
            pending.StartOnCurrentContext()
        End If

        InfoBox.Text = album.Nfo
        AlbumLabel.Text = album.Title
        ArtistLabel.Text = album.Artist

        ' One zero-margin instance is shared by every label and link in the rows so that the parts
        ' sit flush against each other.
        Dim noMargin As New Padding(0)

        Dim rowMargin As New Padding(3, 0, 3, 0)
        For Each location As DownloadLocation In album.DownloadLocations
            Dim row As New FlowLayoutPanel
            row.AutoSize = True
            row.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            row.Margin = rowMargin
            ' WrapContents off keeps the bullet, name, part links and password on one line, and
            ' AutoSize lets the row take that width.
            row.WrapContents = False

            Dim bullet As New Label
            bullet.AutoSize = True
            bullet.Text = "•"
            bullet.Margin = noMargin
            row.Controls.Add(bullet)

            ' A location split into several parts gets a plain name label followed by one link per
            ' part; a single-part location gets just one link showing its name.
            If location.PartCount > 1 Then
                Dim nameLabel As New Label
                nameLabel.AutoSize = True
                nameLabel.Text = location.DisplayName
                nameLabel.Margin = noMargin
                row.Controls.Add(nameLabel)

                For part As Int32 = 0 To location.PartCount - 1
                    Dim link As New ClickableLink(True)
                    ' Brackets and commas make the part links read as one list: with 3 parts, part
                    ' 0 gets "(" plus the resource text plus ",", part 1 gets only the trailing
                    ' ",", and part 2 ends with ")"; the format argument is the 1-based part
                    ' number.
                    link.Text = String.Format(If(part = 0, "(", String.Empty) & StringResources.AlbumDownloadPartLink() & If(part = location.PartCount - 1, ")", ","), part + 1)
                    ' The first part uses the base download page name; each later part gets its
                    ' 1-based number appended to that name (part index 1 becomes 2), followed by
                    ' the location Id as the query value.
                    link.Tag = "http://free-albums.net/download" & If(part = 0, String.Empty, (part + 1).ToString) & ".php?Id=" & location.Id
                    link.Margin = noMargin
                    link.LinkColor = Drawing.SystemColors.ControlText
                    link.AutoSize = True
                    AddHandler link.LinkClicked, New LinkLabelLinkClickedEventHandler(AddressOf Me.DownloadLink_LinkClicked)
                    row.Controls.Add(link)
                Next
            Else
                Dim link As New ClickableLink(True)
                link.Text = location.DisplayName
                link.Tag = "http://free-albums.net/download.php?Id=" & location.Id
                link.LinkColor = Drawing.SystemColors.ControlText
                link.Margin = noMargin
                link.AutoSize = True
                AddHandler link.LinkClicked, New LinkLabelLinkClickedEventHandler(AddressOf Me.DownloadLink_LinkClicked)
                row.Controls.Add(link)
            End If

            If location.Password IsNot Nothing Then
                Dim passwordLabel As New Label
                passwordLabel.AutoSize = True
                passwordLabel.Text = String.Format(StringResources.AlbumArchivePassword(), location.Password)
                passwordLabel.Margin = noMargin
                row.Controls.Add(passwordLabel)

                Dim copyPasswordLink As New ClickableLink(True)
                copyPasswordLink.AutoSize = True
                copyPasswordLink.Text = String.Format(StringResources.AlbumArchivePasswordCopy(), location.Password)
                copyPasswordLink.Margin = noMargin
                copyPasswordLink.LinkColor = Drawing.Color.DarkRed
                ' Copied into a local so each lambda captures the password of its own row rather
                ' than a shared loop variable.
                Dim copyText As String = location.Password
                AddHandler copyPasswordLink.LinkClicked, New LinkLabelLinkClickedEventHandler(Sub() Clipboard.SetText(copyText))
                row.Controls.Add(copyPasswordLink)
            End If

            LinkFlow.Controls.Add(row)
        Next
        ' Forces the panel to lay out once after all rows have been added.
        LinkFlow.PerformLayout()

        Bootstrap.LogStat("ShowAlbum", currentAlbum.Id)
        ProviderLink.Visible = False
    End Sub

    Private Sub DownloadLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' The target was stored in Tag when the link was created in the constructor.
        Dim url As String = CStr(DirectCast(sender, ClickableLink).Tag)

        DirectCast(sender, ClickableLink).LinkVisited = True

        Dim operation As New FunctionOperation(Of String)(Function() DownloadLocation.ResolveDownloadUrl(url))
        ' The checks below read the outcome as soon as this call returns.
        ProgressDialog.ShowProgress(StringResources.RetrievingFullUrl(), operation, Me)

        ' An operation that neither failed nor succeeded leads to nothing: no report, no log and
        ' no browser.
        If operation.HasError() Then
            Bootstrap.Context.AnonymousReportingManager.ReportError(StringResources.GetSongFullUrlError(), operation.GetError(), Me)
        ElseIf operation.IsSucceeded() Then
            Bootstrap.LogStat("AlbumDownload", currentAlbum.Id, operation.GetResult())
            ShellLauncher.OpenInBrowser(operation.GetResult())
        End If
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Private Sub FullAlbumForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        If String.IsNullOrEmpty(InfoBox.Text) Then
            ' Shrinks the form by the height of the empty info box before hiding it, so no blank
            ' area is left.
            Me.Height -= Me.InfoBox.Height
            Me.InfoBox.Visible = False
        Else
            InfoBox.Focus()
        End If

        ' The designer title is used as a format pattern, with the album's full name as its
        ' argument.
        Me.Text = String.Format(Me.Text, currentAlbum.FullName)
    End Sub

    Private Sub ProviderLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles ProviderLink.LinkClicked
        currentAlbum.OpenProviderPage()
    End Sub

#Region "Fields"
    ''' <summary>
    ''' Set once in the constructor; used for logging and for the provider page.
    ''' </summary>
    Private currentAlbum As Album
#End Region
End Class
