''' <summary>
''' The song results list. Double-buffered, so rows streaming in and re-sorting do not flicker.
''' </summary>
Public Class ResultsListView
    Inherits ListView

    Public Sub New()
        DoubleBuffered = True
    End Sub
End Class
