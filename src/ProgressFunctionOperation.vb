''' <summary>
''' Runs a function that receives the operation itself, so it can report progress, and stores the
''' function's return value. GetResult returns that value only after the run completed with a
''' succeeded result state, and throws otherwise.
''' </summary>
Public Class ProgressFunctionOperation(Of T0)
    Inherits ProgressOperation
    Implements IResultBox(Of T0)

    Protected Result As T0

    Public Sub New(compute As Func(Of ProgressFunctionOperation(Of T0), T0))
        DoWorkAction = Sub() RunCompute(compute)
    End Sub

    Private Sub RunCompute(compute As Func(Of ProgressFunctionOperation(Of T0), T0))
        Result = compute(Me)
    End Sub

    Public Function GetResult() As T0 Implements IResultBox(Of T0).GetResult
        If GetState() <> OperationState.Completed OrElse GetResultState() <> ResultState.Succeeded Then
            Throw New Exception("Result is not available.")
        End If
        Return Result
    End Function
End Class
