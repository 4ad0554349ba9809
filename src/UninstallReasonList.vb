''' <summary>
''' A list of uninstall reasons that Populate shuffles into random order and then appends a fixed
''' "Other" entry with generic comments, so the entry appended by that call ends up last.
''' </summary>
Public Class UninstallReasonList
    Inherits List(Of UninstallReason)

    Public Sub New()
    End Sub

    Public Sub Populate()
        Try
            Dim generator = New Random()
            ' Each reason draws one random key, so the comparison stays consistent while sorting.
            Dim keys = Me.ToDictionary(Function(reason) reason, Function(reason) generator.Next())
            Sort(Function(x As UninstallReason, y As UninstallReason)
                     ' Returning 0 for the same object keeps the comparison consistent, since Sort
                     ' may compare an element with itself.
                     If x Is y Then
                         Return 0
                     End If
                     Return keys(x).CompareTo(keys(y))
                 End Function)
        Catch ex As Exception
        End Try
        AddReason("Other", UpdateStrings.UninstallReasonOther, UpdateStrings.UninstallCommentsGeneric)
    End Sub

    Public Sub AddReason(ByVal id As String, ByVal text As String, ByVal comments As String)
        Add(New UninstallReason(id, text, comments))
    End Sub

    Public Sub AddReason(ByVal id As String, ByVal text As String)
        Add(New UninstallReason(id, text))
    End Sub
End Class
