Imports Newtonsoft.Json

''' <summary>
''' One call of Grooveshark's JSON API: the header of the client's session, the method name and
''' the parameters, posted to more.php. The subclasses (JsonClasses.vb) name the method and, where
''' they must, the client identity the call is sent under.
''' </summary>
Public MustInherit Class GroovesharkRequestBuilder(Of TParams, TResponse As IJsonResponse)

    ''' <summary>True when the call may go out under the mobile identity of a mobile client.</summary>
    Public Overridable Function AllowedMobile() As Boolean
        Return False
    End Function

    Protected MustOverride Function GetMethodName() As String

    ''' <summary>Nothing sends the call under the client's own identity.</summary>
    Protected Overridable Function GetClientFix() As GrooveFix
        Return Nothing
    End Function

    ''' <summary>Posts the call and reads its answer; a fault in the answer throws.</summary>
    Public Function Send(client As GroovesharkClient, parameters As TParams) As TResponse
        Dim method = GetMethodName()
        Dim fix = If(GetClientFix(), client.GetClientFix(AllowedMobile()))
        Dim body = JsonConvert.SerializeObject(New With {.header = client.CreateHeader(fix, method), .method = method, .parameters = parameters})
        Dim req = Http.CreateRequest("http://grooveshark.com/more.php?" & method, True)
        req.Method = "POST"
        req.ContentType = "application/json"
        Dim data = Text.Encoding.UTF8.GetBytes(body)
        Using requestStream = req.GetRequestStream()
            requestStream.Write(data, 0, data.Length)
        End Using
        Dim response = JsonConvert.DeserializeObject(Of TResponse)(Http.GetResponseText(req, Nothing))
        If response.fault IsNot Nothing Then Throw New Net.WebException("Grooveshark " & method & " failed: " & response.fault.message & " (" & response.fault.code & ")")
        Return response
    End Function
End Class
