Imports WMPLib

Partial Public Class ArtistMixView

    ''' <summary>
    ''' Starts the mix of an artist: searches the artist's music, looks up the artist's information
    ''' and plays once enough tracks are in. The main window calls SaveSession when the view goes
    ''' away.
    ''' </summary>
    Public Sub PlayArtist(ByVal artistName As String, ByVal historyForm As HistoryForm)
        Me._artistName = artistName
        Me._historyForm = historyForm
        Me.ArtistLink.Text = artistName
        ' TrackTitle reads these to keep the artist's own words out of the titles it compares.
        Me._artistNameWords = TextTokenizer.SplitWords(artistName)

        Me._player = New WindowsMediaPlayer()
        AddHandler Me._player.PlayStateChange, AddressOf Me.Player_PlayStateChange
        AddHandler Me._player.MediaError, AddressOf Me.Player_MediaError
        ' A track still connecting or buffering after 15 seconds is switched for another version.
        Me._statusTimer = New System.Windows.Forms.Timer With {.Interval = 15000}
        AddHandler Me._statusTimer.Tick, AddressOf Me.StatusTimer_Tick
        AddHandler Me.FeedbackLink.LinkClicked, AddressOf Me.ShowFeedback

        Me.NextButton.Enabled = False
        Me.CurrentState = PlaybackState.Searching
        ' Paging lets the mix start before the search ends, once more than 40 tracks are in.
        Me._pagingEnabled = True
        Dim session As New SearchSession(artistName, False)
        session.AddValueChanged(AddressOf Me.OnSearchValueChanged)
        session.AddCompleted(AddressOf Me.OnSearchCompleted)
        Me._searchOperation = session
        session.StartOnCurrentContext()

        Dim artistOperation As New FunctionOperation(Of ArtistResult)(Function(op) LastFmArtistSearch.SearchArtist(artistName, StringResources.Culture()))
        artistOperation.AddCompleted(AddressOf Me.OnArtistInfoCompleted)
        artistOperation.StartOnCurrentContext()
    End Sub
End Class
