''' <summary>
''' Lets callers get and set any response's fault and header parts uniformly.
''' </summary>
Public Interface IJsonResponse
    Property fault As JsonResponseFault
    Property header As JsonResponseHeader
End Interface
