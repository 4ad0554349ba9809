''' <summary>
''' Abstract base giving asynchronous search operations an Execute entry point.
''' </summary>
Public MustInherit Class SearchBase
    Inherits AsyncOperationBase

    Public MustOverride Sub Execute()

    Protected Sub New()
    End Sub
End Class
