''' <summary>
''' Stores the value returned by compute. GetResult is valid only after the run completed with
''' Succeeded.
''' </summary>
Public Class FunctionOperation(Of T0)
    Inherits AsyncOperationBase
    Implements IResultBox(Of T0)

    Protected Result As T0

    Protected Sub New()
    End Sub

    Public Sub New(compute As Func(Of FunctionOperation(Of T0), T0))
        ' The function receives this instance, so it can check cancellation or raise values while
        ' it computes.
        DoWorkAction = Sub() RunCompute(compute)
    End Sub

    Private Sub RunCompute(compute As Func(Of FunctionOperation(Of T0), T0))
        Result = compute(Me)
    End Sub

    ''' <summary>
    ''' Gets the action result.
    ''' Throws an exception if the operation is not completed, if the action threw an exception or was canceled.
    ''' </summary>
    Public Function GetResult() As T0
        If GetState() <> OperationState.Completed OrElse GetResultState() <> ResultState.Succeeded Then
            Throw New Exception("Result is not available.")
        End If
        Return Result
    End Function

    Private Function GetBoxedResult() As T0 Implements IResultBox(Of T0).GetResult
        Return GetResult()
    End Function
End Class
