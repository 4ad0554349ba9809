''' <summary>
''' Requests prostopleer's search as an XMLHttpRequest with a matching referer and splits the reply
''' at each "&lt;li duration" item. For each item it adds one UrlSource whose download link is the
''' file ID followed by the lowercase MD5 hex of that ID's ASCII bytes.
''' </summary>
<Engine("ProstoPleer.com-2", "ProstoPleer.com", False)>
Public Class ProstoPleerSearch
    Inherits SearchProvider

    Protected Overrides Sub Search()


        Dim r = Http.CreateRequest("http://prostopleer.com/search?q=" & Uri.EscapeDataString(Me.QueryNoAccents), False)
        r.Headers("x-requested-with") = "XMLHttpRequest"
        r.Referer = "http://prostopleer.com/#/search?q=" & Uri.EscapeDataString(Me.QueryNoAccents)
        Dim s = Http.GetResponseText(r, Nothing)

        Dim spl As New HtmlChunker(s, "<li duration")

        For Each item In spl
            ' The markers include a backslash because the reply carries its quotes escaped as \".
            Dim id = item.GetBetween("file_id=\""", "\""", False)
            Dim link As String = "http://prostopleer.com/download/" & id & HashHelper.GetMD5Hash(System.Text.Encoding.ASCII.GetBytes(id)).ToLower
            ' The first =\"...\" pair in an item is its duration attribute, read as whole seconds
            ' by CInt.
            Add(New UrlSource(link) With {.Artist = item.GetBetween("singer=\""", "\""", False), .Title = item.GetBetween("song=\""", "\""", False), .FileSize = ExtractFilesize(item, "size=\""", "\""", True), .Bitrate = ExtractBitrate(item, "rate=\""", " Kb/s"), .Duration = TimeSpan.FromSeconds(CInt(item.GetBetween("=\""", "\""", False)))}, False)
        Next item


    End Sub
End Class
