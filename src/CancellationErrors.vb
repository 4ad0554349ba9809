''' <summary>
''' Holds one shared exception object that the downloader throws when it sees a cancellation
''' request.
''' </summary>
Public Module CancellationErrors
    Public ReadOnly CanceledError As New Exception("The operation has been canceled")
End Module
