Imports System.Net
Imports System.IO
Imports System.Text

''' <summary>
''' Web requests for the engines. Requests use the default proxy, so the system's proxy setting
''' reaches every site.
''' </summary>
Public Class Http
    Public Const UserAgent As String = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.1; Trident/4.0)"

    ''' <summary>With noCache the request asks every cache on the way for a fresh copy.</summary>
    Public Shared Function CreateRequest(url As String, noCache As Boolean) As HttpWebRequest
        Dim request = DirectCast(WebRequest.Create(url), HttpWebRequest)
        request.UserAgent = UserAgent
        request.Timeout = 30000
        request.ReadWriteTimeout = 30000
        request.AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
        If noCache Then request.Headers(HttpRequestHeader.CacheControl) = "no-cache"
        Return request
    End Function

    ''' <summary>
    ''' Reads the whole answer as text, in the given encoding, else the charset the server names,
    ''' else UTF-8.
    ''' </summary>
    Public Shared Function GetResponseText(request As HttpWebRequest, charset As String) As String
        Using response = DirectCast(request.GetResponse(), HttpWebResponse)
            Dim enc As Encoding = Encoding.UTF8
            If charset IsNot Nothing Then
                enc = Text.Encoding.GetEncoding(charset)
            ElseIf Not String.IsNullOrEmpty(response.CharacterSet) Then
                Try
                    enc = Text.Encoding.GetEncoding(response.CharacterSet)
                Catch ex As ArgumentException
                End Try
            End If
            Using reader As New StreamReader(response.GetResponseStream(), enc)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    Public Shared Function GetString(url As String, noCache As Boolean, charset As String) As String
        Return GetResponseText(CreateRequest(url, noCache), charset)
    End Function

    Public Shared Function GetChunks(url As String, marker As String, noCache As Boolean, charset As String) As HtmlChunker
        Return New HtmlChunker(GetString(url, noCache, charset), marker)
    End Function

    ''' <summary>Decodes HTML entities; Nothing stays Nothing.</summary>
    Public Shared Function GetStringWithoutEntites(text As String) As String
        If text Is Nothing Then Return Nothing
        Return WebUtility.HtmlDecode(text)
    End Function

    Public Shared Function IsInternetAvailable() As Boolean
        Try
            Dim request = CreateRequest("http://www.google.com/", False)
            request.Method = "HEAD"
            request.Timeout = 10000
            request.GetResponse().Close()
            Return True
        Catch ex As WebException
            Return ex.Response IsNot Nothing
        End Try
    End Function
End Class

''' <summary>
''' Cuts text between markers. A missing marker gives Nothing when the slice is optional and
''' throws otherwise.
''' </summary>
Public Class HtmlSlicer
    Public Shared Function BetweenValue(text As String, start As String, [end] As String, optional_ As Boolean) As ExtractedValue
        Dim i = If(text Is Nothing, -1, text.IndexOf(start, StringComparison.Ordinal))
        Dim j = If(i < 0, -1, text.IndexOf([end], i + start.Length, StringComparison.Ordinal))
        If j < 0 Then Return Missing(start & "..." & [end], optional_)
        Return New ExtractedValue(text.Substring(i + start.Length, j - i - start.Length))
    End Function

    Public Shared Function GetBetween(text As String, start As String, [end] As String, optional_ As Boolean) As String
        Return BetweenValue(text, start, [end], optional_)
    End Function

    ''' <summary>The text after the first start marker.</summary>
    Public Shared Function After(text As String, start As String, optional_ As Boolean) As ExtractedValue
        Dim i = If(text Is Nothing, -1, text.IndexOf(start, StringComparison.Ordinal))
        If i < 0 Then Return Missing(start, optional_)
        Return New ExtractedValue(text.Substring(i + start.Length))
    End Function

    Private Shared Function Missing(marker As String, optional_ As Boolean) As ExtractedValue
        If optional_ Then Return Nothing
        Throw New InvalidDataException("Marker not found: " & marker)
    End Function

    ''' <summary>Removes every one of the given strings.</summary>
    Public Shared Function ReplaceAny(text As String, ignoreCase As Boolean, strings As String()) As String
        For Each s In strings
            If ignoreCase Then
                text = RegularExpressions.Regex.Replace(text, RegularExpressions.Regex.Escape(s), String.Empty, RegularExpressions.RegexOptions.IgnoreCase)
            Else
                text = text.Replace(s, String.Empty)
            End If
        Next
        Return text
    End Function
End Class

''' <summary>
''' Splits text into chunks: each chunk starts with the marker, or with two markers, each chunk is
''' the text between a start and the next end.
''' </summary>
Public Class HtmlChunker
    Implements IEnumerable(Of ExtractedValue)

    Private ReadOnly _chunks As New List(Of ExtractedValue)

    Public Sub New(text As String, marker As String)
        Dim i = text.IndexOf(marker, StringComparison.Ordinal)
        Do While i >= 0
            Dim nextIndex = text.IndexOf(marker, i + marker.Length, StringComparison.Ordinal)
            _chunks.Add(New ExtractedValue(text.Substring(i, If(nextIndex < 0, text.Length, nextIndex) - i)))
            i = nextIndex
        Loop
    End Sub

    Public Sub New(text As String, start As String, [end] As String)
        Dim i = text.IndexOf(start, StringComparison.Ordinal)
        Do While i >= 0
            Dim j = text.IndexOf([end], i + start.Length, StringComparison.Ordinal)
            If j < 0 Then Exit Do
            _chunks.Add(New ExtractedValue(text.Substring(i + start.Length, j - i - start.Length)))
            i = text.IndexOf(start, j + [end].Length, StringComparison.Ordinal)
        Loop
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of ExtractedValue) Implements IEnumerable(Of ExtractedValue).GetEnumerator
        Return _chunks.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
End Class

''' <summary>A slice of a page, which can be cut further and used as text.</summary>
Public Class ExtractedValue
    Private ReadOnly _text As String

    Public Sub New(text As String)
        _text = text
    End Sub

    Public ReadOnly Property AsString As String
        Get
            Return _text
        End Get
    End Property

    Public Function Contains(value As String) As Boolean
        Return _text.Contains(value)
    End Function

    Public Function Between(start As String, [end] As String, optional_ As Boolean) As ExtractedValue
        Return HtmlSlicer.BetweenValue(_text, start, [end], optional_)
    End Function

    Public Function GetBetween(start As String, [end] As String, optional_ As Boolean) As String
        Return HtmlSlicer.GetBetween(_text, start, [end], optional_)
    End Function

    Public Function After(start As String, optional_ As Boolean) As ExtractedValue
        Return HtmlSlicer.After(_text, start, optional_)
    End Function

    Public Overrides Function ToString() As String
        Return _text
    End Function

    Public Shared Widening Operator CType(value As ExtractedValue) As String
        Return If(value Is Nothing, Nothing, value._text)
    End Operator

    Public Shared Operator &(left As String, right As ExtractedValue) As String
        Return left & CType(right, String)
    End Operator

    Public Shared Operator &(left As ExtractedValue, right As String) As String
        Return CType(left, String) & right
    End Operator
End Class

Public Class ExceptionFactory
    ''' <summary>Attaches a text, such as the page that could not be read, to the exception.</summary>
    Public Shared Function WithData(ex As Exception, data As String) As Exception
        ex.Data("Data") = data
        Return ex
    End Function
End Class
