''' <summary>
''' A text box that shows a gray italic hint while it is empty and unfocused. Focus events switch
''' the hint off and on. The overridden Text hides the hint from callers, so code reading Text sees
''' an empty string instead of the hint.
''' </summary>
Public Class PlaceholderTextBox
    Inherits TextBox
    'Search textbox

    Public Sub New()
        MyBase.New()
        Me.ShowPlaceholder(True)
    End Sub


    Private _placeholder As String = "Search"

    Public Function GetPlaceholder() As String
        Return _placeholder
    End Function

    Public Sub SetPlaceholder(ByVal value As String)
        _placeholder = value
    End Sub

    ''' <summary>
    ''' The getter returns an empty string while the hint shows. The setter clears the hint first,
    ''' so text set from code is displayed in the regular style.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            If Me.IsShowingPlaceholder Then
                Return String.Empty
            Else
                Return MyBase.Text
            End If
        End Get
        Set(value As String)
            If Me.IsShowingPlaceholder Then
                Me.ShowPlaceholder(False)
            End If
            MyBase.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Entering the box removes the hint so typing starts from an empty box.
    ''' </summary>
    Private Sub PlaceholderTextBox_GotFocus(sender As Object, e As EventArgs) Handles Me.GotFocus
        If Me.IsShowingPlaceholder Then
            Me.ShowPlaceholder(False)
            Me.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Text goes through the override, so an empty box counts as empty here and gets its hint back.
    ''' </summary>
    Private Sub PlaceholderTextBox_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        If Me.Text = String.Empty Then
            Me.ShowPlaceholder(True)
        End If
    End Sub

    Private _isShowingPlaceholder As Boolean = True
    Public ReadOnly Property IsShowingPlaceholder() As Boolean
        Get
            Return _isShowingPlaceholder
        End Get
    End Property

    Private Sub ShowPlaceholder(ByVal show As Boolean)

        ' In the designer the control keeps its plain look and no hint text is written.
        If Me.DesignMode Then
            Return
        End If
        _isShowingPlaceholder = show

        If show Then
            Me.Font = New Font(Me.Font, FontStyle.Italic)
            Me.ForeColor = Color.Gray
            ' The hint is written through MyBase.Text, because the overridden setter would switch
            ' the hint off again.
            MyBase.Text = Me.GetPlaceholder()
        Else
            Me.Font = New Font(Me.Font, FontStyle.Regular)
            Me.ForeColor = Color.Black
            If Me.IsShowingPlaceholder Then
                MyBase.Text = String.Empty
            Else
                MyBase.Text = Me.Text
            End If
        End If

    End Sub
End Class
