''' <summary>
''' A TrackBar subclass that adds no members of its own.
''' </summary>
Public Class SeekTrackBar
    Inherits System.Windows.Forms.TrackBar

End Class
