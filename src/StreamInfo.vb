''' <summary>
''' Holds a stream's unescaped URL and numeric itag read from a dictionary.
''' </summary>
Class StreamInfo
    Public Url As String
    Public Itag As Integer
    Public Sub New(d As Dictionary(Of String, String))
        Me.Url = System.Uri.UnescapeDataString(d("url"))
        Me.Itag = CInt(d("itag"))
    End Sub
End Class
