''' <summary>
''' Holds a link's URL and title, both fixed at construction, plus a mutable Count that starts at 1
''' and a Tags array the constructor leaves unset.
''' </summary>
Public Class LinkEntry

    Public Sub New(ByVal url As String, ByVal title As String)
        _url = url
        _title = title
        Me.Count = 1
    End Sub

    Private _url As String
    Private _title As String
    Public Count As Integer
    Public Tags As String()

    Public ReadOnly Property Url As String
        Get
            Return _url
        End Get
    End Property

    Public ReadOnly Property Title As String
        Get
            Return _title
        End Get
    End Property

End Class
